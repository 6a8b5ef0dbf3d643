' Prepares Crystal Reports documents and displays them. It loads a DataSet's tables from a schema
' embedded in the assembly, binds report and subreport tables to that DataSet by name, and applies
' database logon details and formula text. It then prints the report or opens it in a frmReport
' window. A caller usually binds data with SetDataSources, sets report parameters, and ends with
' ShowReport. Every method is Shared and the constructor is private, so the class keeps no state.
Imports System.IO

Imports EldeLin.modSharedUtils
Imports EldeLin.modOTError
Imports EldeLin.modCrossDLLEnums
Imports EldeLin.modLocalize

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Public Class CCrystalUtils

    Private Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' Returns the form only when it is shown non-modally, and the caller then owns it. After
    ''' printing, or after a modal dialog closes, the form is disposed and Nothing is returned.
    ''' </summary>
    Public Shared Function ShowReport(ByVal oReport As ReportDocument, ByVal nReportType As EldeLin.enuReportTypes, _
            ByVal sReportTitle As String, ByVal colSortFields As SortedList, _
            ByVal bPrint As Boolean, ByVal bModal As Boolean) As frmReport

        Dim oForm As frmReport
        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            ' The form is created even when printing; in that case it is never initialized and is
            ' only disposed.
            oForm = New frmReport

            If bPrint Then

                oReport.PrintToPrinter(1, False, 0, 0)

            Else

                oForm.Initialize(nReportType, oReport, sReportTitle, colSortFields)

                If bModal Then
                    oForm.ShowDialog()
                Else
                    oForm.Show()
                    ShowReport = oForm
                    Exit Function
                End If
            End If

            oForm.Dispose()
            ShowReport = Nothing
            Exit Function


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try



    End Function

    ''' <summary>
    ''' The schema must be embedded in this assembly as a manifest resource named "&lt;its
    ''' name&gt;.&lt;sSchemaName&gt;"; a different name gives no stream to read.
    ''' </summary>
    Friend Shared Sub SetFromXMLSchema(ByVal oDataset As DataSet, ByVal sSchemaName As String)


        Dim oAssem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim objStream As Stream

        Dim sResource As String = oAssem.GetName().Name & "." & sSchemaName
        objStream = oAssem.GetManifestResourceStream(sResource)

        ' Defines the DataSet's tables from the schema, so their names can match the report's
        ' table names when SetDataSources binds them.
        oDataset.ReadXmlSchema(objStream)
        objStream.Close()

    End Sub

    ''' <summary>
    ''' Binds by table name. Each subreport found among the main report's objects is handled first,
    ''' then the main report. Any table whose name exists in oDataset is pointed at that DataTable,
    ''' and tables without a match are left as they were. Example: a report table 'Rules' binds to
    ''' oDataset.Tables('Rules') if it exists and is skipped otherwise.
    ''' </summary>
    Public Shared Sub SetDataSources(ByVal oReport As ReportDocument, ByVal oDataset As DataSet)

        Dim oTable As Table
        Dim oObject As ReportObject
        Dim oSubreportObject As SubreportObject
        Dim oSubreportDocument As ReportDocument

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try
            For Each oObject In oReport.ReportDefinition.ReportObjects


                If oObject.Kind = ReportObjectKind.SubreportObject Then

                    oSubreportObject = CType(oObject, SubreportObject)
                    oSubreportDocument = oReport.OpenSubreport(oSubreportObject.SubreportName)

                    For Each oTable In oSubreportDocument.Database.Tables
                        If oDataset.Tables.IndexOf(oTable.Name) >= 0 Then
                            oTable.SetDataSource(oDataset.Tables.Item(oTable.Name))
                        End If
                    Next


                End If
            Next

            For Each oTable In oReport.Database.Tables
                If oDataset.Tables.IndexOf(oTable.Name) >= 0 Then
                    oTable.SetDataSource(oDataset.Tables.Item(oTable.Name))
                End If
            Next

            Exit Sub


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Sub

    ''' <summary>
    ''' The same sDBPath goes into both ServerName and DatabaseName. Logon is applied only to the
    ''' main report's tables; subreport tables are not visited here.
    ''' </summary>
    Friend Shared Sub ApplyConnectionInfo(ByVal oReport As ReportDocument, ByVal sUserID As String, _
            ByVal sPassword As String, ByVal sDBPath As String)

        Dim myConnectionInfo As New ConnectionInfo()
        Dim myTableLogOnInfo As New TableLogOnInfo()

        myConnectionInfo.ServerName = sDBPath
        myConnectionInfo.DatabaseName = sDBPath
        myConnectionInfo.UserID = sUserID
        myConnectionInfo.Password = sPassword

        myTableLogOnInfo.ConnectionInfo = myConnectionInfo

        Dim cTable As Table
        For Each cTable In oReport.Database.Tables

            cTable.ApplyLogOnInfo(myTableLogOnInfo)
        Next

    End Sub

    ''' <summary>
    ''' Each key names a formula field and its value is the formula text, applied in the
    ''' SortedList's key order. A list that is Nothing or empty changes nothing.
    ''' </summary>
    Friend Shared Sub SetFieldFormulas(ByVal oReport As ReportDocument, ByVal colFieldFormulas As SortedList)

        Dim nIdx As Integer
        Dim sFieldName As String
        Dim sFieldFormula As String


        If colFieldFormulas Is Nothing Then Return
        If colFieldFormulas.Count = 0 Then Return

        For nIdx = 0 To colFieldFormulas.Count - 1

            sFieldName = CStr(colFieldFormulas.GetKey(nIdx))
            sFieldFormula = CStr(colFieldFormulas(sFieldName))

            oReport.DataDefinition.FormulaFields(sFieldName).Text = sFieldFormula

        Next nIdx

    End Sub

End Class
