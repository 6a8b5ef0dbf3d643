' Keeps subscriptions in a case-insensitively sorted list keyed by each subscription's Name, and
' reads or writes the whole set through an OSUtility.CIni object. Load clears the list, reads a
' count and numbered keys from a list section, and builds a CSubscription from the section each
' key names. Save reverses this, numbering entries in sorted order. Both methods take bData to
' choose between the "Subscriptions" and "DataSubscriptions" sections, so two separate sets can
' live side by side. Lookups by index follow sorted key order, not insertion order, and most
' members use the same filtered logging Try as CSubscription.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

<ComClass(CSubscriptionCollection.ClassId, CSubscriptionCollection.InterfaceId, CSubscriptionCollection.EventsId)> _
Public Class CSubscriptionCollection
    Inherits System.Collections.SortedList


#Region "COM GUIDs"
    Public Const ClassId As String = "FF967C53-2E13-4E7B-929D-B02776C641A2"
    Public Const InterfaceId As String = "6C5A064A-0A20-4BE2-83BB-32458243106A"
    Public Const EventsId As String = "E9436222-C6BC-40AA-BCF6-B88FD355CB82"
#End Region


    Public Sub New()

        ' CaseInsensitiveComparer makes "Gold" and "GOLD" the same key and orders keys ignoring
        ' case. For example, adding "beta" and then "Alpha" puts "Alpha" at index 0.
        MyBase.New(New System.Collections.CaseInsensitiveComparer)

    End Sub

#Region "Public Properties"

    Public Shadows ReadOnly Property Count() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Count = MyBase.Count

            Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

        End Get
    End Property

    Public Default Shadows Property Item(ByVal sSubscription As String) As CSubscription
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' SortedList returns Nothing for an absent key, so a missing name yields Nothing
                ' rather than an error, while a Nothing key throws ArgumentNullException. Option
                ' Strict Off lets the stored Object convert to CSubscription implicitly.
                Item = MyBase.Item(sSubscription)

            Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

        End Get
        Set(ByVal Value As CSubscription)
            ' Adds or replaces the entry under sSubscription, which need not equal Value.Name.
            ' This setter has no logging Try, so its exceptions go straight to the caller.
            MyBase.Item(sSubscription) = Value

        End Set
    End Property

    Public Default Shadows Property Item(ByVal nIndex As Integer) As CSubscription
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The index is a position in sorted key order, valid from 0 to Count - 1. Outside
                ' that range GetByIndex throws ArgumentOutOfRangeException.
                Item = MyBase.GetByIndex(nIndex)

            Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

        End Get
        Set(ByVal Value As CSubscription)
            ' Replaces the value at that position and keeps its key, so the entry stays where the
            ' old key sorts whatever the new subscription's Name is.
            MyBase.SetByIndex(nIndex, Value)

        End Set
    End Property

#End Region


#Region "Public Methods - Manage Collection"

    Public Sub Add(ByVal oSubscription As CSubscription)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Duplicates are detected ignoring case, and the existing entry is kept. The log shows
            ' the stored name and the rejected one, for example "Alpha" and "ALPHA".
            If (Contains(oSubscription.Name)) Then
                Log("Subscription {0} already in the collection. Subscription {1} not added.", Item(oSubscription.Name).Name, oSubscription.Name)
                Return
            End If
            ' Contains answers False for Nothing and empty names. A Nothing name therefore reaches
            ' MyBase.Add, which throws ArgumentNullException for a null key. A first empty name is
            ' stored, and a second one throws ArgumentException as a duplicate key.
            MyBase.Add(oSubscription.Name, oSubscription)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Overloads Function IndexOf(ByVal oSubscription As CSubscription) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' IndexOfValue compares with Equals, which CSubscription does not override, so only
            ' the same instance is found. The result is -1 when it is absent.
            IndexOf = MyBase.IndexOfValue(oSubscription)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Public Overloads Function IndexOf(ByVal sSubscription As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            IndexOf = MyBase.IndexOfKey(sSubscription)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Public Overloads Sub Remove(ByVal sSubscription As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' SortedList.Remove ignores a key that is not present, so removing an unknown name
            ' does nothing.
            MyBase.Remove(sSubscription)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Overloads Sub Remove(ByVal oSubscription As CSubscription)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Removal is by name, so whichever entry is stored under that name (ignoring case) is
            ' removed, even if it is a different instance.
            Remove(oSubscription.Name)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Overloads Function Contains(ByVal oSubscription As CSubscription) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Contains = Contains(oSubscription.Name)

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Public Overloads Function Contains(ByVal sSubscription As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Nothing and empty names answer False here instead of reaching SortedList.Contains,
            ' which throws for a null key. Add relies on this answer for its duplicate check.
            If (sSubscription Is Nothing OrElse sSubscription = "") Then
                Contains = False

            Else
                Contains = MyBase.Contains(sSubscription)

            End If

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Public Sub Load(ByVal oIni As OSUtility.CIni, ByVal bData As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Clearing first makes the collection mirror the file. If the chosen section is
            ' absent, NumSubscriptions falls back to 0 and the collection stays empty.
            Clear()

#Disable Warning BC42016 ' The data type of these arguments cannot be inferred from usage. Specify an 'As' clause to set argument type.
            With oIni

                Dim sSection As String = IIf(bData = True, "DataSubscriptions", "Subscriptions")
                Dim sKeyBase As String = IIf(bData = True, "DataSubscription_", "Subscription_")

                Dim sDataSubscription As String
                Dim oNewSubscription As CSubscription
                Dim nSubscription As Integer
                Dim sEntitlements As String

                Dim nSubscriptions As Integer = .LoadData(sSection, "NumSubscriptions", 0)
                For nSubscription = 0 To nSubscriptions - 1

                    ' Keys are numbered from 1, so NumSubscriptions = 2 reads Subscription_1 and
                    ' Subscription_2 (or DataSubscription_1 and _2). Each value names another
                    ' section.
                    sDataSubscription = .LoadData(sSection, sKeyBase & (nSubscription + 1).ToString, "")

                    If (sDataSubscription.Length) Then
                        sEntitlements = .LoadData(sDataSubscription, "Entitlements", "")
                        ' A blank key or a section with no Entitlements is skipped and the loop
                        ' continues. For example, NumSubscriptions = 3 with Subscription_2 blank
                        ' loads two subscriptions.
                        If (sEntitlements.Length = 0) Then Continue For

                        ' Missing dates fall back to 1/1/1900. The entry is keyed by the Name
                        ' parsed from the entitlements, not by the section name read above, and
                        ' Add logs and drops any duplicate.
                        oNewSubscription = New CSubscription(sEntitlements, .LoadData(sDataSubscription, "MarketDate", #1/1/1900#), .LoadData(sDataSubscription, "LastUpdated", #1/1/1900#))
                        Add(oNewSubscription)

                    End If

                Next nSubscription

            End With
#Enable Warning BC42016 ' The data type of these arguments cannot be inferred from usage. Specify an 'As' clause to set argument type.

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Sub Save(ByVal oIni As OSUtility.CIni, ByVal bData As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
#Disable Warning BC42016 ' The data type of these arguments cannot be inferred from usage. Specify an 'As' clause to set argument type.
            With oIni

                Dim nSubscription As Integer
                Dim sSection As String = IIf(bData = True, "DataSubscriptions", "Subscriptions")
                Dim sKeyBase As String = IIf(bData = True, "DataSubscription_", "Subscription_")

                ' Delete Subscriptions from file
                .DeleteSection(sSection)
                ' Write out number of subscriptions
                .SaveData(sSection, "NumSubscriptions", Me.Count)

                ' Entries are written in sorted order and renumbered from 1, so a subscription's
                ' number in the file can change between saves. Deleting the list section first
                ' clears keys left over from a longer earlier list, but each subscription's own
                ' section is only overwritten key by key.
                For nSubscription = 0 To (Me.Count - 1)

                    ' Store as sub-section name in Subscriptions section
                    .SaveData(sSection, sKeyBase & (nSubscription + 1).ToString, Me.Item(nSubscription).Name)

                    ' Each subscription's section is named after its Name, and Load finds that
                    ' section again through the numbered key written just above.
                    .SaveData(Me.Item(nSubscription).Name, "Entitlements", Me.Item(nSubscription).EntitlementsString)
                    .SaveData(Me.Item(nSubscription).Name, "MarketDate", Me.Item(nSubscription).MarketDate)
                    .SaveData(Me.Item(nSubscription).Name, "LastUpdated", Me.Item(nSubscription).LastUpdated)

                Next nSubscription

            End With
#Enable Warning BC42016 ' The data type of these arguments cannot be inferred from usage. Specify an 'As' clause to set argument type.

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Sub ToArray(ByRef asSubscriptions() As String, ByRef adSubscriptionUpdated() As Date, ByRef adSubscriptionDate() As Date)
        Dim sNativeInfo As String = String.Empty

        Try
            ' For an empty collection, ReDim with -1 gives zero-length arrays rather than Nothing.
            ' The three arrays run in parallel: index i holds the entitlement string, last-updated
            ' date and market date of the i-th subscription in sorted order.
            ReDim asSubscriptions(Me.Count - 1)
            ReDim adSubscriptionUpdated(Me.Count - 1)
            ReDim adSubscriptionDate(Me.Count - 1)

            Dim nSubscription As Integer

            For nSubscription = 0 To (Me.Count - 1)

                asSubscriptions(nSubscription) = Me.Item(nSubscription).EntitlementsString
                adSubscriptionUpdated(nSubscription) = Me.Item(nSubscription).LastUpdated
                adSubscriptionDate(nSubscription) = Me.Item(nSubscription).MarketDate

            Next nSubscription

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

#End Region

End Class
