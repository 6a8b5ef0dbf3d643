Option Strict Off
Option Explicit On

Imports System.Globalization
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.InstrumentationUtility
Imports OSUtility.modDBUtils
Imports OSUtility.modMathUtilFuncs
Imports OSUtility.modTextUtilFuncs
Imports OSUtility.modUtilityMain
Imports OSVBA.VBAMain

Partial Public Class CClientDatabase
	Implements IDisposable

	''' <summary>Closes the symbol databases and the info file.</summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		CloseDatabases(True)
	End Sub

	Private mnType As enuSymbolType
	Private msDbPath As String
	Private moDB As CADOConnection
	Private moDBDAO As dao.Database

	Private Shared mdelProgress As DelegateProgress
	Private Shared mdelIsCancelled As DelegateIsCancelled

	Private moUSCulture As CultureInfo


	''' <summary>
	''' sSQL must return Symbol, Type, Exchange, Country and Name. For stocks it must also
	''' return Classification, OmniDataClass and either the ZG or the MG group columns, since
	''' GetOrdinal throws on a missing column.
	''' </summary>
	Public Sub GetSymbolListFullSQL(ByVal sSQL As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)

		Dim oRS As System.Data.Common.DbDataReader

		nNumSymbols = 0
		' An empty array rather than Nothing, so Length works and zero rows yield an empty
		' result.
		ReDim atSymbols(-1)

		oRS = moDB.GetDataReader(sSQL)

		Dim nSym As Integer

		Try
			Dim nType As Integer

			' Get the information for each symbol
			nSym = oRS.GetOrdinal("Symbol")
			nType = oRS.GetOrdinal("Type")
			Dim nExchange As Integer = oRS.GetOrdinal("Exchange")
			Dim nCountry As Integer = oRS.GetOrdinal("Country")
			Dim nName As Integer = oRS.GetOrdinal("Name")

			Dim nSect25, nInd25, nSub25, nClass As Integer

			If mnType = enuSymbolType.enuSymbolTypeStock Then
				nClass = oRS.GetOrdinal("Classification")
				nSect25 = oRS.GetOrdinal("OmniDataClass")
				If goGlobals.ZacksGroupData Then
					nSect25 = oRS.GetOrdinal("ZGSector")
					nInd25 = oRS.GetOrdinal("ZGGroup")
					nSub25 = oRS.GetOrdinal("ZGSubGroup")
				Else
					nSect25 = oRS.GetOrdinal("MGSECT")
					nInd25 = oRS.GetOrdinal("MG_IG2")
					nSub25 = oRS.GetOrdinal("MG_IG3")
				End If
			End If

			Dim oVal As Object

			Do While oRS.Read()
				If nNumSymbols >= atSymbols.Length Then
					' Grows by 1025 slots at a time; the first row makes the array 1025 long.
					ReDim Preserve atSymbols(nNumSymbols + 1024)
				End If

				' GetString throws on DBNull, so these text columns must be non-null.
				atSymbols(nNumSymbols).sSymbol = oRS.GetString(nSym)
				atSymbols(nNumSymbols).sCountry = oRS.GetString(nCountry)
				atSymbols(nNumSymbols).nType = oRS.GetInt16(nType)
				atSymbols(nNumSymbols).sExchange = oRS.GetString(nExchange)
				atSymbols(nNumSymbols).sName = oRS.GetString(nName)

				' All other fields are blank for now
				atSymbols(nNumSymbols).sSector = ""
				atSymbols(nNumSymbols).sGroup = ""
				atSymbols(nNumSymbols).sSubGroup = ""
				' Non-stock symbols keep class 1. Stocks start at 0 and take Classification
				' when it is present.
				atSymbols(nNumSymbols).nClass = 1

				If mnType = enuSymbolType.enuSymbolTypeStock Then
					atSymbols(nNumSymbols).nClass = 0   ' Set it as a stock.
					' Get the class type (stock, intl stock, fund)
					If Not oRS.IsDBNull(nClass) Then
						atSymbols(nNumSymbols).nClass = TypeSymbol.SymbolClassEnum(oRS.GetString(nClass))
					End If

					If goGlobals.ZacksGroupData Then
						oVal = oRS.GetValue(nSect25)
						' Null or non-positive codes leave the field empty; code 12 becomes
						' "ZG12".
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sSector = "ZG" & CType(oVal, Integer).ToString()
						oVal = oRS.GetValue(nInd25)
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sGroup = "ZG" & CType(oVal, Integer).ToString()
						oVal = oRS.GetValue(nSub25)
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sSubGroup = "ZG" & CType(oVal, Integer).ToString()
					Else
						oVal = oRS.GetValue(nSect25)
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sSector = "MG" & CType(oVal, Integer).ToString()
						oVal = oRS.GetValue(nInd25)
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sGroup = "MG" & CType(oVal, Integer).ToString()
						oVal = oRS.GetValue(nSub25)
						If Not IsDBNull(oVal) AndAlso CType(oVal, Integer) > 0 Then atSymbols(nNumSymbols).sSubGroup = "MG" & CType(oVal, Integer).ToString()
					End If

				End If

				nNumSymbols += 1
			Loop

			' Resize the array
			If atSymbols.Length <> nNumSymbols Then
				' Trims to the exact count, and zero rows give ReDim(-1), which is an empty
				' array.
				ReDim Preserve atSymbols(nNumSymbols - 1)
			End If

		Finally
			oRS.Close()
		End Try

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Gets the symbol and date range information
	''' </summary>
	''' --------------------------------------------------------------------------------
	Public Sub GetHistoryInfoSQL(ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)

		nNumSymbols = 0
		ReDim atSymbols(-1)

		Dim sSQL As String
		sSQL = "SELECT Symbol, Country, Type, Exchange, StartDate, EndDate"
		sSQL &= " FROM [Symbols]"

		' sFilter must not be Nothing. Any nonzero length counts as True here.
		If sFilter.Length Then
			' The filter is inserted as raw SQL. The parentheses keep an OR inside it from
			' escaping the Status test.
			sSQL &= " WHERE (" & sFilter & ")"
			If bActiveOnly Then
				sSQL &= " AND (Status='A')"
			End If
		Else
			If bActiveOnly Then
				sSQL &= " WHERE (Status='A')"
			End If
		End If

		Dim oRS As System.Data.Common.DbDataReader
		oRS = moDB.GetDataReader(sSQL)

		Try
			Dim nSym As Integer = oRS.GetOrdinal("Symbol")
			Dim nType As Integer = oRS.GetOrdinal("Type")
			Dim nExchange As Integer = oRS.GetOrdinal("Exchange")
			Dim nCountry As Integer = oRS.GetOrdinal("Country")
			Dim nStartDate As Integer = oRS.GetOrdinal("StartDate")
			Dim nEndDate As Integer = oRS.GetOrdinal("EndDate")

			Do While oRS.Read()
				If nNumSymbols >= atSymbols.Length Then
					ReDim Preserve atSymbols(nNumSymbols + 1024)
				End If

				atSymbols(nNumSymbols).tSymbol.sSymbol = oRS.GetString(nSym)
				atSymbols(nNumSymbols).tSymbol.sCountry = oRS.GetString(nCountry)
				atSymbols(nNumSymbols).tSymbol.nType = oRS.GetInt16(nType)
				atSymbols(nNumSymbols).tSymbol.sExchange = oRS.GetString(nExchange)

				' Date.MinValue is passed as the fallback for a null date.
				atSymbols(nNumSymbols).dStartDate = DateScreenForNull(oRS, nStartDate, Date.MinValue)
				atSymbols(nNumSymbols).dEndDate = DateScreenForNull(oRS, nEndDate, Date.MinValue)

				nNumSymbols += 1
			Loop

			' Resize the array
			If atSymbols.Length <> nNumSymbols Then
				ReDim Preserve atSymbols(nNumSymbols - 1)
			End If

		Finally
			oRS.Close()
		End Try

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Gets the number of symbols
	''' </summary>
	''' --------------------------------------------------------------------------------
	Public Sub GetNumberOfSymbols(ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef nNumSymbols As Integer)

		nNumSymbols = 0

		Dim sSQL As String
		sSQL = "SELECT count(*) FROM [Symbols]"

		If sFilter.Length Then
			sSQL &= " WHERE (" & sFilter & ")"
			If bActiveOnly Then
				sSQL &= " AND (Status='A')"
			End If
		Else
			If bActiveOnly Then
				sSQL &= " WHERE (Status='A')"
			End If
		End If

		Dim oRS As System.Data.Common.DbDataReader
		oRS = moDB.GetDataReader(sSQL)

		Try
			If oRS.Read() Then
				nNumSymbols = oRS.GetInt32(0)
			End If
		Finally
			oRS.Close()
		End Try

	End Sub

	''' <summary>
	''' sFilter is required, because an empty one yields "WHERE ()". Only active symbols are
	''' returned, and sName is always blank.
	''' </summary>
	Public Sub GetSymbolListDAO(ByVal sFilter As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)

		Dim oRS As dao.Recordset
		Dim sSQL As String

		nNumSymbols = 0
		ReDim atSymbols(-1)

		If mnType = enuSymbolType.enuSymbolTypeStock Then
			If goGlobals.ZacksGroupData Then
				sSQL = "SELECT Symbol, Country, Type, Exchange, ZGSector, ZGGroup, ZGSubgroup"
			Else
				sSQL = "SELECT Symbol, Country, Type, Exchange, MGSECT, MG_IG2, MG_IG3"
			End If
		Else
			sSQL = "SELECT Symbol, Country, Type, Exchange"
		End If
		sSQL &= " FROM [Symbols] WHERE (" & sFilter & ") AND (Status='A')"

		oRS = moDBDAO.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)

		Try
			' RecordCount on a forward-only recordset need not be the total, so the loop still
			' grows the array by 2049 slots.
			ReDim atSymbols(oRS.RecordCount - 1)

			Do While Not oRS.EOF
				If nNumSymbols >= atSymbols.Length Then
					ReDim Preserve atSymbols(nNumSymbols + 2048)
				End If

				atSymbols(nNumSymbols).sSymbol = CStr(oRS.Fields("Symbol").Value)
				atSymbols(nNumSymbols).sCountry = CStr(oRS.Fields("Country").Value)
				atSymbols(nNumSymbols).nType = CInt(oRS.Fields("Type").Value)
				atSymbols(nNumSymbols).sExchange = ScreenForNull(oRS.Fields("Exchange").Value, "")

				atSymbols(nNumSymbols).sName = ""
				If mnType = enuSymbolType.enuSymbolTypeStock Then
					If goGlobals.ZacksGroupData Then
						atSymbols(nNumSymbols).sSector = ScreenForNull(oRS.Fields("ZGSector").Value, "")
						' Unlike the SQL reader, any non-empty value is prefixed, including
						' "0".
						If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "ZG" & atSymbols(nNumSymbols).sSector
						atSymbols(nNumSymbols).sGroup = ScreenForNull(oRS.Fields("ZGGroup").Value, "")
						If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "ZG" & atSymbols(nNumSymbols).sGroup
						atSymbols(nNumSymbols).sSubGroup = ScreenForNull(oRS.Fields("ZGSubgroup").Value, "")
						If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "ZG" & atSymbols(nNumSymbols).sSubGroup
					Else
						atSymbols(nNumSymbols).sSector = ScreenForNull(oRS.Fields("MGSECT").Value, "")
						If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "MG" & atSymbols(nNumSymbols).sSector
						atSymbols(nNumSymbols).sGroup = ScreenForNull(oRS.Fields("MG_IG2").Value, "")
						If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "MG" & atSymbols(nNumSymbols).sGroup
						atSymbols(nNumSymbols).sSubGroup = ScreenForNull(oRS.Fields("MG_IG3").Value, "")
						If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "MG" & atSymbols(nNumSymbols).sSubGroup
					End If
				End If

				nNumSymbols += 1
				oRS.MoveNext()
			Loop

		Finally
			oRS.Close()
		End Try

		' Resize the array
		If atSymbols.Length <> nNumSymbols Then
			' Runs only when the loop completes, because an exception skips it after the
			' Finally.
			ReDim Preserve atSymbols(nNumSymbols - 1)
		End If

	End Sub


	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Updates the Symbols with the contents in sInfoFile
	''' </summary>
	''' <param name="sInfoFile">Attribute file path</param>
	''' <param name="sTableName">Table name that should be processed; if empty, the table is derived from the sInfoFile name.</param>
	''' <param name="bResetPrevValues">True resets the table to their default value before the update is done.</param>
	''' --------------------------------------------------------------------------------
	Public Sub UpdateTableDataDAO(ByVal sInfoFile As String, ByVal sTableName As String, ByVal bResetPrevValues As Boolean, ByRef colFieldsUpdated As Specialized.StringCollection)

		Dim oWork As dao.Database
		Dim oRs As dao.Recordset
		Dim oSR As IO.StreamReader
		Dim sFileData As String
		Dim asFields() As String
		Dim sDataLines() As String
		Dim i As Integer
		Dim asHeaderLine() As String
		Dim sHeaderKey() As String
		Dim asHeaderValue() As String

		Dim sAction As String
		Dim sSymbol As String

		Dim oVal As Object
		Dim sValSingle As String
		Dim asSingleData() As String

		Dim c As Integer = 0

		Dim bValueSet As Boolean

		Dim oDBEngine As dao.DBEngine = New dao.DBEngineClass()

		' Read the fundamentals file
		oSR = New IO.StreamReader(sInfoFile, True)
		sFileData = oSR.ReadToEnd()
		oSR.Close()
		If String.IsNullOrEmpty(sFileData) Then
			Throw New ApplicationException("Empty Fundamentals file.")
		End If
		' Splits on CR+LF only, so a file with bare LF line ends arrives as one line.
		sDataLines = Split(sFileData, vbNewLine)

		' Extract the version information
		sFileData = sDataLines(0)
		asHeaderLine = sFileData.Split("=".ToCharArray())
		Dim oFileVersion As New Version(asHeaderLine(1))
		' Files newer than moVersionDBU are rejected, and equal or older ones are accepted.
		' For example, with 2.1 here, a 2.0 file loads and a 2.2 file throws.
		If oFileVersion.CompareTo(moVersionDBU) > 0 Then
			Throw New ApplicationException("Invalid version. Fundamentals file not processed.")
		End If

		' Find the field name & type header
		sFileData = sDataLines(1)
		If sFileData Is Nothing Then Throw New ApplicationException("Header missing. Possible corrupted Fundamentals file.")

		' parse the header information
		asHeaderLine = sFileData.Split(macLineSeps)

		' Holds table field names & types
		ReDim sHeaderKey(asHeaderLine.Length - 1)
		' Both arrays are sized to the whole header so index c matches asFields(c). Slots 0
		' and 1 stay Nothing.
		ReDim asHeaderValue(asHeaderLine.Length - 1)

		' Start from 2 -- ignore record type and symbol. 
		For i = 2 To asHeaderLine.Length - 1

			' Split each field name from the data type field
			asSingleData = asHeaderLine(i).Split(macFieldSeps)

			' Get the field name and data type
			sHeaderKey(i) = asSingleData(0)
			' Every header entry must contain a field separator, or this index throws.
			asHeaderValue(i) = asSingleData(1)
		Next

		' If you need to indicate that the value has not been updated, you can do that here
		oWork = oDBEngine.OpenDatabase(msDbPath, False)
		Try
			If bResetPrevValues Then
				ResetFieldValues(oWork, sTableName, sHeaderKey, 2, sHeaderKey.Length - 2)
			End If
			' Seek needs a table-type recordset. Rows are found by symbol alone through
			' PrimaryKey.
			oRs = oWork.OpenRecordset( _
						"Symbols", dao.RecordsetTypeEnum.dbOpenTable)
			' Just always seek based on the same index
			oRs.Index = "PrimaryKey"

			' Parse the file. Starts from 2 (ignore header). 
			For i = 2 To sDataLines.Length - 1

				' Check if the update process has been cancelled.
				If mdelIsCancelled IsNot Nothing AndAlso mdelIsCancelled() Then Exit Sub

				' Get the next line in the file
				sFileData = sDataLines(i)

				' update the status bar
				If (i Mod 100) = 0 AndAlso mdelProgress IsNot Nothing Then mdelProgress(CInt(i / sDataLines.Length * 100))

				' Skip the line if for some reason it is empty
				If sFileData.Length Then

					' The data fields are delimited with comma
					asFields = sFileData.Split(macLineSeps)
					If asFields.Length < 3 Then Throw New ApplicationException(String.Format("Line {0}: Not enough fields provided. Possible corrupted Fundamentals file.", i))

					' What action is it?
					sAction = asFields(0).Trim().ToUpper()

					' Symbol is the second field
					sSymbol = asFields(1).Trim()

					' Find the symbol information if already in the table
					oRs.Seek("=", sSymbol)
					Dim bSymbolInTable As Boolean = Not oRs.NoMatch

					Select Case sAction
						Case "U"    ' Update
							' Unknown symbols are traced and skipped, never inserted.
							If Not bSymbolInTable Then
								NSTraceInfo("UpdateFundamentalInfo", "{0}: Update operation with a non-existing symbol. Symbol not updated.", sSymbol)
								Exit Select
							End If

							oRs.Edit()

							' Start from 2 -- ignore record type and symbol.
							For c = 2 To asHeaderLine.Length - 1

								' next symbol characteristic
								sValSingle = String.Empty

								' You can set a field without a value
								If c < asFields.Length AndAlso asFields(c).Length Then

									bValueSet = True   ' Assume we are OK by default

									' Convert the value into the data type specified in the first row of the text file
									'  M - memo, S - string, D - date, B - boolean, F - float, I - integer, N - Double
									Select Case asHeaderValue(c).ToUpper()
										Case "S", "M"    ' string
											' Every quote character in the value is removed, not
											' only the outer ones, and inner spaces are kept.
											' For example, "A ""B""" becomes A B.
											If asFields(c)(0) = """"c Then
												For i2 As Integer = 0 To asFields(c).Length - 1
													If asFields(c)(i2) <> """"c Then
														sValSingle &= asFields(c)(i2)
													End If
												Next
												oVal = sValSingle
											Else
												' No quotes, just remove end of line and white space
												oVal = asFields(c).Trim()
											End If
										Case "D" ' date
											oVal = DateStringToUS(asFields(c).Trim())

										Case "B"    ' boolean
											' Only the first character counts: "0", "F" or "f"
											' gives False, and anything else, including "no",
											' gives True.
											If asFields(c)(0) = "0"c OrElse Char.ToUpper(asFields(c)(0)) = "F"c Then
												oVal = False
											Else
												oVal = True
											End If

										Case "F"    ' Single
											' Parses with the US culture and NumberStyles.Any,
											' so "1,234.5" gives 1234.5. Bad text throws and
											' aborts the rest of the import.
											oVal = Single.Parse(asFields(c), NumberStyles.Any, moUSCulture)

										Case "I"    ' Integer
											' Thousands separators are accepted ("1,000" gives
											' 1000), but a nonzero fractional part throws.
											oVal = Integer.Parse(asFields(c), NumberStyles.Any, moUSCulture)

										Case "N"    ' double
											oVal = Double.Parse(asFields(c), NumberStyles.Any, moUSCulture)

										Case Else
											' An unknown type is logged once for each data line,
											' and that column is left unchanged.
											Log("Invalid field type specified: " & asHeaderLine(c))
											bValueSet = False

									End Select

									' Check if the value was able to be set.
									If bValueSet Then
										' The header field name must exist in the Symbols
										' table.
										oRs.Fields(sHeaderKey(c)).Value = oVal
										' colFieldsUpdated must not be Nothing. Each field
										' name is added once.
										If Not colFieldsUpdated.Contains(sHeaderKey(c)) Then colFieldsUpdated.Add(sHeaderKey(c))
									End If

								End If
							Next

							oRs.Update()


						Case Else
							' Only "U" is supported. Any other action aborts the import after
							' earlier lines were written.
							Throw New ApplicationException(String.Format("Invalid operation ({0}). Possible corrupt Fundamentals file.", sAction))

					End Select

				End If

			Next

		Finally

			If oRs IsNot Nothing Then oRs.Close()
			oRs = Nothing

			oWork.Close()
			oWork = Nothing

		End Try

	End Sub


End Class
