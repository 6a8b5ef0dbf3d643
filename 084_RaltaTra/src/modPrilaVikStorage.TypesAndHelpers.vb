' Holds the shared enums and constants for a file-based price store, plus stateless helpers that
' other code calls for those jobs. The helpers map between symbol types and list names, folder
' paths, display names and file-type names, and write and read byte-length-prefixed strings with
' BinaryWriter and BinaryReader. They also convert between bar arrays and parallel price arrays,
' look up bars by date and merge update bars onto stored history. The rest test symbol text
' against fixed patterns. The module has no fields, so calls share no state and need no order.
' Every member wraps its body in the same Try with a filtered Catch: when FilterNativeException
' accepts the exception, it is logged through LogError with the stack and sNativeInfo and a
' function returns its type's default value; otherwise the exception reaches the caller.
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Public Module modPrilaVikStorage
#Region "Enums, Types, Consts"

#Region "Delegates"
  ''' <summary>
  ''' Callback signatures only: a Sub taking a Boolean, a Sub taking an Integer, a parameterless
  ''' Function returning Boolean, and a Sub taking a String; any method with a matching signature
  ''' can be passed where one of these types is expected.
  ''' </summary>
  Public Delegate Sub DelegateEnableCancel(ByVal bEnable As Boolean)
  Public Delegate Sub DelegateProgress(ByVal nProgress As Integer)
  Public Delegate Function DelegateIsCancelled() As Boolean
  Public Delegate Sub DelegateStatus(ByVal sStatus As String)
#End Region

#Region "Enums"
  ''' <summary>
  ''' enuEntireData (3) is numerically the bitwise Or of enuDownloadedData (1) and
  ''' enuHistoricalCDData (2).
  ''' </summary>
  Public Enum enuCorruptedData
    enuNotCorrupted = 0
    enuDownloadedData = 1
    enuHistoricalCDData = 2
    enuEntireData = 3
  End Enum

  ''' <summary>
  ''' Backed by Short, like enuSubscriptionTerm and enuPriceType, so a value takes two bytes when
  ''' stored through its underlying type.
  ''' </summary>
  Public Enum enuSubscriptionType As Short
    enuNone = 0
    enuPatternScans = 1
    enuSqueezeTrigger = 2
  End Enum

  Public Enum enuSubscriptionTerm As Short
    enuNone = 0
    enuAll = 1
    enuLongTerm = 2
    enuShortTerm = 3
  End Enum

  ''' <summary>
  ''' Values from enuSplit (8) upward are single bits that combine with Or; enuHighLow through
  ''' enuZero (1 to 4) are consecutive codes, so 3 is enuNegative and not enuHighLow Or enuSpike.
  ''' </summary>
  Public Enum enuPriceError
    enuNone = 0
    enuHighLow = 1
    enuSpike = 2
    enuNegative = 3
    enuZero = 4
    enuSplit = 8
    enuDupBar = 16
    enuTimeGap = 32
    enuPrcChange = 64
  End Enum

  ''' <summary>
  ''' Bit flags selecting bar fields; combine with Or and test with And, e.g. enuHigh Or enuLow = 6.
  ''' </summary>
  Public Enum enuPriceMask
    enuNone = 0
    enuOpen = 1
    enuHigh = 2
    enuLow = 4
    enuClose = 8
    enuVolume = 16
    enuOpenInterest = 32

    ''' <summary>
    ''' 1 + 2 + 4 + 8 = 15, the four price fields.
    ''' </summary>
    enuAllPrices = enuOpen + enuHigh + enuLow + enuClose
    ''' <summary>
    ''' 15 + 16 + 32 = 63, every field bit.
    ''' </summary>
    enuAll = enuAllPrices + enuVolume + enuOpenInterest
  End Enum

  ''' <summary>
  ''' FileTypeToString and StringToFileType translate these to and from text; enuDatabaseUpdate,
  ''' enuSubscriptions and enuGenericUpdate have no text form there, so FileTypeToString throws for
  ''' them and StringToFileType never returns them.
  ''' </summary>
  Public Enum enuFileType
    enuQuote = 1
    enuSplits = 2
    enuCorrections = 3
    enuHistory = 4
    enuSymbolInfo = 5
    enuFundamental = 6
    enuFunCriteria = 7
    enuFunIndustryGroup = 8
    enuFunLists = 9
    enuFunFolders = 10
    enuDatabaseUpdate = 11
    enuSymbolInfoV2 = 12
    enuSQLCommands = 13
    enuFileCommands = 14
    enuCacheCorrections = 15
    enuGroupTrader = 16
    enuSubscriptions = 17
    enuDividends = 18
    enuGenericUpdate = 19
    enuFundamentalsHistory = 20
  End Enum

  Public Enum enuLanraFentatus
    enuNotInstalled = 0
    enuJustInstalled = 1
    enuInstallationCorrupted = 2
    enuNotEntitled = 3
    enuOK = 4
  End Enum

  ''' <summary>
  ''' SymbolTypeToPriceType picks one of these for each symbol type, with enuOHLC (0) as its
  ''' fallback.
  ''' </summary>
  Public Enum enuPriceType As Short
    enuOHLC = 0
    enuClose = 1
    enuOptionableStats = 2
    enuOptionQuote = 3
    enuOptionableStatsV2 = 4
  End Enum
#End Region

#Region "Constants"
  ''' <summary>
  ''' The numeric format versions are typed Short, while the CA, FUN and GENERIC versions below are
  ''' String constants inferred from their literals.
  ''' </summary>
  Public Const QUOTES_FILE_VERSION As Short = 2
  Public Const CORR_FILE_VERSION As Short = 3
  Public Const SPLITS_FILE_VERSION As Short = 2
  Public Const CA_FILE_VERSION = "2005.1"
  Public Const FUN_FILE_VERSION = "2005.1"
  Public Const GENERIC_FILE_VERSION = "2010.1"
  Public Const HIST_FILE_VERSION As Short = 2
  ''' <summary>
  ''' Two-digit month, two-digit day, four-digit year; in a DateTime custom format the '/' is the
  ''' culture's date separator, so output differs under cultures that use another separator.
  ''' </summary>
  Public Const DATE_FORMAT As String = "MM/dd/yyyy"
#End Region

#End Region

#Region "Dates"
  ''' <summary>
  ''' INVALID_DATE and MIN_DATE hold the same value, so no comparison can tell them apart; both
  ''' differ from DateTime.MinValue.
  ''' </summary>
  Public Const INVALID_DATE As DateTime = #1/1/1900#
  Public Const MIN_DATE As DateTime = #1/1/1900#

#End Region

#Region "Helper Functions"
  ''' <summary>
  ''' Folds the broad equity types into one list name: stock, index, group, commodity and composite
  ''' all give "Stocks", where SymbolTypeToListEx gives most of them their own name. An unmapped
  ''' type throws into the filtered Catch, and if the filter accepts it the call logs and returns
  ''' Nothing.
  ''' </summary>
  Public Function SymbolTypeToList(ByVal nType As enuSymbolType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nType
        Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeGroup, enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeComposite
          Return "Stocks"
        Case enuSymbolType.enuSymbolTypeFund
          Return "Funds"
        Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFuture
          Return "Futures"
        Case enuSymbolType.enuSymbolTypeForex
          Return "FOREX"
        Case enuSymbolType.enuSymbolTypeOption
          Return "Options"
        Case enuSymbolType.enuSymbolTypeOptionableEquity
          Return "Optionables"
        Case enuSymbolType.enuSymbolTypeOptionableEquityV2
          Return "OptionablesV2"
        Case Else
          Throw New Exception("Invalid symbol type.")
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' One name per type, matching the keys SymbolListToTypeEx accepts, so enuSymbolTypeIndex goes to
  ''' "Indexes" and back to enuSymbolTypeIndex. enuSymbolTypeCommodity has no case here and throws,
  ''' although SymbolListToTypeEx does accept "COMMODITIES".
  ''' </summary>
  Public Function SymbolTypeToListEx(ByVal nType As enuSymbolType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nType
        Case enuSymbolType.enuSymbolTypeStock
          Return "Stocks"
        Case enuSymbolType.enuSymbolTypeIndex
          Return "Indexes"
        Case enuSymbolType.enuSymbolTypeFund
          Return "Funds"
        Case enuSymbolType.enuSymbolTypeFuture
          Return "Futures"
        Case enuSymbolType.enuSymbolTypeGroup
          Return "Groups"
        Case enuSymbolType.enuSymbolTypeComposite
          Return "CustomGroups"
        Case enuSymbolType.enuSymbolTypeForex
          Return "FOREX"
        Case enuSymbolType.enuSymbolTypeOption
          Return "Options"
        Case enuSymbolType.enuSymbolTypeOptionableEquity
          Return "Optionables"
        Case enuSymbolType.enuSymbolTypeOptionableEquityV2
          Return "OptionablesV2"
        Case Else
          Throw New Exception("Invalid symbol type.")
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Matching is case-insensitive through ToUpper, so "stocks" and "Stocks" both match, and a
  ''' Nothing argument fails at ToUpper. "INDEXES" and "GROUPS" return enuSymbolTypeStock here, so a
  ''' round trip through SymbolTypeToListEx and this function turns indexes and groups into stocks;
  ''' SymbolListToTypeEx keeps them apart.
  ''' </summary>
  Public Function SymbolListToType(ByVal sList As String) As enuSymbolType
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case sList.ToUpper()
        Case "STOCKS"
          Return enuSymbolType.enuSymbolTypeStock
        Case "INDEXES"
          Return enuSymbolType.enuSymbolTypeStock
        Case "FUNDS"
          Return enuSymbolType.enuSymbolTypeFund
        Case "FUTURES"
          Return enuSymbolType.enuSymbolTypeFuture
        Case "OPTIONS"
          Return enuSymbolType.enuSymbolTypeOption
        Case "OPTIONABLES"
          Return enuSymbolType.enuSymbolTypeOptionableEquity
        Case "OPTIONABLESV2"
          Return enuSymbolType.enuSymbolTypeOptionableEquityV2
        Case "GROUPS"
          Return enuSymbolType.enuSymbolTypeStock
        Case "FOREX"
          Return enuSymbolType.enuSymbolTypeForex
        Case Else
          Throw New Exception("Invalid symbol type.")
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Broader parser that accepts folder-style aliases as well as the names SymbolTypeToListEx
  ''' produces, so a path from SymbolTypeToPath such as "Options\Optionables" parses back to
  ''' enuSymbolTypeOptionableEquity, and "Options\Contracts" to enuSymbolTypeOption.
  ''' </summary>
  Public Function SymbolListToTypeEx(ByVal sList As String) As enuSymbolType
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case sList.ToUpper()
        Case "STOCKS", "ETFS"
          Return enuSymbolType.enuSymbolTypeStock
        Case "INDEXES"
          Return enuSymbolType.enuSymbolTypeIndex
        Case "FUNDS"
          Return enuSymbolType.enuSymbolTypeFund
        Case "FUTURES", "CONTRACTS", "CONTINUOUS CONTRACTS"
          Return enuSymbolType.enuSymbolTypeFuture
        Case "OPTIONS", "OPTIONS\CONTRACTS"
          Return enuSymbolType.enuSymbolTypeOption
        Case "OPTIONABLES", "OPTIONS\OPTIONABLES"
          Return enuSymbolType.enuSymbolTypeOptionableEquity
        Case "OPTIONABLESV2", "OPTIONS\OPTIONABLESV2"
          Return enuSymbolType.enuSymbolTypeOptionableEquityV2
        Case "COMMODITIES"
          Return enuSymbolType.enuSymbolTypeCommodity
        Case "GROUPS", "SECTORS"
          Return enuSymbolType.enuSymbolTypeGroup
        ' Without this explicit case, "CUSTOMGROUPS" would fall through to the substring test
        ' below and come back as enuSymbolTypeGroup, not enuSymbolTypeComposite.
        Case "CUSTOMGROUPS"
          Return enuSymbolType.enuSymbolTypeComposite
        Case "FOREX"
          Return enuSymbolType.enuSymbolTypeForex
        Case Else
          ' Last resort: any other name containing "group" in any letter case, e.g. "Industry
          ' Groups", maps to enuSymbolTypeGroup; InStr returns a 1-based position, so > 0 means
          ' found.
          If InStr(sList, "GROUP", CompareMethod.Text) > 0 Then
            Return enuSymbolType.enuSymbolTypeGroup
          Else
            Throw New Exception("Invalid symbol type.")
          End If
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Top-level folder for a type: the equity-like types share "Stocks" and all three option types
  ''' share "Options"; SymbolTypeToPath adds the subfolder that tells the option types apart.
  ''' </summary>
  Public Function SymbolTypeToRootPath(ByVal nType As enuSymbolType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nType
        Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeGroup, enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeComposite
          Return "Stocks"
        Case enuSymbolType.enuSymbolTypeFund
          Return "Funds"
        Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFuture
          Return "Futures"
        Case enuSymbolType.enuSymbolTypeForex
          Return "FOREX"
        Case enuSymbolType.enuSymbolTypeOption, enuSymbolType.enuSymbolTypeOptionableEquity, enuSymbolType.enuSymbolTypeOptionableEquityV2
          Return "Options"
        Case Else
          Throw New Exception("Invalid symbol type.")
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Starts from SymbolTypeToRootPath and appends a subfolder only for option types, e.g.
  ''' enuSymbolTypeOptionableEquityV2 gives "Options\OptionablesV2" and enuSymbolTypeOption gives
  ''' "Options\Contracts". Every other type returns the root unchanged, e.g. enuSymbolTypeIndex
  ''' gives "Stocks". The separator is a literal backslash.
  ''' </summary>
  Public Function SymbolTypeToPath(ByVal nType As enuSymbolType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Dim sPath As String = SymbolTypeToRootPath(nType)
      If nType = enuSymbolType.enuSymbolTypeOptionableEquity Then
        sPath += "\Optionables"
      ElseIf nType = enuSymbolType.enuSymbolTypeOptionableEquityV2 Then
        sPath += "\OptionablesV2"
      ElseIf nType = enuSymbolType.enuSymbolTypeOption Then
        sPath += "\Contracts"
      End If
      Return sPath
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Names shown to users; only the two optionable types differ from SymbolTypeToList. The V2 text
  ''' keeps a trailing space, which counts in any string comparison.
  ''' </summary>
  Public Function SymbolTypeDisplayName(ByVal nType As enuSymbolType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nType
        Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeGroup, enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeComposite
          Return "Stocks"
        Case enuSymbolType.enuSymbolTypeFund
          Return "Funds"
        Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFuture
          Return "Futures"
        Case enuSymbolType.enuSymbolTypeForex
          Return "FOREX"
        Case enuSymbolType.enuSymbolTypeOption
          Return "Options"
        Case enuSymbolType.enuSymbolTypeOptionableEquity
          Return "Options Modeling Data"
        Case enuSymbolType.enuSymbolTypeOptionableEquityV2
          Return "Options 2 Modeling Data "
        Case Else
          Throw New Exception("Invalid symbol type.")
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Folds only index and group into stock: enuSymbolTypeIndex returns enuSymbolTypeStock, while
  ''' commodity and composite come back unchanged even though SymbolTypeToRootPath files them under
  ''' "Stocks" too.
  ''' </summary>
  Public Function SymbolTypeToFileType(ByVal nType As enuSymbolType) As enuSymbolType
    Dim sNativeInfo As String = String.Empty
    Try
      If nType = enuSymbolType.enuSymbolTypeIndex OrElse _
                  nType = enuSymbolType.enuSymbolTypeGroup Then
        Return enuSymbolType.enuSymbolTypeStock
      End If
      Return nType
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Text names for file types; StringToFileType reads each of them back, so the two Select blocks
  ''' must change together. An unmapped type such as enuDatabaseUpdate throws an
  ''' ApplicationException whose message carries the numeric value, e.g. "Invalid file type: 11".
  ''' </summary>
  Public Function FileTypeToString(ByVal nFileType As enuFileType) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nFileType
        Case enuFileType.enuQuote
          Return "Quotes"
        Case enuFileType.enuCorrections
          Return "Corrections"
        Case enuFileType.enuCacheCorrections
          Return "Cache Corrections"
        Case enuFileType.enuGroupTrader
          Return "Group Trader"
        Case enuFileType.enuSplits
          Return "Splits"
        Case enuFileType.enuDividends
          Return "Dividends"
        Case enuFileType.enuSymbolInfo
          Return "Symbol Updates"
        Case enuFileType.enuSymbolInfoV2
          Return "Symbol Updates (V2)"
        Case enuFileType.enuFundamental
          Return "Fundamentals"
        Case enuFileType.enuFunCriteria
          Return "Fundamental Criteria"
        Case enuFileType.enuFunIndustryGroup
          Return "Fundamental IndustryGroup"
        Case enuFileType.enuFunFolders
          Return "Fundamental Folders"
        Case enuFileType.enuFunLists
          Return "Fundamental Lists"
        Case enuFileType.enuHistory
          Return "History"
        Case enuFileType.enuFundamentalsHistory
          Return "Fundamentals History"
        Case enuFileType.enuSQLCommands
          Return "SQL Commands"
        Case enuFileType.enuFileCommands
          Return "File Commands"
        Case Else
          Throw New ApplicationException("Invalid file type: " & nFileType)
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Case-insensitive reverse of FileTypeToString. "SYMBOL UPDATES (V2)" is the form
  ''' FileTypeToString emits, and "SYMBOL UPDATES V2" is accepted as an alternative. Surrounding
  ''' spaces are not trimmed, so " Quotes" is rejected.
  ''' </summary>
  Public Function StringToFileType(ByVal sFileType As String) As enuFileType
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case sFileType.ToUpper
        Case "QUOTES"
          Return enuFileType.enuQuote
        Case "CORRECTIONS"
          Return enuFileType.enuCorrections
        Case "CACHE CORRECTIONS"
          Return enuFileType.enuCacheCorrections
        Case "GROUP TRADER"
          Return enuFileType.enuGroupTrader
        Case "SPLITS"
          Return enuFileType.enuSplits
        Case "DIVIDENDS"
          Return enuFileType.enuDividends
        Case "FUNDAMENTALS"
          Return enuFileType.enuFundamental
        Case "FUNDAMENTAL CRITERIA"
          Return enuFileType.enuFunCriteria
        Case "FUNDAMENTAL INDUSTRYGROUP"
          Return enuFileType.enuFunIndustryGroup
        Case "FUNDAMENTAL FOLDERS"
          Return enuFileType.enuFunFolders
        Case "FUNDAMENTAL LISTS"
          Return enuFileType.enuFunLists
        Case "SYMBOL UPDATES"
          Return enuFileType.enuSymbolInfo
        Case "SYMBOL UPDATES V2", "SYMBOL UPDATES (V2)"
          Return enuFileType.enuSymbolInfoV2
        Case "HISTORY"
          Return enuFileType.enuHistory
        Case "FUNDAMENTALS HISTORY"
          Return enuFileType.enuFundamentalsHistory
        Case "SQL COMMANDS"
          Return enuFileType.enuSQLCommands
        Case "FILE COMMANDS"
          Return enuFileType.enuFileCommands
        Case Else
          Throw New ApplicationException("Invalid file type: " & sFileType)
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Writes a one-byte length and then the characters, encoded with oBin's encoding, e.g. "ABC"
  ''' becomes the byte 3 followed by the three encoded characters. The prefix counts characters, not
  ''' bytes, which is what ReadChars in StringFromBinary expects.
  ''' </summary>
  Public Sub StringToBinary(ByVal sString As String, ByVal oBin As BinaryWriter)
    Dim sNativeInfo As String = String.Empty
    Try
      ' CType to Byte is range-checked under default overflow checking, so a string longer than
      ' 255 characters raises OverflowException here before anything is written.
      oBin.Write(CType(sString.Length(), Byte))
      oBin.Write(sString.ToCharArray())
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Reads the length byte and then that many characters, decoded with oBin's encoding, which must
  ''' match the writer's. The byte is unsigned, so lengths run from 0 to 255. If the stream ends
  ''' inside the text, ReadChars returns fewer characters and the result is simply shorter.
  ''' </summary>
  Public Function StringFromBinary(ByVal oBin As BinaryReader) As String
    Dim sNativeInfo As String = String.Empty
    Try
      Dim nSize As Byte = oBin.ReadByte()
      Return New String(oBin.ReadChars(nSize))
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Fund gives close-only and the three option types get their own layouts; stock and every type
  ''' without a case give OHLC. Unlike the list and path mappers, this one never throws for an
  ''' unknown type.
  ''' </summary>
  Public Function SymbolTypeToPriceType(ByVal nType As enuSymbolType) As enuPriceType
    Dim sNativeInfo As String = String.Empty
    Try
      Select Case nType
        Case enuSymbolType.enuSymbolTypeFund
          Return enuPriceType.enuClose
        Case enuSymbolType.enuSymbolTypeStock
          Return enuPriceType.enuOHLC
        Case enuSymbolType.enuSymbolTypeOption
          Return enuPriceType.enuOptionQuote
        Case enuSymbolType.enuSymbolTypeOptionableEquity
          Return enuPriceType.enuOptionableStats
        Case enuSymbolType.enuSymbolTypeOptionableEquityV2
          Return enuPriceType.enuOptionableStatsV2
        Case Else
          Return enuPriceType.enuOHLC
      End Select
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "TypeBar[]"
  ''' <summary>
  ''' Copies the first nNumBars bars into parallel arrays. Each output is reallocated only when it
  ''' is Nothing or its length differs from nNumBars, so a caller can pass the same buffers again
  ''' without new allocations. With nNumBars = 0, ReDim x(-1) yields empty arrays. atBars must hold
  ''' at least nNumBars elements.
  ''' </summary>
  Public Sub ConvertBarsToArrays(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, _
                  ByRef adDate() As DateTime, _
                  ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single _
                  )
    Dim sNativeInfo As String = String.Empty
    Try
      If adDate Is Nothing OrElse adDate.Length <> nNumBars Then ReDim adDate(nNumBars - 1)
      If afOpen Is Nothing OrElse afOpen.Length <> nNumBars Then ReDim afOpen(nNumBars - 1)
      If afHigh Is Nothing OrElse afHigh.Length <> nNumBars Then ReDim afHigh(nNumBars - 1)
      If afLow Is Nothing OrElse afLow.Length <> nNumBars Then ReDim afLow(nNumBars - 1)
      If afClose Is Nothing OrElse afClose.Length <> nNumBars Then ReDim afClose(nNumBars - 1)
      If afVolume Is Nothing OrElse afVolume.Length <> nNumBars Then ReDim afVolume(nNumBars - 1)
      If afOpenInt Is Nothing OrElse afOpenInt.Length <> nNumBars Then ReDim afOpenInt(nNumBars - 1)

      Dim i As Integer
      For i = 0 To nNumBars - 1
        adDate(i) = atBars(i).dDate
        afOpen(i) = atBars(i).tQuote.fOpen
        afHigh(i) = atBars(i).tQuote.fHigh
        afLow(i) = atBars(i).tQuote.fLow
        afClose(i) = atBars(i).tQuote.fClose
        afVolume(i) = atBars(i).tQuote.fVolume
        ' Open interest is always written as zero; no TypeBar field is copied into it.
        afOpenInt(i) = 0
      Next i
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Reverse of ConvertBarsToArrays. atBars is reused when it already has nNumBars elements, and
  ''' only dDate and the five quote fields are assigned, so any other field of a reused bar keeps
  ''' its earlier value. afOpenInt is accepted but never read, and the ByRef input arrays are left
  ''' unchanged; each must hold at least nNumBars elements.
  ''' </summary>
  Public Sub ConvertArraysToBars(ByRef adDate() As DateTime, _
               ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
               ByVal nNumBars As Integer, _
               ByRef atBars() As TypeBar _
              )
    Dim sNativeInfo As String = String.Empty
    Try
      If atBars Is Nothing OrElse atBars.Length <> nNumBars Then ReDim atBars(nNumBars - 1)
      Dim i As Integer
      For i = 0 To nNumBars - 1
        atBars(i).dDate = adDate(i)
        atBars(i).tQuote.fOpen = afOpen(i)
        atBars(i).tQuote.fHigh = afHigh(i)
        atBars(i).tQuote.fLow = afLow(i)
        atBars(i).tQuote.fClose = afClose(i)
        atBars(i).tQuote.fVolume = afVolume(i)
      Next i
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub
#End Region

#Region "Error Handling"
  ''' <summary>
  ''' Puts the source and ": " in front of the format before handing it and the arguments to Log,
  ''' e.g. source "Loader" and format "Started" become "Loader: Started".
  ''' </summary>
  Public Sub LogMsg(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    Dim sNativeInfo As String = String.Empty
    Try
      Log(sSource & ": " & sFormat, aoArg)
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' The Catch variable is named ee because Visual Basic does not let a Catch variable reuse the
  ''' parameter name e in the same scope.
  ''' </summary>
  Public Sub NSLogException(ByVal e As Exception)
    Dim sNativeInfo As String = String.Empty
    Try
      LogException(e, True)
    Catch ee As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ee, Err.Number, Err.Description, ee.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Same source prefixing as LogMsg, sent to TraceInfo; NSTraceWarning and NSTraceVerbose below
  ''' differ only in the trace call.
  ''' </summary>
  Public Sub NSTraceInfo(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    Dim sNativeInfo As String = String.Empty
    Try
      TraceInfo(sSource & ": " & sFormat, aoArg)
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub
  Public Sub NSTraceWarning(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    Dim sNativeInfo As String = String.Empty
    Try
      TraceWarning(sSource & ": " & sFormat, aoArg)
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub
  Public Sub NSTraceVerbose(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    Dim sNativeInfo As String = String.Empty
    Try
      TraceVerbose(sSource & ": " & sFormat, aoArg)
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub
#End Region

#Region "History-related"
  ''' <summary>
  ''' Binary search by date over the whole atBars array, not just its first nNumBars elements, so
  ''' the entire array must be sorted ascending by date and every element must compare against a
  ''' DateTime. A hit returns its index. On a miss with bExactMatch, the negative value from
  ''' Array.BinarySearch is returned unchanged. Without bExactMatch, Not turns it into the index of
  ''' the first later bar, clamped to the last used bar.
  ''' </summary>
  Public Function FindBar(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal dDate As DateTime, ByVal bExactMatch As Boolean) As Integer
    Dim sNativeInfo As String = String.Empty
    Try
      Dim nIndex As Integer = Array.BinarySearch(atBars, dDate)
      If nIndex < 0 AndAlso Not bExactMatch Then
        ' Days 1, 3 and 5, for example: searching day 4 gives -3, and Not gives 2, the day-5 bar.
        ' Searching day 6 gives -4, and Not gives 3, which the next line clamps to 2.
        nIndex = Not nIndex
        If nIndex >= nNumBars Then nIndex = nNumBars - 1
      End If
      Return nIndex
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Same search over a plain date array; DateTime compares natively, so only the rule that the
  ''' full array is sorted ascending applies.
  ''' </summary>
  Public Function FindBar(ByVal adDate() As DateTime, ByVal nNumBars As Integer, ByVal dDate As DateTime, ByVal bExactMatch As Boolean) As Integer
    Dim sNativeInfo As String = String.Empty
    Try
      Dim nIndex As Integer = Array.BinarySearch(adDate, dDate)
      If nIndex < 0 AndAlso Not bExactMatch Then
        nIndex = Not nIndex
        If nIndex >= nNumBars Then nIndex = nNumBars - 1
      End If
      Return nIndex
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Compares to the second: rebuilding each value from its parts drops milliseconds and smaller
  ''' ticks, so 10:00:00.400 and 10:00:00.900 compare equal (0). The rebuilt values have
  ''' DateTimeKind.Unspecified, and CompareTo looks at ticks only, so no time-zone adjustment
  ''' happens.
  ''' </summary>
  Public Function CompareDates(ByVal dDate1 As DateTime, ByVal dDate2 As DateTime) As Integer
    Dim sNativeInfo As String = String.Empty
    Try
      dDate1 = New DateTime(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
      dDate2 = New DateTime(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
      Return dDate1.CompareTo(dDate2)
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "SortedList-related"
  ''' <summary>
  ''' True when every quote in colSubset has an entry in colAll under its tSymbol.sSymbol and that
  ''' entry's tQuote compares equal. Extra entries in colAll are ignored, and an empty colSubset
  ''' gives True. Lookups use the symbol field rather than colSubset's own key, so both lists must
  ''' be keyed by symbol, and every value must convert to CSymbolQuote.
  ''' </summary>
  Public Function InQuotesCollection(ByVal colSubset As SortedList, ByVal colAll As SortedList) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      For Each oSymbolQuote As CSymbolQuote In colSubset.Values
        If colAll.Contains(oSymbolQuote.tSymbol.sSymbol) = False Then Return False
        If CType(colAll(oSymbolQuote.tSymbol.sSymbol), CSymbolQuote).tQuote.CompareTo(oSymbolQuote.tQuote) <> 0 Then Return False
      Next oSymbolQuote
      Return True
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Merges colToAdd into colAddTo, replacing duplicates: a symbol already present is removed first
  ''' because SortedList.Add throws ArgumentException on a duplicate key. colToAdd and colAddTo must
  ''' be different lists, since colAddTo changes while colToAdd.Values is being enumerated.
  ''' </summary>
  Public Sub AddToQuotesCollection(ByVal colToAdd As SortedList, ByVal colAddTo As SortedList)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oSymbolQuote As CSymbolQuote
      For Each oSymbolQuote In colToAdd.Values
        If colAddTo.Contains(oSymbolQuote.tSymbol.sSymbol) Then
          colAddTo.Remove(oSymbolQuote.tSymbol.sSymbol)
        End If
        colAddTo.Add(oSymbolQuote.tSymbol.sSymbol, oSymbolQuote)
      Next oSymbolQuote
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Like InQuotesCollection, but a match needs the same nNumCorrections and, position by position,
  ''' equal tBar values, so the same corrections in a different order count as different.
  ''' </summary>
  Public Function InCorrectionsCollection(ByVal colSubset As SortedList, ByVal colAll As SortedList) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      For Each oSymbolCorrection As CSymbolCorrection In colSubset.Values
        If colAll.Contains(oSymbolCorrection.tSymbol.sSymbol) = False Then Return False
        Dim oSymbolCorrectionAll As CSymbolCorrection = CType(colAll(oSymbolCorrection.tSymbol.sSymbol), CSymbolCorrection)
        If oSymbolCorrectionAll.nNumCorrections <> oSymbolCorrection.nNumCorrections Then Return False
        For i As Integer = 0 To oSymbolCorrectionAll.nNumCorrections - 1
          If oSymbolCorrectionAll.atCorrections(i).tBar.CompareTo(oSymbolCorrection.atCorrections(i).tBar) <> 0 Then Return False
        Next i
      Next oSymbolCorrection
      Return True
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Same replace-on-duplicate merge as AddToQuotesCollection, for CSymbolCorrection values keyed
  ''' by symbol.
  ''' </summary>
  Public Sub AddToCorrectionsCollection(ByVal colToAdd As SortedList, ByVal colAddTo As SortedList)
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oSymbolCorrection As CSymbolCorrection
      For Each oSymbolCorrection In colToAdd.Values
        If colAddTo.Contains(oSymbolCorrection.tSymbol.sSymbol) Then
          colAddTo.Remove(oSymbolCorrection.tSymbol.sSymbol)
        End If
        colAddTo.Add(oSymbolCorrection.tSymbol.sSymbol, oSymbolCorrection)
      Next oSymbolCorrection
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Sub
#End Region

#Region "Array operations"
  ''' <summary>
  ''' Mean of nNumRecs values starting at nStartRec, e.g. data 2, 4, 6, 8 with start 1 and count 2
  ''' gives (4 + 6) / 2 = 5. Returns 0 for Nothing, a zero count or a range running past the end,
  ''' the same value a true average of zero gives. The total is accumulated in Single precision.
  ''' </summary>
  Public Function AverageArray(ByVal afData() As Single, ByVal nStartRec As Integer, ByVal nNumRecs As Integer) As Single
    Dim sNativeInfo As String = String.Empty
    Try
      If afData Is Nothing OrElse nNumRecs = 0 OrElse nStartRec + nNumRecs > afData.Length Then Return 0

      Dim fTotal As Single = 0
      For i As Integer = nStartRec To nStartRec + nNumRecs - 1
        fTotal += afData(i)
      Next i
      Return fTotal / nNumRecs
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "WeeklyTrader-related"
  ''' <summary>
  ''' Moves a weekend date back to the preceding Friday and leaves weekdays alone: Saturday steps
  ''' back one day and Sunday two. The time of day is kept. The loop ends within two steps because
  ''' Friday is not a weekend day.
  ''' </summary>
  Public Function MakeWeekDate(ByVal dDate As Date) As Date
    Dim sNativeInfo As String = String.Empty
    Try
      Do While dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday
        dDate = dDate.AddDays(-1)
      Loop
      Return dDate
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "MG Symbol-related"
  ''' <summary>
  ''' True for "MG" in any letter case followed by at least one character, where the rest passes
  ''' IsNumeric, e.g. "mg12" or "MG12345". IsNumeric accepts any text Visual Basic can convert to a
  ''' number, so "MG1.5" also passes. A Nothing symbol fails at Length.
  ''' </summary>
  Public Function IsMGSymbol(ByVal sSymbol As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      If sSymbol.Length < 3 Then Return False
      Return sSymbol.Substring(0, 2).ToUpper() = "MG" AndAlso IsNumeric(sSymbol.Substring(2))
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Same test at exactly three characters, so one character follows the prefix: "MG5" passes and
  ''' "MG12" does not. The sector, group and subgroup tests differ only in length (3, 4, 5), so a
  ''' symbol matches at most one of them.
  ''' </summary>
  Public Function IsMGSectorSymbol(ByVal sSymbol As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      If sSymbol.Length <> 3 Then Return False
      Return sSymbol.Substring(0, 2).ToUpper() = "MG" AndAlso IsNumeric(sSymbol.Substring(2))
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Exactly four characters, e.g. "MG12", which IsMGSymbol also accepts.
  ''' </summary>
  Public Function IsMGGroupSymbol(ByVal sSymbol As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      If sSymbol.Length <> 4 Then Return False
      Return sSymbol.Substring(0, 2).ToUpper() = "MG" AndAlso IsNumeric(sSymbol.Substring(2))
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Exactly five characters, e.g. "MG123".
  ''' </summary>
  Public Function IsMGSubGroupSymbol(ByVal sSymbol As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      If sSymbol.Length <> 5 Then Return False
      Return sSymbol.Substring(0, 2).ToUpper() = "MG" AndAlso IsNumeric(sSymbol.Substring(2))
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "Live Update"
  ''' <summary>
  ''' Builds one bar series ending on dEndDate's date from two sources. Bars from oDBUpdates are
  ''' loaded first, up to nMaxNumBars, and oDBCD is asked only for the remaining count. Stored bars
  ''' are cut just before the first update bar and the update bars are appended, so where the two
  ''' overlap the update bars are kept. Returns False when neither source has bars, and atBars and
  ''' nNumBars are then left as the caller passed them.
  ''' </summary>
  Public Function LoadDBHistory(ByVal oDBCD As CFileDatabase, ByVal oDBUpdates As CFileDatabase, ByVal tSymbol As TypeSymbol, ByVal dEndDate As DateTime, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      Dim atBarsRealTime() As TypeBar
      Dim nNumBarsRealTime As Integer
      oDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atBarsRealTime, nNumBarsRealTime)
      ' Sorted so index 0 holds the earliest update bar, which the cut below relies on.
      If nNumBarsRealTime > 0 Then Array.Sort(atBarsRealTime)

      Dim atBarsHistory() As TypeBar
      Dim nNumBarsHistory As Integer
      ' The request shrinks by the update count so the merged series stays within nMaxNumBars.
      oDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars - nNumBarsRealTime, atBarsHistory, nNumBarsHistory)
      If nNumBarsHistory = 0 And nNumBarsRealTime = 0 Then Return False

      If nNumBarsRealTime > 0 And nNumBarsHistory > 0 Then
        ' Reuses nNumBarsHistory as the count of stored bars to keep, which is the position of the
        ' first update bar among them. With stored days 1, 2, 3, 5, 6 and a first update on day 4,
        ' the search returns -4 and Not gives 3, keeping days 1 to 3. An exact date match returns
        ' that bar's index, so the stored bar on that date is dropped. The search spans the whole
        ' atBarsHistory array, which must be sorted.
        nNumBarsHistory = Array.BinarySearch(atBarsHistory, atBarsRealTime(0))
        If nNumBarsHistory < 0 Then nNumBarsHistory = Not nNumBarsHistory
      End If

      nNumBars = nNumBarsHistory + nNumBarsRealTime
      ' Both counts were checked above, so nNumBars is at least 1 here and ReDim never gets a
      ' negative upper bound.
      ReDim atBars(nNumBars - 1)
      For i As Integer = 0 To nNumBarsHistory - 1
        atBars(i) = atBarsHistory(i)
      Next i
      For i As Integer = 0 To nNumBarsRealTime - 1
        atBars(nNumBarsHistory + i) = atBarsRealTime(i)
      Next i

      Erase atBarsHistory
      atBarsHistory = Nothing
      Erase atBarsRealTime
      atBarsRealTime = Nothing
      Return nNumBars > 0
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

#Region "Calendar Spreads"
  ''' <summary>
  ''' True for a leading "/" or a trailing ".CC" in any letter case, e.g. "/ABC" or "abc.cc";
  ''' GetPrimateContinuousContractBase strips exactly these two markers.
  ''' </summary>
  Public Function IsPrimateContinuousContract(ByVal sSymbol As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      Return sSymbol.StartsWith("/") OrElse sSymbol.ToUpper.EndsWith(".CC")
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
  ''' <summary>
  ''' Needs both the future type and a trailing "..", so the text "ABC.." is accepted on a future
  ''' and rejected on a stock.
  ''' </summary>
  Public Function IsDalrizaContinuousContract(ByVal tSymbol As TypeSymbol) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      Return tSymbol.nType = enuSymbolType.enuSymbolTypeFuture AndAlso tSymbol.sSymbol.ToUpper.EndsWith("..")
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Strips the marker IsPrimateContinuousContract looks for: "/ABC" gives "ABC" and "ABC.cc" gives
  ''' "ABC". The "/" test runs first, so "/ABC.CC" keeps its suffix and returns "ABC.CC". Any other
  ''' symbol throws CNSException into the filtered Catch, which logs and returns Nothing when the
  ''' filter accepts it.
  ''' </summary>
  Public Function GetPrimateContinuousContractBase(ByVal sSymbol As String) As String
    Dim sNativeInfo As String = String.Empty
    Try
      If sSymbol.StartsWith("/") Then
        Return sSymbol.Substring(1)
      ElseIf sSymbol.ToUpper.EndsWith(".CC") Then
        Return sSymbol.Substring(0, sSymbol.Length - 3)
      Else
        Throw New CNSException(enuNSError.enuInvalidArgument, "Invalid continuous contract")
      End If
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function

  ''' <summary>
  ''' Splits a contract symbol by position. All three outputs are cleared first, so a caller sees
  ''' empty strings for any output a branch does not set, including on False. A continuous symbol
  ''' sets only sCommodity. Otherwise the last character is the year and the one before it the
  ''' month, e.g. "ABCZ5" gives commodity "ABC", month "Z" and year "5"; no character is validated.
  ''' </summary>
  Public Function ParseFutureContract(ByVal sSymbol As String, ByRef sCommodity As String, ByRef sMonth As String, ByRef sYear As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
      sYear = ""
      sMonth = ""
      sCommodity = ""

      If IsPrimateContinuousContract(sSymbol) Then
        sCommodity = GetPrimateContinuousContractBase(sSymbol)
        Return True
      ElseIf sSymbol.Length >= 3 Then
        sYear = sSymbol.Substring(sSymbol.Length - 1)
        sMonth = sSymbol.Substring(sSymbol.Length - 2, 1)
        sCommodity = sSymbol.Substring(0, sSymbol.Length - 2)
        Return True
      Else
        Return False
      End If
    Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
  End Function
#End Region

End Module
