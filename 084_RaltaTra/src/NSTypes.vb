' Defines TypeSymbol, which identifies a traded symbol by ticker, country, exchange and type.
' TypeSymbol builds key strings, a binary form and a SQL filter from that identity, and converts
' type letters and exchange codes. TypeHistoryInfo pairs a TypeSymbol with sector names and
' bar-history details. Every TypeSymbol method except the constructor runs in a Try whose Catch
' fires only when FilterNativeException accepts the exception; it then logs the error and falls
' through, so a function returns its type's default (Nothing, 0) instead. ToBinary and FromBinary
' must stay in step field for field. TypeHistoryInfo sorts by its embedded TypeSymbol.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

#Region " NS Symbol-Related Types "

''' <summary>
''' A value type: assigning it copies the fields. Members that call Length or CompareTo on the
''' strings need them non-null, which the constructor guarantees but a default-initialized
''' TypeSymbol does not.
''' </summary>
Public Structure TypeSymbol : Implements IComparable

	Public sSymbol As String
	Public sName As String					' Standard Name (base name)
	Public sCountry As String				' Country Code
	Public sExchange As String				' Exchange (short name)
	Public sSector As String
	Public sGroup As String
	Public sSubGroup As String
	Public nType As enuSymbolType			' Type
	Public nClass As enuSymbolClass			' Class
	Public bOptionable As Boolean			' True = Optionable

	''' <summary>
	''' Null arguments become empty strings and the descriptive fields start empty, so no string
	''' field is Nothing afterwards; nClass and bOptionable keep their default values.
	''' </summary>
	Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
		Me.sSymbol = If(sSymbol, String.Empty)
		Me.sName = String.Empty
		Me.sCountry = If(sCountry, String.Empty)
		Me.sExchange = If(sExchange, String.Empty)
		Me.sSector = String.Empty
		Me.sGroup = String.Empty
		Me.sSubGroup = String.Empty
		Me.nType = nType
	End Sub

	Public Function Key() As String
		Dim sError As String = String.Empty
		Try

			' Same text as ToString: two symbols that differ only in name, sector or class produce
			' the same key.
			Key = sSymbol & ";" & sCountry & ";" & sExchange & ";" & nType

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Function TypeKey() As String
		Dim sError As String = String.Empty
		Try

			' Country and exchange are left out, so the same ticker and type on two exchanges
			' share this key.
			TypeKey = sSymbol & ";" & nType

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Function DBKey() As String
		Dim sError As String = String.Empty
		Try
			' Country, then the two-character exchange code, then the type padded to two digits,
			' then the ticker. For example, country "US", exchange "NYSE", a type whose value is 1
			' and ticker "IBM" give "USSC01IBM". An exchange name unknown to ExchangeNameToCode
			' makes this throw.
			Return sCountry & ExchangeNameToCode(sExchange) & Format(CInt(nType), "00") & sSymbol
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	''' <summary>
	''' Reads in exactly the order ToBinary writes: four strings through StringFromBinary, then the
	''' type as one byte. Sector, group, class and optionable are not stored, so they keep whatever
	''' this instance already held.
	''' </summary>
	Public Sub FromBinary(ByVal oBin As BinaryReader)
		Dim sError As String = String.Empty
		Try

			sSymbol = StringFromBinary(oBin)
			sName = StringFromBinary(oBin)
			sCountry = StringFromBinary(oBin)
			sExchange = StringFromBinary(oBin)
			nType = CType(oBin.ReadByte(), enuSymbolType)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Sub

	Public Sub ToBinary(ByVal oBin As BinaryWriter)
		Dim sError As String = String.Empty
		Try

			StringToBinary(sSymbol, oBin)
			StringToBinary(sName, oBin)
			StringToBinary(sCountry, oBin)
			StringToBinary(sExchange, oBin)
			' The type is stored as a single byte, so only enum values from 0 to 255 fit; CByte
			' raises an overflow for larger ones.
			oBin.Write(CByte(nType))

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Sub

	Public Function Size() As Integer
		Dim sError As String = String.Empty
		Try

			Dim nLenInt As Integer = 4
			Dim nByte As Byte = 0

			' Four (4 × Len of a Byte) plus the character counts of the four strings plus one for
			' the type byte. For example, "IBM", "", "US", "NYSE" give 4+3+0+2+4+1 = 14.
			Size = nLenInt * Len(nByte) + sSymbol.Length + sName.Length + sCountry.Length + sExchange.Length + Len(CByte(nType))

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Overrides Function ToString() As String
		Dim sError As String = String.Empty
		Try
			Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & nType

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	''' <summary>
	''' Only the five identity fields are copied; sector, group, subgroup, class and optionable do
	''' not reach the tSymbol.
	''' </summary>
	Public Function ToOTSymbol() As tSymbol
		Dim sError As String = String.Empty
		Dim stSymbol As tSymbol
		Try

			stSymbol.sSymbol = sSymbol
			stSymbol.sCountry = sCountry
			stSymbol.sExchange = sExchange
			stSymbol.nSymbolType = nType
			stSymbol.sName = sName

			Return stSymbol

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	''' <summary>
	''' Overwrites only the five identity fields; sector, group, subgroup, class and optionable keep
	''' their current values.
	''' </summary>
	Public Sub FromOTSymbol(ByVal tOTSymbol As tSymbol)
		Dim sError As String = String.Empty
		Try

			sSymbol = tOTSymbol.sSymbol
			sCountry = tOTSymbol.sCountry
			sExchange = tOTSymbol.sExchange
			nType = tOTSymbol.nSymbolType
			sName = tOTSymbol.sName

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Sub

	Public Function SQLFilter() As String
		Dim sError As String = String.Empty
		Try

			' Each text value passes through SQLFixup before it is quoted; the type goes in as an
			' unquoted number. With ticker "IBM", country "US", exchange "NYSE" and type value 1
			' the result is [Symbol]='IBM' AND [Country]='US' AND [Exchange]='NYSE' AND [Type]=1.
			Return String.Format("[Symbol]='{0}' AND [Country]='{1}' AND [Exchange]='{2}' AND [Type]={3}",
				SQLFixup(sSymbol), SQLFixup(sCountry), SQLFixup(sExchange), CInt(nType))

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Shared Function CharToSymbolType(ByVal cSymbolType As Char) As enuSymbolType
		Dim sError As String = String.Empty
		Try

			' Case-insensitive, so 's' and 'S' both give Stock. Both 'I' and 'X' give Index, and
			' any other character throws CNSException.
			Select Case Char.ToUpper(cSymbolType)
				Case "S"c : Return enuSymbolType.enuSymbolTypeStock
				Case "I"c : Return enuSymbolType.enuSymbolTypeIndex
				Case "M"c : Return enuSymbolType.enuSymbolTypeFund
				Case "F"c : Return enuSymbolType.enuSymbolTypeFuture
				Case "G"c : Return enuSymbolType.enuSymbolTypeForex
				Case "O"c : Return enuSymbolType.enuSymbolTypeOption
				Case "X"c : Return enuSymbolType.enuSymbolTypeIndex
				Case Else : Throw (New CNSException(enuNSError.enuInvalidArgument, "Invalid symbol type character"))
			End Select

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Shared Function SymbolTypeToChar(ByVal nSymbolType As enuSymbolType) As Char
		Dim sError As String = String.Empty
		Try

			' Select Case runs the first matching Case, so Index yields 'I'. Enum values not
			' listed throw CNSException.
			Select Case nSymbolType
				Case enuSymbolType.enuSymbolTypeStock : Return "S"c
				Case enuSymbolType.enuSymbolTypeIndex : Return "I"c
				Case enuSymbolType.enuSymbolTypeFund : Return "M"c
				Case enuSymbolType.enuSymbolTypeFuture : Return "F"c
				Case enuSymbolType.enuSymbolTypeForex : Return "G"c
				Case enuSymbolType.enuSymbolTypeOption : Return "O"c
				Case enuSymbolType.enuSymbolTypeIndex : Return "X"c
				Case Else : Throw (New CNSException(enuNSError.enuInvalidArgument, "Invalid symbol type enumeration value"))
			End Select

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Shared Function ExchangeCodeToName(ByVal sExchangeCode As String) As String
		Dim sError As String = String.Empty
		Try

			' The code is upper-cased first, so "sc" also gives NYSE; a Nothing code fails on
			' ToUpper. "PB" and "2C" both give PHLX, and ExchangeNameToCode turns PHLX back into
			' "PB". Unknown codes throw.
			Select Case sExchangeCode.ToUpper
				Case "SC" : Return "NYSE"
				Case "2G" : Return "AMEX"
				Case "PB" : Return "PHLX"
				Case "QZ" : Return "NASDAQ"
				Case "BB" : Return "NASDAQ-BB"
				Case "QV" : Return "NASDAQ-OTC"
				Case "BT" : Return "BATS"
				Case "QF" : Return "NASDAQ-MF"
				Case "2E" : Return "NASDAQ-MM"
				Case "UI" : Return "NASDAQ-UIT"
				Case "2C" : Return "PHLX"
				Case "OC" : Return "OPRA"
				Case "ZZ" : Return "INDEX"
				Case Else : Throw (New CNSException(enuNSError.enuInvalidArgument, "Unknown exchange code: " & sExchangeCode))
			End Select

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Shared Function ExchangeNameToCode(ByVal sExchangeName As String) As String
		Dim sError As String = String.Empty
		Try

			' NASDAQ-BB and OTCBB both give "BB", which ExchangeCodeToName turns back into
			' NASDAQ-BB. DBKey relies on this mapping, so a name missing here makes DBKey fail.
			Select Case sExchangeName.ToUpper
				Case "NYSE" : Return "SC"
				Case "AMEX" : Return "2G"
				Case "PHLX" : Return "PB"
				Case "NASDAQ" : Return "QZ"
				Case "NASDAQ-BB" : Return "BB"
				Case "NASDAQ-OTC" : Return "QV"
				Case "NASDAQ-MF" : Return "QF"
				Case "NASDAQ-MM" : Return "2E"
				Case "NASDAQ-UIT" : Return "UI"
				Case "BATS" : Return "BT"
				Case "OTCBB" : Return "BB"
				Case "OPRA" : Return "OC"
				Case "INDEX" : Return "ZZ"
				Case Else : Throw (New CNSException(enuNSError.enuInvalidArgument, "Unknown exchange name: " & sExchangeName))
			End Select

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Shared Function SymbolClassEnum(ByVal sClass As String) As enuSymbolClass
		Dim sError As String = String.Empty
		Try

			' Starts from enuDefault, so a Nothing or empty class string returns it unchanged.
			Dim nClass As enuSymbolClass = enuSymbolClass.enuDefault

			If (sClass IsNot Nothing) AndAlso (sClass <> String.Empty) Then
				sClass = sClass.ToUpper
				' The markers are found anywhere in the upper-cased text and combine with Or. For
				' example, "x~grp~~etf~" gives enuGroup Or enuETF.
				If (sClass.IndexOf("~GRP~") >= 0) Then nClass = nClass Or enuSymbolClass.enuGroup
				If (sClass.IndexOf("~ETF~") >= 0) Then nClass = nClass Or enuSymbolClass.enuETF
			End If

			SymbolClassEnum = nClass

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
		Dim sError As String = String.Empty
		Try

			' obj must be a boxed TypeSymbol; any other object fails this cast.
			Dim stMe As TypeSymbol = CType(obj, TypeSymbol)
			Dim nComp As Integer

			' Orders by ticker, then country, then exchange, then type, returning at the first
			' difference. String.CompareTo compares by the current culture, not ordinally.
			nComp = sSymbol.CompareTo(stMe.sSymbol) : If (nComp <> 0) Then Return nComp
			nComp = sCountry.CompareTo(stMe.sCountry) : If (nComp <> 0) Then Return nComp
			nComp = sExchange.CompareTo(stMe.sExchange) : If (nComp <> 0) Then Return nComp
			nComp = nType.CompareTo(stMe.nType) : If (nComp <> 0) Then Return nComp

			Return 0

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function

End Structure

#End Region

#Region " TypeHistoryInfo "

''' <summary>
''' Sorts by its TypeSymbol alone, so the SIC names, bar counts, dates and cached values play no
''' part in ordering.
''' </summary>
Public Structure TypeHistoryInfo : Implements IComparable

	Public tSymbol As TypeSymbol
	Public sSector As String			'--|
	Public sGroup As String				'  |--- The SIC information for this symbol.
	Public sSubGroup As String			'--/
	Public sZSector As String			'--|
	Public sZGroup As String			'  |--- Sector-relative SIC names.
	Public sZSubGroup As String			'--/
	Public sMSector As String			'--|
	Public sMGroup As String			'  |--- Relative market SIC names.
	Public sMSubGroup As String			'--/

	Public sFile As String			' For external use
	Public nNumBars As Integer
	Public dStartDate As Date
	Public dEndDate As Date
	Public tLastBar As TypeQuote
	Public fPrevClose As Single
	Public sInverseSymbol As String
	Public fBeta As Single			' Performance: Cached beta value

	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
		Dim sError As String = String.Empty
		Try

			' Accepts a TypeHistoryInfo, a bare TypeSymbol or a ticker string. The string case
			' compares only the ticker, which is TypeSymbol's first sort key, so it agrees with
			' the full ordering on that key.
			If TypeOf (obj) Is TypeHistoryInfo Then
				Return tSymbol.CompareTo(CType(obj, TypeHistoryInfo).tSymbol)
			ElseIf TypeOf (obj) Is TypeSymbol Then
				Return tSymbol.CompareTo(CType(obj, TypeSymbol))
			Else
				' Any object that is neither of the two structures nor a String fails DirectCast.
				Return tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine &
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try
	End Function
End Structure

#End Region
