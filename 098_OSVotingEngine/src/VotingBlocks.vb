' Defines two voting blocks that each wrap a strategy file shipped with the application.
' LoadSettings builds the support file's path under AppPath and marks the block disabled when that
' file is absent. Otherwise it loads the file into the inherited moStrategy. Analyze then hands
' work to CBlockNSPBase.Analyze only while the block is enabled and the user is authorized.
' CBlockNSP33 also keeps a filter flag, saved to the strategy's ini section and to serialization
' data, that picks which of two support files is loaded and compiled; EditSettingsEx gates any
' editing behind security checks.
Option Strict On
Imports System.Runtime
Imports System.Math
Imports EldeLin
Imports EldeLin.enuNSPVoteNum
Imports EldeLin.enuInsCharacteristic
Imports EldeLin.enuCharacteristic
Imports EldeLin.enuIndicatorPlacement
Imports EldeLin.enuParameterTypes
Imports EldeLin.enuFundamentalDataType
Imports EldeLin.enuDataType
Imports EldeLin.enuChartType
Imports EldeLin.enuChartIDs
Imports OSUtility

#Region " NSP Blocks "

''' <summary>
''' Block whose behaviour comes from a prebuilt support strategy chosen by mbNSPFilter. Editing is
''' allowed only for users who hold an ARM2 authorization.
''' </summary>
<Serializable()> _
Public Class CBlockNSP33
    Inherits CBlockNSPBase
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Chooses the support file. True uses the plain file name, False appends " ARM". It is read
    ''' from and written to the NSPFilter/Value ini entry under this block's msUniqueID section.
    ''' </summary>
    Dim mbNSPFilter As Boolean
    ''' <summary>
    ''' Set only by LoadSettings, from whether the support file exists. Until LoadSettings runs it
    ''' is False, so Analyze and EditSettingsEx treat the block as installed.
    ''' </summary>
    Dim mbDisabled As Boolean

    Public Sub New()
        MyBase.New()

        Dim s As String = String.Empty

        ' The Try is empty; MyBase.New runs before it, outside the handler, so a failure in the
        ' base constructor is not logged here.
        Try


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            ' s is passed to FilterNativeException in the When clause and then appended under the
            ' native-info heading. Exceptions the filter does not accept are not caught here and
            ' propagate to the caller, as in every handler below.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try

    End Sub

    <System.Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overloads Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Dim s As String = String.Empty

        Try
            ' Base data is written first, then the flag under the key "mbNSPFilter"; any reader
            ' must use that exact key.
            MyBase.GetObjectData(oData, oContext)

            oData.AddValue("mbNSPFilter", mbNSPFilter)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Overrides Function Name() As String
        Dim s As String = String.Empty

        Try
            Name = "NSP-33"
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim s As String = String.Empty

        Try
            Description = "NSP-33"
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
        Dim s As String = String.Empty

        Try
            Dim sPath As String
            ' The ini is the strategy file itself, sectioned by this block's msUniqueID, so
            ' several blocks in one strategy keep separate values.
            Dim oIni As New CIni(sStrategyPath, msUniqueID)

            mbNSPFilter = oIni.LoadData("NSPFilter", "Value", True)

            ' The ini object is released before the support file is looked up, so it is not held
            ' during the strategy load.
            oIni.Dispose() : oIni = Nothing

            ' Mid(..., 2, 1) yields "B", so this part reads AppPath & "\DataBase\_~".
            sPath = AppPath & "\Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase\_~"
            ' Mid(..., 14, 1) yields "N". With mbNSPFilter True the path ends
            ' "\DataBase\_~NSP-33.otnsp"; with False it ends "\DataBase\_~NSP-33 ARM.otnsp".
            sPath &= Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 14, 1) & "SP-" & CStr(33) & CStr(IIf(mbNSPFilter, "", " ARM")) & ".otnsp"

            ' Or evaluates both operands; if either is Nothing the strategy file name is used. For
            ' example, "Trend.ots" with msUniqueID "7" gives "Trend^7". Only when both the DAO
            ' database and the OLE DB connection are supplied does the database name supply the
            ' prefix.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
            Else
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
            End If

            ' Recomputed on every load, so installing the file and reloading re-enables the block.
            mbDisabled = Not FileExists(sPath)

            ' The support strategy is loaded with its own fixed password and no database objects;
            ' the caller's sStrategyPassWord and connections are not forwarded.
            If mbDisabled = False Then moStrategy.LoadSettings(sPath, sProfilePath, sResultsPath, "<NSP33_STRATEGY_PASSWORD>", Nothing, Nothing)

            ' A fresh load counts as unchanged. If an earlier step throws, this line is skipped
            ' and mbDirty keeps its prior value.
            MyBase.mbDirty = False
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim s As String = String.Empty

        Try
            Dim oIni As New CIni(sPath, msUniqueID)

            ' Only the filter flag is persisted here; mbDisabled is always rederived from the file
            ' system at load.
            oIni.SaveData("NSPFilter", "Value", mbNSPFilter)

            oIni.Dispose() : oIni = Nothing
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Friend Overrides Function CompileStrategy() As Boolean
        ' Builds the same stem LoadSettings uses, without folder or extension. For example,
        ' mbNSPFilter False gives "_~NSP-33 ARM". There is no handler, so CompileNSPBlock's
        ' exceptions reach the caller.
        Dim sBlockFile As String = "_~N"

        sBlockFile &= "SP-" & CStr(33) & CStr(IIf(mbNSPFilter, "", " ARM"))

        Return CompileNSPBlock(sBlockFile)
    End Function

    Public Overrides Sub Analyze( _
            ByVal oDP As CNSDPBase, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As INSSymbol, _
            ByVal oResult As CVotingResultBase, _
            ByRef oSignals As CVotingSignalsBase, _
            ByRef anScoreLong() As Short, _
            ByRef anScoreShort() As Short)

        Dim s As String = String.Empty

        Try
            ' OrElse checks authorization first. When it fails, or the file is missing, the method
            ' returns leaving oSignals and both score arrays untouched.
            If goSecurity.AuthorizedNSP33() = False OrElse mbDisabled = True Then Exit Sub

            MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
      Dim s As String = String.Empty

        Try
            ' Both delegates are passed as Nothing, so the Strategy Wizard refusal in
            ' EditSettingsEx cannot appear through this path.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx( _
        ByVal sProfileName As String, _
        ByVal sPath As String, _
        ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
        ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock _
    ) As Boolean
        Dim s As String = String.Empty

        Try
            ' A request to add Strategy Wizard parameters is refused before any other check,
            ' because this block exposes none.
            If delAddParam Is Nothing = False Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
              Return False
            End If

            ' Checks run in this order: support file present, NSP-33 authorization, then ARM2
            ' authorization. The first failure shows its message and stops.
            If mbDisabled = True Then
                MsgBox(TL("The NSP-33 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
                Return False
            End If

            If goSecurity.AuthorizedNSP33() = False Then
                MsgBox(TL("You are not authorized to use NSP-33."), MsgBoxStyle.Exclamation, "Not Authorized")
                Return False
            End If

            ' And does not short-circuit, so all three authorizations are queried. Editing is
            ' blocked only when none of them is held.
            If goSecurity.AuthorizedARM2Stocks() = False And goSecurity.AuthorizedARM2Futures() = False And goSecurity.AuthorizedARM2Funds() = False Then
                MsgBox(TL("NSP-33 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
                Return False
            End If

            With New frmNSPFilter
                Dim bOldNSPFilter, bNewNSPFilter As Boolean

                ' A read-only block shows the dialog in read-only mode.
                .BlockReadOnly = BlockReadOnly

                ' The old value is kept so the dirty flag reflects a real change rather than just
                ' pressing OK.
                bOldNSPFilter = mbNSPFilter

                .Initialize(mbNSPFilter, False)

                If .ShowDialog() = DialogResult.OK Then
                    .GetValues(mbNSPFilter)

                    bNewNSPFilter = mbNSPFilter

                    ' Cancel leaves mbDirty as it was. OK with the same value, e.g. True to True,
                    ' sets it False; OK with a changed value sets it True.
                    MyBase.mbDirty = bOldNSPFilter <> bNewNSPFilter
                End If

                .Dispose()
            End With

            ' False is returned even after a change, so callers learn of edits only through
            ' mbDirty.
            Return False
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function
End Class

''' <summary>
''' Block backed by a single prebuilt support strategy. It has no settings of its own, and its
''' settings can never be edited.
''' </summary>
<Serializable()> _
Public Class CBlockNSP35
    Inherits CBlockNSPBase
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Set by LoadSettings when the support file is missing; it is False until then.
    ''' </summary>
    Dim mbDisabled As Boolean

    Public Sub New()
        MyBase.New()

        Dim s As String = String.Empty

        Try


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deserialization constructor. The base restores its state, and this class adds nothing
    ''' because it stores no fields; mbDisabled stays False until LoadSettings runs.
    ''' </summary>
    Public Sub New(ByVal oData As Runtime.Serialization.SerializationInfo, ByVal oContext As Runtime.Serialization.StreamingContext)
        MyBase.New(oData, oContext)

        Dim s As String = String.Empty

        Try


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overloads Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Dim s As String = String.Empty

        Try
            ' Only base data is written, matching the deserialization constructor, which reads
            ' nothing extra.
            MyBase.GetObjectData(oData, oContext)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Overrides Function Name() As String
        Dim s As String = String.Empty

        Try
            Name = "NSP-35"
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim s As String = String.Empty

        Try
            Description = "NSP-35"
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
        Dim s As String = String.Empty

        Try
            Dim sPath As String

            ' Resolves to AppPath & "\DataBase\NSP-35.otnsp". Unlike NSP-33, this name has no "_~"
            ' prefix, although CompileStrategy below uses "_~NSP-35".
            sPath = AppPath & "\Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase\N" & "SP-" & CStr(35) & ".otnsp"

            ' Same UniqueID rule as NSP-33: the strategy file name is used unless both database
            ' objects are supplied.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
            Else
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
            End If

            mbDisabled = Not FileExists(sPath)

            ' Loaded with a fixed password and no database objects, regardless of what the caller
            ' passed.
            If mbDisabled = False Then moStrategy.LoadSettings(sPath, sProfilePath, sResultsPath, "<NSP35_STRATEGY_PASSWORD>", Nothing, Nothing)

            MyBase.mbDirty = False
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Friend Overrides Function CompileStrategy() As Boolean
        Dim sBlockFile As String = "_~N"

        ' Always "_~NSP-35"; there is no variant, since this block has no filter flag.
        sBlockFile &= "SP-" & CStr(35)

        Return CompileNSPBlock(sBlockFile)
    End Function

    Public Overrides Sub Analyze( _
            ByVal oDP As CNSDPBase, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As TypeAnalyzeSettings, _
            ByVal oSymbol As INSSymbol, _
            ByVal oResult As CVotingResultBase, _
            ByRef oSignals As CVotingSignalsBase, _
            ByRef anScoreLong() As Short, _
            ByRef anScoreShort() As Short)

        Dim s As String = String.Empty

        Try
            ' Unauthorized or uninstalled blocks return without contributing signals or scores.
            If goSecurity.AuthorizedNSP35() = False OrElse mbDisabled = True Then Exit Sub

            MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
      Dim s As String = String.Empty

        Try
            ' Unlike NSP-33, the caller's delAddBlock is forwarded; delAddParam is still Nothing.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx( _
        ByVal sProfileName As String, _
        ByVal sPath As String, _
        ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
        ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock _
    ) As Boolean
        Dim s As String = String.Empty

        Try
            If delAddParam Is Nothing = False Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
                Return False
            End If
            ' A missing file is reported before authorization, so an unauthorized user without the
            ' file sees the installation message.
            If mbDisabled = True Then
                MsgBox(TL("The NSP-35 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
                Return False
            End If


            ' No dialog is ever opened. The message only distinguishes authorized users from
            ' unauthorized ones, and the result is False on every path.
            If goSecurity.AuthorizedNSP35() = True Then
                MsgBox(TL("NSP-35 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
            Else
                MsgBox(TL("You are not authorized to use NSP-35."), MsgBoxStyle.Exclamation, "Not Authorized")
            End If

            Return False
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function
End Class

#End Region
