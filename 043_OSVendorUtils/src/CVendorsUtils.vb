' Wraps a vendor symbol translation database in one COM-visible object that callers share through
' a reference count. GetInstance creates or reuses the shared object and counts each caller.
' ReleaseInstance undoes one count and disposes everything when the count reaches zero.
' InitDatabase opens the database and remembers its path. Each lookup first calls InitDBInternal,
' so a database closed by Dispose is reopened from that path. When the database is unreachable,
' lookups return the symbol they were given, False or 0; exceptions the native-exception filter
' accepts are logged and swallowed, and the call returns its type's default value.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports OSUtility.modUtilityMain

''' <summary>
''' COM clients see this class under the class and interface IDs also kept in modGuids.
''' </summary>
<ComClass("A53AFB7F-1FF8-404F-B171-9DA68EA526FA", "9F61E785-253C-46A1-8727-E04B97676EDC")> Public Class CVendorsUtils
	''' <summary>
	''' The shared object handed out by GetInstance; Dispose clears it so the next GetInstance
	''' builds a new one.
	''' </summary>
	Private Shared moInstance As CVendorsUtils
	''' <summary>
	''' Number of GetInstance calls not yet matched by ReleaseInstance; it is reset to 0 only when a
	''' new instance is created.
	''' </summary>
	Private Shared mnRefCount As Integer
	''' <summary>
	''' The open database; Nothing before InitDatabase succeeds and after Dispose.
	''' </summary>
	Private moVendorDB As CVendorDB
	''' <summary>
	''' Becomes True only after Open returns without an exception; Dispose sets it back to False but
	''' leaves msPath as it is.
	''' </summary>
	Private mbDBInitialized As Boolean
	''' <summary>
	''' Path of the last database opened successfully; empty until then, and InitDBInternal uses it
	''' to reopen after Dispose.
	''' </summary>
	Private msPath As String = String.Empty
	
	
	Public ReadOnly Property RefCount() As Integer
		Get
			
			Dim sSource As String = String.Empty
			
			Try 
				
				RefCount = mnRefCount
				
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                   ' Only exceptions for which FilterNativeException returns True reach this
                   ' handler; others propagate to the caller. The log gets the managed stack
                   ' followed by the text in sSource after the filter ran. The same pattern is
                   ' used in every member below.
                   LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
				                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
			End Try
			
		End Get
	End Property
	
	Public ReadOnly Property SymbolsDBCountry() As String
		Get
			
			Dim sSource As String = String.Empty
			
			Try 
				
				' Comes from the global goTradePeriodMgr; the vendor database is not involved.
				SymbolsDBCountry = goTradePeriodMgr.SymbolsDBCountry
				
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                   LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
				                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
			End Try
			
		End Get
	End Property
	
	Public Function GetExchangeCountry(ByVal sExchange As String) As String
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim sCountry As String = goTradePeriodMgr.GetExchangeCountry(sExchange)
			
			' VB's = treats Nothing and "" as equal, so an exchange that yields either falls back
			' to the symbols database country.
			If sCountry = String.Empty Then sCountry = goTradePeriodMgr.SymbolsDBCountry
			
			GetExchangeCountry = sCountry
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		End Try
		
	End Function
	
	
	Public Sub InitDatabase(ByVal sDatabasePath As String)
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Once initialized, later calls are ignored even with a different path; Dispose must
			' run first to switch databases.
			If mbDBInitialized Then Exit Sub
			If System.IO.File.Exists(sDatabasePath) = False Then
				
				Log("Vendors database {0} not found, trying to use the default one...", sDatabasePath)
				
				' Fallback file under the user's application path, used only when the requested
				' file is missing.
				Dim sDefVendDB As String = UserAppPath + "\Database\Vendors.otd"
				If System.IO.File.Exists(sDefVendDB) = False Then
					Log("Default vendors database {0} not found.", sDefVendDB)
					' Thrown inside the Try, so if the filter accepts it, it is only logged and
					' the object stays uninitialized; lookups then return their inputs.
					Throw New ApplicationException("Vendor translation database " + sDatabasePath + " not found and can't find the default neither.")
				Else
					Log("Using default vendors database {0}.", sDefVendDB)
					sDatabasePath = sDefVendDB
				End If
				
			End If
			
			' Closes a database left from an earlier attempt whose Open threw before
			' mbDBInitialized was set.
			If Not (moVendorDB Is Nothing) Then
				moVendorDB.Dispose()
				moVendorDB = Nothing
			End If
			
			moVendorDB = New CVendorDB(sDatabasePath)
			
			If moVendorDB Is Nothing Then
				
				Log("Failed creating vendors db")
				Exit Sub
				
			End If
			
			moVendorDB.Open()
			
			' Path and flag are recorded only after Open returns, so a failed Open leaves msPath
			' at its previous value for InitDBInternal to retry.
			msPath = sDatabasePath
			mbDBInitialized = True
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Sub
	
	Public Function ReOpenSymbolTranslationTable() As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Does not go through InitDBInternal, so after Dispose this returns False instead of
			' reopening.
			If Not (moVendorDB Is Nothing) Then
				ReOpenSymbolTranslationTable = moVendorDB.ReOpenSymbolTranslationTable()
			Else
				ReOpenSymbolTranslationTable = False
			End If
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Forwards to the module routine of the same name; this wrapper adds only the
			' exception filter.
			EldeLin.modOTError.InitError(sPath, sLogFileName)
			
			Exit Sub
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		End Try
		
	End Sub
	
	Public Sub ReleaseInstance()
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Example: after three GetInstance calls the count is 3, and the third ReleaseInstance
			' takes it to 0 and disposes; the <= also covers extra releases.
			mnRefCount = mnRefCount - 1
			If mnRefCount <= 0 Then Dispose()
			
			Exit Sub
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		End Try
		
	End Sub
	
	Public Sub Dispose()
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Runs whatever the reference count. Holders of the old object keep a reference whose
			' lookups reopen the database lazily from msPath.
			If Not (moVendorDB Is Nothing) Then
				moVendorDB.Dispose()
				moVendorDB = Nothing
			End If
			
			moInstance = Nothing
			mbDBInitialized = False
			
			Exit Sub
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Sub
	
	Public Function VendorSymbol(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) As String
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim sVendorSymbol As String = ""
			
			' VendorSymbolEx repeats this check; here it returns the input symbol early.
			If Not InitDBInternal() Then
				VendorSymbol = sOTsymbol
				Return VendorSymbol
			End If
			
			' The base symbol that VendorSymbolEx returns through its last argument is discarded.
			VendorSymbol = VendorSymbolEx(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sVendorSymbol)
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function VendorSymbolEx(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByRef sVendorBaseSymbol As String) As String
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim sVendorSymbol As String = ""
			
			' Case-insensitive test: an exchange such as "London Stock Exchange" or "ftse"
			' overrides the caller's country with "GB". sExchange and sVendorID must not be
			' Nothing, since members are called on them.
			If sExchange.ToUpper.Contains("LONDON") OrElse sExchange.ToUpper.Contains("FTSE") Then
				sCountry = "GB"
			End If
			
			sVendorSymbol = sOTsymbol
			' Both outputs start as the input symbol, so every early return still leaves
			' sVendorBaseSymbol set.
			sVendorBaseSymbol = sOTsymbol
			
			If Not InitDBInternal() Then
				VendorSymbolEx = sVendorSymbol
				Return VendorSymbolEx
			End If
			
			' A negative ID means no ID: it is looked up from the name, and with neither given the
			' input symbol is returned.
			If nVendorID < 0 Then
				If sVendorID.Length = 0 Then
					Log(" no vendor id/name infor")
					VendorSymbolEx = sVendorSymbol
					Return VendorSymbolEx
				Else
					moVendorDB.GetVendorIDAndName(False, sVendorID, nVendorID)
				End If
			End If
			
			If moVendorDB Is Nothing Then
				Log("Vendor Db is nothing")
				VendorSymbolEx = sVendorSymbol
				Exit Function
			End If
			
			' Code in this class passes False to find the ID from a name and True to find the name
			' when it is empty.
			If sVendorID.Length = 0 Then
				moVendorDB.GetVendorIDAndName(True, sVendorID, nVendorID)
			End If
			
			' When translation fails, both outputs go back to the input symbol and any partial
			' database output is discarded.
			If Not moVendorDB.VendorSymbol(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sVendorBaseSymbol, sVendorSymbol) Then
				sVendorSymbol = sOTsymbol
				sVendorBaseSymbol = sOTsymbol
			End If
			
			' Country-specific rules run on the translated symbol, or on the input when
			' translation failed, and write back into the same variable.
			moVendorDB.CountrySpecificSymbols(nVendorID, sVendorSymbol, sCountry, sExchange, nType, sVendorSymbol)
			
			VendorSymbolEx = sVendorSymbol
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GalvevanSymbol(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) As String
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim sGalvevanSymbol As String = ""
			
			If Not InitDBInternal() Then
				GalvevanSymbol = sOTsymbol
				Return GalvevanSymbol
			End If
			
			If nVendorID < 0 Then
				If sVendorID.Length = 0 Then
					GalvevanSymbol = sOTsymbol
					Return GalvevanSymbol
				Else
					' Goes through this class's GetVendorIDAndName; unlike VendorSymbolEx there is
					' no "GB" override, no country-specific step and no base symbol.
					GetVendorIDAndName(False, sVendorID, nVendorID)
				End If
			End If
			
			If sVendorID.Length = 0 Then
				GetVendorIDAndName(True, sVendorID, nVendorID)
			End If
			
			If Not moVendorDB.GalvevanSymbol(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sGalvevanSymbol) Then
				sGalvevanSymbol = sOTsymbol
			End If
			
			GalvevanSymbol = sGalvevanSymbol
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function ParseForexSymbol(ByVal sOTsymbol As String, ByRef sFirstCurrency As String, ByRef sSecondCurrency As String, ByRef sContributor As String, ByRef sSpot As String) As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Outputs are cleared first, so when the database is unreachable the caller gets empty
			' strings.
			sFirstcurrency = ""
			sSecondcurrency = ""
			sContributor = ""
			sSpot = ""
			
			If Not InitDBInternal() Then
				ParseForexSymbol = False
				Return ParseForexSymbol
			End If
			
			If Not moVendorDB.ParseOTForexSymbol(sOTsymbol, sFirstcurrency, sSecondcurrency, sContributor, sSpot) Then
				ParseForexSymbol = False
				Exit Function
			Else
				ParseForexSymbol = True
			End If
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GalvevanSymbol_Forex(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sSymbol As String, ByVal sDefaultContributor As String, ByVal sDefaultContract As String) As String
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' The input symbol is returned when the database or the vendor cannot be resolved;
			' otherwise the database result is returned as is, with no fallback.
			Dim sGalvevanSymbol As String = sSymbol
			
			If Not InitDBInternal() Then
				GalvevanSymbol_Forex = sGalvevanSymbol
				Return GalvevanSymbol_Forex
			End If
			
			If nVendorID < 0 Then
				If sVendorID.Length = 0 Then
					GalvevanSymbol_Forex = sGalvevanSymbol
					Return GalvevanSymbol_Forex
				Else
					GetVendorIDAndName(False, sVendorID, nVendorID)
				End If
			End If
			
			If sVendorID.Length = 0 Then
				GetVendorIDAndName(True, sVendorID, nVendorID)
			End If
			
			sGalvevanSymbol = moVendorDB.GalvevanSymbol_Forex(nVendorID, sVendorID, sSymbol, sDefaultContributor, sDefaultContract)
			
			GalvevanSymbol_Forex = sGalvevanSymbol
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GetForexContributors(ByRef asCode() As String, ByRef asDescription() As String) As Integer
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim nCount As Integer = 0
			
			If Not InitDBInternal() Then
				GetForexContributors = 0
				Return GetForexContributors
			End If
			
			' The database fills both arrays and reports the entry count through nCount, which
			' becomes the return value.
			moVendorDB.GetForexContributors(asCode, asDescription, nCount)
			
			GetForexContributors = nCount
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GetForexSpotForwardRateCodes(ByRef asCode() As String, ByRef asDescription() As String) As Integer
		
		Dim sSource As String = String.Empty
		
		Try 
			
			Dim nCount As Integer = 0
			
			If Not InitDBInternal() Then
				GetForexSpotForwardRateCodes = 0
				Return GetForexSpotForwardRateCodes
			End If
			
			moVendorDB.GetForexSpotForwardRateCodes(asCode, asDescription, nCount)
			
			GetForexSpotForwardRateCodes = nCount
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GetExchangeSuffixes(ByVal nVendorId As Integer, ByRef colExchangeSuffixes As Dictionary(Of String, Dictionary(Of String, String))) As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			
			If Not InitDBInternal() Then
				GetExchangeSuffixes = false
				Return GetExchangeSuffixes
			End If
			
			' The database fills the nested dictionary for this vendor and its result is passed
			' through unchanged.
			GetExchangeSuffixes = moVendorDB.GetExchangeSuffixes(nVendorId, colExchangeSuffixes)
			
			Return GetExchangeSuffixes
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Shared Function GetInstance() As CVendorsUtils
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' Example: the first call creates the object and sets the count to 1; a second call
			' returns the same object with count 2. After Dispose, the next call starts again at
			' 1.
			If moInstance Is Nothing Then
				moInstance = New CVendorsUtils()
				
				mnRefCount = 0
			End If
			
			mnRefCount = mnRefCount + 1
			
			GetInstance = moInstance
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GetInstanceVB60() As CVendorsUtils
		
		Dim sSource As String = String.Empty
		
		Try 
			
			' An instance member lets COM clients, which cannot call shared members, reach the
			' shared object; it also adds one to the count, so each call should be paired with
			' ReleaseInstance.
			GetInstanceVB60 = GetInstance
			
               Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Sub GetVendorIDAndName(ByVal bGetName As Boolean, ByRef sVendorID As String, ByRef nVendorID As Integer)
		
		Dim sSource As String = String.Empty
		
		Try 
			' With no database, both ByRef arguments are left unchanged.
			If Not InitDBInternal() Then
				Exit Sub
			End If
			
			moVendorDB.GetVendorIDAndName(bGetName, sVendorID, nVendorID)
			
			Exit Sub
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Sub
	
	Public Function IsVendorDBEmpty() As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			' Reports only whether a database object exists, not whether it holds records; also
			' True after Dispose.
			If moVendorDB Is Nothing Then
				IsVendorDBEmpty = True
				Exit Function
			Else
				IsVendorDBEmpty = False
			End If
			
               Exit Function
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Private Function InitDBInternal() As Boolean
		
		' Three cases: already open returns True; never opened (msPath empty) returns False;
		' opened before and disposed since reopens from msPath and reports whether that worked.
		' Exceptions are handled inside InitDatabase, not here.
		If mbDBInitialized Then
			
			InitDBInternal = True
			
		ElseIf msPath.Length = 0
			
			InitDBInternal = False
			
		Else
			
			InitDatabase(msPath)
			
			InitDBInternal = mbDBInitialized
			
		End If
		
	End Function
	
	Public Function InsertRecordsIntoSymbolsTranslation(ByVal sSQL As String) As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			' The SQL text goes to the database unchanged; InitDBInternal is not called, so the
			' database must already be open.
			InsertRecordsIntoSymbolsTranslation = moVendorDB.InsertRecordIntoSymbolsTranslationTable(sSQL)
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
	Public Function GetDalrizaSymbolFromTranslation(ByVal nVendorID As Integer, ByVal sVendorSymbolBase As String, ByVal nSymbolType As enuSymbolType, ByRef asGalvevanSymbols() As String) As Boolean
		
		Dim sSource As String = String.Empty
		
		Try 
			Dim bFound As Boolean
			' For vendor ID 14, a leading "/" is dropped, e.g. "/ABC" becomes "ABC".
			If nVendorID = 14 AndAlso sVendorSymbolBase.StartsWith("/") Then
				sVendorSymbolBase = sVendorSymbolBase.Substring(1)
			End If
			' The database must already be open here too, since InitDBInternal is not called.
			moVendorDB.GetDalrizaSpecificSymbolFromTranslation(nVendorID, sVendorSymbolBase, nSymbolType, asGalvevanSymbols, bFound)
			
			If Not bFound Then
				' Returning False always comes with a Nothing array.
				asGalvevanSymbols = Nothing
				GetDalrizaSymbolFromTranslation = False
				Exit Function
			End If
			
			Dim i As Integer
			' Each symbol is cut at its first underscore, e.g. "ABC_X1" becomes "ABC"; symbols
			' without one stay as they are.
			For i = 0 To asGalvevanSymbols.Length - 1
				If asGalvevanSymbols(i).IndexOf("_") >= 0 Then
					asGalvevanSymbols(i) = asGalvevanSymbols(i).Substring(0, asGalvevanSymbols(i).IndexOf("_"))
				End If
			Next
			
			GetDalrizaSymbolFromTranslation = True
			
			Exit Function
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + 
			                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sSource, False)
		Finally
			
		End Try
		
	End Function
	
End Class
