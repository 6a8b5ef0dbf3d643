' An error type that carries an event class, category and error code alongside the message, plus
' shared helpers that classify codes and search exception chains. Constructors that are not given
' a class and category use enuNormal and enuOther. The (message, inner) constructor copies all
' three values from an inner CNSException, so wrapping keeps the code visible on the outer
' exception. IsNSException, IsSocketException and IsNSError walk InnerException from the outermost
' exception inward. GetException wraps an exception with a prefixed message, and GetInnerException
' returns the innermost one.
Option Strict On
Option Explicit On

Imports EldeLin.modLocalize
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

''' <summary>
''' ComVisible(False) keeps this type out of the COM interface, so only .NET callers can use it.
''' </summary>
<ComVisible(False)> Public Class CNSException
    Inherits ApplicationException

    ''' <summary>
    ''' These are set only in constructors and exposed read-only, so an instance's class, category
    ''' and code never change after construction.
    ''' </summary>
    Private mnClass As enuEventClass
    Private mnCategory As enuEventCategory
    Private mnErrorCode As enuNSError


    Public Sub New(ByVal nClass As enuEventClass, ByVal nCategory As enuEventCategory, ByVal sSource As String, ByVal nErrorCode As enuNSError, ByVal sMessage As String)
        MyBase.New(sMessage)
        MyBase.Source = sSource
        mnClass = nClass
        mnCategory = nCategory
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nClass As enuEventClass, ByVal nCategory As enuEventCategory, ByVal sSource As String, ByVal nErrorCode As enuNSError, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        MyBase.Source = sSource
        mnClass = nClass
        mnCategory = nCategory
        mnErrorCode = nErrorCode
    End Sub

    ''' <summary>
    ''' Source is set from sSource here; the constructors without that argument leave Source to the
    ''' base class.
    ''' </summary>
    Public Sub New(ByVal sSource As String, ByVal nErrorCode As enuNSError, ByVal sMessage As String)
        MyBase.New(sMessage)
        MyBase.Source = sSource
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nErrorCode As enuNSError, ByVal sMessage As String)
        MyBase.New(sMessage)
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nErrorCode As enuNSError, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    ''' <summary>
    ''' Wrapping a CNSException copies its class, category and code; e.g. an inner enuTimeout gives
    ''' an outer ErrorCode of enuTimeout. Any other inner exception, including Nothing, yields
    ''' enuNormal, enuOther and enuUnknown.
    ''' </summary>
    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        If TypeOf oInnerException Is CNSException Then
            mnClass = CType(oInnerException, CNSException).ExceptionClass
            mnCategory = CType(oInnerException, CNSException).Category
            mnErrorCode = CType(oInnerException, CNSException).ErrorCode
        Else
            mnClass = enuEventClass.enuNormal
            mnCategory = enuEventCategory.enuOther
            mnErrorCode = enuNSError.enuUnknown
        End If
    End Sub

    ''' <summary>
    ''' The message is the localized text for the code, e.g. enuTimeout gives TL("Timeout").
    ''' </summary>
    Public Sub New(ByVal nErrorCode As enuNSError)
        MyBase.New(ErrorCodeToString(nErrorCode))
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    Public ReadOnly Property ExceptionClass() As enuEventClass
        Get
            ExceptionClass = mnClass
        End Get
    End Property

    Public ReadOnly Property Category() As enuEventCategory
        Get
            Category = mnCategory
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As enuNSError
        Get
            ErrorCode = mnErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Tests the exception and then each inner exception, returning True at the first CNSException
    ''' with the given code. Links of other types are skipped without ending the search. Nothing, or
    ''' a chain with no match, returns False.
    ''' </summary>
    Public Shared Function IsNSException(ByVal e As Exception, ByVal nErrorCode As enuNSError) As Boolean
        While Not e Is Nothing
            If Not TypeOf e Is CNSException Then
                'do nothing
            ElseIf CType(e, CNSException).ErrorCode = nErrorCode Then
                IsNSException = True
                Exit Function
            Else
                'do nothing
            End If

            e = e.InnerException
        End While
    End Function

    ''' <summary>
    ''' Codes without their own case reach Case Else and are reported with their enum member name.
    ''' Examples are enuConfigError, enuBadData, enuInvalidArgument and enuInternetError; e.g.
    ''' TL("Unknown error ({0})", "enuConfigError").
    ''' </summary>
    Public Shared Function ErrorCodeToString(ByVal nError As enuNSError) As String

        Select Case nError
            Case enuNSError.enuNoError
                ErrorCodeToString = TL("No error")

            Case enuNSError.enuNotInitialized
                ErrorCodeToString = TL("Not initialized")

            Case enuNSError.enuUserAbort
                ErrorCodeToString = TL("User abort")

            Case enuNSError.enuServerNotAvailable
                ErrorCodeToString = TL("Server not available")

            Case enuNSError.enuDistrServerNotAvailable
                ErrorCodeToString = TL("Distribution server not available")

            Case enuNSError.enuCysaTroServerNotAvailable
                ErrorCodeToString = TL("CysaTro server not available")

            Case enuNSError.enuOmniVestServerNotAvailable
                ErrorCodeToString = TL("OmniVest server not available")

            Case enuNSError.enuHistServerNotAvailable
                ErrorCodeToString = TL("Historical server not available")

            Case enuNSError.enuServerBusy
                ErrorCodeToString = TL("Server busy")

            Case enuNSError.enuInvalidUserPassword
                ErrorCodeToString = TL("Invalid user name or password")

            Case enuNSError.enuInvalidCookie
                ErrorCodeToString = TL("Invalid cookie")

            Case enuNSError.enuAccountViolation
                ErrorCodeToString = TL("Another user connected using the same account")

            Case enuNSError.enuAccessDenied
                ErrorCodeToString = TL("Access Denied")

            Case enuNSError.enuNotEntitled
                ErrorCodeToString = TL("Not entitled")

            Case enuNSError.enuInvalidSymbol
                ErrorCodeToString = TL("Invalid symbol")

            Case enuNSError.enuTooManySymbols
                ErrorCodeToString = TL("Too many symbols")

            Case enuNSError.enuTimeout
                ErrorCodeToString = TL("Timeout")

            Case enuNSError.enuWinSock
                ErrorCodeToString = TL("Winsock error")

            Case enuNSError.enuOutOfMemory
                ErrorCodeToString = TL("Out of memory")

            Case enuNSError.enuSystemException
                ErrorCodeToString = TL("System error")

            Case enuNSError.enuParsingError
                ErrorCodeToString = TL("Parsing error")

            Case enuNSError.enuInvalidPC
                ErrorCodeToString = TL("Invaliad periodicity/compression")

            Case enuNSError.enuNoDataAvailable
                ErrorCodeToString = TL("No data available")

            Case enuNSError.enuNotConnected
                ErrorCodeToString = TL("Not connected")

            Case enuNSError.enuServerDisconnect
                ErrorCodeToString = TL("Disconnected from server")

            Case enuNSError.enuUnknown
                ErrorCodeToString = TL("Unknown error")

            Case Else
                ErrorCodeToString = TL("Unknown error ({0})", nError.ToString)

        End Select
    End Function

    ''' <summary>
    ''' Enums format as their names, so the text reads e.g. Src;enuNormal;enuOther;enuTimeout; then
    ''' a newline, then ; and the base output. Replace turns every comma into a semicolon, including
    ''' any inside the message or stack trace.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = String.Format("{0},{1},{2},{3},{4},{5}", _
                    Source, _
                    mnClass, _
                    mnCategory, _
                    mnErrorCode, _
                    vbNewLine, _
                    MyBase.ToString()).Replace(",", ";")
    End Function

    Public Shared Function IsProtocolError(ByVal nError As enuNSError) As Boolean
        ' These three groups do not cover every code. enuNoError, enuUserAbort, enuOutOfMemory,
        ' enuParsingError and the CysaTro and OmniVest server codes belong to none of them.
        ' enuServerNotAvailable counts as an internet error, not a protocol error.
        Return nError = enuNSError.enuDistrServerNotAvailable Or _
               nError = enuNSError.enuHistServerNotAvailable Or _
               nError = enuNSError.enuServerBusy Or _
               nError = enuNSError.enuInvalidUserPassword Or _
               nError = enuNSError.enuInvalidCookie Or _
               nError = enuNSError.enuAccountViolation Or _
               nError = enuNSError.enuAccessDenied Or _
               nError = enuNSError.enuNotEntitled Or _
               nError = enuNSError.enuNoDataAvailable Or _
               nError = enuNSError.enuInvalidSymbol Or _
               nError = enuNSError.enuTooManySymbols Or _
               nError = enuNSError.enuServerDisconnect
    End Function

    ''' <summary>
    ''' No code listed here appears in IsProtocolError or IsRuntimeError, so a code falls into at
    ''' most one of the three groups.
    ''' </summary>
    Public Shared Function IsInternetError(ByVal nError As enuNSError) As Boolean
        Return nError = enuNSError.enuServerNotAvailable Or _
            nError = enuNSError.enuTimeout Or _
            nError = enuNSError.enuWinSock Or _
            nError = enuNSError.enuNotConnected Or _
            nError = enuNSError.enuInternetError
    End Function

    ''' <summary>
    ''' enuUnknown counts as a runtime error. IsNSError therefore returns False for exceptions built
    ''' by the (message, inner) constructor around a non-CNSException, because those carry
    ''' enuUnknown.
    ''' </summary>
    Public Shared Function IsRuntimeError(ByVal nError As enuNSError) As Boolean
        Return nError = enuNSError.enuNotInitialized Or _
                nError = enuNSError.enuSystemException Or _
                nError = enuNSError.enuInvalidPC Or _
                nError = enuNSError.enuConfigError Or _
                nError = enuNSError.enuBadData Or _
                nError = enuNSError.enuInvalidArgument Or _
                nError = enuNSError.enuUnknown
    End Function

    ''' <summary>
    ''' The loop tests the first exception before any Nothing check, so e must not be Nothing on
    ''' entry. The result is False when no SocketException appears anywhere in the chain.
    ''' </summary>
    Public Shared Function IsSocketException(ByVal e As Exception) As Boolean

        Do
            If TypeOf e Is SocketException Then
                IsSocketException = True
                Exit Function
            End If
            e = e.InnerException
        Loop While Not e Is Nothing

    End Function

    ''' <summary>
    ''' Stops at the outermost CNSException, even if a deeper one has another code. nError gets that
    ''' code, and the result is True only for a non-runtime code: enuTimeout gives True, enuUnknown
    ''' gives False. With no CNSException in the chain, nError is unchanged and the result is False.
    ''' </summary>
    Public Shared Function IsNSError(ByVal e As Exception, ByRef nError As enuNSError) As Boolean
        Do
            If TypeOf e Is CNSException Then
                nError = CType(e, CNSException).ErrorCode
                IsNSError = (Not IsRuntimeError(nError))
                Exit Function
            End If
            e = e.InnerException
        Loop While Not e Is Nothing
    End Function

    ''' <summary>
    ''' Prefixes the caller's text, e.g. "Loading" with a message of "Timeout" gives "Loading -
    ''' Timeout"; an empty prefix keeps e.Message alone. A CNSException is wrapped in a CNSException
    ''' so its code, class and category carry over; anything else goes into a plain Exception.
    ''' </summary>
    Public Shared Function GetException(ByVal sMessage As String, ByVal e As Exception) As Exception
        Dim sNewMessage As String

        If sMessage.Length > 0 Then
            sNewMessage = sMessage & " - " & e.Message
        Else
            sNewMessage = e.Message
        End If

        If TypeOf e Is CNSException Then
            GetException = New CNSException(sNewMessage, e)
        Else
            GetException = New Exception(sNewMessage, e)
        End If
    End Function

    ''' <summary>
    ''' Recurses down InnerException and returns the deepest exception, or e itself when it has no
    ''' inner exception.
    ''' </summary>
    Public Shared Function GetInnerException(ByVal e As Exception) As Exception
        If e.InnerException Is Nothing Then
            GetInnerException = e
        Else
            GetInnerException = GetInnerException(e.InnerException)
        End If
    End Function

End Class
