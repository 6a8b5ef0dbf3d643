Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Loads vendor formats, translation rows, index names, country suffixes and the vendor list from
''' the database, then converts symbols both ways. VendorSymbol goes from OT to vendor notation, and
''' GalvevanSymbol goes back. Set DBFullName before Open; Dispose releases the tables and the
''' connection.
''' </summary>
Public Class CVendorDB
    '*********************************************************************************
    'CONSTANTS:
    '*********************************************************************************
    Private Const REUTERSXENIT_ID As Int32 = 15
    Private Const IQFEED_VENDOR_ID As Int32 = 4
    '**********************************************************************************
    'MEMBERS:
    '**********************************************************************************
    Private msDbFullName As String
    Private mdtVendors As DataTable
    Private mdtTranslation As DataTable
    Private mdtIndexes As DataTable
    Private moConn As CADOConnection
    Private mcolMonths As SortedList(Of String, String)
    Private mdtCountrySymbols As DataTable
    Private mdtVendorsList As DataTable
    '**********************************************************************************
    'METHODS:
    '**********************************************************************************
    Public Sub New(ByVal sDbFullName As String)
        msDbFullName = sDbFullName
    End Sub

    Public Sub Open()
        Dim sStack As String = String.Empty
        Try

            'be non-intrusive - don't let anything get in the users way.
            moConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msDbFullName)
            moConn.Open()

            'open the indexes table:
            mdtIndexes = moConn.GetDataTable("SELECT * FROM Indexes", "indexes")

            'open the symbol translation table:
            mdtTranslation = moConn.GetDataTable("SELECT * FROM SymbolTranslation", "Translation")

            'open the future formats table:
            mdtVendors = moConn.GetDataTable("SELECT * FROM VendorFormat", "VendorFormat")

            'open the vendors countries table:
            Dim sSQL As String = "SELECT CountrySpecificSymbols.*, vendorslist.vendorname " & _
            " FROM CountrySpecificSymbols left join  vendorslist on CountrySpecificSymbols.vendorid = vendorslist.vendorid"
            mdtCountrySymbols = moConn.GetDataTable(sSQL, "CountryTable")

            'open the Vendors table:
            mdtVendorsList = moConn.GetDataTable("SELECT * FROM VendorsList", "VendorsList")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' reopens the symbol translation table since the administrator might add a record.
    ''' </summary>
    Public Function ReOpenSymbolTranslationTable() As Boolean
        Dim sStack As String = String.Empty
        Try

            ' The new table is loaded first and the old one is disposed only after a successful
            ' reload. If the connection is not open, False is returned and the old table is kept.
            Dim dtNew As DataTable = Nothing

            If moConn.State = ConnectionState.Open Then
                dtNew = moConn.GetDataTable("SELECT * FROM SymbolTranslation", "Translation")
                If (dtNew IsNot Nothing) Then
                    If (mdtTranslation IsNot Nothing) Then mdtTranslation.Dispose()
                    mdtTranslation = dtNew
                    Return True
                End If
            End If
            Return False

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the given record into the symbol translation table.
    ''' </summary>
    ''' <param name="sSQL">The SQL statement that has the insert statment.</param>
    ''' <returns>True if record inserted.</returns>
    Public Function InsertRecordIntoSymbolsTranslationTable(ByVal sSQL As String) As Boolean
        Dim sStack As String = String.Empty
        Try

            If ((moConn Is Nothing) OrElse (moConn.State <> ConnectionState.Open)) Then
                Return False
            End If

            ' The statement runs as given, and the in-memory translation table is not updated.
            ' Call ReOpenSymbolTranslationTable afterwards so the new row takes part in lookups.
            moConn.ExecuteNonQuery(sSQL)
            Return True

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Every field is checked and then set to Nothing, so a second call does nothing. The
    ''' connection is closed after the tables are released.
    ''' </summary>
    Public Sub Dispose()
        Dim sStack As String = String.Empty
        Try

            msDbFullName = Nothing

            If (mcolMonths IsNot Nothing) Then
                mcolMonths.Clear()
                mcolMonths = Nothing
            End If

            If (mdtVendors IsNot Nothing) Then
                mdtVendors.Dispose()
                mdtVendors = Nothing
            End If

            If (mdtTranslation IsNot Nothing) Then
                mdtTranslation.Dispose()
                mdtTranslation = Nothing
            End If

            If (mdtIndexes IsNot Nothing) Then
                mdtIndexes.Dispose()
                mdtIndexes = Nothing
            End If

            If (mdtCountrySymbols IsNot Nothing) Then
                mdtCountrySymbols.Dispose()
                mdtCountrySymbols = Nothing
            End If

            If (mdtVendorsList IsNot Nothing) Then
                mdtVendorsList.Dispose()
                mdtVendorsList = Nothing
            End If

            If (moConn IsNot Nothing) Then
                moConn.Close()
                moConn.Dispose()
                moConn = Nothing
            End If
        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    Public Property DBFullName() As String
        Get
            Dim sStack As String = String.Empty
            Try

                Return msDbFullName
            Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
            End Try
        End Get
        Set(ByVal value As String)
            msDbFullName = value
        End Set
    End Property

    ''' <summary>
    ''' This method will translate the given OT Symbol to the given vendor symbol.
    ''' </summary>
    ''' <param name="sCountry">For stocks the country code where the symbol will trade.</param>
    ''' <param name="sOTExchange">For stocks the OT exchange that will be used.</param>
    ''' <param name="sVendorBaseSymbol">in. for futures options the vendor symbol for the underlying futures. may be returned.</param>
    ''' <param name="sVendorSymbol">return the vendor symbol.</param>
    ''' <returns>true if e are able to translate.</returns>
    ''' <remarks>false is returned if the symbol cannot be translated (for example in case of reuters xenith double underlying contract).In such case
    ''' the symbol is pased as is !!!!</remarks>
    Public Function VendorSymbol( _
                            ByVal nVendorID As Int32, _
                            ByVal sVendorID As String, _
                            ByVal sOTSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sOTExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByRef sVendorBaseSymbol As String, _
                            ByRef sVendorSymbol As String) As Boolean
        Dim sStack As String = String.Empty
        Try

            ' Both outputs are cleared first. Only the futures path sets sVendorBaseSymbol, to the
            ' translated base.
            sVendorBaseSymbol = ""
            sVendorSymbol = ""

            ' Untranslated symbols still come back with True and sVendorSymbol equal to sOTSymbol.
            ' False is returned only for symbol types not listed here.
            Select Case nSymbolType
                Case enuSymbolType.enuSymbolTypeIndex
                    sVendorSymbol = GetVendorSymbolIndexes(mdtIndexes, sOTSymbol, nVendorID, sVendorID)
                Case enuSymbolType.enuSymbolTypeFuture
                    sVendorSymbol = GetVendorSymbol(mdtVendors, sOTSymbol, nVendorID, sVendorID, nSymbolType, sVendorBaseSymbol)
                Case enuSymbolType.enuSymbolTypeForex
                    sVendorSymbol = GetVendorSymbolForex(mdtVendors, sOTSymbol, nVendorID, sVendorID)
                Case enuSymbolType.enuSymbolTypeStock
                    'we get the classformat for the stock
                    sVendorSymbol = GetVendorSymbolStock(mdtVendors, sOTSymbol, sCountry, sOTExchange, nVendorID, sVendorID)
                Case enuSymbolType.enuSymbolTypeOption
                    sVendorSymbol = GetVendorSymbolOption(mdtVendors, sOTSymbol, nVendorID, sVendorID)
                Case enuSymbolType.enuSymbolTypeFund
                    sVendorSymbol = sOTSymbol
                Case enuSymbolType.enuSymbolTypeComposite
                    sVendorSymbol = sOTSymbol
                Case enuSymbolType.enuSymbolTypeForexBase
                    sVendorSymbol = sOTSymbol
                Case enuSymbolType.enuSymbolTypeFund
                    sVendorSymbol = sOTSymbol
                Case Else
                    Return False
            End Select
            Return True

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            ' When this handler runs, the function returns False, since no Return follows.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' at the moment this function can only handle stocks.
    ''' It will return a symbol format.
    ''' </summary>
    ''' <returns>returns the OT symbol if there are not translations found, untranslated will not force and error</returns>
    ''' <remarks>If we return the sOTsymbol, this is going to be untranslated for sure.</remarks>
    Private Function GetVendorSymbolStock(ByVal oTable As DataTable, _
                           ByVal sOTSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nVendorID As Int32, _
                           ByVal sVendorId As String) As String


        Dim sVendorFormat As String = String.Empty
        Dim sVendorSym As String = String.Empty


        sVendorSym = sOTSymbol

        If oTable Is Nothing Then Return sVendorSym

        'quick test, no stocks constain no dots.
        If (sVendorSym.IndexOf(".") < 0) Then Return sVendorSym

        Dim drRows() As DataRow = oTable.Select("index = " & nVendorID)
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sVendorSym

        'The index field is P.K. for the vendors table.
        If drRows(0).Item("ClassFormat") Is Nothing Then Return sVendorSym

        ' ClassFormat holds a pattern, with %B for the part before the dot and %C or %c for the
        ' class after it. DBNull reads as empty here and is caught by the length test.
        sVendorFormat = drRows(0).Item("ClassFormat").ToString.Trim()
        If sVendorFormat.Length = 0 Then Return sVendorSym

        'This method will change the value in sVendorSym and return true if translations was found.
        If TranslateStockClassByVendor(nVendorID, sVendorId, sOTSymbol, sVendorFormat, sVendorSym) = False Then
            sVendorSym = sOTSymbol
        End If

        Return sVendorSym
    End Function

    ''' <summary>
    ''' Given the main vendor format of the vendor returns the vendors symbol.
    ''' </summary>
    ''' <param name="sOTSymbol">in. The OT Symbol.</param>
    ''' <param name="sSymbol">out. The vendor symbol built from the format.</param>
    ''' <returns>True if the symbol was translated. If no translation is possible the caller uses the OT symbol.</returns>
    Private Function TranslateStockClassByVendor( _
                                        ByVal nVendorID As Int32, ByVal sVendorID As String, ByVal sOTSymbol As String, _
                                        ByVal sFormat As String, ByRef sSymbol As String) As Boolean
        Dim nPosDot As Int32 = -1
        Dim sBase As String = String.Empty
        Dim sClass As String = String.Empty

        ' sOTSymbol must contain a dot, and GetVendorSymbolStock returns earlier when there is
        ' none. Only the first dot splits, so BRK.B.X gives class B.X.
        nPosDot = sOTSymbol.IndexOf(".")
        sBase = sOTSymbol.Substring(0, nPosDot)
        sClass = sOTSymbol.Substring(nPosDot + 1)

        sSymbol = sFormat

        '%b Replaced by ordinary Header 
        If sSymbol.IndexOf("%B") >= 0 Then
            sSymbol = sSymbol.Replace("%B", sBase)
        End If

        '%c Replaced by ordinary class
        If sSymbol.IndexOf("%C") >= 0 Then
            sSymbol = sSymbol.Replace("%C", sClass)
        ElseIf sSymbol.IndexOf("%c") >= 0 Then
            sSymbol = sSymbol.Replace("%c", sClass.ToLower)
        End If

        ' A result equal to the format, ignoring case, means no marker was present. A leftover %
        ' means a marker was not filled. In both cases the caller keeps the OT symbol.
        If StrComp(sSymbol, sFormat, CompareMethod.Text) = 0 Then Return False
        'If translation could not be done/ end Function translations still present
        'ot symbol non translatable is to be passed AS IS
        If (sSymbol.IndexOf("%") >= 0) Then Return False

        Return True

    End Function

    Private Function GetVendorSymbolForex(ByVal oTable As DataTable, ByVal sOTSymbol As String, ByVal nVendorID As Int32, ByVal sVendorId As String) As String

        Dim sCurrencySeparator As String = String.Empty
        Dim sContributorSeparator As String = String.Empty
        Dim sSpotIndicator As String = String.Empty
        Dim sDefaultContributor As String = String.Empty
        Dim sDefaultRefCurrency As String = String.Empty
        Dim sVendorFormat As String = String.Empty
        Dim drRows() As DataRow

        Dim sVendorSym As String = ""
        sVendorSym = sOTSymbol

        If oTable Is Nothing Then Return sVendorSym
        drRows = oTable.Select("index = " & nVendorID)
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sVendorSym

        ' Blank columns read as empty strings, and the separators and defaults may be empty.
        sVendorFormat = drRows(0).Item("ForexFormat").ToString.Trim
        sCurrencySeparator = drRows(0).Item("CurrencySeparator").ToString.Trim()
        sContributorSeparator = drRows(0).Item("ContributorSeparator").ToString.Trim()
        sSpotIndicator = drRows(0).Item("SpotIndicator").ToString.Trim()
        sDefaultContributor = drRows(0).Item("DefaultContributor").ToString.Trim()
        sDefaultRefCurrency = drRows(0).Item("DefaultRefCurrency").ToString.Trim()

        If Me.TranslateForexByVendor(nVendorID, sVendorId, sOTSymbol, sVendorFormat, sCurrencySeparator, _
                            sContributorSeparator, sSpotIndicator, sDefaultContributor, sDefaultRefCurrency, sVendorSym) = False Then
            sVendorSym = sOTSymbol
        End If

        Return sVendorSym

    End Function

    ''' <summary>
    ''' Translates the given OT symbol to the given vendor symbol.
    ''' </summary>
    ''' <param name="sVendorBase">The vendor symbol for the underlying futures. This can be "" if there is no on.e</param>
    ''' <returns>Returns the passed in sOTSymbol if no translations were made.</returns>
    Private Function GetVendorSymbol(ByVal oTable As DataTable, _
                            ByVal sOTSymbol As String, _
                            ByVal nVendorID As Int32, _
                             ByVal sVendorId As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByRef sVendorBase As String) As String


        Dim bIsContFuture As Boolean = False
        Dim sVendorSym As String = ""
        Dim drRows() As DataRow
        Dim sVendorFormat As String
        Dim nLen As Int32
        Dim bIsTranslated As Boolean


        ' A symbol longer than two characters that ends in two dots, e.g. ES.., is a continuous
        ' contract and uses ContFormat instead of FutureFormat.
        If (sOTSymbol.Length > 2 AndAlso sOTSymbol.EndsWith("..")) Then

            bIsContFuture = True

        End If

        drRows = oTable.Select("index = " & nVendorID)
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sOTSymbol

        If bIsContFuture Then
            sVendorFormat = drRows(0).Item("ContFormat").ToString.Trim
        Else
            sVendorFormat = drRows(0).Item("FutureFormat").ToString.Trim
        End If

        'Note: the ".." have to be to the right of the special characters like "+".
        'Find the length of the VendorSymbol
        nLen = sOTSymbol.Length

        'find the month symbol:
        If sOTSymbol.IndexOf("=") <> -1 Then
            nLen = sOTSymbol.IndexOf("=")
        End If

        'Parse the continues symbol or mini future symbol etc.
        While nLen > 0
            ' The loop leaves nLen just after the last digit before any equals sign; with no digit
            ' at all it reaches 0.
            If Char.IsDigit(sOTSymbol.Chars(nLen - 1)) <> True Then
                nLen = nLen - 1
            Else
                Exit While
            End If
        End While



        ' A dated contract needs a digit at the third position or later, or it is returned as is.
        ' Continuous contracts skip this check.
        If nLen >= 3 AndAlso Char.IsDigit(sOTSymbol.Chars(nLen - 1)) Then
        ElseIf bIsContFuture Then
            'Do nothing, we used to return 1 here.
        Else
            'Return 1, we used to return 1 here.
            Return sOTSymbol
        End If


        'get the OTFutureBase of the month. The bse should not include the month or the year
        If bIsContFuture = False Then
            ' For ESH9 the base is ES, because the month letter and year digit before nLen are cut
            ' off. A continuous contract only loses its two trailing dots.
            sVendorBase = sOTSymbol.Substring(0, nLen - 2).Trim()
        Else
            sVendorBase = sOTSymbol.Substring(0, sOTSymbol.Length - 2).Trim()   '..
        End If

        If sVendorBase.Length = 0 Then
            EldeLin.modOTError.Log("Future base symbol is empty")
            Return sOTSymbol
        End If

        'Pass by ref, get the vendor base:
        Me.GetVendorSpecificSymbolFromTranslation(nVendorID, sVendorId, sVendorBase, nSymbolType, sVendorBase, bIsTranslated)

        If bIsContFuture = True Then
            If Me.TranslateContFutureByVendor(sOTSymbol, sVendorBase, sVendorFormat, sVendorSym) = False Then
                sVendorSym = sOTSymbol
            End If
        Else
            If Me.TranslateFutureByVendor(sOTSymbol, sVendorBase, sVendorFormat, sVendorSym) = False Then
                sVendorSym = sOTSymbol
            End If
        End If

        Return sVendorSym

    End Function


    ''' <summary>
    ''' Given the main vendor format of the vendor returns the vendors Option Symbol.
    ''' </summary>
    ''' <param name="sOTSymbol">The OT Option Symbol.</param>
    ''' <returns>Returns the passed in sOTSymbol if no translations were made.</returns>
    Private Function GetVendorSymbolOption(ByVal oTable As DataTable, ByVal sOTSymbol As String, ByVal nVendorID As Int32, ByVal sVendorId As String) As String
        Dim bCall As Boolean
        Dim sOptionRoot As String = String.Empty
        Dim dExpirationDate As DateTime
        Dim fStrikePrice As Single
        Dim nStrikePriceInt As Int32
        Dim nStrikePricePart As Int32
        Dim sVendorFormat As String = String.Empty
        Dim drRows() As DataRow

        drRows = oTable.Select("index = " & nVendorID)
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sOTSymbol
        sVendorFormat = drRows(0).Item("OptionFormat").ToString.Trim()

        'Parse the OT option symbol into the buzzwords:
        'Puts into root, month, day, year, and strike into strikeint and strikepart as we assume position strike
        If OSUtility.modOptionsUtils.ParseOptionSymbol(sOTSymbol, bCall, sOptionRoot, dExpirationDate, fStrikePrice) = False Then
            Return sOTSymbol
        End If

        ' With no OptionFormat, the REUTERSXENIT_ID vendor gets BuildOptionSymbolReutersXenith and
        ' every other vendor gets BuildOptionSymbolOSI.
        If sVendorFormat.Length = 0 Then

            If nVendorID = REUTERSXENIT_ID Then
                Return BuildOptionSymbolReutersXenith(bCall, sOptionRoot, dExpirationDate, fStrikePrice)
            Else
                Return OSUtility.modOptionsUtils.BuildOptionSymbolOSI(bCall, sOptionRoot, dExpirationDate, fStrikePrice)
            End If
        End If

        ' The strike is split into a whole part and thousandths. Example: 42.5 gives 42 and 500,
        ' since the fraction is rounded to three places before scaling.
        nStrikePriceInt = CInt(Math.Truncate(fStrikePrice))
        nStrikePricePart = CInt(Math.Floor(Math.Round(fStrikePrice - nStrikePriceInt, 3) * 1000))
        ' String.Format positions: {0} is the root, and {1} to {3} are all the expiration date,
        ' each able to take its own date specifier. {4} is the MonthCode result, {5} is C or P,
        ' {6} is the full strike, {7} its whole part and {8} its thousandths.
        Return String.Format(sVendorFormat, sOptionRoot, dExpirationDate, dExpirationDate, dExpirationDate, _
        OSUtility.modOptionsUtils.MonthCode(bCall, dExpirationDate.Month), OSUtility.modUtility.TIIf(bCall, "C", "P"), _
        fStrikePrice, nStrikePriceInt, nStrikePricePart)
    End Function

    ''' <summary>
    ''' This method will look in the indexes database to see if 
    ''' the OT Symbol have a vendor translation. For example 101 is DJ30 for Xignite.
    ''' This allows us to use the real number in our database, but due to the fact that
    ''' IQ feed uses 101 for DJ30 we have to translate to $DJI before going to IQFeed.
    ''' </summary>
    ''' <remarks>
    ''' I think when I originaly wrote this I ementioned this table are only for Indexes
    ''' so I should not be using it for the vendor3ranslation for ortherr things.</remarks>
    Private Function GetVendorSymbolIndexes(ByVal oTable As DataTable, _
                                  ByVal sOTSymbol As String, _
                                  ByVal nVendorId As Int32, _
                                  ByVal sVendorID As String) As String


        ' Indexes holds one column per vendor, named by sVendorID, so sVendorID must match a
        ' column name. Single quotes are doubled for the Select filter.
        Dim drRows() As DataRow = oTable.Select("OTSymbol = '" & Replace(sOTSymbol, "'", "''") & "'")
        Dim sVendorSymbol As String
        If drRows Is Nothing OrElse drRows.Length = 0 Then
            sVendorSymbol = String.Empty
        Else
            sVendorSymbol = drRows(0).Item(sVendorID).ToString.Trim()
        End If

        'if this is an index check the indexes:
        If sVendorSymbol.Length = 0 Then
            sVendorSymbol = sOTSymbol
            If nVendorId = REUTERSXENIT_ID Then
                If sOTSymbol.StartsWith("$") Then
                    sVendorSymbol = "." & sOTSymbol.Substring(1)
                ElseIf sOTSymbol.StartsWith(".") Then
                    'do nothing
                Else
                    sVendorSymbol = "." & sOTSymbol
                End If
            End If
        End If

        Return sVendorSymbol
    End Function

    ' --------------------------------------------------------------------------
    ' Vendor symbol translation
    Public Function GalvevanSymbol( _
                        ByVal nVendorID As Int32, _
                        ByVal sVendorID As String, _
                        ByVal sVendorSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByRef sGalvevanSymbol As String) As Boolean

        Dim sStack As String = String.Empty
        Try

            ' Indexes, futures, forex and stocks are translated back; every other type is returned
            ' unchanged.
            Select Case nSymbolType
                Case enuSymbolType.enuSymbolTypeIndex
                    sGalvevanSymbol = GetGalvevanSymbol(mdtIndexes, nVendorID, sVendorID, sVendorSymbol)
                Case enuSymbolType.enuSymbolTypeFuture
                    sGalvevanSymbol = GetGalvevanSymbolFuture(mdtVendors, nVendorID, sVendorID, sVendorSymbol)
                Case enuSymbolType.enuSymbolTypeForex
                    sGalvevanSymbol = GalvevanSymbol_Forex(nVendorID, sVendorID, sVendorSymbol, "", "")
                Case enuSymbolType.enuSymbolTypeStock
                    sGalvevanSymbol = GalvevanSymbol_Stock(nVendorID, sVendorID, sVendorSymbol)
                Case Else
                    sGalvevanSymbol = sVendorSymbol
            End Select

            'only unhandled exceptions will cause return value to be false:
            Return True

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' This function will use the vendor format to get the GALVEVAN Symbol
    ''' </summary>
    Public Function GalvevanSymbol_Stock(ByVal nVendorID As Int32, ByVal sVendorID As String, ByVal sVendorSymbol As String) As String
        Dim sStack As String = String.Empty
        Try

            Dim sGalvevanSymbol As String = String.Empty
            Dim sVendorFormat As String = String.Empty

            sGalvevanSymbol = sVendorSymbol

            If mdtVendors Is Nothing Then Return sGalvevanSymbol
            Dim drRows() As DataRow = mdtVendors.Select("index = " & nVendorID)
            If drRows Is Nothing OrElse drRows.Length = 0 Then Return sGalvevanSymbol

            ' The reverse direction uses the same ClassFormat as the forward one.
            sVendorFormat = drRows(0).Item("ClassFormat").ToString.Trim()
            If sVendorFormat.Length = 0 Then Return sGalvevanSymbol

            If GetDalrizaStockClassSymbol(sVendorSymbol, sVendorFormat, sGalvevanSymbol) = False Then sGalvevanSymbol = sVendorSymbol

            Return sGalvevanSymbol

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try

    End Function

    Private Function GetDalrizaStockClassSymbol(ByVal sVendorSymbol As String, ByVal sFormat As String, ByRef sSymbol As String) As Boolean
        Dim sVendorBaseSym As String = String.Empty
        Dim sVendorClass As String = String.Empty
        Dim nPos As Int32
        Dim sBase As String

        sSymbol = sVendorSymbol

        nPos = sFormat.IndexOf("%C")
        If nPos < 0 Then Return False

        ' The format must start with a two-character base marker, and the separator is whatever
        ' sits between that marker and %C. Example: %B/%C with BRK/B gives BRK.B. A format with
        ' nothing between the markers, or without an upper-case %C, leaves the symbol unchanged.
        sVendorBaseSym = sFormat.Substring(2, nPos - 2)
        If sVendorBaseSym.Length = 0 Then Return False
        ' The first occurrence of the separator splits the symbol, and the class keeps its case.
        nPos = sVendorSymbol.IndexOf(sVendorBaseSym)
        If nPos < 0 Then Return False

        sBase = sVendorSymbol.Substring(0, nPos)
        sVendorClass = sVendorSymbol.Substring(nPos + sVendorBaseSym.Length)
        sSymbol = sBase & "." & sVendorClass

        Return True
    End Function

    ''' <summary>
    ''' Given the vendor symbol, return the OT Symbol.
    ''' </summary>
    Private Function GetGalvevanSymbolFuture(ByVal oTable As DataTable, ByVal nVendorId As Int32, ByVal sVendorID As String, ByVal sVendorSymbol As String) As String
        Dim sVendorFormat As String = ""
        Dim sMonth As String = ""
        Dim sYear As String = ""
        Dim sVendorBase As String = ""
        Dim drRows() As DataRow
        Dim sGalvevanSymbol As String
        Dim bIsTranslated As Boolean
        Dim sGalvevanFutueBase As String = ""
        Dim sGalvevanFormat As String = ""

        sGalvevanSymbol = sVendorSymbol

        drRows = oTable.Select("Index = " & nVendorId)
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sGalvevanSymbol

        sVendorFormat = drRows(0).Item("FutureFormat").ToString()

        If Not DetermineMonthYearBase(sVendorFormat, sVendorSymbol, sMonth, sYear, sVendorBase) Then
            Return sGalvevanSymbol
        End If

        ' The base is mapped back through SymbolTranslation; an unmatched base keeps the vendor
        ' spelling.
        Me.GetDalrizaSpecificSymbolFromTranslation(nVendorId, sVendorBase, enuSymbolType.enuSymbolTypeFuture, sGalvevanFutueBase, bIsTranslated)
        ' OT futures are the base, a month letter and a one-digit year, e.g. ESH9. The symbol is
        ' built with an empty suffix.
        sGalvevanFormat = "[B],[M],[Y1]"
        If BuildVendorFutureSymbol(sMonth, sYear, sGalvevanFutueBase, "", sGalvevanFormat, sGalvevanSymbol) = False Then
            sGalvevanSymbol = sVendorSymbol
        End If
        Return sGalvevanSymbol
    End Function

    Private Function GetGalvevanSymbol(ByVal oTable As DataTable, ByVal nVendorId As Int32, ByVal sVendorID As String, ByVal sVendorSymbol As String) As String

        Dim sGalvevanSym As String = sVendorSymbol
        ' sVendorID goes unquoted into the filter as a column name, so it must be a plain column
        ' name. An empty OTSymbol cell falls back to the vendor symbol.
        Dim drRows() As DataRow = oTable.Select(sVendorID & " = '" & Replace(sVendorSymbol, "'", "''") & "'")
        If drRows Is Nothing OrElse drRows.Length = 0 Then Return sGalvevanSym
        sGalvevanSym = drRows(0).Item("OTSymbol").ToString.Trim

        If sGalvevanSym.Length = 0 Then sGalvevanSym = sVendorSymbol
        Return sGalvevanSym

    End Function

    ''' <summary>
    ''' Given the vendors forex symbol return the OT symbol.
    ''' </summary>
    ''' <param name="nVendorID">The vendor the caller is asking for, if not found in the database AutoFormatds will be used to get data.</param>
    ''' <param name="sVendorID">The name of the vendor the caller is calling for.</param>
    ''' <param name="sVendorSymbol">Vendor symbol that must be converted to OT Symbol.</param>
    ''' <param name="sDefaultContributor">Optional,Default contributor to be included into the symbol (B or C).</param>
    Public Function GalvevanSymbol_Forex(ByVal nVendorID As Int32, ByVal sVendorID As String, ByVal sVendorSymbol As String, _
                                     ByVal sDefaultContributor As String, ByVal sDefaultContract As String) As String
        Dim sStack As String = String.Empty
        Try

            Dim bIsTranslated As Boolean = False
            Dim sVendorSym As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim sCurrFirst As String = String.Empty
            Dim sCurrencySeparator As String = String.Empty
            Dim sCurrSecond As String = String.Empty
            Dim sContributorSeparator As String = String.Empty
            Dim sContributor As String = String.Empty
            Dim sOtDefaultContributor As String = String.Empty
            Dim sSpotForwardRateCode As String = String.Empty
            Dim sOtSym As String = String.Empty
            Dim sGalvevanSymbol As String = String.Empty

            sOtSym = sVendorSymbol

            'make sure the tables are there:
            If mdtVendors Is Nothing OrElse mdtTranslation Is Nothing Then Return sOtSym

            Dim drRows() As DataRow = mdtVendors.Select("index = " & nVendorID)

            If drRows Is Nothing OrElse drRows.Length = 0 Then Return sOtSym

            sFormat = drRows(0).Item("ForexFormat").ToString.Trim
            'changes  the base format to CBS
            If nVendorID = IQFEED_VENDOR_ID Then
                Dim nLettersCount As Int32 = 0
                For i As Integer = 0 To sVendorSymbol.Length - 1
                    If Not Char.IsLetter(sVendorSymbol(i)) Then
                        Exit For
                    Else
                        nLettersCount = nLettersCount + 1
                    End If
                Next
                If nLettersCount >= 7 Then
                    If Char.ToUpper(sVendorSymbol(0)) = "B"c OrElse Char.ToUpper(sVendorSymbol(0)) = "T"c Then
                        sFormat = "%C%B%F"
                    End If
                End If
            End If

            sCurrencySeparator = drRows(0).Item("CurrencySeparator").ToString.Trim()
            sContributorSeparator = drRows(0).Item("ContributorSeparator").ToString.Trim()
            sOtDefaultContributor = drRows(0).Item("DefaultContributor").ToString.Trim()


            'parse the vendor symbol to find the lengths of the curr,carries etc.
            If Not ParseVendorForexSymbol(sFormat, sCurrencySeparator, sContributorSeparator, sVendorSymbol, sVendorSymbol.Length, sCurrFirst, sCurrSecond, sContributor, sSpotForwardRateCode, 32) Then Return sOtSym

            'Dont lose contributor for dtn
            If sVendorID.ToUpper() = "DTN" Then
                Select Case sContributor.ToUpper()
                    Case "BC"
                        sContributor = "B"
                    Case "TN"
                        sContributor = "T"
                End Select
            End If


            'Now the variables are filled in with the components of the forex symbol which we need to translate to OT format.

            'Our database might use a default contributor of a different value thant the caller wants.  If we find it we return with a blank.
            If Not String.IsNullOrEmpty(sDefaultContributor) Then 'the defult contributor provided by the vendor.
                sOtDefaultContributor = sDefaultContributor
            End If

            ' A contributor equal to the default, ignoring case, is dropped. The default is
            ' cleared too, so BuildVendorForexSymbol does not add it back. Example: with default
            ' C, a vendor symbol EUR.USD@C ends up with no contributor.
            If StrComp(sContributor, sOtDefaultContributor, CompareMethod.Text) = 0 Then
                sContributor = ""
                sDefaultContributor = "" 'no need to change the default contributor if it is the same.
            End If


            'Fields in sContributor, sSpotForwardRateCode, sContributorSeparator:
            If sSpotForwardRateCode.Length = 0 AndAlso sDefaultContract.Length > 0 Then
                sSpotForwardRateCode += sDefaultContract
            Else
                If sDefaultContract.Length = 0 Then sDefaultContract = "A0"
                If StrComp(sSpotForwardRateCode, sDefaultContract, CompareMethod.Text) = 0 Then
                    sSpotForwardRateCode = ""   '%F parameter may be empty in otsymbol IF spotindicator used. But is not for %C
                End If
            End If

            ' The lookup key keeps the vendor's currency separator, e.g. EUR.USD, because the
            ' VendorSymbol column is searched. An untranslated pair falls back to the two
            ' currencies joined with no separator.
            sGalvevanSymbol = sCurrFirst + sCurrencySeparator + sCurrSecond

            'this checks for a currency separator, it is possible to have two currencies without the separator.
            'This is done to be backward compatible. We should not suggest in the future to use no separator.
            GetDalrizaSpecificSymbolFromTranslation(nVendorID, sGalvevanSymbol, enuSymbolType.enuSymbolTypeForex, sVendorSym, bIsTranslated)  'sVendorSym is ByRef and is filled by the call.

            If Not bIsTranslated Then
                sVendorSym = sCurrFirst & sCurrSecond
            End If

            ' The spot indicator argument is the forward code itself, so an empty forward code
            ' stays empty rather than taking a spot default. The OT symbol always uses @ as its
            ' contributor separator.
            If Not BuildVendorForexSymbol("%B%S%C %F", sVendorSym, sContributor, "@", sSpotForwardRateCode, sSpotForwardRateCode, sDefaultContributor, sGalvevanSymbol) Then Return sOtSym

            sOtSym = sGalvevanSymbol
            Return sOtSym

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function


    ' --------------------------------------------------------------------------
    ' Forex utils


    Public Function GetForexContributors(ByRef asCode() As String, _
                                     ByRef asDescription() As String, _
                                     ByRef nNumContributors As Int32) As Boolean
        Dim sStack As String = String.Empty
        Try

            Return GetTableData("ForexContributors", asCode, asDescription, nNumContributors)

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    Public Function GetForexSpotForwardRateCodes(ByRef asCode() As String, _
                                                 ByRef asDescription() As String, _
                                                 ByRef nNumStopForwardRateCodes As Int32) As Boolean
        Dim sStack As String = String.Empty
        Try

            Return GetTableData("ForexSpotForwardCodes", asCode, asDescription, nNumStopForwardRateCodes)

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    ' --------------------------------------------------------------------------
    'Convert exchange name to vendor suffix 

    ''' <summary>
    ''' Builds a dictionary that holds the exchanges and their suffixes for every country
    ''' </summary>
    ''' <param name="nVendorID">Vendor ID</param>
    ''' <param name="colExchangeSuffixes">Ref. to the dictionary.</param>
    ''' <returns>Boolean success</returns>
    Public Function GetExchangeSuffixes(ByVal nVendorId As Int32, _
                                        ByRef colExchangeSuffixes As Dictionary(Of String, Dictionary(Of String, String))) As Boolean
        Dim sStack As String = String.Empty
        Try
            Dim sCriteria As String
            Dim dictExchanges As Dictionary(Of String, String) = Nothing

            ' Rows are filtered by vendor only, so every symbol type is included.
            sCriteria = "VendorID=" & nVendorId

            'Build the list of countries and exchanges to suffixes
            colExchangeSuffixes = New Dictionary(Of String, Dictionary(Of String, String))(System.StringComparer.CurrentCultureIgnoreCase)
            For Each drRows As DataRow In mdtCountrySymbols.Select(sCriteria)

                'Add the countries to the dictionary
                If Not colExchangeSuffixes.TryGetValue(drRows("CountryCode"), dictExchanges) Then
                    dictExchanges = New Dictionary(Of String, String)
                    colExchangeSuffixes.Add(drRows("CountryCode"), dictExchanges)
                End If

                'Add the exchanges (keys) with suffixes (values); the first suffix found for an exchange is kept
                If Not dictExchanges.ContainsKey(drRows("Exchange")) Then
                    dictExchanges.Add(drRows("Exchange"), drRows("Suffix"))
                End If
            Next

            'Return success
            Return True

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

#Region "M Private methods"

    Protected Function TranslateFutureByVendor(ByVal sOTSymbol As String, _
                                    ByVal sVendorBase As String, _
                                    ByVal sVendorformat As String, _
                                    ByRef sVendorSymbol As String) As Boolean


        Dim sMonthSymbol As String
        Dim sYearSymbol As String
        Dim sFutureBase As String
        Dim sSuffix As String
        Dim nLen As Int32

        If sOTSymbol.Length = 0 OrElse sVendorformat.Length = 0 OrElse sVendorBase.Length = 0 Then Return False
        sVendorSymbol = sOTSymbol

        ' These early exits return True with the OT symbol as the result, so the caller passes it
        ' on unchanged.
        If sOTSymbol.Length < 3 Then Return True

        If sOTSymbol.EndsWith("..") Then Return True

        If sVendorBase.Trim.Length = 0 Then Return True

        'Note: the ".." have to be to the right of the special characters like "+".
        'Find the length of the VendorSymbol, nLen is used to find the month and base and will be used later as a pointer to the contract.
        'find the month symbol:
        If sOTSymbol.IndexOf("=") <> -1 Then
            ' With an equals sign, the suffix is everything from the equals sign onward, and nLen
            ' is its index. Example: ESH9=A0 gives suffix =A0 and nLen 4.
            sSuffix = sOTSymbol.Substring(sOTSymbol.IndexOf("="))   '=A0 for example.
            nLen = sOTSymbol.IndexOf("=")   'nLen=10 so far in ZMH09=A0 for example.
        Else
            'Parse the continues symbol or mini future symbol etc.
            nLen = sOTSymbol.Length
            While nLen > 0 AndAlso Not Char.IsDigit(sOTSymbol.Chars(nLen - 1))
                nLen = nLen - 1
            End While
            ' Without an equals sign, nLen moves back to just after the last digit, and the
            ' trailing non-digits become the suffix. GetVendorSymbol only calls this after finding
            ' a digit at the third position or later, so nLen - 2 stays in range.
            sSuffix = sOTSymbol.Substring(nLen) 'The suffix might include =A0 / -8 if any of the last characters is not a digit. Can b 1 char only or 2 chars only.
        End If

        'get the OTFutureMonth of the month.
        sMonthSymbol = sOTSymbol.Substring(nLen - 1, 1) 'H part of the H09sym. ..
        ' For ESH9, sYearSymbol holds H and sMonthSymbol holds 9. The call below passes
        ' sYearSymbol as sMonth, so BuildVendorFutureSymbol sees month H and year 9.
        sYearSymbol = sOTSymbol.Substring(nLen - 2, 1)  'Get the year symbol .09 part of the H09sym.
        sFutureBase = sOTSymbol.Substring(0, nLen - 2)  'get the OTFutureBase of the month. The base should not include the month or the year

        If sVendorBase.Length > 0 Then
            sFutureBase = sVendorBase
        End If
        Return Me.BuildVendorFutureSymbol(sYearSymbol, sMonthSymbol, sFutureBase, sSuffix, sVendorformat, sVendorSymbol)

    End Function

    Protected Function TranslateContFutureByVendor(ByVal sOTSymbol As String, _
                                        ByVal sVendorBase As String, _
                                        ByVal sVendorformat As String, _
                                        ByRef sVendorSymbol As String) As Boolean
        Dim sVendorPrefix As String
        Dim sVendorSuffix As String
        Dim bFound As Boolean
        If sOTSymbol.Length = 0 OrElse sVendorformat.Length = 0 OrElse sVendorBase.Length = 0 Then Return False
        sVendorSymbol = sOTSymbol
        If sOTSymbol.Length < 3 Then Return True

        ' A format containing %NC keeps the OT symbol unchanged.
        If sVendorformat.IndexOf("%NC") <> -1 Then Return True 'n/a

        ' The vendor symbol is the text before %B%, then the base, then the text after it.
        ' Example: ContFormat @%B%# with base ES gives @ES#. Without %B% both parts are empty and
        ' the result is the bare base.
        sVendorPrefix = Me.GetPrefixSuffix(sVendorformat, True, bFound)
        sVendorSuffix = Me.GetPrefixSuffix(sVendorformat, False, bFound)
        sVendorSymbol = sVendorPrefix + sVendorBase + sVendorSuffix
        Return True

    End Function

    Protected Function BuildVendorFutureSymbol( _
                                        ByVal sMonth As String, _
                                        ByVal sYear As String, _
                                        ByVal sBase As String, _
                                        ByVal sSuffix As String, _
                                        ByVal sVendorformat As String, _
                                        ByRef sVendorSymbol As String) As Boolean

        'For example sVendorSymbol = ESH09 and sVendorFutureN= H09, where H month and 09 year.
        'this will translate ESH09 to ESH09.
        'for sVendorformat = 1mn2y translates back to 1 => ""  %m => H  %n2y = 09. 
        Dim sLetter As Char 'is this vendor base?
        Dim sTemp As String = sVendorformat
        Dim sArray() As String
        Dim nYear As Int32
        Dim nYearTruncate As Int32
        Dim sSymbolWithoutQuotes As String

        If sTemp.Length = 0 Then Return False
        sVendorSymbol = ""
        nYear = sTemp.IndexOf(",")
        ' The format is a comma list of tokens, each wrapped in one delimiter character at each
        ' end, as in [B],[M],[Y1]. After trimming and stripping, the first letter picks the field.
        ' s is skipped, b is the base, y with a digit is the year, m is the month, and mn is the
        ' month mapped through mcolMonths. Anything else is copied literally, in lower case. Each
        ' token needs at least three characters. Example: [B],[M],[Y1] with base ES, month H and
        ' year 9 gives ESH9.
        sArray = sTemp.Split(","c)

        'if empty or incorrect
        If sArray.Length = 0 Then
            sVendorSymbol = sVendorSymbol + sSuffix
            Return True
        End If
        sVendorSymbol = ""
        For i As Int32 = 0 To sArray.Length - 1
            sSymbolWithoutQuotes = sArray(i).Trim.Substring(1, sArray(i).Trim.Length - 2).ToLower()
            sLetter = sSymbolWithoutQuotes(0)

            Select Case sLetter
                Case "s"c
                    Continue For
                Case "b"c
                    sVendorSymbol += sBase
                Case "y"c

                    ' The digit after y sets the year width. 1 appends the year character as
                    ' given. 2 and 4 expand it through GetContractYear and write the last two or
                    ' all four digits. Any other digit writes nothing. For 2 and 4, sYear must be
                    ' a single digit for Int32.Parse.
                    Dim nVersionLength As Integer = CInt(sSymbolWithoutQuotes.Chars(1).ToString)
                    Select Case nVersionLength
                        Case 2, 4
                            nYearTruncate = Me.GetContractYear(Int32.Parse(sYear))
                            'a 4 digit year is written in full
                            If nVersionLength = 4 Then
                                sVendorSymbol += nYearTruncate.ToString("0000")
                            Else
                                sVendorSymbol += (nYearTruncate Mod 100).ToString("00")
                            End If
                        Case 1
                            'single digit year is used as is
                            sVendorSymbol += sYear
                    End Select

                Case "m"c
                    If sSymbolWithoutQuotes.Length > 1 AndAlso sSymbolWithoutQuotes.Chars(1) = "n"c Then
                        If mcolMonths.ContainsKey(sMonth) Then
                            sVendorSymbol += mcolMonths(sMonth)
                        Else
                            Return False
                        End If
                    Else
                        sVendorSymbol += sMonth
                    End If
                Case Else
                    sVendorSymbol += sSymbolWithoutQuotes

            End Select
        Next
        ' The suffix always goes last, so ESH9 with suffix =A0 becomes ESH9=A0.
        sVendorSymbol += sSuffix
        Return True

    End Function

    ''' <summary>
    ''' Translate the given OT symbol to the given vendors symbol format.
    ''' </summary>
    ''' <param name="sOTSymbol">OT symbol that must be ink. to the vendor symbol.</param>
    ''' <param name="sVendorformat">The format vendor uses to represent forex symnbols.</param>
    ''' <param name="sCurrencySeparator">The currancy separator, this is usually ".", the format symbol will use %s.</param>
    ''' <param name="sContributorSeparator">The symbol for the contributor separator, this is usualy blank. the format symbol will use %S.</param>
    ''' <param name="sSpotIndicator">Value to be used for spot(we used to call this spot1, today is A0). Format symbol will use %v.</param>
    ''' <param name="sVendorSymbol">The symbol we will use to get back the vendors symbol.</param>
    ''' <returns>True on success</returns>
    ''' <remarks>See function comments for details the detaile setails on how t use this function.</remarks>
    Protected Function TranslateForexByVendor(ByVal nVendorID As Int32, ByVal sVendorId As String, ByVal sOTSymbol As String, _
                                ByVal sVendorformat As String, _
                                ByVal sCurrencySeparator As String, _
                                ByVal sContributorSeparator As String, _
                                ByVal sSpotIndicator As String, _
                                ByVal sDefaultContributor As String, _
                                ByVal sDefaultRefCurrency As String, _
                                ByRef sVendorSymbol As String) As Boolean


        Dim sOTFirstCurr As String = ""
        Dim sOTSecondCurr As String = ""
        Dim sOTContributor As String = ""
        Dim sOTSpotForward As String = ""    'contains the 1mM. part
        Dim sTranslateThis As String
        Dim bIsTranslated As Boolean


        'Note: if only the contributor,spotforwardRateCodeSpotIndicator, the contributorseparator are not set in the database they will be empty strings. If sVendorFormat or sOTSymbol 
        'are empty we have problems:
        If sVendorformat.Length = 0 OrElse sOTSymbol.Length = 0 Then Return False
        sVendorSymbol = sOTSymbol
        'We assume that %B is always there. In the future we might consider adding this as a variable.
        If sOTSymbol.Length < 3 Then Return True

        'Take the OT symbol, and parse it.
        If Not ParseOTForexSymbol(sOTSymbol, sOTFirstCurr, sOTSecondCurr, sOTContributor, sOTSpotForward) Then Return False

        ' A single-currency symbol is quoted against the vendor's default reference currency. With
        ' DefaultRefCurrency USD, JPY becomes the pair USD then JPY.
        If sOTSecondCurr.Length = 0 Then
            sOTSecondCurr = sOTFirstCurr
            sOTFirstCurr = sDefaultRefCurrency
        End If

        '#opexforex - remove base currency
        If nVendorID = REUTERSXENIT_ID Then
            ' For REUTERSXENIT_ID the USD side is dropped, checking the first currency first, so
            ' USDJPY is looked up as JPY.
            If String.Compare(sOTFirstCurr, "USD", True) = 0 Then
                sOTFirstCurr = String.Empty
            ElseIf String.Compare(sOTSecondCurr, "USD", True) = 0 Then
                sOTSecondCurr = String.Empty
            End If
        End If

        'Pass by ref, get the vendor base at the contributor:
        sTranslateThis = sOTFirstCurr + sOTSecondCurr 'EURUSD
        Me.GetVendorSpecificSymbolFromTranslation(nVendorID, sVendorId, sTranslateThis, enuSymbolType.enuSymbolTypeForex, sTranslateThis, bIsTranslated)

        'depending on the translation we get, the first and second currancy codes and the currancy separators are all combined into one,
        'so the two variables sOTFirstCurr and sOTSecondCurr should combine keep their values.
        'The currancy separtor should be concatenated anyway we in the BuildVendorForexSymbol in the %S section.

        If Not bIsTranslated Then
            sTranslateThis = sOTFirstCurr & sCurrencySeparator & sOTSecondCurr
        End If

        'convert %C to %B
        'the logic is that if %C is % B then use %C%B else use %C by supplying a different symbol format.
        If nVendorID = IQFEED_VENDOR_ID Then
            Dim str As String
            str = sOTContributor.ToUpper()

            ' BC and TN are shortened to one letter before the check below, which compares the
            ' upper-cased text.
            Select Case str
                Case "BC"
                    sOTContributor = "B"
                Case "TN"
                    sOTContributor = "T"
            End Select

            ' For IQFEED_VENDOR_ID, the format switches to %C%B%F so that the contributor leads
            ' the pair. This happens for an explicit B or T contributor, or for no contributor
            ' with a default of B or T.
            If sOTContributor.ToUpper = "B" OrElse sOTContributor.ToUpper = "T" OrElse (sOTContributor = "" And (sDefaultContributor = "B" Or sDefaultContributor = "T")) Then
                sVendorformat = "%C%B%F"
            End If
        End If

        Return Me.BuildVendorForexSymbol(sVendorformat, sTranslateThis, sOTContributor, sContributorSeparator, sOTSpotForward, sSpotIndicator, sDefaultContributor, sVendorSymbol)

    End Function

    ''' <summary>
    ''' Parses the OT forex notation: a three-letter first currency, an optional three-letter second
    ''' currency, an optional @ followed by a contributor, then optional whitespace and a
    ''' forward-rate code. Example: EURUSD@C 1M gives EUR, USD, C and 1M, while EUR alone gives only
    ''' the first currency. The contributor and the forward code are each limited to 31 letters or
    ''' digits.
    ''' </summary>
    Friend Function ParseOTForexSymbol(ByVal sOTSymbol As String, _
                                             ByRef sFirstCurr As String, _
                                             ByRef sSecondCurr As String, _
                                             ByRef sContributor As String, _
                                             ByRef sSpotForwardRateCode As String) As Boolean

        Dim nState As enuForexSymbolState
        Dim nNumCharsParsed As Int32
        Dim nSymbolLen As Int32

        If sOTSymbol.Length < 3 Then Return False
        nState = enuForexSymbolState.enuFirstCurrency
        nNumCharsParsed = 0
        nSymbolLen = 0
        sFirstCurr = ""
        sSecondCurr = ""
        sContributor = ""
        sSpotForwardRateCode = ""

        While nSymbolLen < sOTSymbol.Length AndAlso nState <> enuForexSymbolState.enuEndOfSymbol
            Select Case nState
                Case enuForexSymbolState.enuFirstCurrency
                    'goal is to put this in one and change the state.
                    'check to see first 3 letters(ie. EUR) are letters before an array goes out of bounds. were in bounds now, check for one of two things which includes a letter before change state
                    If nSymbolLen = sOTSymbol.Length Then Return False
                    If Char.IsLetter(sOTSymbol.Chars(nSymbolLen)) = False Then Return False 'making sure that all the characters checked are letters(ie. EUR)'
                    sFirstCurr = sFirstCurr + sOTSymbol.Chars(nSymbolLen)
                    nNumCharsParsed = nNumCharsParsed + 1
                    nSymbolLen = nSymbolLen + 1

                    If nNumCharsParsed = 3 Then
                        nNumCharsParsed = 0
                        nState = enuForexSymbolState.enuSecondCurrency
                    End If
                    'goal is to determine if the new state will b contributorseparator with..     ..just continueing in this state.
                Case enuForexSymbolState.enuSecondCurrency
                    If nSymbolLen <> sOTSymbol.Length Then
                        If Char.IsLetter(sOTSymbol.Chars(nSymbolLen)) = False Then
                            ' A non-letter straight after the first currency leaves the second
                            ' currency empty. A non-letter after one or two of its letters fails
                            ' the parse.
                            If nNumCharsParsed = 0 Then
                                nState = enuForexSymbolState.enuContributorSeparator
                                Continue While
                            Else
                                Return False 'make sure len-3 as well as the len-6 chars are both letters
                            End If
                        End If
                        sSecondCurr = sSecondCurr + sOTSymbol.Chars(nSymbolLen)
                        nNumCharsParsed = nNumCharsParsed + 1
                        nSymbolLen = nSymbolLen + 1
                        If nNumCharsParsed = 3 Then
                            nNumCharsParsed = 0
                            nState = enuForexSymbolState.enuContributorSeparator
                        End If
                    End If
                    'goal is to move ot the next state which is the whole contributor state.
                Case enuForexSymbolState.enuContributorSeparator
                    If sOTSymbol.Chars(nSymbolLen) = "@"c Then 'checks for @ to see if a contributor follows (ex EURUSD@C) or not (ex EURUSD1m)
                        nSymbolLen = nSymbolLen + 1
                        nState = enuForexSymbolState.enuContributor
                    Else
                        ' Without @, the next character must be whitespace for a forward code to
                        ' be read. Any other character ends the parse, and the rest of the symbol
                        ' is ignored.
                        nState = enuForexSymbolState.enuForwardRateSeparator
                    End If
                Case enuForexSymbolState.enuContributor
                    If nSymbolLen <> sOTSymbol.Length Then 'This is there to parse the last character. Basically if we arent at the end of the string, keep adding to the Contributor variable
                        If nNumCharsParsed >= 31 Then Return False
                        If Not Char.IsLetterOrDigit(sOTSymbol.Chars(nSymbolLen)) Then
                            nNumCharsParsed = 0
                            nState = enuForexSymbolState.enuForwardRateSeparator
                        Else
                            sContributor = sContributor + sOTSymbol.Chars(nSymbolLen)
                            nNumCharsParsed = nNumCharsParsed + 1
                            nSymbolLen = nSymbolLen + 1
                        End If
                    End If
                    'This is for the spaces after the contributor.This just increases the symbol len by 1 each time it hits a space until it changes the state to the next state which is F
                Case enuForexSymbolState.enuForwardRateSeparator
                    If Char.IsWhiteSpace(sOTSymbol.Chars(nSymbolLen)) Then
                        nSymbolLen = nSymbolLen + 1
                        nState = enuForexSymbolState.enuForwardRate
                    Else
                        nState = enuForexSymbolState.enuEndOfSymbol
                    End If

                    'This is the F or forward section which can have as many characters as it wants up to 31. This first IF state statment stops the characters past >= 31.
                Case enuForexSymbolState.enuForwardRate
                    If nSymbolLen <> sOTSymbol.Length Then
                        If nNumCharsParsed >= 31 Then Return False
                        If Not Char.IsLetterOrDigit(sOTSymbol.Chars(nSymbolLen)) Then
                            nState = enuForexSymbolState.enuEndOfSymbol
                        Else
                            sSpotForwardRateCode = sSpotForwardRateCode + sOTSymbol.Chars(nSymbolLen)
                            nNumCharsParsed = nNumCharsParsed + 1
                            nSymbolLen = nSymbolLen + 1
                        End If
                    End If
                Case enuForexSymbolState.enuEndOfSymbol
                    Continue While
            End Select ' end of select
        End While ' end of loop

        'if we get to this point then we should be good to go and check the code somewhere else
        Return True


    End Function

    ''' <summary>
    ''' Puts together the given elements to return the vendor symbol.
    ''' </summary>
    ''' <param name="sVendorformat">If not supplied (empty string) then we will try to use the auto translation, if specified we will follow the format.</param>
    ''' <param name="sContributor">Vendor contributor.</param>
    ''' <param name="sContributorSeparator">Contributor is seperated usually by "@"</param>
    Protected Function BuildVendorForexSymbol( _
                                    ByVal sVendorformat As String, _
                                    ByVal sCurrBase As String, _
                                    ByVal sContributor As String, _
                                    ByVal sContributorSeparator As String, _
                                    ByVal sSpotForwardRateCode As String, _
                                    ByVal sSpotIndicator As String, _
                                    ByVal sDefaultContributor As String, _
                                    ByRef sVendorSymbol As String) As Boolean

        ' The 32-character limit is checked on the given parts plus 4, before the defaults below
        ' fill in empty ones. A default contributor or spot indicator is therefore not counted.
        If (sCurrBase.Length + sContributor.Length + sSpotForwardRateCode.Length + 4) > 32 Then Return False 'the forex symbol is longer than the allowed 32

        If sContributor.Length = 0 Then sContributor = sDefaultContributor  'make sure the contributor is not empty
        If sSpotForwardRateCode.Length = 0 Then sSpotForwardRateCode = sSpotIndicator 'Make sure spotforward is not empty

        sVendorSymbol = sVendorformat   '  %B%S%C %F for example

        ' The format is upper-cased before substitution. So %b and %B both work, and any literal
        ' text in the format comes out upper case, while the substituted values keep their own
        ' case.
        Dim sVendorformatTemp As String = sVendorSymbol.ToUpper

        ' %B is mandatory; a format without it fails the build.
        If sVendorformatTemp.IndexOf("%B") >= 0 Then
            sVendorformatTemp = sVendorformatTemp.Replace("%B", sCurrBase)
        Else
            Return False    'if we do not have the % B then it is an error since we grab the sCurrBase earlier on. We never use this format but might as well put it in for the future
            'sym translation should start from  %b in the way it is now.
        End If

        Dim bContributor As Boolean = False 'init false till we see a contributor that has a code = to it

        If sVendorformatTemp.IndexOf("%C") >= 0 Then
            If sContributor.Length > 0 Then
                sVendorformatTemp = sVendorformatTemp.Replace("%C", sContributor)
                bContributor = True
            Else
                sVendorformatTemp = sVendorformatTemp.Replace("%C", "")

            End If
        End If

        'This is the combined currency seperator(.) and the contributor seperator(@)
        If sVendorformatTemp.IndexOf("%S") >= 0 Then
            If bContributor Then
                'If contributor and its seperator is there then say we have a code, put it in.
                sVendorformatTemp = sVendorformatTemp.Replace("%S", sContributorSeparator)
            Else
                'If the contributor(%C) isnt there then skip adding the contributor seperator(%S). 
                'This makes it so that if we have EURUSD3m we might get EURUSD3m not EURUSD@3m
                sVendorformatTemp = sVendorformatTemp.Replace("%S", "")
            End If
        End If

        'check for spot forward code
            If sVendorformatTemp.IndexOf("%F") >= 0 Then
                If sSpotForwardRateCode.Length > 0 Then
                    sVendorformatTemp = sVendorformatTemp.Replace("%F", sSpotForwardRateCode)
                Else
                    sVendorformatTemp = sVendorformatTemp.Replace("%F", "")

                End If
            End If

        ' Trimming the end removes the space a format like %B%S%C %F leaves when %F is empty.
        ' Example: EURUSD, contributor C, separator @ and forward 1M give EURUSD@C 1M. With no
        ' forward code and an empty spot indicator, the result is EURUSD@C.
        sVendorformatTemp = sVendorformatTemp.TrimEnd()

        sVendorSymbol = sVendorformatTemp
        Return True
    End Function

    ''' <summary>Given the vendor format in plain text (like %B%S%C), and the vendor symbol in plain text (EUR.USD@WM),
    ''' convert to chars.</summary>
    ''' <remarks>Cross rates are now parsed as one and then broken into two complimentary spot rates</remarks>
    Protected Function ParseVendorForexSymbol(ByVal sFormat As String, _
                                ByVal sCurrencySeparator As String, _
                                ByVal sContributorSeparator As String, _
                                ByVal sVendorSymbol As String, _
                                ByVal nSymbolLen As Int32, _
                                ByRef sFirstCurr As String, _
                                ByRef sSecondCurr As String, _
                                ByRef sContributor As String, _
                                ByRef sSpotForwardRateCode As String, _
                                ByVal nBufLen As Int32) As Boolean

        ' Parse the symbol into vendor fields


        Dim nState As enuForexSymbolState = enuForexSymbolState.enuNone
        Dim nNumChars As Int32 = 0
        Dim nSymbolPos As Int32 = 0
        Dim nFormatPos As Int32 = 0
        Dim nFormatLen As Int32 = 0

        If nSymbolLen < 3 Then Return False

        nFormatLen = sFormat.Length
        sFirstCurr = ""
        sSecondCurr = ""
        sContributor = ""
        sSpotForwardRateCode = ""

        ' The format drives the parse. Literal format characters, and codes such as %D and %E that
        ' set no state, advance only nFormatPos. The symbol position moves only inside a field
        ' state. The loop ends when the symbol is used up, and any field not reached stays empty.
        While nFormatPos <= nFormatLen AndAlso nSymbolPos < nSymbolLen AndAlso nState <> enuForexSymbolState.enuEndOfSymbol

            Select Case nState
                Case enuForexSymbolState.enuNone

                    If (nFormatPos >= nFormatLen) Then
                        ' Once the format is exhausted, any remaining symbol characters are
                        ' ignored and the parse still succeeds.
                        If ((nFormatPos >= nFormatLen) AndAlso (nSymbolPos < nSymbolLen)) Then Return True

                    End If

                    If sFormat.Chars(nFormatPos) = "%"c Then
                        nFormatPos = nFormatPos + 1
                        If nFormatPos >= nFormatLen Then Return False
                        Select Case Char.ToUpper(sFormat.Chars(nFormatPos))
                            Case "D"c 'date
                            Case "E"c 'time
                            Case "B"c 'base
                                nState = enuForexSymbolState.enuFirstCurrency
                                nFormatPos = nFormatPos + 1
                            Case "S"c 'currency seperator
                                nState = enuForexSymbolState.enuContributorSeparator
                                nFormatPos = nFormatPos + 1
                            Case "C"c 'contributor
                                nState = enuForexSymbolState.enuContributor
                                nFormatPos = nFormatPos + 1
                            Case "F"c 'forwardrate
                                nState = enuForexSymbolState.enuForwardRate
                                nFormatPos = nFormatPos + 1
                        End Select
                    Else
                        nFormatPos = nFormatPos + 1
                    End If

                Case enuForexSymbolState.enuFirstCurrency
                    'assume that the first currency is three letters
                    'Note sFirstCurr has other information like the separator etc. these are provided by the format above.
                    If nSymbolPos = nSymbolLen Then Return False


                    If Not Char.IsLetter(sVendorSymbol.Chars(nSymbolPos)) Then Return False
                    sFirstCurr += sVendorSymbol.Chars(nSymbolPos)
                    nNumChars += 1
                    nSymbolPos += 1
                    ' Currencies are fixed at three letters, and a non-letter among them fails the
                    ' parse.
                    If nNumChars = 3 Then
                        nNumChars = 0
                        nState = enuForexSymbolState.enuCurrencySeparator
                    End If

                Case enuForexSymbolState.enuCurrencySeparator
                    If nSymbolPos <> nSymbolLen Then
                        ' When a currency separator is configured, the second currency is read
                        ' only if that separator directly follows the first three letters.
                        ' Otherwise parsing returns to the format and the second currency stays
                        ' empty. With no separator configured, the second currency is read
                        ' straight after the first.
                        If sCurrencySeparator.Length > 0 Then
                            If (sVendorSymbol.Chars(nSymbolPos) = sCurrencySeparator) Then
                                nSymbolPos += 1
                                nState = enuForexSymbolState.enuSecondCurrency
                            Else
                                nState = enuForexSymbolState.enuNone
                            End If

                        Else
                            nState = enuForexSymbolState.enuSecondCurrency
                        End If


                    End If

                Case enuForexSymbolState.enuSecondCurrency
                    If nSymbolPos <> nSymbolLen Then

                        If Not Char.IsLetter(sVendorSymbol.Chars(nSymbolPos)) Then
                            ' A non-letter straight after the first currency leaves the second
                            ' currency empty. A non-letter after one or two letters of it fails
                            ' the parse.
                            If nNumChars = 0 Then
                                nState = enuForexSymbolState.enuNone
                                Continue While
                            Else
                                Return False 'make sure nlen-3 < nlen-6 chars are lett
                            End If
                        End If

                        sSecondCurr = sSecondCurr + sVendorSymbol.Chars(nSymbolPos)
                        nNumChars = nNumChars + 1
                        nSymbolPos = nSymbolPos + 1
                        If nNumChars = 3 Then

                            nNumChars = 0
                            nState = enuForexSymbolState.enuNone

                        End If

                    End If


                Case enuForexSymbolState.enuContributorSeparator
                    If Not (nSymbolPos = nSymbolLen) Then
                        If (sVendorSymbol.Chars(nSymbolPos) = sContributorSeparator) Then
                            nSymbolPos = nSymbolPos + 1
                            nState = enuForexSymbolState.enuContributor

                        Else
                            nState = enuForexSymbolState.enuNone
                        End If
                    End If

                Case enuForexSymbolState.enuContributor

                    If nSymbolPos <> nSymbolLen Then
                        If nNumChars >= 31 Then
                            Return False
                        End If

                        If Not Char.IsLetterOrDigit(sVendorSymbol.Chars(nSymbolPos)) Then
                            nNumChars = 0
                            nState = enuForexSymbolState.enuNone
                        Else
                            sContributor = sContributor + sVendorSymbol.Chars(nSymbolPos)
                            nNumChars = nNumChars + 1
                            nSymbolPos = nSymbolPos + 1

                            ' With the contributor at the very start of the symbol and no
                            ' contributor separator after it in the format, one character is taken
                            ' as the contributor and parsing moves on to the currencies. Example
                            ' with format %C%B%F: BEURUSD gives contributor B, then EUR and USD.
                            If (nSymbolPos = 1 AndAlso (sContributorSeparator.Length = 0 OrElse String.Compare(sFormat, nFormatPos, "%S", 0, 2, True) <> 0)) Then
                                nNumChars = 0
                                nState = enuForexSymbolState.enuFirstCurrency
                            End If
                        End If
                    End If

                Case enuForexSymbolState.enuForwardRate
                    'continues to keep the state as forward and add spaces to the symbol len
                    If nSymbolPos <> nSymbolLen Then
                        If nNumChars >= 31 Then
                            Return False
                        End If

                        ' Whitespace inside the forward-rate field is skipped, not stored, and the
                        ' code is capped at 31 characters.
                        If (Char.IsWhiteSpace(sVendorSymbol.Chars(nSymbolPos))) Then
                            nSymbolPos = nSymbolPos + 1
                        ElseIf Not Char.IsLetterOrDigit(sVendorSymbol.Chars(nSymbolPos)) Then
                            nState = enuForexSymbolState.enuNone

                        Else
                            sSpotForwardRateCode = sSpotForwardRateCode + sVendorSymbol.Chars(nSymbolPos)
                            nNumChars = nNumChars + 1
                            nSymbolPos = nSymbolPos + 1

                        End If

                    End If

                Case enuForexSymbolState.enuEndOfSymbol
                    Continue While
            End Select

        End While

        Return True

    End Function

    ''' <summary>
    ''' given the vendors format and symbol, returns the symbol as strings of base month, contract and suffix (added on u in IB)
    ''' and a flag to determine if it worked.
    ''' </summary>
    ''' <param name="sYear">Year might have 2 digits, normaly it has only one in the text.</param>
    ''' <returns>Returns true when success.</returns>
    ''' <remarks>
    ''' the format is %sbymn2sy where %s = .U %b = ES %y = 2009 (could b 1y, 2y, 3y, 4y) %m = H, %n = 09 (2y, called once since it goes second , .e.g 2y%m%n)
    ''' examples CA1m, IO2y1m - 09H (2009 usually) etc.
    ''' </remarks>
    Protected Function DetermineMonthYearBase( _
                                    ByVal sVendorFormat As String, _
                                    ByVal sVendorSymbol As String, _
                                    ByRef sMonth As String, _
                                    ByRef sYear As String, _
                                    ByRef sBase As String) As Boolean

        Dim sLetter As Char
        Dim bGot As Boolean
        Dim nPos As Int32
        Dim sTemp As String = sVendorSymbol
        Dim sArray() As String
        sMonth = ""
        sYear = ""

        Dim nYear As Int32
        Dim chYear As Char


        sArray = sVendorFormat.Split(","c)
        If sArray Is Nothing OrElse sArray.Length = 0 Then Return False

        ' In the forward pass, format tokens before the base token are read from the front of the
        ' symbol by advancing nPos. A Y1 token takes one character. Y2 skips one and keeps the
        ' second, Y4 skips three and keeps the fourth, and M takes one. S takes none, and any
        ' other token skips one character. The pass stops once the B token is seen. Example:
        ' format [Y1],[M],[B] with symbol 9HES gives year 9 and month H, and leaves ES.
        For i As Int32 = 0 To sArray.Length - 1
            If bGot Then Exit For

            If sTemp.Length < 1 Then Return False

            ' Each token is trimmed and loses its first and last character, so every token must
            ' carry one delimiter at each end, as in [B]. Lower-casing makes the token letters
            ' case-insensitive.
            Dim sSymbolName As String = sArray(i).Trim.Substring(1, sArray(i).Trim.Length - 2).ToLower()
            sLetter = sSymbolName(0)
            Select Case sLetter
                Case "s"c
                Case "b"c
                    bGot = True
                Case "y"c
                    chYear = sSymbolName.Chars(1)
                    nYear = CInt(chYear.ToString())
                    If nYear = 4 Then
                        If sTemp.Length < 4 Then Return False
                        nPos += 3
                    ElseIf nYear = 2 Then
                        If sTemp.Length < 2 Then Return False
                        nPos += 1
                    End If
                    sYear += sTemp(nPos)
                    nPos += 1

                Case "m"c
                    sMonth += sTemp(nPos)
                    nPos += 1
                Case Else
                    nPos += 1
            End Select

        Next

        sTemp = sTemp.Substring(nPos)

        bGot = False
        'We will start going backwards
        Dim charArray() As Char
        ' The whole format string is reversed character by character, so the tokens come out in
        ' reverse order and each token's text is reversed too. For example, [Y2] becomes ]2Y[,
        ' which reads as 2y once the outer characters are stripped. That is why this pass matches
        ' on 1, 2, 4 and n rather than on y and m.
        charArray = sVendorFormat.ToCharArray()
        Array.Reverse(charArray)
        sVendorFormat = New String(charArray)

        If sVendorFormat.Length = 0 Then Return False

        sArray = sVendorFormat.Split(","c)


        ' In the backward pass, tokens after the base token are taken from the end of the symbol.
        ' Example: format [B],[M],[Y2] with symbol ESH29 gives the tokens 2y, m, b. 2y keeps 9 and
        ' drops 29, m takes H, and the remaining ES becomes the base.
        For i As Int32 = 0 To sArray.Length - 1
            Dim sSymbolName As String = sArray(i).Trim.Substring(1, sArray(i).Trim.Length - 2).ToLower()
            If (sSymbolName.Length = 0) Then Exit For 'in order for us to not have to cuase an error on forex symbols not iin the database.
            If bGot Then Exit For
            If sTemp.Length < 1 Then Return False
            sLetter = sSymbolName(0)
            Select Case sLetter
                Case "b"c
                    bGot = True
                Case "1"c
                    If sSymbolName.Chars(1) = "y"c Then
                        sYear += sTemp(sTemp.Length - 1)
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                    End If
                Case "2"c
                    If sSymbolName.Chars(1) = "y"c Then
                        If sTemp.Length <= 2 Then Return False
                        sYear += sTemp.Substring(sTemp.Length - 1, 1)
                        sTemp = sTemp.Substring(0, sTemp.Length - 2)
                    End If
                Case "4"c
                    If sSymbolName.Chars(1) = "y"c Then
                        If sTemp.Length <= 4 Then Return False
                        sYear += sTemp.Substring(sTemp.Length - 1, 1)
                        sTemp = sTemp.Substring(0, sTemp.Length - 4)
                    End If
                Case "n"c
                    If sTemp.Length <= 2 Then Return False
                    If sSymbolName.Chars(1) = "m"c Then
                        Dim t As String = sTemp.Substring(sTemp.Length - 2, 2)
                        sTemp = sTemp.Substring(0, sTemp.Length - 2)
                        ' A two-character month (the mn token) is looked up by value in mcolMonths
                        ' and mapped back to its key.
                        sMonth += CStr(mcolMonths.Keys(mcolMonths.IndexOfValue(t)))
                    End If
                Case "m"c
                    sMonth += sTemp.Substring(sTemp.Length - 1)
                    sTemp = sTemp.Substring(0, sTemp.Length - 1)
                Case "s"c
                    sTemp = sTemp.Substring(0, sTemp.Length - 1)
                Case Else
                    ' Any other token, literals included, removes exactly one trailing character.
                    ' Each literal token is therefore taken to stand for one character of the
                    ' symbol.
                    sTemp = sTemp.Substring(0, sTemp.Length - 1)
            End Select


        Next

        sBase = sTemp
        ' Success needs a non-empty base and exactly one month character and one year character. A
        ' format with no Y or M token, or with two of either, always fails here.
        Return sBase.Length > 0 AndAlso sMonth.Length = 1 AndAlso sYear.Length = 1
    End Function

    Protected Function GetVendorSpecificSymbolFromTranslation( _
                                ByVal nVendorID As Int32, _
                                ByVal sVendorId As String, _
                                ByVal sGalvevanSymbol As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByRef sVendorSymbol As String, _
                                ByRef bFoundVendorSymbol As Boolean) As Boolean

        sVendorSymbol = sGalvevanSymbol
        ' Matches on the OT-side symbol, the vendor and the numeric symbol type, and the first row
        ' wins when several match. The function always returns True. bFoundVendorSymbol tells
        ' whether a row was found; if none was, the output keeps the input.
        Dim drRows() As DataRow = mdtTranslation.Select("GalvevanSymbol = '" & Replace(sGalvevanSymbol, "'", "''") & "' AND VendorIndex = " & nVendorID & " AND SymbolType = " & CInt(nSymbolType))
        If drRows Is Nothing OrElse drRows.Length = 0 Then
            bFoundVendorSymbol = False
            Return True
        End If
        sVendorSymbol = drRows(0).Item("VendorSymbol").ToString()
        bFoundVendorSymbol = True
        Return True
    End Function

    Protected Function GetDalrizaSpecificSymbolFromTranslation(ByVal nVendorID As Int32, ByVal sVendorSymbol As String, _
                                        ByVal nSymbolType As enuSymbolType, ByRef sGalvevanSymbol As String, ByRef bFoundGalvevanSymbol As Boolean) As Boolean
        bFoundGalvevanSymbol = False
        sGalvevanSymbol = sVendorSymbol
        ' Reverse lookup on the VendorSymbol column, with the same rules.
        Dim drRows() As DataRow = mdtTranslation.Select("VendorSymbol = '" & Replace(sVendorSymbol, "'", "''") & "' AND VendorIndex = " & nVendorID & " AND SymbolType = " & CInt(nSymbolType))
        If drRows Is Nothing OrElse drRows.Length = 0 Then
            bFoundGalvevanSymbol = False
            Return True
        End If
        sGalvevanSymbol = drRows(0).Item("GalvevanSymbol").ToString()
        bFoundGalvevanSymbol = True
        Return True
    End Function

    ''' <summary>
    ''' There can be more then 1 translated symbol translated into vendor symbol.
    ''' </summary>
    ''' <remarks>
    ''' If there were no translations we still have 1 symbol in the asGalvevanSymbol but the should b the
    ''' way they come in.
    ''' </remarks>
    Public Function GetDalrizaSpecificSymbolFromTranslation _
                (ByVal nVendorID As Int32, _
                ByVal sVendorSymbol As String, _
                ByVal nSymbolType As enuSymbolType, _
                ByRef asGalvevanSymbol() As String, _
                ByRef bFoundGalvevanSymbol As Boolean) As Boolean
        Dim sStack As String = String.Empty
        Try

            bFoundGalvevanSymbol = False

            ' Every matching row is returned. With no match, the array holds only the input
            ' symbol.
            Dim drRows() As DataRow = mdtTranslation.Select("VendorSymbol = '" & Replace(sVendorSymbol, "'", "''") & "' AND VendorIndex = " & nVendorID & " AND SymbolType = " & CInt(nSymbolType))
            If drRows Is Nothing OrElse drRows.Length = 0 Then
                ReDim asGalvevanSymbol(0)
                asGalvevanSymbol(0) = sVendorSymbol
                bFoundGalvevanSymbol = False
                Return True
            End If

            ReDim asGalvevanSymbol(drRows.Length - 1)
            For lc As Int32 = 0 To drRows.Length - 1
                asGalvevanSymbol(lc) = drRows(lc).Item("GalvevanSymbol").ToString()
            Next

            bFoundGalvevanSymbol = True
            Return True

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    Protected Function GetPrefixSuffix(ByVal sVendorFormat As String, ByVal bPrefix As Boolean, ByRef bFound As Boolean) As String

        Dim nPos As Int32 = sVendorFormat.IndexOf("%B%")

        If nPos < 0 Then
            bFound = False
            Return ""
        End If

        Dim sRet As String
        If bPrefix Then
            sRet = sVendorFormat.Substring(0, nPos)
        Else
            ' The suffix starts three characters after the match, so the % following B belongs to
            ' the marker and is not copied.
            sRet = sVendorFormat.Substring(nPos + 3)
        End If

        bFound = True
        Return sRet
    End Function

    Protected Function GetTableData(ByVal sTable As String, ByRef asCodes() As String, _
                                    ByRef asDescription() As String, ByRef nNumRec As Int32) As Boolean

        Dim rows As DataRowCollection = moConn.GetDataTable("SELECT * FROM " & sTable, "TableData").Rows

        If rows Is Nothing OrElse rows.Count = 0 Then Return False

        ' ReDim sets the upper bound, so each array has one element more than the row count and
        ' the last element stays Nothing. nNumRec holds the real count, and codes and descriptions
        ' come from the first two columns. An empty table returns False without touching the
        ' arrays.
        ReDim asCodes(rows.Count)
        ReDim asDescription(rows.Count)

        For lc As Int32 = 0 To rows.Count - 1
            asCodes(lc) = rows(lc).Item(0).ToString()
            asDescription(lc) = rows(lc).Item(1).ToString()
        Next

        nNumRec = rows.Count

        Return True
    End Function


    '--------------------------------------------------------------------------
    'Convert exchange name to vendor suffix 

    Public Function CountrySpecificSymbols(ByVal nVendorID As Int32, _
                                           ByVal sOTSymbol As String, _
                                           ByVal sCountry As String, _
                                           ByVal sExchange As String, _
                                           ByVal nType As enuSymbolType, _
                                           ByRef sCountrySymbol As String) As Boolean
        Dim sStack As String = String.Empty
        Dim bTranslated As Boolean = False

        Try
            Dim sPrefix As String
            Dim sSuffix As String
            Dim sReplacement As String
            Dim drRows() As DataRow
            Dim bSufixVsPrefixLogic As Boolean = True   'true means suffix, prefix logic, false means prefix, no suffix logic.
            Dim sVendorSymbol As String

            'select the prefix and suffix
            Dim sCriteria As String = "VendorID = " & nVendorID & _
                                      " AND CountryCode = '" & Replace(sCountry, "'", "''") & _
                                      "' AND Exchange IN ('*','" & SQLFixup(sExchange) & "')" & _
                                      " AND SymbolType = " & CInt(nType)

            sCountrySymbol = sOTSymbol
            ' sCountrySymbol starts as the OT symbol. The function returns True only when no row
            ' matched; every matched row ends with False, whether or not the symbol changed.
            drRows = mdtCountrySymbols.Select(sCriteria)

            'Are there any data in this table for the requested vendorID and Country code.
            If drRows Is Nothing OrElse drRows.Length = 0 Then
                Return True 'no transformations in table for specified country and vendor.
            End If

            ' Only the first matching row is used. When both a * row and an exact-exchange row
            ' match, whichever Select returns first applies.
            sPrefix = drRows(0).Item("Prefix").ToString()
            sSuffix = drRows(0).Item("Suffix").ToString()
            sReplacement = drRows(0).Item("Replacement").ToString()

            sVendorSymbol = sOTSymbol

            'If the prefix is not part of the sOTSymbol, BIL.AX then don't translate.
            If (sPrefix.Length > 0) Then
                ' When the prefix is already in the symbol, the symbol is not rebuilt.
                If sOTSymbol.IndexOf(sPrefix) > -1 Then
                    bSufixVsPrefixLogic = False
                    sVendorSymbol = sOTSymbol.Substring(sOTSymbol.IndexOf(sPrefix) + sPrefix.Length)
                End If
            Else
                ' With no prefix configured, the symbol is rebuilt only through the suffix branch
                ' below. Without a suffix either, only the replacement can change it.
                bSufixVsPrefixLogic = False
            End If

            'If the suffix is not part of the sOTSymbol, BIL.AX then don't translate.
            If (sSuffix.Length > 0) Then
                ' bTranslated is False at this point, so a symbol that already contains the suffix
                ' is not rebuilt either. Example: with suffix .AX, ABC.AX stays as it is and ABC
                ' becomes ABC.AX.
                If sOTSymbol.IndexOf(sSuffix) > -1 Then
                    bSufixVsPrefixLogic = bSufixVsPrefixLogic And bTranslated
                    sVendorSymbol = sVendorSymbol.Substring(0, sVendorSymbol.IndexOf(sSuffix))
                ElseIf nVendorID = REUTERSXENIT_ID Then
                    'Reuters xenit doesn't use .N or others for NYSE.
                    'The correct symbol is XOM. Any other stock listed on NYSE always have N.IYK.N for example.
                    If String.Compare(sExchange, "NYSE", True) = 0 Then
                        ' For REUTERSXENIT_ID on the exchange code tested above, symbols of up to
                        ' three characters get no suffix. Neither do four-character symbols ending
                        ' in lower-case a, b or c.
                        If sOTSymbol.Length <= 3 OrElse (sOTSymbol.Length = 4 AndAlso (sOTSymbol.EndsWith("a") OrElse sOTSymbol.EndsWith("b") OrElse sOTSymbol.EndsWith("c"))) Then
                            'If sOTSymbol has enth letters then don't add the .N for xenith.
                            bSufixVsPrefixLogic = False
                        Else
                            bSufixVsPrefixLogic = True
                        End If
                    Else
                        bSufixVsPrefixLogic = True
                    End If
                Else
                    bSufixVsPrefixLogic = True
                End If
            End If

            If bSufixVsPrefixLogic = True Then sCountrySymbol = sPrefix & sVendorSymbol & sSuffix

            'Add replacement logic for periods, dashes and so on but for all prefixes and suffixes
            If sReplacement.Length > 0 Then
                ' Replacement holds from|to, e.g. .|- turns ABC.B into ABC-B. It needs a pipe with
                ' non-empty text before it, and it applies to the whole result, prefix and suffix
                ' included.
                Dim result() As String = sReplacement.Split("|"c)
                sCountrySymbol = sCountrySymbol.Replace(result(0), result(1))
            End If

            Return False

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Function

    Public Sub GetVendorIDAndName(ByVal bGetName As Boolean, ByRef sVendorName As String, ByRef nVendorID As Int32)
        Dim sStack As String = String.Empty
        Try

            Dim drRows() As DataRow
            If bGetName = True Then
                Dim sSelection As String = "VendorID = " & nVendorID
                drRows = mdtVendorsList.Select(sSelection)
                If drRows Is Nothing OrElse drRows.Length = 0 Then Exit Sub
                ' Columns are read by position: the second is the name and the first is the ID.
                ' With no match, the ByRef value is left as passed.
                sVendorName = drRows(0).Item(1).ToString()
            Else
                Dim sSelection As String = "VendorName = '" & Replace(sVendorName, "'", "''") & "'"
                drRows = mdtVendorsList.Select(sSelection)
                If drRows Is Nothing OrElse drRows.Length = 0 Then Exit Sub
                nVendorID = CInt(drRows(0).Item(0))
            End If

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

#End Region

#Region "M Private conntract parsing"

    ''' <summary>
    ''' given the 1 digit year, Get the 4 digit year. Looks from last year up to 8 years ahead.
    ''' </summary>
    ''' <returns>4 digit year</returns>
    Private Function GetContractYear(ByVal n1DigitYear As Int32) As Int32

        Dim dCurrentDate As DateTime = Now
        Dim dTmp As DateTime
        Dim dTempDate As DateTime

        ' The window runs from one year back to eight years ahead: ten consecutive years, so each
        ' digit 0 to 9 matches exactly one year. A digit matching last year resolves to last year,
        ' not nine years on. A value outside 0 to 9 matches nothing and falls back to the current
        ' year.
        dTmp = dCurrentDate.AddYears(-1)
        Dim dEnd As DateTime = dCurrentDate.AddYears(8)
        Do While dTmp <= dEnd
            If (dTmp.Year Mod 10 = n1DigitYear) Then
                dTempDate = dTmp
                Exit Do
            End If
            dTmp = dTmp.AddYears(1)
        Loop

        ' An unmatched search leaves dTempDate at DateTime's default value, which is what this
        ' comparison with Nothing tests.
        If (dTempDate = Nothing) Then dTempDate = dCurrentDate

        Return dTempDate.Year

    End Function

#End Region

    ' --------------------------------------------------------------------------
    ' Vendor-specific methods

    Private Function BuildOptionSymbolReutersXenith(ByVal bCall As Boolean, _
                                                ByVal sOptionRoot As String, _
                                                ByVal dExpirationDate As DateTime, _
                                                ByVal fStrikePrice As Single) As String

        ' Calls use A to L and puts use M to X, indexed by expiration month.
        Static asMonthCall() As String = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L"}
        Static asMonthPut() As String = {"M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X"}

        Dim sMonth As String
        Dim sStrike As String

        If bCall Then
            sMonth = asMonthCall(dExpirationDate.Month - 1)
        Else
            sMonth = asMonthPut(dExpirationDate.Month - 1)
        End If

        ' The strike is written with three whole digits and two decimals, then the point is
        ' removed. Example: 42.5 gives 04250, and 1234.5 gives 123450.
        sStrike = String.Format("{0:000.00}", fStrikePrice).Replace(".", String.Empty)

        ' The layout is a slash, the root, the month letter, a two-digit day, a two-digit year
        ' counted from 2000, the strike, then .U. Example: root XYZ, a March call expiring on day
        ' 15 with strike 42.5 gives /XYZC15, then the year digits, then 04250.U.
        Return "/" & sOptionRoot & sMonth & String.Format("{0:00}{1:00}", dExpirationDate.Day, dExpirationDate.Year - 2000) & sStrike & ".U"

    End Function

End Class
