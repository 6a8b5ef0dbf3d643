' Shows a feedback dialog after a failed run and offers to upload an application log to a web
' logging service. The Load handler picks the log file name from the command line, fills the
' labels, reads the log (plus an optional second log) into msData through LoadLog, and then either
' waits for a button or, with /AutoSubmit, submits at once. Submitting posts msData, then
' ExtractData parses the reply for a fixed-in version or a knowledge base page, which
' cmdSubmit_Click turns into a follow-up prompt. msLogFileName must be set before SetCaptions,
' MyCaption or MyProductName run, because they branch on it. Option Compare Text makes the InStr
' switch searches here case-insensitive.
Option Compare Text

Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports dao
Imports OSUtility.modAppUtils
Imports EldeLin.modOTError


Friend Class frmVALLELIO
	Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' Soft cap in characters for each log read by LoadLog; it is checked before each line, so the
    ''' text may run one line past it.
    ''' </summary>
    Const LIMITLOGSIZE As Integer = 256000
    ''' <summary>
    ''' Set only by Cancel; when true, cmdSubmit_Click skips all result dialogs.
    ''' </summary>
    Dim mbCancelled As Boolean
    ''' <summary>
    ''' Bare file name, relative to AppPath, chosen from the command line in Load.
    ''' </summary>
    Dim msLogFileName As String
    ''' <summary>
    ''' Text that is posted: the main log, followed by the second log when that file exists.
    ''' </summary>
    Dim msData As String
    Dim moDBEngine As New dao.DBEngine
    Dim moUtility As New OSUtility.CUtility
	
    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the form through its default instance; the constructor calls InitializeComponent
        ' before any handler can touch the controls.
        System.Windows.Forms.Application.Run(frmVALLELIO)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmVALLELIO_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim sNativeStackTrace As String = String.Empty

        Try
            moUtility.SetAppPath(IO.Path.GetDirectoryName(Application.ExecutablePath))
            InitError(AppPath, "Logs\vallelio.log")
            moUtility.SetDBEngine(moDBEngine)

            ' /FOLIOfn takes precedence over /LogFile:, and a default name applies when neither
            ' switch is present.
            If InStr(1, Command$, "/FOLIOfn") > 0 Then
                msLogFileName = "FOLIOfn.log"
            Else
                'look for the /LogFile:<filename>
                Dim l As Integer
                l = InStr(1, Command$, "/LogFile:")
                If l > 0 Then
                    'seperate the file name
                    msLogFileName = Mid$(Command$, l + Len("/LogFile:"))
                    l = InStr(1, msLogFileName, " ")
                    If l > 0 Then
                        msLogFileName = Strings.Left(msLogFileName, l - 1)
                    End If
                Else
                    'default for omnitrader
                    msLogFileName = "CysaTro.log"
                End If
            End If

            SetCaptions()
            lblProgress.Text = ""
            lblExplanation.Text = "We noticed that an error has occurred the last time you ran " + MyProductName() + ". At Examplesoft we're always trying to improve our products, and you can help us doing that, by sending us your " + msLogFileName + " file." & vbNewLine & vbNewLine & _
                "Make sure you're connected to the internet, and click 'Submit'."
            lblPrivacy.Text = "We honor your privacy, and we will not send any information other than the " + msLogFileName + " file: '" & AppPath & "\" + msLogFileName + "'. You can display it by clicking the view button. " & _
                vbNewLine & vbNewLine & _
                "If you never want to send the logfile, click the button below." & vbNewLine & vbNewLine & _
                "If you have any questions, please contact: " & vbNewLine & "Examplesoft Technical Support, at (555) 010-0100" & vbNewLine & _
                "EMail: support@examplesoft.example" & vbNewLine & "Fax:   (555) 010-0199"

            ' Without the log there is nothing to offer, so the dialog closes before anything is
            ' loaded or the marker file is written.
            If Len(Dir$(AppPath & "\" & msLogFileName)) = 0 Then
                Close()
                Exit Sub
            End If

            msData = LoadLog(AppPath & "\" & msLogFileName)

            If Len(Dir$(AppPath & "\Logs\OrigVer.log")) > 0 Then 'load OmniPilot log
                msData = msData & LoadLog(AppPath & "\Logs\OrigVer.log")
            End If

            ' The marker is created on every run that finds a log, whether or not the user later
            ' submits.
            If Not System.IO.File.Exists(AppPath & "\QALogDone") Then 'This file can be used for generating a white list.
                System.IO.File.CreateText(AppPath & "\QALogDone").Dispose()
            End If

            ' Unattended mode: posts without enabling or disabling buttons, ignores the parsed
            ' reply, and shows no message box.
            If InStr(1, Command$, "/AutoSubmit") > 0 Then
                Dim sFixVer As String = ""
                Dim sSolutionPage As String = ""
                Dim bKBArticle, bFixVer As Boolean
                SubmitLogFiles(sFixVer, bFixVer, bKBArticle, sSolutionPage)
                Close()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackTrace)

            ' The When filter runs before the stack unwinds, so it can fill sNativeStackTrace from
            ' the live exception pointers; exceptions the filter rejects are not caught here.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)

        End Try
	End Sub

    ''' <summary>
    ''' Same three-way choice as MyProductName: the log-file name, compared without case (StrComp
    ''' mode 1), wins first; next comes the presence of a specific executable in AppPath; otherwise
    ''' the default caption applies.
    ''' </summary>
    Private Function MyCaption() As String

        If StrComp(msLogFileName, "OmniPilot.log", 1) = 0 Then

            MyCaption = "OmniPilot Quality Feedback"

        ElseIf Len(Dir$(AppPath & "\OTXpress.exe")) > 0 Then

            MyCaption = "OTXpress"

        Else

            MyCaption = "CysaTro Quality Feedback"

        End If

    End Function

    Private Function MyProductName() As String

        If StrComp(msLogFileName, "OmniPilot.log", 1) = 0 Then

            MyProductName = "OmniPilot"

        ElseIf Len(Dir$(AppPath & "\OTXpress.exe")) > 0 Then

            MyProductName = "OTXpress"

        Else

            MyProductName = "CysaTro"

        End If

    End Function

    Private Sub SetCaptions()
        ' The ampersands set the Alt-key accelerators.
        cmdCancel.Text = "&Cancel"
        cmdNeverAskAgain.Text = "I &never want to send these files"
        cmdSubmit.Text = "&Submit"
        cmdView.Text = "&View"
        lblProgress.Text = "Progress"
        'don't translate CysaTro
        Text = MyCaption()
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        Dim sNativeStackTrace As String = String.Empty

        Try
            ' The flag is read by cmdSubmit_Click after SubmitLogFiles returns.
            mbCancelled = True
            Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)

        End Try

	End Sub
	
	
    Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdView.Click

        Dim sNativeStackTrace As String = String.Empty
        
        Try
            ' Opens only the main log, not the second log that is also appended to msData.
            Shell("notepad """ & AppPath & "\" & msLogFileName & """", AppWinStyle.NormalFocus)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)

        End Try
	End Sub
    Private Sub cmdNeverAskAgain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNeverAskAgain.Click

        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim oIni As New OSUtility.CIni

            ' Opening the settings file in "Ini" mode, then writing ParticipateInFeedback = False
            ' in section Global, records the opt-out for other code to read.
            oIni.Initialize(AppPath & "\CysaTro.otd", "Ini")

            oIni.SaveData("Global", "ParticipateInFeedback", False)
            oIni.Dispose()
            Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)

        End Try
	End Sub
    Private Sub cmdSubmit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSubmit.Click

        Dim sNativeStackTrace As String = String.Empty

		Dim Result As Integer
		
        Dim bFixed As Boolean
		Dim sVersion, sKBPage, sLink As String

        Dim bKBArticle As Boolean

        Try
            sVersion = ""
            sKBPage = ""
            ' Result is never changed afterwards, so the value passed to JumpToWeb below comes
            ' from this line.
            Result = -1

            ' The buttons stay disabled for the rest of the dialog's life, which prevents a second
            ' post while the first is running.
            cmdSubmit.Enabled = False
            cmdNeverAskAgain.Enabled = False
            cmdView.Enabled = False
            ' The four arguments come back ByRef; each stays empty or False if no reply was
            ' parsed.
            SubmitLogFiles(sVersion, bFixed, bKBArticle, sKBPage)


            If Not mbCancelled Then
                ' Fixed-in version takes priority over a knowledge base page; a plain thank-you is
                ' shown only when the reply carries neither.
                If bFixed Then
                    If MsgBox("Thank you for your feedback!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Our database indicates that this issue has been solved. It is available in '" & sVersion & "'" & Chr(13) & Chr(10) & "and later versions.  You can get the latest release of " + MyProductName() + " by running the Updater.  Would you like to do so now?", MsgBoxStyle.YesNo, "Thank you") = MsgBoxResult.Yes Then
                        Call JumpToWeb(Format(Result, ""), AppPath & "\Database\OSWeb.ini", "OT_URLs", "UpdaterPickVersion", "http://www.vendor.example/support/updater/passthru.asp?custsys=")
                    End If
                ElseIf bKBArticle Then
                    ' The displayed link is the configured base URL (or the built-in default) with
                    ' the page name from the reply appended.
                    sLink = OSUtility.CIni.LoadStringFromIni(AppPath & "\Database\OSWeb.ini", "OT_URLs", "KBURL", "http://www.vendor.example/KB/") & sKBPage
                    If MsgBox("Thank you for your feedback!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Our database indicates that a knowledge base article exists for this item. " & Chr(13) & Chr(10) & "It is available at '" & sLink & "'." & Chr(13) & Chr(10) & "Would you like to view this knowledge base article now?", MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                        Call JumpToWebEx(sKBPage, AppPath & "\Database\OSWeb.ini", "OT_URLs", "KBURL", "http://www.vendor.example/KB/")
                    End If
                Else
                    MsgBox("Thank you for helping us improve " + MyProductName() + "!", MsgBoxStyle.OkOnly, "Thank you")
                End If
            End If
            Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, True)

        End Try
	End Sub
    ''' <summary>
    ''' Fills the ByRef outputs from the service reply. They are assigned only when a connection
    ''' exists and msData is non-empty; otherwise they keep the caller's values.
    ''' </summary>
    Private Sub SubmitLogFiles(ByRef sVersion As String, ByRef bFixed As Boolean, ByRef bKBArticle As Boolean, ByRef sKBPage As String)
        Dim oIni As OSUtility.CIni
        oIni = New OSUtility.CIni(AppPath & "\CysaTro.otd", "Ini")
        Dim oInet As OSUtility.CInet
        Dim sResult As String
        Dim sFile As String

        Dim lvalues As New System.Collections.Specialized.NameValueCollection

        ' Timeout comes from the WEB section of the settings file and defaults to 10 when the key
        ' is absent.
        oInet = New OSUtility.CInet(oIni.LoadData("WEB", "InternetTimeout", 10), False)

        lblProgress.Text = "Connecting ..."
        ' Refresh repaints the label before the blocking network calls that follow.
        Me.Refresh()
        If oInet.ConnectionError = False Then
            sFile = Dir$(AppPath & "\" + msLogFileName) 'list the log file
            lblProgress.Text = "Sending: " & AppPath & "\" & sFile & " ..."
            Me.Refresh()
            If Len(msData) > 0 Then
                ' All log text is sent as a single form field named LogFile.
                lvalues.Add("LogFile", msData)
                sResult = oInet.PostData("http://www.logservice.example/bin_Logging/QAOTLog.asp", lvalues)
                ' The reply is scanned for "True;<version>" and "KBArticle;<page>" lines; a
                ' missing marker yields an empty string, which sets the matching flag to False.
                sVersion = ExtractData("True;", vbNewLine, sResult)
                bFixed = Len(sVersion) > 0
                sKBPage = ExtractData("KBArticle;", vbNewLine, sResult)
                bKBArticle = Len(sKBPage) > 0
                ' The service answers "False" when it did not take the log; an empty reply means the post failed.
                If Len(sResult) = 0 OrElse StrComp(Mid$(sResult, 1, 5), "False", 1) = 0 Then
                    EldeLin.modOTError.Log("Unable to send log. Result: " & sResult)
                End If
            Else
                EldeLin.modOTError.Log("No data to send.")
            End If
        Else
            EldeLin.modOTError.Log("Unable to connect to web service log.")
        End If

        ' Both helpers are released on every path that reaches here, connected or not.
        oIni.Dispose()   
        oInet.Dispose()

        lblProgress.Text = "Done"

    End Sub

    Private Function LoadLog(ByVal sPath As String) As String

        Dim lFile As Integer
        Dim sData, sLine As String

        sData = ""

        ' A missing file contributes an empty string, so appending it to msData changes nothing.
        If Len(Dir$(sPath)) = 0 Then
            LoadLog = ""
            Exit Function
        End If

        lFile = FreeFile()

        FileOpen(lFile, sPath, OpenMode.Input, OpenAccess.Read)

        Do While EOF(lFile) = False And Len(sData) < LIMITLOGSIZE
            
            ' LineInput drops the line terminator, so vbNewLine is re-added, which normalises
            ' endings to CR LF.
            sLine = LineInput(lFile)

            sData = sData & sLine & vbNewLine

        Loop
        If Len(sData) >= LIMITLOGSIZE Then
            sData = sData & "--- File Cutoff. Limiting size to about " & LIMITLOGSIZE \ 1024 & "kB ---"
        End If

        FileClose(lFile)

        LoadLog = sData

    End Function

    ''' <summary>
    ''' Returns the trimmed text between the first sLeftSearch and the next sRightSearch. Example:
    ''' for "True; 7.1 " followed by a newline, l lands just after "True;", r at the newline, Mid$
    ''' yields " 7.1 ", and the trims give "7.1".
    ''' </summary>
    Private Function ExtractData(ByVal sLeftSearch As String, ByVal sRightSearch As String, ByVal sLogData As String) As String
        Dim l, r, lSearch As Integer
        Dim sVersion As String

        lSearch = Len(sLeftSearch)

        l = InStr(1, sLogData, sLeftSearch)
        If l = 0 Then
            ExtractData = ""
            Exit Function
        End If
        l = l + lSearch

        r = InStr(l, sLogData, sRightSearch)

        ' A marker with no terminator after it, such as on the reply's last unterminated line,
        ' counts as not found.
        If r = 0 Then
            ExtractData = ""
            Exit Function

        End If

        sVersion = Mid$(sLogData, l, r - l)

        sVersion = RTrim$(sVersion)
        sVersion = LTrim$(sVersion)
        ' Runs after trimming, so a control character at an edge is removed but leaves any space
        ' next to it.
        sVersion = StripString(sVersion)

        ExtractData = sVersion

    End Function

    ''' <summary>
    ''' Removes control characters 0 to 16 and turns each line feed (10) into ": ", so multi-line
    ''' values collapse into one line; characters 17 to 31 are left as they are.
    ''' </summary>
    Private Function StripString(ByVal sData As String) As String
        Dim i As Short
        For i = 0 To 16
            If i = 10 Then
                sData = Replace(sData, Chr(i), ": ")
            Else
                sData = Replace(sData, Chr(i), "")
            End If
        Next i

        StripString = sData

    End Function

End Class
