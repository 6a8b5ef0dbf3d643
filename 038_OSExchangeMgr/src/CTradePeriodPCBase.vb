Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

''' <summary>
''' Base for period calculators shared by several users, tracked by a reference count and a list of
''' subscribers to notify.
''' </summary>
Public MustInherit Class CTradePeriodPCBase

    Protected mnPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodInvalid
    Protected mnCompression As Short = 0
    Protected mnBasePeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodInvalid
    Protected mnBaseCompression As Short = 0
    Protected mnOffset As Integer = 0
    Protected mnOffsetPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodInvalid

    'DTS 201201271114; add feature to ignore holidays; this will allow the
    'user to specify that historical data should not include holidays when
    'retrieving data.
    'DTS 201202100927.
    'TradePeriodDate children ignore this flag but the time version of this.
    Protected mbIgnoreHolidays As Boolean
    'DTS 201202100927.

    '200806302054 add support for ticker group
    Protected mcolNotify As New Collection

    Protected mlRefCount As Integer = 0

    Friend MustOverride Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As enuPeriodicity,
                           ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity,
                           ByVal nBaseCompression As Short)
    Friend MustOverride Sub Terminate()
    Friend MustOverride Sub Destroy()
    Friend MustOverride Sub Reset()

    Friend MustOverride Sub Refresh(ByVal oTradePeriod As CTradePeriod)

    '200805081701 needed to go outside to get this
    Friend MustOverride ReadOnly Property Country() As String
    Friend MustOverride ReadOnly Property Exchange() As String
    Friend MustOverride ReadOnly Property CalculatedTimeZone() As EldeLin.enuNSTimeZone

    '**DESCRIPTION
    'Handles the Offset, OffsetPeriod, IgnoreHolidays.

    Friend Property Offset() As Integer
        Get
            Offset = mnOffset
        End Get
        Set(ByVal nNewValue As Integer)
            mnOffset = nNewValue
        End Set
    End Property

    Friend Property OffsetPeriodicity() As enuPeriodicity
        Get
            OffsetPeriodicity = mnOffsetPeriodicity
        End Get
        Set(ByVal nNewValue As enuPeriodicity)
            mnOffsetPeriodicity = nNewValue
        End Set
    End Property

    'DTS 201201271114; add feature to ignore holidays; this will allow the
    'user to specify that historical data should not include holidays when
    'retrieving data.
    'DTS 201202100927.
    Friend Property IgnoreHolidays() As Boolean
        Get
            IgnoreHolidays = mbIgnoreHolidays
        End Get
        Set(ByVal bNewValue As Boolean)
            mbIgnoreHolidays = bNewValue
        End Set
    End Property
    'DTS 201202100927.

    Friend Sub AddReference(ByVal oNotify As ITradePeriodNotify)

        If Not oNotify Is Nothing Then
            ' The same subscriber added twice is stored twice, and each FreeReference call removes
            ' only one copy.
            mcolNotify.Add(Item:=oNotify)
        End If
        ' Every caller is counted, including those with no subscriber, so ReferenceCount can
        ' exceed the number of stored subscribers.
        mlRefCount = mlRefCount + 1

    End Sub

    Friend Sub FreeReference(ByVal oNotify As ITradePeriodNotify)

        Dim nFor As Integer

        If Not oNotify Is Nothing Then
            ' Collection indexes start at 1. Exit For is needed because the loop bound is read
            ' once, so after a removal the later indexes would run past the shrunken collection.
            For nFor = 1 To mcolNotify.Count
                If mcolNotify(nFor) Is oNotify Then
                    mcolNotify.Remove(nFor)
                    Exit For
                End If
            Next
        End If

        ' The count drops even when oNotify is Nothing or was not found, mirroring AddReference,
        ' which counts callers that pass no subscriber.
        mlRefCount = mlRefCount - 1

    End Sub

    Friend ReadOnly Property ReferenceCount() As Integer

        Get
            ReferenceCount = mlRefCount
        End Get

    End Property

End Class
