' Builds a new strategy file from an old profile database by copying a template strategy under a
' free name and then moving settings across with DAO. ImportProfile drives everything: it picks
' the name, copies the template, sets up the System Testing and Stops blocks, and opens both
' databases. It then calls CopySystems and CopyStops, which both match rows by name and write only
' into rows the template already has. Errors are logged by ImportProfile only when its exception
' filter accepts them, and the databases are closed on every exit path.
Option Compare Text

Imports EldeLin
Imports OSUtility

<ComClass("452033B6-BE36-409A-887F-5A15BDA0EAD9", "5C6EAACB-7F3C-4C49-88CC-F35DB1567F20")>
Public Class CProfileImport

    Public Sub ImportProfile(ByVal sOldProfileLocation As String, ByVal sOldProfileName As String, ByVal sModelsPath As String)
        Dim sNatvSignature As String = ""

        Dim oDBStrategy As dao.Database = Nothing
        Dim oDBOldProfile As dao.Database = Nothing
        Dim sStrategyName As String
        Dim sStrategyPath As String
        Dim oSystemTesting As CStrategyBlockBase
        Dim oOrders As CStrategyBlockBase

        Try
            sStrategyPath = OSUtility.modAppUtils.UserAppPath() & "\Strategies\"
            sStrategyName = sOldProfileName

            'Get unique strategy name
            GetUniqueStrategyName(sStrategyPath, sStrategyName, 0)

            ' The search starts with nIncrement 0, so the first candidate after a clash is
            ' "<name>_0".
            sStrategyPath = sStrategyPath & sStrategyName & ".ots"

            'store the name and path
            FileCopy(OSUtility.modAppUtils.UserAppPath() & "\Strategies\Template\Classic OT.ots", sStrategyPath)

            'Open template strategy
            oSystemTesting = New CBlockSystemTesting
            ' The block UniqueIDs become the table-name prefixes that CopySystems and CopyStops
            ' build their queries from.
            oOrders = New CBlockStops

            'Set unique ID for System Testing and Stops block
            oSystemTesting.UniqueID = sStrategyName & "_SystemTesting"
            oOrders.UniqueID = sStrategyName & "_Orders"
            ' LoadSettings is given the path of the template copy, so FileCopy must come before
            ' these calls.
            oSystemTesting.LoadSettings(sStrategyPath, "", "", "")
            oOrders.LoadSettings(sStrategyPath, "", "", "")

            'open new profile
            oDBStrategy = goDBEngine.OpenDatabase(sStrategyPath, False, False)

            'open the old profile
            oDBOldProfile = goDBEngine.OpenDatabase(sOldProfileLocation, False, False)

            'get systems
            CopySystems(oDBStrategy, oDBOldProfile, oSystemTesting.UniqueID)

            'get stops
            CopyStops(oDBStrategy, oDBOldProfile, oOrders.UniqueID, sModelsPath)

            oDBStrategy.Close()
            oDBOldProfile.Close()

            ' Clearing the references makes the Finally block skip a second Close on the success
            ' path.
            oDBStrategy = Nothing
            oDBOldProfile = Nothing

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNatvSignature)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatvSignature, False)
        Finally
            If oDBOldProfile IsNot Nothing Then oDBOldProfile.Close()
            If oDBStrategy IsNot Nothing Then oDBStrategy.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Recurses until no "&lt;name&gt;.ots" exists, changing the name in place. For example, if
    ''' Foo.ots exists, "Foo" becomes "Foo_0". If Foo_0.ots also exists, the next call finds "_0"
    ''' and cuts the name at that point, giving "Foo" &amp; "_1" = "Foo_1", and so on.
    ''' </summary>
    Private Sub GetUniqueStrategyName(ByVal sStrategyPath As String, ByRef sStrategyName As String, ByVal nIncrement As Integer)

        'does a translated profile already exist?
        If (New IO.FileInfo(sStrategyPath & sStrategyName & ".ots").Exists) Then

            'if we have not yet tried to increment the strategy name, just tack 'increment' to the end of the name
            If (InStr(sStrategyName, "_" & CStr(nIncrement - 1), CompareMethod.Text) = 0) Then
                sStrategyName = sStrategyName & "_" & nIncrement
                'otherwise, replace increment - 1 with increment
            Else
                ' InStrRev finds the last "_n-1", so an underscore earlier in the name is kept.
                sStrategyName = Left(sStrategyName, InStrRev(sStrategyName, "_" & CStr(nIncrement - 1), -1, CompareMethod.Text) - 1) & "_" & nIncrement.ToString
            End If

            'keep looking for a unique name
            GetUniqueStrategyName(sStrategyPath, sStrategyName, nIncrement + 1)
        End If

    End Sub

    ''' <summary>
    ''' Copies the System Testing flags and then the parameter settings from the old Systems table
    ''' into the template's prefixed tables. Systems that have no row in the template are skipped.
    ''' </summary>
    Private Sub CopySystems(ByVal oDBStrategy As dao.Database, ByVal oDBOldProfile As dao.Database, ByVal sUniqueID As String)

        Dim sTable As String
        Dim sCriteria As String
        Dim oRSOldSystems As dao.Recordset
        Dim oRSSystemTesting As dao.Recordset

        'get a recordset with all the old systems
        sTable = "Select * From Systems Order By [Name] Asc"
        oRSOldSystems = oDBOldProfile.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

        'get a recordset with all new systems
        sTable = "Select * From [" & sUniqueID & "_Systems] Order By [Name] Asc"
        oRSSystemTesting = oDBStrategy.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

        'assign the old system values to the new systems
        While Not oRSOldSystems.EOF
            ' Single quotes are doubled so that a name such as O'Neil gives the valid criteria
            ' [Name] = 'O''Neil'.
            sCriteria = "[Name] = '" & Replace(CType(oRSOldSystems.Fields("Name").Value, String), "'", "''") & "'"
            oRSSystemTesting.FindFirst(sCriteria)

            If Not oRSSystemTesting.NoMatch Then
                oRSSystemTesting.Edit()
                ' Old flags of exactly 1 become -1 (DAO True), and every other value becomes 0.
                oRSSystemTesting.Fields("Enabled").Value = IIf(CInt(oRSOldSystems.Fields("Test").Value) = 1, -1, 0)
                oRSSystemTesting.Fields("Optimize").Value = IIf(CInt(oRSOldSystems.Fields("Optimize").Value) = 1, -1, 0)
                oRSSystemTesting.Fields("Force").Value = IIf(CInt(oRSOldSystems.Fields("Force").Value) = 1, -1, 0)
                oRSSystemTesting.Update()
            End If

            oRSOldSystems.MoveNext()
        End While

        'get a recordset with all new params
        sTable = "Select * From [" & sUniqueID & "_Parameters] Order By [Name] Asc"
        ' The loop direction flips here. Each new parameter row looks up its owning system in the
        ' old recordset, which has already reached EOF. That is allowed because FindFirst searches
        ' the whole dynaset.
        oRSSystemTesting = oDBStrategy.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

        'assign the old system values to the new params
        While Not oRSSystemTesting.EOF
            sCriteria = "[Name] = '" & Replace(CType(oRSSystemTesting.Fields("Name").Value, String), "'", "''") & "'"
            oRSOldSystems.FindFirst(sCriteria)

            If Not oRSOldSystems.NoMatch Then
                oRSSystemTesting.Edit()
                ' The Parameter column picks the old column by suffix: Parameter "3" reads
                ' OptParam3 and FixParam3.
                oRSSystemTesting.Fields("Optimize").Value = IIf(CInt(oRSOldSystems.Fields("OptParam" & CType(oRSSystemTesting.Fields("Parameter").Value, String)).Value) = 1, -1, 0)
                oRSSystemTesting.Fields("DefaultValue").Value = oRSOldSystems.Fields("FixParam" & CType(oRSSystemTesting.Fields("Parameter").Value, String)).Value
                oRSSystemTesting.Update()
            End If

            oRSSystemTesting.MoveNext()
        End While

        'clean up
        oRSOldSystems.Close()
        oRSSystemTesting.Close()

        oRSOldSystems = Nothing
        oRSSystemTesting = Nothing

    End Sub

    ''' <summary>
    ''' The old profile's INI table names the active model, and that model's .otm file holds the
    ''' stop settings. If the INI table has no Global/Model row, no stops are copied.
    ''' </summary>
    Private Sub CopyStops(ByVal oDBStrategy As dao.Database, ByVal oDBOldProfile As dao.Database, ByVal sUniqueID As String, ByVal sModelsPath As String)

        Dim sTable As String
        Dim sCriteria As String
        Dim oDBModel As dao.Database = Nothing
        Dim oRSModelType As dao.Recordset
        Dim oRSEnabled As dao.Recordset
        Dim oRSStops As dao.Recordset

        'get the name of the active modelType
        sTable = "Select [DataString] From [INI] Where [Section] = 'Global' And [Item] = 'Model'"
        oRSModelType = oDBOldProfile.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

        If Not oRSModelType.EOF Then
            Try
                'open the OTM_MT OTM
                oDBModel = goDBEngine.OpenDatabase(sModelsPath & CType(oRSModelType.Fields("DataString").Value, String) & ".otm")

                'get the disabled stops
                sTable = "Select * From [INI] Where [Item] = 'Enabled' Order By [Section] Asc"
                oRSEnabled = oDBModel.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

                'assign the disabled stops to the new stops table in the strategy
                sTable = "Select * From [" & sUniqueID & "_Stops] Order By [Stop] Asc"
                oRSStops = oDBStrategy.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

                While Not oRSEnabled.EOF
                    ' In the model INI table, the Section value is the stop name, and it is
                    ' matched against the Stop column.
                    sCriteria = "[Stop] = '" & Replace(CType(oRSEnabled.Fields("Section").Value, String), "'", "''") & "'"
                    oRSStops.FindFirst(sCriteria)

                    If Not oRSStops.NoMatch Then
                        oRSStops.Edit()

                        ' The Enabled value is converted to Integer before it is stored.
                        oRSStops.Fields("Enabled").Value = CType(oRSEnabled.Fields("DataBoolean").Value, Integer)

                        oRSStops.Update()
                    End If

                    oRSEnabled.MoveNext()
                End While

                oRSEnabled.Close()
                oRSStops.Close()

                'get the stop values
                sTable = "Select * From [INI] Order By [Section] Asc"
                ' This recordset is reused to hold every INI row so that the compound criteria
                ' below can find per-parameter items.
                oRSEnabled = oDBModel.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

                'assign the stop values to the new stops table in the strategy
                sTable = "Select * From [" & sUniqueID & "_Parameters] Order By [Stop] Asc"
                oRSStops = oDBStrategy.OpenRecordset(sTable, dao.RecordsetTypeEnum.dbOpenDynaset)

                While Not oRSStops.EOF
                    ' For stop "X" with Parameter "1", this searches Section = 'X' AND Item =
                    ' 'Parameter_1'.
                    sCriteria = "[Section] = '" & Replace(CType(oRSStops.Fields("Stop").Value, String), "'", "''") & "' AND [Item] = 'Parameter_" & Replace(CType(oRSStops.Fields("Parameter").Value, String), "'", "''") & "'"
                    oRSEnabled.FindFirst(sCriteria)

                    If Not oRSEnabled.NoMatch Then
                        oRSStops.Edit()

                        ' DataSingle becomes the parameter's default. Parameters with no matching
                        ' INI row keep the template's value.
                        oRSStops.Fields("DefaultValue").Value = oRSEnabled.Fields("DataSingle").Value

                        oRSStops.Update()
                    End If

                    oRSStops.MoveNext()
                End While

                oRSStops.Close()
                oRSEnabled.Close()
            Finally
                ' The model database is closed even if a copy step throws, and the exception then
                ' reaches ImportProfile's handler.
                If oDBModel IsNot Nothing Then oDBModel.Close()
            End Try
        End If

        ' This recordset is closed whether or not a model row was found, but it is skipped if an
        ' exception was thrown above.
        oRSModelType.Close()
        oDBModel = Nothing
        oRSModelType = Nothing
        oRSStops = Nothing
        oRSEnabled = Nothing

    End Sub
End Class
