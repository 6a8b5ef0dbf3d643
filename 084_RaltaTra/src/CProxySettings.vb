' Holds proxy connection settings in private fields exposed through read-only properties. The
' fields change only through the full constructor, Load from an ini section, or EditSettings,
' which shows frmProxySettings and, on OK, takes the dialog's values and saves them.
' ProxyTypeToString turns a proxy type into localized display text through TL. ProxyTypeFromString
' reverses that by testing each enum value in turn against the text. Load and Save use the same
' key names, so a section written by Save reads back with Load.
Imports OSUtility
Imports EldeLin.modLocalize
Imports EldeLin.modConvert

Friend Class CProxySettings
    Inherits System.Object
    Private mbProxyEnabled As Boolean = False
    Private msProxyHost As String = ""
    Private mnProxyPort As Integer = 0
    Private mnProxyType As enuProxyType = enuProxyType.None
    Private msProxyLogin As String = ""
    Private msProxyPassword As String = ""

    Public Enum enuProxyType
        None
        Socks4
        Socks4a
        Socks5
        HttpConnect
        FtpSite
        FtpUser
        FtpOpen
        ''' <summary>
        ''' MaxEnum marks the end of the real types; ProxyTypeFromString stops its loop after
        ''' testing this value.
        ''' </summary>
        MaxEnum
    End Enum

    ''' <summary>
    ''' Leaves the field initializers in place: disabled, empty host, port 0, type None, empty login
    ''' and password.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal bProxyEnabled As Boolean, _
                   ByVal sProxyHost As String, _
                   ByVal nProxyPort As Integer, _
                   ByVal nProxyType As enuProxyType, _
                   ByVal sProxyLogin As String, _
                   ByVal sProxyPassword As String)
        MyBase.New()
        mbProxyEnabled = bProxyEnabled
        msProxyHost = sProxyHost
        mnProxyPort = nProxyPort
        mnProxyType = nProxyType
        msProxyLogin = sProxyLogin
        msProxyPassword = sProxyPassword
    End Sub

#Region " Properties (some private variables for each property) "
    Public ReadOnly Property ProxyEnabled() As Boolean
        Get
            Return mbProxyEnabled
        End Get
    End Property

    Public ReadOnly Property ProxyHost() As String
        Get
            Return msProxyHost
        End Get
    End Property

    Public ReadOnly Property ProxyPort() As Integer
        Get
            Return mnProxyPort
        End Get
    End Property

    Public ReadOnly Property ProxyType() As enuProxyType
        Get
            Return mnProxyType
        End Get
    End Property

    Public ReadOnly Property ProxyLogin() As String
        Get
            Return msProxyLogin
        End Get
    End Property

    Public ReadOnly Property ProxyPassword() As String
        Get
            Return msProxyPassword
        End Get
    End Property
#End Region

#Region " Methods "
    Public Shared Function ProxyTypeToString(ByVal nProxyType As enuProxyType) As String
        Select Case nProxyType
            Case enuProxyType.None : Return TL("None")
            Case enuProxyType.Socks4 : Return TL("Socks 4")
            Case enuProxyType.Socks4a : Return TL("Socks 4A")
            Case enuProxyType.Socks5 : Return TL("Socks 5")
            Case enuProxyType.HttpConnect : Return TL("HTTP Connect")
            Case enuProxyType.FtpSite : Return TL("FTP Site")
            Case enuProxyType.FtpUser : Return TL("FTP User")
            Case enuProxyType.FtpOpen : Return TL("FTP Open")
            ' Covers MaxEnum and any out-of-range value; this text is not passed to TL, and CStr
            ' gives the enum's number, so MaxEnum yields "Unknown proxytype(8)".
            Case Else : Return "Unknown proxytype(" & CStr(nProxyType) & ")"
        End Select
    End Function

    Public Shared Function ProxyTypeFromString(ByVal sProxyType As String) As enuProxyType
        Dim nType As enuProxyType

        nType = enuProxyType.None
        Do
            ' The input is trimmed and compared without regard to case against the localized text,
            ' so " socks 5 " returns Socks5 while TL keeps the English wording.
            If StrComp(ProxyTypeToString(nType), sProxyType.Trim, CompareMethod.Text) = 0 Then
                Return nType
            End If
            nType += 1
        Loop While nType <= enuProxyType.MaxEnum

        ' Text that matches no type returns None, the same result as the text for None itself.
        Return enuProxyType.None
    End Function

    Public Sub Load(ByVal oIni As CIni, ByVal sSection As String)
        mbProxyEnabled = oIni.LoadData(sSection, "ProxyEnabled", False)
        msProxyHost = oIni.LoadData(sSection, "ProxyHost", "")
        mnProxyPort = oIni.LoadData(sSection, "ProxyPort", 0)
        mnProxyType = oIni.LoadData(sSection, "ProxyType", enuProxyType.None)
        msProxyLogin = oIni.LoadData(sSection, "ProxyLogin", "")
        ' The key is spelled "ProxyPassWord" here and in Save; both must change together or a
        ' saved password will not be read back.
        msProxyPassword = oIni.LoadData(sSection, "ProxyPassWord", "")
    End Sub

    Public Sub Save(ByVal oIni As CIni, ByVal sSection As String)
        oIni.SaveData(sSection, "ProxyEnabled", mbProxyEnabled)
        oIni.SaveData(sSection, "ProxyHost", msProxyHost)
        oIni.SaveData(sSection, "ProxyPort", mnProxyPort)
        oIni.SaveData(sSection, "ProxyType", mnProxyType)
        oIni.SaveData(sSection, "ProxyLogin", msProxyLogin)
        oIni.SaveData(sSection, "ProxyPassWord", msProxyPassword)
    End Sub

    Public Sub EditSettings(ByVal oIni As CIni, ByVal sSection As String)
        Using dlg As New frmProxySettings
            dlg.Initialize(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
            ' On Cancel or any result other than OK, the method leaves before GetValues and Save
            ' run, and Using still disposes the dialog.
            If dlg.ShowDialog <> DialogResult.OK Then Exit Sub
            dlg.GetValues(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
            ' Writes the edited values to the same section given, so the ini file matches the
            ' object after an OK.
            Save(oIni, sSection)
        End Using
    End Sub
#End Region

End Class
