' Defines an order notification record and a keyed collection that stores such records.
' COrderNotification holds account, symbol, market and stop-level fields, turns Nothing strings
' into "", and orders itself by a fixed sequence of those fields. COrderNotificationCollection
' keys each record by text built from account, symbol, country, exchange, symbol type and, when
' mbUseDateInKey is True, the date. Adding a record under an existing key replaces the old one.
' Lookup, removal and the Item property rebuild the same key from their arguments, so they find a
' record only when every part matches exactly.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

'******************************************************************************
' COrderNotification class
'******************************************************************************
Public Class COrderNotification
    Implements IOrderNotification

    '******************************************************************************
    ' Class Data
    '******************************************************************************
    Private msAccountName As String = ""
    ''' <summary>
    ''' The AccountName, Symbol, Country and Exchange setters store Nothing as "", so CompareTo and the
    ''' collection key never meet a Nothing in those fields.
    ''' </summary>
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Periodicity and compression are stored and returned but take no part in CompareTo or the
    ''' collection key.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private mdDate As Date
    Private mdProfitStopLevel As Double
    Private mdLossStopLevel As Double
    Private mbAcknowledged As Boolean

    '******************************************************************************
    ' CompareTo Function
    '******************************************************************************
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim sStackTrace As String = String.Empty
        Try
            Dim oOrderNotification As IOrderNotification
            Dim nComparison As Integer

            ' Nothing, and any object that does not implement IOrderNotification, makes this
            ' method return -1, so this instance sorts before it.
            If (oObject Is Nothing) Then Return (-1)
            If (TypeOf (oObject) IsNot IOrderNotification) Then Return (-1)
            oOrderNotification = CType(oObject, IOrderNotification)

            ' Fields are compared in a fixed order: account, acknowledged flag, country, date,
            ' loss stop, profit stop, exchange, symbol, symbol type. The first difference decides.
            ' String.CompareTo is culture-aware, and for the Boolean field False sorts before
            ' True.
            nComparison = msAccountName.CompareTo(oOrderNotification.AccountName)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = mbAcknowledged.CompareTo(oOrderNotification.Acknowledged)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = msCountry.CompareTo(oOrderNotification.Country)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = mdDate.CompareTo(oOrderNotification.Date)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = mdLossStopLevel.CompareTo(oOrderNotification.LossStopLevel)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = mdProfitStopLevel.CompareTo(oOrderNotification.ProfitStopLevel)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = msExchange.CompareTo(oOrderNotification.Exchange)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = msSymbol.CompareTo(oOrderNotification.Symbol)
            If (nComparison <> 0) Then Return (nComparison)

            nComparison = mnSymbolType.CompareTo(oOrderNotification.SymbolType)
            If (nComparison <> 0) Then Return (nComparison)

            ' Reaching here means every compared field is equal, giving 0 even when periodicity or
            ' compression differ.
            Return (nComparison)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            ' When the filter accepts an exception, it is logged and the function ends without a
            ' Return, yielding 0, so that comparison reads as equal; other exceptions propagate.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Function

    '******************************************************************************
    ' IOrderNotification
    '******************************************************************************
    Private Property IOrderNotification_AccountName() As String Implements IOrderNotification.AccountName
        Get
            IOrderNotification_AccountName = msAccountName
        End Get
        Set(ByVal sAccountName As String)
            If (sAccountName IsNot Nothing) Then
                msAccountName = sAccountName
            Else
                msAccountName = ""
            End If
        End Set
    End Property
    Private Property IOrderNotification_Symbol() As String Implements IOrderNotification.Symbol
        Get
            IOrderNotification_Symbol = msSymbol
        End Get
        Set(ByVal sSymbol As String)
            If (sSymbol IsNot Nothing) Then
                msSymbol = sSymbol
            Else
                msSymbol = ""
            End If
        End Set
    End Property
    Private Property IOrderNotification_Country() As String Implements IOrderNotification.Country
        Get
            IOrderNotification_Country = msCountry
        End Get
        Set(ByVal sCountry As String)
            If (sCountry IsNot Nothing) Then
                msCountry = sCountry
            Else
                msCountry = ""
            End If
        End Set
    End Property
    Private Property IOrderNotification_Exchange() As String Implements IOrderNotification.Exchange
        Get
            IOrderNotification_Exchange = msExchange
        End Get
        Set(ByVal sExchange As String)
            If (sExchange IsNot Nothing) Then
                msExchange = sExchange
            Else
                msExchange = ""
            End If
        End Set
    End Property
    Private Property IOrderNotification_SymbolType() As enuSymbolType Implements IOrderNotification.SymbolType
        Get
            IOrderNotification_SymbolType = mnSymbolType
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnSymbolType = nSymbolType
        End Set
    End Property
    Private Property IOrderNotification_Periodicity() As enuPeriodicity Implements IOrderNotification.Periodicity
        Get
            IOrderNotification_Periodicity = mnPeriodicity
        End Get
        Set(ByVal nPeriodicity As enuPeriodicity)
            mnPeriodicity = nPeriodicity
        End Set
    End Property
    Private Property IOrderNotification_Compression() As Short Implements IOrderNotification.Compression
        Get
            IOrderNotification_Compression = mnCompression
        End Get
        Set(ByVal nCompression As Short)
            mnCompression = nCompression
        End Set
    End Property
    Private Property IOrderNotification_Date() As Date Implements IOrderNotification.Date
        Get
            IOrderNotification_Date = mdDate
        End Get
        Set(ByVal dDate As Date)
            mdDate = dDate
        End Set
    End Property
    Private Property IOrderNotification_ProfitStopLevel() As Double Implements IOrderNotification.ProfitStopLevel
        Get
            IOrderNotification_ProfitStopLevel = mdProfitStopLevel
        End Get
        Set(ByVal dLossStopLevel As Double)
            mdProfitStopLevel = dLossStopLevel
        End Set
    End Property
    Private Property IOrderNotification_LossStopLevel() As Double Implements IOrderNotification.LossStopLevel
        Get
            IOrderNotification_LossStopLevel = mdLossStopLevel
        End Get
        Set(ByVal dLossStopLevel As Double)
            mdLossStopLevel = dLossStopLevel
        End Set
    End Property
    Private Property IOrderNotification_Acknowledged() As Boolean Implements IOrderNotification.Acknowledged
        Get
            IOrderNotification_Acknowledged = mbAcknowledged
        End Get
        Set(ByVal bAcknowledged As Boolean)
            mbAcknowledged = bAcknowledged
        End Set
    End Property

End Class

'******************************************************************************
' Class COrderNotificationCollection
'******************************************************************************
Public Class COrderNotificationCollection
    Inherits DictionaryBase
    Implements IOrderNotificationCollection


    '******************************************************************************
    ' Collections routines
    '******************************************************************************
    Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)
    End Sub
    ''' <summary>
    ''' These overrides leave DictionaryBase's hooks empty, so inserts, replacements and removals
    ''' through Dictionary accept any key and value without checks, and OnGet hands stored values
    ''' back unchanged.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal oKey As Object, _
            ByVal oOldValue As Object, _
            ByVal oNewValue As Object)
    End Sub
    Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)
    End Sub
    Protected Overrides Function OnGet(ByVal oKey As Object, _
            ByVal oCurrentValue As Object) _
            As Object
        Return (oCurrentValue)
    End Function



    '******************************************************************************
    ' Class Data
    '******************************************************************************
    Private mbUseDateInKey As Boolean

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.ClearNotifications
    '******************************************************************************
    Private Sub IOrderNotificationCollection_ClearNotifications() Implements IOrderNotificationCollection.ClearNotifications
        ' DictionaryBase.Clear removes every notification at once.
        Clear()
    End Sub

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.RemoveNotification
    '******************************************************************************
    Private Sub IOrderNotificationCollection_RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByVal dDate As Date) Implements IOrderNotificationCollection.RemoveNotification


        Dim sKey As String
        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        ' A missing key is ignored, so removing an absent notification is harmless.
        If (Dictionary.Contains(sKey) = True) Then Dictionary.Remove(sKey)
    End Sub

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.ContainsNotification
    '******************************************************************************
    Private Function IOrderNotificationCollection_ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByVal dDate As Date) As Boolean Implements IOrderNotificationCollection.ContainsNotification
        Dim sKey As String

        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        ' The key is compared case-sensitively by the underlying hashtable, so "abc" and "ABC"
        ' accounts are different notifications.
        Return (Dictionary.Contains(sKey))
    End Function

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.AddNotification
    '******************************************************************************
    Private Sub IOrderNotificationCollection_AddNotification(ByVal oNotification As IOrderNotification) Implements IOrderNotificationCollection.AddNotification
        Dim sKey As String

        sKey = Key(oNotification.AccountName, oNotification.Symbol, oNotification.Country, _
            oNotification.Exchange, oNotification.SymbolType, oNotification.Date)
        ' A notification with the same key replaces the earlier one, so the latest add wins. The
        ' key is taken from the notification's fields at this moment; changing those fields later
        ' does not move the entry to a new key.
        If (Dictionary.Contains(sKey) = True) Then Dictionary.Remove(sKey)
        Dictionary.Add(sKey, oNotification)
    End Sub

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.NotificationsByAccount
    '******************************************************************************
    Private Function IOrderNotificationCollection_NotificationsByAccount(ByVal sAccountName As String) _
        As IOrderNotification() Implements IOrderNotificationCollection.NotificationsByAccount
        Dim anNotifications() As IOrderNotification = Nothing
        Dim oNotification As IOrderNotification
        Dim nCount As Integer

        ' Account matching here ignores letter case, unlike the key lookups, which are
        ' case-sensitive. The array grows by one per match and follows the dictionary's
        ' enumeration order; with no match the result is Nothing, not an empty array.
        For Each oNotification In Dictionary.Values
            If (StrComp(oNotification.AccountName, sAccountName, CompareMethod.Text) = 0) Then
                ReDim Preserve anNotifications(nCount)
                anNotifications(nCount) = oNotification
                nCount += 1
            End If
        Next

        Return (anNotifications)
    End Function

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.Item
    '******************************************************************************
    Private Property IOrderNotificationCollection_Item(ByVal sAccountName As String, ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByVal dDate As Date) As IOrderNotification Implements IOrderNotificationCollection.Item
        Get
            Dim sKey As String

            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
            ' Returns Nothing for a missing key, so callers test the result before using it.
            If (Dictionary.Contains(sKey) = True) Then
                Return (CType(Dictionary.Item(sKey), IOrderNotification))
            Else
                Return (Nothing)
            End If
        End Get
        Set(ByVal value As IOrderNotification)
            Dim sKey As String

            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
            ' Only replaces a notification already stored under the key; setting an unknown key
            ' adds nothing. The new value is stored under the existing key even if its own fields
            ' would build a different key.
            If (Dictionary.Contains(sKey) = True) Then
                Dictionary.Item(sKey) = value
            End If
        End Set
    End Property

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.Notifications
    '******************************************************************************
    Private ReadOnly Property IOrderNotificationCollection_Notifications() As IOrderNotification() _
        Implements IOrderNotificationCollection.Notifications
        Get
            Dim aoNotifications() As IOrderNotification

            ' The lock only holds off other code that locks the same Dictionary object. With no
            ' notifications, ReDim 0 To -1 produces an empty array rather than Nothing; otherwise
            ' the array holds references to the stored notifications.
            SyncLock (Dictionary)
                ReDim aoNotifications(0 To Dictionary.Count - 1)
                Dictionary.Values.CopyTo(aoNotifications, 0)
            End SyncLock

            Return (aoNotifications)
        End Get
    End Property

    '******************************************************************************
    ' Implementation of IOrderNotificationCollection.NumNotifications
    '******************************************************************************
    Private ReadOnly Property IOrderNotificationCollection_NumNotifications() As Integer _
        Implements IOrderNotificationCollection.NumNotifications
        Get
            Return (Dictionary.Count)
        End Get
    End Property

    '******************************************************************************
    ' Key Function
    '******************************************************************************
    Private Function Key(ByVal sAccountName As String, ByVal sSymbol As String, _
            ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal dDate As Date) As String
        ' With mbUseDateInKey True, two notifications that differ only in date are kept apart. The
        ' date enters through ToString, which uses the current culture and includes the time, so
        ' the same date must be formatted the same way on add and lookup.
        If (mbUseDateInKey = True) Then
            Return (sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & "-" & dDate.ToString)
        Else
            ' With mbUseDateInKey False, the date is dropped and AddNotification keeps one
            ' notification per account, symbol, country, exchange and type. The enum is joined as
            ' its number, so account "A1", symbol "XYZ", country "C", exchange "E" and symbol type
            ' value 1 give "A1-XYZ-C-E-1".
            Return (sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType)
        End If
    End Function
End Class
