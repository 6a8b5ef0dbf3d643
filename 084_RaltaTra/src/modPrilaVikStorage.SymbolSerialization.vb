' Writes TypeSymbol values and arrays to a BinaryWriter or an XmlTextWriter, and converts
' data-feed symbols to the database's form. The array writers call the single-symbol writers in
' index order. The four On Error writers turn any failure into a CNSException that carries the
' original error as its inner exception. The XML element names come from the XMLTAG constants, and
' a symbol's type is written as XLSSymbolType's text.
Option Strict On
Option Explicit On

Imports System.IO
Imports EldeLin

Partial Public Module modPrilaVikStorage

#Region " TypeSymbol Serialization "

	Public Sub SymbolsToBinary(ByVal aSymbols() As TypeSymbol, ByVal oBin As BinaryWriter)
		On Error GoTo ErrorHandler

		Dim nCount As Integer, nIndex As Integer

		nCount = CInt(aSymbols.Length)
		' The Int32 count goes first so a reader knows how many entries follow. A Nothing array
		' fails on Length and surfaces as a CNSException.
		oBin.Write(nCount)
		For nIndex = 0 To nCount - 1
			SymbolToBinary(aSymbols(nIndex), oBin)
		Next nIndex

Done:
		Exit Sub

ErrorHandler:

		Throw (New CNSException(enuNSError.enuBinSerialError, "Error going to binary", Err.GetException()))

	End Sub

	Public Sub SymbolToBinary(ByVal tSymbol As TypeSymbol, ByVal oBin As BinaryWriter)
		On Error GoTo ErrorHandler

		tSymbol.ToBinary(oBin)

Done:
		Exit Sub

ErrorHandler:

		Throw (New CNSException(enuNSError.enuBinSerialError, "Error going to binary", Err.GetException()))

	End Sub

	Public Sub SymbolsToXML(ByVal aSymbols() As TypeSymbol, ByVal oXML As Xml.XmlTextWriter)
		On Error GoTo ErrorHandler

		Dim nIndex As Integer

		' Nothing writes an EmptySymbols element, while an empty array writes a Symbols element
		' with no children, so a reader can tell the two apart.
		If (aSymbols Is Nothing) Then

			oXML.WriteStartElement(XMLTAG_EMPTY_SYMBOLS_ARRAY)
			oXML.WriteEndElement()

		Else

			oXML.WriteStartElement(XMLTAG_SYMBOLS_ARRAY)
			For nIndex = 0 To aSymbols.Length - 1
				SymbolToXML(aSymbols(nIndex), oXML)
			Next nIndex
			oXML.WriteEndElement()

		End If

Done:
		Exit Sub

ErrorHandler:

		Throw (New CNSException(enuNSError.enuXMLSerialError, "Error going to XML", Err.GetException()))

	End Sub

	Public Sub SymbolToXML(ByVal tSymbol As TypeSymbol, ByVal oXML As Xml.XmlTextWriter)
		On Error GoTo ErrorHandler

		' The children are written in the order Ticker, Country, Exchange, Type, Name. Type holds
		' XLSSymbolType's text, not the enum number.
		oXML.WriteStartElement(XMLTAG_ENTRY)
		XMLTaggedData(oXML, XMLTAG_SYMBOL, tSymbol.sSymbol)
		XMLTaggedData(oXML, XMLTAG_COUNTRY, tSymbol.sCountry)
		XMLTaggedData(oXML, XMLTAG_EXCHANGE, tSymbol.sExchange)
		XMLTaggedData(oXML, XMLTAG_TYPE, XLSSymbolType(tSymbol.nType))
		XMLTaggedData(oXML, XMLTAG_NAME, tSymbol.sName)
		oXML.WriteEndElement()

Done:
		Exit Sub

ErrorHandler:

		Throw (New CNSException(enuNSError.enuXMLSerialError, "Error going to XML", Err.GetException()))

	End Sub

#End Region

End Module

Partial Public Module modPrilaVikStorage
	' Element names of the symbols XML (SymbolsToXML, SymbolToXML).
	Public Const XMLTAG_SYMBOLS_ARRAY As String = "Symbols"
	Public Const XMLTAG_EMPTY_SYMBOLS_ARRAY As String = "EmptySymbols"
	Public Const XMLTAG_ENTRY As String = "Symbol"
	Public Const XMLTAG_SYMBOL As String = "Ticker"
	Public Const XMLTAG_COUNTRY As String = "Country"
	Public Const XMLTAG_EXCHANGE As String = "Exchange"
	Public Const XMLTAG_TYPE As String = "Type"
	Public Const XMLTAG_NAME As String = "Name"

	''' <summary>Writes one element holding a text value.</summary>
	Public Sub XMLTaggedData(ByVal oXML As Xml.XmlTextWriter, ByVal sTag As String, ByVal sValue As String)
		' A Nothing value writes an empty element instead of failing.
		oXML.WriteElementString(sTag, If(sValue, String.Empty))
	End Sub

	''' <summary>A symbol type as the symbols XML writes it: its list name (Stocks, Funds...).</summary>
	Public Function XLSSymbolType(ByVal nType As enuSymbolType) As String
		Return SymbolTypeToListEx(nType)
	End Function
End Module

Partial Public Module modPrilaVikStorage
	''' <summary>
	''' A symbol as the data feed writes it, in the database's form: a continuous futures contract ("/ES" or "ES.CC")
	''' becomes "ES..", an OSI option symbol the Dalriza option symbol; anything else is unchanged.
	''' </summary>
	Public Function SymbolPrimateToDalriza(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As String
		' A futures symbol converts only when it is a continuous contract; every option symbol
		' goes through the OSI converter. Non-continuous futures and all other types fall through
		' unchanged.
		If nSymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso IsPrimateContinuousContract(sSymbol) Then
			Return GetPrimateContinuousContractBase(sSymbol) & ".."
		ElseIf nSymbolType = enuSymbolType.enuSymbolTypeOption Then
			Return OSUtility.modOptionsUtils.OptionSymbolOSIToDalriza(sSymbol)
		End If
		Return sSymbol
	End Function
End Module
