''' <summary>
''' Stores order notifications in the inherited hash-table dictionary under a string key that Key
''' builds from account, symbol, country, exchange, symbol type and, when mbUseDateInKey is True,
''' the date. Add, remove, lookup and the indexed property all rebuild that same key from their
''' arguments, so a notification is found only when every part matches exactly, including letter
''' case. Adding over an existing key replaces the old entry, but the indexed setter only overwrites
''' entries that already exist.
''' </summary>
Public Class COrderNotificationCollection
    Inherits DictionaryBase
    Implements IOrderNotificationCollection

    ''' <summary>
    ''' Decides whether Key appends the date: when False, notifications that differ only in date
    ''' share a key and replace one another.
    ''' </summary>
    Private mbUseDateInKey As Boolean


#Region "  DictionaryBase Methods"

    ''' <summary>
    ''' The insert, set and remove hooks are empty, so entries go in and out with no type or value
    ''' checks.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)

    End Sub

    Protected Overrides Sub OnSet(ByVal oKey As Object, ByVal oOldValue As Object, ByVal oNewValue As Object)

    End Sub

    Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)

    End Sub

    ''' <summary>
    ''' Hands back the stored value unchanged, so reads see exactly what was added.
    ''' </summary>
    Protected Overrides Function OnGet(ByVal oKey As Object, ByVal oCurrentValue As Object) As Object
        Return oCurrentValue
    End Function

#End Region

    Private Sub IOrderNotificationCollection_ClearNotifications() Implements IOrderNotificationCollection.ClearNotifications
        Clear()
    End Sub

    ''' <summary>
    ''' A key that is not present is ignored rather than raising an error.
    ''' </summary>
    Private Sub IOrderNotificationCollection_RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) Implements IOrderNotificationCollection.RemoveNotification
        Dim sKey As String

        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        If Dictionary.Contains(sKey) Then
            Dictionary.Remove(sKey)
        End If
    End Sub

    Private Function IOrderNotificationCollection_ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean Implements IOrderNotificationCollection.ContainsNotification
        Dim sKey As String

        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        IOrderNotificationCollection_ContainsNotification = Dictionary.Contains(sKey)
    End Function

    Private Sub IOrderNotificationCollection_AddNotification(ByVal oNotification As IOrderNotification) Implements IOrderNotificationCollection.AddNotification
        Dim sKey As String

        sKey = Key(oNotification.AccountName, oNotification.Symbol, oNotification.Country, oNotification.Exchange, oNotification.SymbolType, oNotification.Date)

        ' Dictionary.Add throws ArgumentException on a duplicate key, so the old entry is removed
        ' first and the newest notification takes its place.
        If Dictionary.Contains(sKey) Then
            Dictionary.Remove(sKey)
        End If

        Dictionary.Add(sKey, oNotification)
    End Sub

    ''' <summary>
    ''' Unlike the keyed lookups, this matches the account name case-insensitively. It returns
    ''' Nothing, not an empty array, when nothing matches, and the result order follows the hash
    ''' table's enumeration, not insertion order.
    ''' </summary>
    Private Function IOrderNotificationCollection_NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification() Implements IOrderNotificationCollection.NotificationsByAccount
        Dim osIOrderNotifications() As IOrderNotification = Nothing
        Dim nIndex As Integer

        For Each IOrderNot As IOrderNotification In Dictionary.Values
            If StrComp(IOrderNot.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                ReDim Preserve osIOrderNotifications(nIndex)
                osIOrderNotifications(nIndex) = IOrderNot
                nIndex += 1
            End If
        Next
        Return osIOrderNotifications
    End Function

    Private Property IOrderNotificationCollection_Item(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification Implements IOrderNotificationCollection.Notification
        Get
            Dim sKey As String

            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)

            ' A missing key leaves the property at its default, so the getter returns Nothing.
            If Dictionary.Contains(sKey) Then
                IOrderNotificationCollection_Item = Dictionary.Item(sKey)
            End If
        End Get
        Set(ByVal oIOrderNotification As IOrderNotification)
            Dim sKey As String
            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
            ' Only an existing entry is replaced; setting an absent key does nothing, so new
            ' notifications must go through AddNotification.
            If Dictionary.Contains(sKey) Then
                Dictionary.Item(sKey) = oIOrderNotification
            End If
        End Set
    End Property

    Private ReadOnly Property IOrderNotificationCollection_Notifications() As IOrderNotification() Implements IOrderNotificationCollection.Notifications
        Get
            SyncLock Dictionary ' Make sure we are thread safe while we copy the contents of the DB.
                ' Declaring the upper bound as Count - 1 gives a zero-length array for an empty
                ' collection, and the copy is made under the same lock as the sizing.
                Dim osIOrderNotifications(Dictionary.Count - 1) As IOrderNotification
                Dictionary.Values.CopyTo(osIOrderNotifications, 0)
                IOrderNotificationCollection_Notifications = osIOrderNotifications
            End SyncLock
        End Get
    End Property

    Private ReadOnly Property IOrderNotificationCollection_NumNotifications() As Integer Implements IOrderNotificationCollection.NumNotifications
        Get
            IOrderNotificationCollection_NumNotifications = Dictionary.Count
        End Get
    End Property

#Region " Used to build the Key to the DB "

    ''' <summary>
    ''' The symbol type is joined with &amp; and so appears as its numeric value. The date, when
    ''' used, comes from Date.ToString under the current culture, so one date can give different
    ''' keys under different cultures. Example: account "A1", symbol "IBM", country "US", exchange
    ''' "NYSE" gives "A1-IBM-US-NYSE-" followed by the symbol type number.
    ''' </summary>
    Private Function Key(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal dDate As Date) As String

        If mbUseDateInKey = True Then
            Key = sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & "-" & dDate.ToString
        Else
            Key = sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType
        End If
    End Function

#End Region

End Class
