' Migrates a block's stored trade-plan template from older binary layouts, compiles the VBA
' conditions inside a template's long and short plans, computes long and short position arrays
' from two named float scripts, and reacts to VBA script notifications by refreshing the trade
' plan manager and revalidating the template. Each UpdateTo method loads the old "<id>_Data"
' record with LoadTradePlanData. It decodes the blob with a BinaryReader in the field order of the
' prior layout and passes each plan's bytes to moTradePlanMgr.TradePlanFromPriorBinary with that
' layout's label. It then writes the result back through SaveTemplateData, or falls back to a
' lookup by template name or ClearPlans. Compilation runs CompileTemplate, then CompilePlan, then
' GetFunctionName and SaveScript, with every script name derived from VBAKey. The notification
' handlers share msStrategyPath, moTemplate, moBaseTemplate and mbTemplateValid with the rest of
' the class.
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports OSVBA

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

#Region " Attributes "

    'Declare the string that stores the path to the strategy file so when the plan save events are fired, the trade plan manager can be updated

#End Region

#Region " Conversion Methods "
    ''' <summary>
    ''' Converts a template stored in the layout labelled "2007 PR3K", whose header holds only the
    ''' template name string, followed by the long plan and then the short plan. Target,
    ''' OptionsClass and CopyLong are not in this layout, so they keep whatever EmptyTemplate
    ''' supplies. sVersion is set to "2018 PR2S2" whether or not any conversion took place.
    ''' </summary>
    Friend Sub UpdateTo2010PR3G( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        ' Only a block that still has its "<id>_Data" table is converted; without it, the method
        ' just sets the version string.
        If oConn.TableExists(sUniqueID & "_Data") Then

            ' Both values start empty; if yTemplateBinary is still Nothing or zero-length after
            ' LoadTradePlanData, the name-only branch below is taken instead of decoding bytes.
            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            ' A non-empty blob means the full template was stored and must be decoded; otherwise
            ' only the name is available to recover it.
            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                ' The reader moves forward through the bytes, so each read must match the stored
                ' layout exactly, in the same order; one missing or extra read shifts every later
                ' field and the plans would be parsed from the wrong offset.
                Dim oReader As New BinaryReader(oMemStream)

                ' Starting from an empty template means any field this layout lacks keeps the
                ' empty template's default.
                oTemplate = moTradePlanMgr.EmptyTemplate

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString

                ' The long plan is read before the short plan because they sit back to back in the
                ' stream; the label tells the manager which older plan layout to parse.
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")

                ' The rebuilt template is written back under the same unique id, so later loads
                ' see it in the current form.
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                ' TradePlanTemplate returns Nothing when no template of that name is known; that
                ' case falls through to clearing the plans.
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ' Neither a stored blob nor a known template name exists, so the block's plans
                    ' are cleared rather than left half-converted.
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If

        ' Returned through ByRef so the caller learns the version the stored data now matches; the
        ' same value is set on every path.
        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2010 PR3G" layout, which has the same header as the previous step: template
    ''' name, then long plan, then short plan. The only difference is that Target is forced to 0
    ''' before reading.
    ''' </summary>
    Friend Sub UpdateTo2010PR3H( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                ' The layout stores no target, so the template's target is set explicitly to 0
                ' instead of relying on EmptyTemplate's default.
                oTemplate.Target = 0

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2010 PR3H" layout, whose header starts with two 16-bit integers, Target then
    ''' OptionsClass, ahead of the name string. After both plans are read, each plan's
    ''' TemplateTarget is set to the target taken from the header.
    ''' </summary>
    Friend Sub UpdateTo2010PR3I( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                ' Two Int16 reads consume the first 4 bytes; the name string only starts after
                ' them, so these two lines must stay first.
                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")

                'Set the template on the new template
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                ' Plans decoded from old bytes are given the template's target so the long plan,
                ' the short plan and the header all agree; this must happen after both plans are
                ' assigned.
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2010 PR3I" layout, which has the same header as the PR3H case (Target,
    ''' OptionsClass, name), and copies the target onto both plans afterwards.
    ''' </summary>
    Friend Sub UpdateTo2010PR3K( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")

                'Set the template on the new template
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2010 PR3K" layout. It has no stored CopyLong flag, so the flag is derived by
    ''' testing whether the short plan is a mirror of the long plan.
    ''' </summary>
    Friend Sub UpdateTo2010PR3L( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3K")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3K")

                'Set the template on the new template
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                ' Both plans take the header's target before the comparison below, so a target
                ' difference cannot by itself make the plans differ.
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                'if the long plan is the same as the short plan minus the direction and the 'long side' flag, then set copyLong flag
                oTemplate.LongPlan.LongSide = True
                ' The long plan is marked LongSide first, then cloned; the clone is turned into a
                ' sell plan with LongSide off so it can be compared with the stored short plan
                ' without changing the long plan itself.
                Dim oShortPlan As ITradePlan = moTradePlanMgr.CloneTradePlan(oTemplate.LongPlan)
                oShortPlan.SetPlanDirection(IOrder.enuOrderAction.enuSell)
                oShortPlan.LongSide = False
                'If plans match then copy long flag is set
                oTemplate.CopyLong = (oShortPlan.CompareTo(oTemplate.ShortPlan, True) = 0)

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2010 PR3L" layout, which stores CopyLong as a Boolean right after the name, so
    ''' no comparison is needed. Plans are not given TemplateTarget here.
    ''' </summary>
    Friend Sub UpdateTo2011PR3L( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                ' BinaryReader reads the Boolean from one byte directly after the length-prefixed
                ' name string; it must stay before the plan reads.
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3L")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3L")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2011 PR3L" layout; its header (Target, OptionsClass, name, CopyLong) is read
    ''' the same way as in UpdateTo2011PR3L, and only the label passed to TradePlanFromPriorBinary
    ''' differs.
    ''' </summary>
    Friend Sub UpdateTo2011PR3X( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3L")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3L")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2011 PR3X" layout with the same four-field header; only the plan label differs
    ''' from the neighbouring conversions.
    ''' </summary>
    Friend Sub UpdateTo2013PR2G( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3X")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3X")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2013 PR2G" layout with the same four-field header; plan parsing is delegated
    ''' with that label.
    ''' </summary>
    Friend Sub UpdateTo2016PR3A( _
        ByVal oConn As OSUtility.CADOConnection, _
        ByVal sUniqueID As String, _
        ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2013 PR2G")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2013 PR2G")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts the "2016 PR3A" layout with the same four-field header and the same fallbacks as
    ''' the other conversions.
    ''' </summary>
    Friend Sub UpdateTo2016PR3D( _
       ByVal oConn As OSUtility.CADOConnection, _
       ByVal sUniqueID As String, _
       ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2016 PR3A")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2016 PR3A")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

    ''' <summary>
    ''' Converts plans labelled "2018 R1", using the same four-field header as the conversions since
    ''' 2011.
    ''' </summary>
    Friend Sub UpdateTo2018PR2D( _
       ByVal oConn As OSUtility.CADOConnection, _
       ByVal sUniqueID As String, _
       ByRef sVersion As String)

        If oConn.TableExists(sUniqueID & "_Data") Then

            Dim sTemplateName As String = vbNullString
            Dim yTemplateBinary() As Byte = Nothing

            'Load the old template
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, yTemplateBinary)

            Dim oTemplate As ITradePlanTemplate

            If yTemplateBinary IsNot Nothing AndAlso yTemplateBinary.Length > 0 Then
                'This is it - need to convert old plan(s).
                Dim oMemStream As New MemoryStream(yTemplateBinary)
                Dim oReader As New BinaryReader(oMemStream)

                oTemplate = moTradePlanMgr.EmptyTemplate

                oTemplate.Target = oReader.ReadInt16
                oTemplate.OptionsClass = oReader.ReadInt16

                'First read the one standardized header
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean

                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2018 R1")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2018 R1")

                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'Try Name Only
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    ClearPlans(oConn, sUniqueID)
                End If
            End If

        End If

        sVersion = "2018 PR2S2"
    End Sub

#End Region

#Region " Compilation "
    ''' <summary>
    ''' Compiles the long plan under "&lt;block&gt;_LongPlan" and then the short plan under
    ''' "&lt;block&gt;_ShortPlan", so each side gets its own VBA key and its own script names. The
    ''' short plan is compiled only if the long plan succeeds. On a long-plan failure, the function
    ''' returns its default False and sErrorMsg carries the long plan's errors.
    ''' </summary>
    Friend Function CompileTemplate( _
       ByVal sStrategyName As String, _
       ByVal sBlockID As String, _
       ByVal oTemplate As ITradePlanTemplate, _
       ByRef sErrorMsg As String) As Boolean
        '*******************************************************************************
        'Called by CTradePlanMgr to compile the VBA scripts within the trade plan.
        '*******************************************************************************
        If CompilePlan(sStrategyName, sBlockID & "_LongPlan", oTemplate.LongPlan, sErrorMsg) Then
            ' The overall result is the short plan's result once the long plan has compiled;
            ' sErrorMsg is shared, so a short-plan failure overwrites it with the short plan's
            ' errors.
            Return CompilePlan(sStrategyName, sBlockID & "_ShortPlan", oTemplate.ShortPlan, sErrorMsg)
        End If
    End Function

    ''' <summary>
    ''' Saves one float-function script for each condition that uses a VBA rule, then compiles them
    ''' under this plan's key. It returns True when there was nothing to compile or the compile
    ''' reported no error.
    ''' </summary>
    Private Function CompilePlan(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oTradePlan As ITradePlan, ByRef sErrorMsg As String) As Boolean
        '*******************************************************************************
        'For a given trade plan we will go through and save all conditions and actions off so they can be compiled.
        '*******************************************************************************
        Dim hsScripts As New HashSet(Of String)
        ' The key is shared by every script of this plan; it prefixes each function name and
        ' groups the scripts for deletion and compilation. The hsScripts set declared above
        ' collects the value SaveScript returns for each saved condition.
        Dim sVBAKey As String = VBAKey(sStrategyName, sBlockID)

        Dim bScriptsFound As Boolean
        Dim nCondition As Integer
        Dim nStep As Integer
        Dim oTradeStep As ITradeStep
        Dim oTradeCondition As ITradeCondition
        Dim sFunction As String

        ' A plan that is Nothing or has no steps leaves bScriptsFound False, so nothing is
        ' compiled and the result is True.
        If oTradePlan IsNot Nothing AndAlso oTradePlan.Steps.Count > 0 Then
            For nStep = 0 To oTradePlan.Steps.Count - 1
                oTradeStep = oTradePlan.Steps(nStep)
                ' Step and condition indexes are taken by position, and they become part of the
                ' function name. Reordering steps or conditions therefore changes which script
                ' name a condition maps to.
                For nCondition = 0 To oTradeStep.Conditions.Count - 1
                    oTradeCondition = oTradeStep.Conditions(nCondition)
                    'Only custom conditions need the compiler right now
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual _
                    Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then
                        'Make sure that the condition is set to virtual - otherwise it is a reference and needs to be blank
                        If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
                            ' For example, key "_S_B_LongPlan" with step 2 and condition 0 gives
                            ' the name built from "_S_B_LongPlan_2_0", passed through
                            ' ScriptNameFix and trimmed.
                            sFunction = GetFunctionName(sVBAKey, nStep, nCondition)
                            hsScripts.Add(SaveScript(sVBAKey, sFunction, oTradeCondition.VBARule))
                            ' Marks that at least one script was saved, which is the only case
                            ' that triggers compilation below.
                            bScriptsFound = True
                        End If
                    End If
                Next nCondition
            Next nStep
        End If

        If bScriptsFound Then
            ' The key and the set of names saved in this pass go to DeleteProjectScripts before
            ' compiling.
            CIDE.DeleteProjectScripts(enuVBACompileProject.enuCompileTradePlans, sVBAKey, hsScripts)
            Dim sErr As String
            ' Compile reports problems only through sErr; a value that is non-empty after trimming
            ' is treated as failure.
            CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileTradePlans, sVBAKey, False, False, False, False, Date.MinValue, sErr)
            If sErr IsNot Nothing AndAlso sErr.Trim.Length > 0 Then
                'get the actual errors from the destination file
                Dim oErrors() As CIDE.VBAErrorMsg = CIDE.GetFailedFileVBAErrorMsg(sErr)
                CIDE.DeleteFailedScripts(oErrors, enumVBAScriptType.enuFloatFunc, sVBAKey)
                sErrorMsg = CIDE.ConvertErrorMsgIntoString(oErrors, False, True, "Trade Plans")
                Return False
            End If
        End If
        ' Reached when no VBA condition exists or compilation produced no error text.
        Return True
    End Function

    ''' <summary>
    ''' Builds the script name as "&lt;key&gt;_&lt;step&gt;_&lt;condition&gt;", run through
    ''' ScriptNameFix and then trimmed.
    ''' </summary>
    Private Function GetFunctionName(ByVal sVBAKey As String, ByVal nStep As Integer, ByVal nCondition As Integer) As String
        Return CIDE.ScriptNameFix(sVBAKey & "_" & nStep & "_" & nCondition).Trim
    End Function

    Private Function SaveScript(ByVal sVBAKey As String, ByVal sFunction As String, ByVal sScript As String) As String
        '*******************************************************************************
        'the save function will clean up the script. The UI still references the 'Evaluate' function which contains the script AFTER
        ' the line 'Return'.  Since it is an exit of function operator it doesn't do anything, but in VB it is required to make
        ' the scripts COMPILE. Anyway, first off we take out all line returns at this point and then finally check to make sure we always
        ' have a 'Return' at the front. It should always be true, but just in case.  (Inconsistency from previous iterations of
        'trade plans has resulted in strange trade plan behavior. Just doing due dilligence and cleaning up so future missteps are taken care of).
        '*******************************************************************************

        sScript = sScript.Replace(ControlChars.CrLf, " ").Trim 'replace line returns and get rid of leading or trailing spaces
        ' InStr is 1-based and the text comparison ignores case, so only a script that starts with
        ' "Return" is left alone. "x + 1" becomes "Return x + 1", while "return x" stays as it is.
        ' Only CrLf pairs are replaced above, so a lone line feed stays in the script.
        If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
            sScript = "Return " & sScript
        End If
        ' The cleaned text is saved as a float function under the plan's key; the returned value
        ' is what CompilePlan adds to its script set.
        Return CIDE.SaveScript(enumVBAScriptType.enuFloatFunc, sVBAKey, sFunction, sScript, True)
    End Function

    ''' <summary>
    ''' Key format is "_&lt;strategy&gt;_&lt;block&gt;", for example "_S_B_LongPlan" for strategy
    ''' "S" and block id "B_LongPlan".
    ''' </summary>
    Private Function VBAKey(ByVal sStrategyName As String, ByVal sBlockID As String) As String
        Return "_" & sStrategyName & "_" & sBlockID
    End Function

    Friend Function CalculateFulcrumPosition( _
        ByVal sStrategyName As String, _
        ByVal sUniqueID As String, _
        ByVal oDP As CNSDPBase, _
        ByRef afPositionLong() As Single, _
        ByRef afPositionShort() As Single, _
        ByRef bLongPosition As Boolean, _
        ByRef bShortPosition As Boolean) As Boolean
        'This is the actual engine for calculating fulcrum positions.
        'Given a VBA function that calculates a common Long position signal and a common Short
        'position signal, this routine determines whether or not a true fulcrum position exists,
        'which requires both long and short position signals.  and, if so, calculates that position
        Dim oLib As OSIndi.CIndicatorLib = New OSIndi.CIndicatorLib
        ' Script names here are "<strategy>_<id>_PositionLong" and "..._PositionShort", passed
        ' through ScriptNameFix. They carry no leading underscore, unlike VBAKey names.
        Dim oVBA As CVBAFuncFloat
        Dim sScriptName As String

        sScriptName = CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_" & "PositionLong")
        oVBA = New CVBAFuncFloat(sScriptName)
        ' Each script object is created, used for one GetFloatData call against the same data
        ' provider and indicator library, and disposed before the next one is made.
        bLongPosition = oVBA.GetFloatData(oDP, oLib, afPositionLong)
        oVBA.Dispose()

        sScriptName = CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_" & "PositionShort")
        oVBA = New CVBAFuncFloat(sScriptName)
        bShortPosition = oVBA.GetFloatData(oDP, oLib, afPositionShort)
        oVBA.Dispose()

        ' Or is not short-circuit, but both flags are already computed by now. The result is True
        ' when either script reported data, and each ByRef flag still tells which side did.
        Return bLongPosition Or bShortPosition
    End Function

#End Region

#Region "[ 2013 R1 ] VBA Script Notification"

    ''' <summary>
    ''' Returns the block's Name for VBA script notifications. The When filter sees the exception
    ''' before unwinding and fills sStackInfo; if it accepts the exception, the error is logged and
    ''' the getter returns Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Const ksSource As String = "VBAScriptNotifyName"
            Dim sStackInfo As String = String.Empty
            Try
                Return Name()
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The priority is always medium; the Try only guards the constant return, with the same
    ''' logging pattern.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Const ksSource As String = "VBAScriptNotifyPriority"
            Dim sStackInfo As String = String.Empty
            Try
                Return enumNotifyPriority.enuMedium
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only deletion of an enuSetupFunc script matters, and only once a strategy path is set; the
    ''' manager's SDK collections are then refreshed. Other script types are ignored.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Const ksSource As String = "VBAScriptDeleted"
        Dim sStackInfo As String = String.Empty
        Try
            Select Case nType
                Case enumVBAScriptType.enuSetupFunc
                    If Not (Me.msStrategyPath Is Nothing) Then
                        moTradePlanMgr.UpdateSDKCollections()
                    End If
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a batch of changed scripts. If any entry in anType is enuSetupFunc, a single refresh
    ''' runs; the loop stops at the first match, so several setup changes still refresh once.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Const ksSource As String = "VBAScriptChanged"
        Dim sStackInfo As String = String.Empty
        Try
            Dim i As Integer
            Dim bTemplateChanged As Boolean = False

            'this is a Batch change.
            If Me.msStrategyPath Is Nothing Then
                ' With no strategy path set, the block ignores the notification entirely.
                Exit Sub
            End If

            For i = 0 To anType.Length - 1
                ' GetValue returns an Object, so CInt converts the element before comparing it
                ' with the enum value.
                If CInt(anType.GetValue(i)) = enumVBAScriptType.enuSetupFunc Then
                    bTemplateChanged = True
                    Exit For
                End If
            Next i

            If bTemplateChanged Then
                moTradePlanMgr.UpdateSDKCollections()
                ' The collections are refreshed first; then, if a working template exists, both
                ' the base and working templates are passed to EnsureConditions and the working
                ' plans' VBA stops are prepared. Validity is then recomputed from the base
                ' template into mbTemplateValid.
                If Not moTemplate Is Nothing Then
                    moTradePlanMgr.EnsureConditions(moBaseTemplate)
                    moTradePlanMgr.EnsureConditions(moTemplate)
                    PrepareVBAStops(moTemplate.LongPlan)
                    PrepareVBAStops(moTemplate.ShortPlan)
                    mbTemplateValid = moBaseTemplate.ValidateForStrategies(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' After delegates are rebuilt for the trade-plan or setup compile projects, this re-runs the
    ''' condition, stop and validity refresh used by VBAScriptChanged, without refreshing the SDK
    ''' collections. It needs both a strategy path and a working template.
    ''' </summary>
    Public Overrides Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
        Const ksSource As String = "DelegatesUpdated"
        Dim sStackInfo As String = String.Empty
        Try
            Select Case nType
                Case enuVBACompileProject.enuCompileTradePlans, enuVBACompileProject.enuCompileSetups, enuVBACompileProject.enuCompileTradePlans
                    If Not Me.msStrategyPath Is Nothing AndAlso Not moTemplate Is Nothing Then
                        moTradePlanMgr.EnsureConditions(moBaseTemplate)
                        moTradePlanMgr.EnsureConditions(moTemplate)
                        PrepareVBAStops(moTemplate.LongPlan)
                        PrepareVBAStops(moTemplate.ShortPlan)
                        mbTemplateValid = moBaseTemplate.ValidateForStrategies(Nothing, Nothing)
                    End If
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' True only when the working template targets enuOptions. If moTemplate is Nothing or another
    ''' exception passes the filter, the error is logged and the function returns its default False.
    ''' </summary>
    Public Overrides Function UsesOptions() As Boolean
        Const ksSource As String = "UsesOptions"
        Dim sStackInfo As String = String.Empty
        Try
            Return moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Signal states numbered 0 to 8: 0 is no signal, 1 to 4 are the long-side states and 5 to 8
    ''' the matching short-side states in the same order (in, pending, pending exit, re-entry).
    ''' </summary>
    Private Enum enuSignalState As Integer
        None = 0
        InLong = 1
        PendingLong = 2
        PendingExitLong = 3
        ReEntryLong = 4
        InShort = 5
        PendingShort = 6
        PendingExitShort = 7
        ReEntryShort = 8
    End Enum

End Class
