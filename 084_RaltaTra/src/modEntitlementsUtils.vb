' Decides whether a list of entitlement strings grants a subscription for a given product,
' country, symbol type and real-time flag. IsEntitledForSubscription walks the list and hands each
' string to ParseEntitlements. That parser pulls bracketed fields out with GetFieldValue and
' expands the Delayed and RealTime country lists into TypeEntitlementItem values through
' ParseEntitlementItems and ParseEntitlementItem. EntitlementExists then looks the wanted item up
' in that array. Symbol type names and enum values are mapped both ways by two Select Case
' functions, with -1 standing for any unrecognized name, and every public method wraps its body in
' a filtered catch that logs through LogError.
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices
Imports OSIndicators

Public Module modEntitlementsUtils

    ' Prefix of the procedure names its log entries carry.
    Private Const NAME_SPACE As String = "RaltaTra.modEntitlementsUtils."

    ''' <summary>
    ''' Returns True on the first entry that is the literal ALL, or whose name matches
    ''' sSubscription, whose product is blank or matches sProduct, and which either needs no country
    ''' check or lists sCountry with this symbol type and real-time flag. Name and product matches
    ''' ignore case.
    ''' </summary>
    Public Function IsEntitledForSubscription(asEntitlements() As String, sSubscription As String, sProduct As String, sCountry As String, nSymbolType As EldeLin.enuSymbolType, bRealTime As Boolean) As Boolean
        Const PROCEDURE_NAME As String = NAME_SPACE & "IsEntitledForSubscription"
        Dim sStack As String = String.Empty

        Try

            ' No entitlements means no access, not an error.
            If asEntitlements Is Nothing OrElse asEntitlements.Length = 0 Then
                IsEntitledForSubscription = False
                Exit Function
            End If

            Dim i As Integer
            For i = 0 To asEntitlements.Length - 1
                ' ALL grants everything and is tested before parsing, so it needs no ':'.
                If String.Compare(asEntitlements(i), "ALL", True) = 0 Then
                    IsEntitledForSubscription = True
                    Exit Function
                End If

                Dim sName As String, sProd As String, aEntItems() As TypeEntitlementItem, nItems As Integer
                Dim sType As String = Nothing, bIntraday As Boolean = False, bOneTime As Boolean = False
                ' Every other entry must hold a ':', since the parse indexes the token after it.
                ParseEntitlements(asEntitlements(i), sName, sType, bIntraday, bOneTime, sProd, aEntItems, nItems)
                If String.Compare(sSubscription, sName, True) = 0 Then
                    If sProd = "" OrElse String.Compare(sProd, sProduct, True) = 0 Then
                        ' An empty country skips the item lookup, so the Delayed and RealTime
                        ' lists and bRealTime are not consulted.
                        If sCountry = "" Then
                            IsEntitledForSubscription = True
                            Exit Function
                        Else
                            ' The second lookup uses -1, the value an unrecognized symbol type
                            ' name parses to, so such an item matches any symbol type for that
                            ' country. Parsed items carry upper-case countries, because
                            ' GetFieldValue upper-cases its input and the simple form uses US.
                            If EntitlementExists(aEntItems, nItems, New TypeEntitlementItem(sCountry, nSymbolType, bRealTime)) OrElse
                               EntitlementExists(aEntItems, nItems, New TypeEntitlementItem(sCountry, CType(-1, EldeLin.enuSymbolType), bRealTime)) Then
                                IsEntitledForSubscription = True
                                Exit Function
                            End If
                        End If
                    End If
                End If
            Next i

            ' Reached only when no entry qualified.
            IsEntitledForSubscription = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' When the filter accepts the exception, the function falls through and returns its
            ' default, False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Inverse of EntitlementStringToSymbolType: each name returned here maps back to the same
    ''' value there, since that side compares in upper case.
    ''' </summary>
    Public Function SymbolTypeToEntitlementString(nSymbolType As EldeLin.enuSymbolType) As String
        Const PROCEDURE_NAME As String = NAME_SPACE & "SymbolTypeToEntitlementString"
        Dim sStack As String = String.Empty

        Try

            Select Case nSymbolType
                Case EldeLin.enuSymbolType.enuSymbolTypeStock
                    SymbolTypeToEntitlementString = "Stock"
                Case EldeLin.enuSymbolType.enuSymbolTypeIndex
                    SymbolTypeToEntitlementString = "Index"
                Case EldeLin.enuSymbolType.enuSymbolTypeFund
                    SymbolTypeToEntitlementString = "Fund"
                Case EldeLin.enuSymbolType.enuSymbolTypeFuture
                    SymbolTypeToEntitlementString = "Future"
                Case EldeLin.enuSymbolType.enuSymbolTypeGroup
                    SymbolTypeToEntitlementString = "Group"
                Case EldeLin.enuSymbolType.enuSymbolTypeComposite
                    SymbolTypeToEntitlementString = "CustomGroup"
                Case EldeLin.enuSymbolType.enuSymbolTypeOption
                    SymbolTypeToEntitlementString = "Option"
                Case EldeLin.enuSymbolType.enuSymbolTypeOptionableEquity
                    SymbolTypeToEntitlementString = "Optionable"
                Case EldeLin.enuSymbolType.enuSymbolTypeOptionableEquityV2
                    SymbolTypeToEntitlementString = "OptionableV2"
                Case Else
                    'shouldn't happen
                    Log("SymbolTypeToEntitlementString: Symbol type not recognized: {0}", nSymbolType)
                    ' N/A is not a known name, so feeding it back gives -1.
                    SymbolTypeToEntitlementString = "N/A"
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Case-insensitive through ToUpper. Any other text, including an empty string, yields -1
    ''' rather than an error, and IsEntitledForSubscription treats -1 as matching any symbol type.
    ''' </summary>
    Public Function EntitlementStringToSymbolType(sEntitlement As String) As EldeLin.enuSymbolType
        Const PROCEDURE_NAME As String = NAME_SPACE & "EntitlementStringToSymbolType"
        Dim sStack As String = String.Empty

        Try

            Select Case sEntitlement.ToUpper()
                Case "STOCK"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeStock
                Case "INDEX"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeIndex
                Case "FUND"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeFund
                Case "FUTURE"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeFuture
                Case "GROUP"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeGroup
                Case "CUSTOMGROUP"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeComposite
                Case "OPTION"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption
                Case "OPTIONABLE"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeOptionableEquity
                Case "OPTIONABLEV2"
                    EntitlementStringToSymbolType = EldeLin.enuSymbolType.enuSymbolTypeOptionableEquityV2
                Case Else
                    EntitlementStringToSymbolType = CType(-1, EldeLin.enuSymbolType)
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' The simple form 'Name:Stock' (no ';') yields one delayed US item of that type, with blank
    ''' type and product. The keyed form
    ''' 'Name:Type=[..];Update=[..];Product=[..];Delayed=[..];RealTime=[..]' is read field by field,
    ''' giving delayed items first and then real-time ones.
    ''' </summary>
    Public Sub ParseEntitlements(sEntitlement As String, ByRef sSubscriptionName As String,
                                    ByRef sSubscriptionType As String, ByRef bIntradayUpdate As Boolean,
                                    ByRef bOneTimeUpdate As Boolean, ByRef sProduct As String, ByRef atItems() As TypeEntitlementItem, ByRef nNumItems As Integer)
        Const PROCEDURE_NAME As String = NAME_SPACE & "ParseEntitlements"
        Dim sStack As String = String.Empty

        Try

            Dim aToks() As String = sEntitlement.Split(":"c)
            sSubscriptionName = aToks(0)
            Dim aToks2() As String = aToks(1).Split(";"c)
            ' No ';' means the simple form; bOneTimeUpdate is left as the caller passed it.
            If aToks2.Length = 1 Then
                bIntradayUpdate = False
                sSubscriptionType = String.Empty
                sProduct = String.Empty
                nNumItems = 1
                ReDim atItems(0)
                atItems(0) = New TypeEntitlementItem("US", EntitlementStringToSymbolType(aToks2(0)), False)
            Else
                ' Fields are searched in the whole second token, not in the ';' pieces, so their
                ' order does not matter, and values come back upper case.
                sSubscriptionType = GetFieldValue(aToks(1), "Type")
                ' A missing Update field reads as EOD, which sets neither flag.
                bIntradayUpdate = String.Compare(GetFieldValue(aToks(1), "Update", "EOD"), "Intraday", True) = 0
                bOneTimeUpdate = String.Compare(GetFieldValue(aToks(1), "Update", "EOD"), "OneTime", True) = 0
                sProduct = GetFieldValue(aToks(1), "Product")

                Dim atItemsRT() As TypeEntitlementItem, nNumItemsRT As Integer
                ParseEntitlementItems(GetFieldValue(aToks(1), "Delayed"), False, atItems, nNumItems)
                ParseEntitlementItems(GetFieldValue(aToks(1), "RealTime"), True, atItemsRT, nNumItemsRT)

                ' Appends the real-time items after the delayed ones. With 2 delayed and 1
                ' real-time, atItems grows to indices 0..2 and the real-time item lands at 2; with
                ' both counts zero it becomes an empty array.
                ReDim Preserve atItems(nNumItems + nNumItemsRT - 1)
                Array.Copy(atItemsRT, 0, atItems, nNumItems, nNumItemsRT)
                nNumItems = nNumItems + nNumItemsRT
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Finds 'NAME=[' in an upper-cased copy and returns the text up to the next ']'. For example,
    ''' 'Type=[Pro];Delayed=[US(Stock)]' with 'Delayed' gives 'US(STOCK)'. It is a plain substring
    ''' search, so the first occurrence wins.
    ''' </summary>
    Private Function GetFieldValue(sEntitlements As String, sFieldName As String, Optional sDefaultValue As String = "") As String
        sEntitlements = sEntitlements.ToUpper()
        sFieldName = sFieldName.ToUpper & "=["
        Dim nInd As Integer = sEntitlements.IndexOf(sFieldName)
        If nInd < 0 Then Return sDefaultValue

        nInd = nInd + sFieldName.Length
        Dim nInd2 As Integer = sEntitlements.IndexOf("]", nInd)
        ' nInd2 equals nInd for an empty '[]' and is -1 when no ']' follows; both return the
        ' default.
        If nInd2 <= nInd Then Return sDefaultValue

        Return sEntitlements.Substring(nInd, nInd2 - nInd)

    End Function

    ''' <summary>
    ''' Splits on '|' and appends every piece's expansion in order; an empty string leaves an empty
    ''' array and a zero count. Pieces are not trimmed, so spaces beside '|' stay in the country.
    ''' </summary>
    Private Function ParseEntitlementItems(sItems As String, bRealTime As Boolean, ByRef atItems() As TypeEntitlementItem, ByRef nNumItems As Integer) As Boolean
        nNumItems = 0
        ' Starts from an empty array so the appends below can ReDim Preserve from size zero.
        ReDim atItems(-1)

        If sItems.Length = 0 Then Return False

        'format of countries entitlement= [country1]([SymbolType1]+[SymbolType2]...)   |   [Country2]...
        'need to create a different item for each symbol type
        Dim aItems() As String = Split(sItems, "|")
        Dim i As Integer
        For i = 0 To aItems.Length - 1
            Dim atItem() As TypeEntitlementItem, nNumItems2 As Integer
            ParseEntitlementItem(aItems(i), bRealTime, atItem, nNumItems2)
            ReDim Preserve atItems(nNumItems + nNumItems2 - 1)
            Array.Copy(atItem, 0, atItems, nNumItems, nNumItems2)
            nNumItems = nNumItems + nNumItems2
        Next i
    End Function

    ''' <summary>
    ''' Expands 'US(STOCK+INDEX)' into two items, US/STOCK and US/INDEX, each with the given
    ''' real-time flag. Text after ')' is ignored.
    ''' </summary>
    Private Function ParseEntitlementItem(sItem As String, bRealTime As Boolean, ByRef atItems() As TypeEntitlementItem, ByRef nNumItems As Integer) As Boolean
        nNumItems = 0

        Dim nInd As Integer = sItem.IndexOf("(")
        ' Rejects a missing '(' as well as an empty country, where nInd is 0.
        If nInd <= 0 Then Return False

        Dim sCountry As String = sItem.Substring(0, nInd)
        Dim nInd2 As Integer = sItem.IndexOf(")", nInd + 1)
        ' Needs a ')' somewhere after the '('.
        If nInd2 <= nInd Then Return False

        ' An empty '()' splits into one empty name, which becomes a single -1 item.
        Dim aSymbolTypes() As String = Split(sItem.Substring(nInd + 1, nInd2 - nInd - 1), "+")
        nNumItems = aSymbolTypes.Length
        ReDim atItems(nNumItems - 1)
        Dim i As Integer
        For i = 0 To nNumItems - 1
            atItems(i) = New TypeEntitlementItem(sCountry, EntitlementStringToSymbolType(aSymbolTypes(i)), bRealTime)
        Next
    End Function

    ''' <summary>
    ''' Array.IndexOf matches by equality over the whole array, not by CompareTo.
    ''' </summary>
    Public Function EntitlementExists(atEntitlements() As TypeEntitlementItem,
                                      nNumtEntitlements As Integer, tEntitlement As TypeEntitlementItem) As Boolean
        Const PROCEDURE_NAME As String = NAME_SPACE & "EntitlementExists"
        Dim sStack As String = String.Empty

        Try

            EntitlementExists = (Array.IndexOf(atEntitlements, tEntitlement) >= 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function


    Partial Structure TypeEntitlementItem
        Implements IComparable

        ''' <summary>
        ''' One country, symbol type and delay combination; SymbolType -1 stands for an unrecognized
        ''' type name.
        ''' </summary>
        Dim Country As String
        Dim SymbolType As EldeLin.enuSymbolType
        Dim RealTime As Boolean

        Public Sub New(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bRealTime As Boolean)
            Country = sCountry
            SymbolType = nSymbolType
            RealTime = bRealTime
        End Sub

        ''' <summary>
        ''' Orders by Country, then SymbolType, then RealTime with False before True; the first
        ''' difference decides.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
            Const PROCEDURE_NAME As String = NAME_SPACE & "TypeEntitlementItem(CompareTo)"
            Dim sStack As String = String.Empty

            Try

                Dim item As TypeEntitlementItem = CType(obj, TypeEntitlementItem)

                Dim n As Integer = Country.CompareTo(item.Country)
                If n <> 0 Then Return n

                n = SymbolType.CompareTo(item.SymbolType)
                If n <> 0 Then Return n

                n = RealTime.CompareTo(item.RealTime)
                If n <> 0 Then Return n

                Return 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
            End Try
        End Function
    End Structure

End Module
