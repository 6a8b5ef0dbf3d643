' Holds one subscription: the raw entitlement string it was built from, its market and
' last-updated dates, and the name, type, intraday flag and entitlement items that
' ParseEntitlements derives from that string during construction. Only the two dates can be
' changed after construction; everything else is read-only. Each getter copies a field inside a
' Try whose exception filter passes the native exception pointers to FilterNativeException. Only
' when that filter returns True is the error logged, and the getter then returns its type's
' default value (Nothing, False, a zero date or 0). Otherwise the exception keeps propagating to
' the caller.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

<ComClass(CSubscription.ClassId, CSubscription.InterfaceId, CSubscription.EventsId)> _
Public Class CSubscription

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs give COM clients a fixed identity for the class, its interface and its
    ''' events, so changing any of them makes the type look new to existing registrations.
    ''' </summary>
    Public Const ClassId As String = "ACCB3024-C410-4549-B9F3-C6C353C103A7"
    Public Const InterfaceId As String = "C8599790-DEBE-49FA-AEE0-B4AD35411E44"
    Public Const EventsId As String = "43D7B64D-C9B4-4455-97FD-1669933AADD0"
#End Region

#Region "Member Variables"
    Private msEntitlements As String
    Private msName As String
    Private msType As String
    Private mbIntradayUpdates As Boolean
    Private mdMarketDate As Date
    Private mdLastUpdated As Date
    Private mnNumEntitlements As Integer

    ''' <summary>
    ''' The entitlement items and their count are set only by the ParseEntitlements call in the
    ''' three-argument constructor, and nothing else in the class assigns them. After the
    ''' parameterless constructor the array is Nothing and the count is 0.
    ''' </summary>
    Private matEntitlements() As TypeEntitlementItem
#End Region

    ''' <summary>
    ''' COM creation requires a public parameterless constructor. This one leaves every field at its
    ''' default, so Name is Nothing and the Entitlements indexer has no array to read.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>A subscription from its entitlement string ("Name:..."), with its market and last-updated dates.</summary>
    Public Sub New(ByVal sEntitlements As String, ByVal dMarketDate As Date, ByVal dLastUpdated As Date)
        Dim bOneTime As Boolean
        Dim sProduct As String = String.Empty
        msEntitlements = sEntitlements
        mdMarketDate = dMarketDate
        mdLastUpdated = dLastUpdated
        ' The raw string and both dates are stored before parsing, so EntitlementsString and the
        ' dates reflect the input whatever the parse produces.
        ParseEntitlements(sEntitlements, msName, msType, mbIntradayUpdates, bOneTime, sProduct, matEntitlements, mnNumEntitlements)
    End Sub

#Region "Public Properties"

    Public ReadOnly Property EntitlementsString() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                EntitlementsString = msEntitlements
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Name = msName
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Type() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Type = msType
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property IntradayUpdates() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IntradayUpdates = mbIntradayUpdates
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property MarketDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MarketDate = mdMarketDate
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            ' Only the stored date changes and the parsed entitlement fields are untouched. The
            ' collection's Save writes whatever value is held here.
            mdMarketDate = Value
        End Set
    End Property

    Public Property LastUpdated() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LastUpdated = mdLastUpdated
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastUpdated = Value
        End Set
    End Property

    Public ReadOnly Property NumEntitelements() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumEntitelements = mnNumEntitlements
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Entitlements(ByVal nIndex As Integer) As TypeEntitlementItem
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' nIndex goes straight into the parsed array. An index outside it, or a Nothing
                ' array, throws, and the getter returns Nothing only if FilterNativeException
                ' accepts that exception.
                Entitlements = matEntitlements(nIndex)
            Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

#End Region

End Class
