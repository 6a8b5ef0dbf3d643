' Reads and writes one symbol's stored result values in a DAO table. Each row is keyed by the
' symbol's identity plus periodicity, compression, date, item name and an item number, and a cache
' held by the results manager sits in front of most reads. Scalars use item number 0, float arrays
' put one value per row on item numbers 0 to n-1, and binary blobs, including serialized result
' lists, use item number -1. Every load and save first calls Seek on the shared recordset, so the
' recordset's current index must order its keys as the Seek arguments do. Saves write through
' either the manager's named insert and update queries or the recordset's own AddNew and Edit,
' then refresh the cache entry built by MakeKey.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports OSUtility.modDBUtils
Imports EldeLin
Imports dao

Friend Class CResult
	Inherits EldeLin.CVotingResultBase

    ''' <summary>
    ''' Each name is appended to msTableName, so the manager must hold query definitions named like
    ''' the table name followed by "_INSERT_RESULTS" for every table this class is given.
    ''' </summary>
    Private Const QUERYDEF_INSERT_NAME As String = "_INSERT_RESULTS"
    Private Const QUERYDEF_UPDATE_NAME As String = "_UPDATE_RESULTS"
    Private Const QUERYDEF_DELETE_ALL_NAME As String = "_DELETE_ALL_RESULTS"
    Private Const QUERYDEF_DELETE_ITEM_NAME As String = "_DELETE_ITEM_RESULTS"
	
	''' <summary>
	''' Supplies the value cache, the query definitions looked up by name, and other result objects
	''' through GetResult.
	''' </summary>
	Private moResultsMgr As CResultsMgr
	
	''' <summary>
	''' Shared by every method; each Seek moves its current record, so no method relies on a
	''' position left by an earlier call.
	''' </summary>
	Private mrsData As Recordset
	
	Private msUniqueID As String
	Private msSymbol As String
	Private msCountry As String
	Private msExchange As String
	Private mnSymbolType As enuSymbolType
	
	''' <summary>
	''' Identity prefix of every cache key, built once here; MakeKey appends item, periodicity,
	''' compression and date.
	''' </summary>
	Private msKey As String
	
	Private msTableName As String
	
    ''' <summary>
    ''' The recordset passed in is kept for the object's lifetime and is closed by Dispose.
    ''' </summary>
    Friend Sub New(ByVal oResultsMgr As CResultsMgr, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sTableName As String, ByVal rsData As Recordset)
        moResultsMgr = oResultsMgr

        mrsData = rsData

        msUniqueID = sUniqueID
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType

        ' The enum is written as its integer, so "ID1", "ABC", "US", "NYSE" with symbol type 1
        ' give "ID1;ABC;US;NYSE;1".
        msKey = msUniqueID & ";" & sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType).ToString

        msTableName = sTableName
    End Sub
	
	''' <summary>
	''' Any error from Close is swallowed; in that case mrsData stays set, because the assignment
	''' after Close is skipped. After a successful close it is Nothing, so a second call does
	''' nothing.
	''' </summary>
	Public Overrides Sub Dispose()
		If Not mrsData Is Nothing Then
			Try
				mrsData.Close()
				mrsData = Nothing
			Catch ex As Exception
			End Try
		End If
	End Sub
	
	Public Overrides ReadOnly Property UniqueID() As String
		Get
			UniqueID = msUniqueID
		End Get
	End Property
	
	Public Overrides ReadOnly Property Symbol() As String
		Get
			Symbol = msSymbol
		End Get
	End Property
	
	Public Overrides ReadOnly Property Country() As String
		Get
			Country = msCountry
		End Get
	End Property
	
	Public Overrides ReadOnly Property Exchange() As String
		Get
			Exchange = msExchange
		End Get
	End Property
	
	Public Overrides ReadOnly Property SymbolType() As enuSymbolType
		Get
			SymbolType = mnSymbolType
		End Get
	End Property
	
	''' <summary>
	''' Returns True with bData set when the cache or the table has the value, and False otherwise,
	''' leaving bData as passed. The stored number is read through CBool, so any nonzero DataSingle
	''' gives True. A value found in the table here is not added to the cache.
	''' </summary>
	Public Overrides Function LoadBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef bData As Boolean) As Boolean
		Dim sCacheKey As String
		
		sCacheKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)
		If moResultsMgr.Cache.GetItem(sCacheKey, bData) Then
			LoadBoolean = True
		Else
            ' The ten key values follow the index order, item number 0 being the scalar row; the
            ' three Missing values fill Seek's unused key slots.
            mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            If Not mrsData.NoMatch Then
                bData = CBool(mrsData.Fields("DataSingle").Value)
                LoadBoolean = True
            Else
                LoadBoolean = False
            End If
		End If
	End Function
	
	''' <summary>
	''' Reads DataDate from the item-number-0 row that SaveDate writes. As in LoadBoolean, a table
	''' hit is not put into the cache, and dValue is left as passed on a miss.
	''' </summary>
	Public Overrides Function LoadDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef dValue As Date) As Boolean
		Dim sCacheKey As String
		
		sCacheKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)
		If moResultsMgr.Cache.GetItem(sCacheKey, dValue) Then
			LoadDate = True
		Else
            mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            If mrsData.NoMatch Then
                LoadDate = False
            Else
                dValue = CDate(mrsData.Fields("DataDate").Value)
                LoadDate = True
            End If
		End If
	End Function
	
	''' <summary>
	''' A table hit is added to the cache, so the next load of this key skips the table. When
	''' neither source has the value, the function ends without an assignment and returns False, its
	''' default.
	''' </summary>
	Public Overrides Function LoadFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef fData As Single) As Boolean
		Dim sCacheKey As String
		
		sCacheKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)
		If moResultsMgr.Cache.GetItem(sCacheKey, fData) Then
			LoadFloat = True
		Else
            mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            If Not mrsData.NoMatch Then
                fData = CSng(mrsData.Fields("DataSingle").Value)
                moResultsMgr.Cache.AddItem(sCacheKey, fData)
                LoadFloat = True
            End If
		End If
	End Function
	
	''' <summary>
	''' Collects consecutive rows with item numbers 0, 1, 2 and so on, up to the first missing
	''' number, so stored rows 0, 1 and 3 give a two-element array and a result of 2. With no rows
	''' it returns 0 and afValues is left as passed.
	''' </summary>
	Public Overrides Function LoadFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValues() As Single) As Integer
		Dim afTemp() As Single = Nothing
		Dim nIndex As Integer = 0
		Dim sCacheKey As String

		sCacheKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)
        If moResultsMgr.Cache.GetItem(sCacheKey, afValues) Then
            LoadFloatArray = afValues.Length
        Else
            Call mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, nIndex, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            Do While Not mrsData.NoMatch
                ' Each row reallocates the array one element longer, so afTemp always holds
                ' exactly nIndex + 1 values.
                ReDim Preserve afTemp(nIndex)
                afTemp(nIndex) = CSng(mrsData.Fields("DataSingle").Value)

                nIndex = nIndex + 1

                mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, nIndex, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            Loop

            If nIndex > 0 Then
                afValues = afTemp

                ' Only a non-empty array is cached; an empty lookup goes back to the table every
                ' time.
                moResultsMgr.Cache.AddItem(sCacheKey, afValues)

                LoadFloatArray = nIndex
            Else
                LoadFloatArray = 0
            End If
        End If
    End Function
	
	''' <summary>
	''' The seek only chooses between the update and the insert query. The query runs with
	''' dbFailOnError, so a failed write raises an error before the cache is touched.
	''' </summary>
	Public Overrides Sub SaveBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal bData As Boolean)
		Dim oQueryDef As QueryDef
		
		mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		
		If Not mrsData.NoMatch Then
			oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_UPDATE_NAME)
			oQueryDef.Parameters("parUniqueID").Value = msUniqueID
			oQueryDef.Parameters("parSymbol").Value = msSymbol
			oQueryDef.Parameters("parCountry").Value = msCountry
            oQueryDef.Parameters("parExchange").Value = msExchange
            oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
			oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
			oQueryDef.Parameters("parCompression").Value = nCompression
			oQueryDef.Parameters("parDate").Value = dDate
			oQueryDef.Parameters("parItem").Value = sItem
			oQueryDef.Parameters("parItemNr").Value = 0
			oQueryDef.Parameters("parData").Value = bData
		Else
			oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_INSERT_NAME)
            oQueryDef.Parameters("parUniqueID").Value = msUniqueID
            oQueryDef.Parameters("parSymbol").Value = msSymbol
            oQueryDef.Parameters("parCountry").Value = msCountry
            oQueryDef.Parameters("parExchange").Value = msExchange
            oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
            oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
            oQueryDef.Parameters("parCompression").Value = nCompression
            oQueryDef.Parameters("parDate").Value = dDate
            oQueryDef.Parameters("parItem").Value = sItem
            oQueryDef.Parameters("parItemNr").Value = 0
            oQueryDef.Parameters("parData").Value = bData
		End If
		
		Call oQueryDef.Execute(RecordsetOptionEnum.dbFailOnError)
		
		' The cache key carries no item number or value kind, so this entry replaces whatever was
		' cached for the same item and date.
		moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), bData)
	End Sub
	
	''' <summary>
	''' Writes through the recordset rather than a query. A new row gets every key field with item
	''' number 0, while an existing row found by the seek has only DataDate changed.
	''' </summary>
	Public Overrides Sub SaveDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal dValue As Date)
		
		mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		
		If mrsData.NoMatch Then
			mrsData.AddNew()
			mrsData.Fields("UniqueID").Value = msUniqueID
			mrsData.Fields("Symbol").Value = msSymbol
			mrsData.Fields("Country").Value = msCountry
			mrsData.Fields("Exchange").Value = msExchange
			mrsData.Fields("SymbolType").Value = mnSymbolType
			mrsData.Fields("Periodicity").Value = nPeriodicity
			mrsData.Fields("Compression").Value = nCompression
			mrsData.Fields("Date").Value = dDate
			mrsData.Fields("Item").Value = sItem
			mrsData.Fields("ItemNr").Value = 0
		Else
			mrsData.Edit()
		End If
		mrsData.Fields("DataDate").Value = dValue
		' Update commits the AddNew or Edit; the cache is refreshed only after it returns.
		mrsData.Update(UpdateTypeEnum.dbUpdateRegular, False)
		
		moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), dValue)
	End Sub
	
	''' <summary>
	''' Same flow as SaveBoolean, with a Single as the data parameter.
	''' </summary>
	Public Overrides Sub SaveFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal fData As Single)
		Dim oQueryDef As QueryDef
		
		mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, 0, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		
		If Not mrsData.NoMatch Then
			oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_UPDATE_NAME)
            oQueryDef.Parameters("parUniqueID").Value = msUniqueID
            oQueryDef.Parameters("parSymbol").Value = msSymbol
            oQueryDef.Parameters("parCountry").Value = msCountry
            oQueryDef.Parameters("parExchange").Value = msExchange
            oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
			oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
			oQueryDef.Parameters("parCompression").Value = nCompression
			oQueryDef.Parameters("parDate").Value = dDate
			oQueryDef.Parameters("parItem").Value = sItem
			oQueryDef.Parameters("parItemNr").Value = 0
			oQueryDef.Parameters("parData").Value = fData
		Else
			oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_INSERT_NAME)
            oQueryDef.Parameters("parUniqueID").Value = msUniqueID
            oQueryDef.Parameters("parSymbol").Value = msSymbol
            oQueryDef.Parameters("parCountry").Value = msCountry
            oQueryDef.Parameters("parExchange").Value = msExchange
            oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
            oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
            oQueryDef.Parameters("parCompression").Value = nCompression
            oQueryDef.Parameters("parDate").Value = dDate
            oQueryDef.Parameters("parItem").Value = sItem
            oQueryDef.Parameters("parItemNr").Value = 0
            oQueryDef.Parameters("parData").Value = fData
		End If
		
		Call oQueryDef.Execute(RecordsetOptionEnum.dbFailOnError)
		
		moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), fData)
	End Sub
	
	''' <summary>
	''' Writes element i to the row with item number i, updating rows that exist and inserting
	''' missing ones, then trims rows beyond the new length. Each element is a separate query run,
	''' so an error partway through leaves the earlier elements written and the cache unchanged.
	''' </summary>
	Public Overrides Sub SaveFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single)
		Dim oQueryDef As QueryDef
		Dim afValues() As Single
        Dim nIndex As Integer

		' A zero-length input gives an empty copy. The loop then writes nothing, and the trim
		' below removes rows from item number 0 onward.
		ReDim afValues(afValue.Length - 1)
		
		' Working on a copy means the array placed in the cache is not the caller's array.
		Call afValue.CopyTo(afValues, 0)

		For nIndex = 0 To afValues.Length - 1
			
			mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, nIndex, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
			
			If Not mrsData.NoMatch Then
				oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_UPDATE_NAME)
                oQueryDef.Parameters("parUniqueID").Value = msUniqueID
                oQueryDef.Parameters("parSymbol").Value = msSymbol
                oQueryDef.Parameters("parCountry").Value = msCountry
                oQueryDef.Parameters("parExchange").Value = msExchange
                oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
				oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
				oQueryDef.Parameters("parCompression").Value = nCompression
				oQueryDef.Parameters("parDate").Value = dDate
				oQueryDef.Parameters("parItem").Value = sItem
				oQueryDef.Parameters("parItemNr").Value = nIndex
				oQueryDef.Parameters("parData").Value = afValues(nIndex)
			Else
				oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_INSERT_NAME)
                oQueryDef.Parameters("parUniqueID").Value = msUniqueID
                oQueryDef.Parameters("parSymbol").Value = msSymbol
                oQueryDef.Parameters("parCountry").Value = msCountry
                oQueryDef.Parameters("parExchange").Value = msExchange
                oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
                oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
                oQueryDef.Parameters("parCompression").Value = nCompression
                oQueryDef.Parameters("parDate").Value = dDate
                oQueryDef.Parameters("parItem").Value = sItem
                oQueryDef.Parameters("parItemNr").Value = nIndex
                oQueryDef.Parameters("parData").Value = afValues(nIndex)
			End If
			
			Call oQueryDef.Execute(RecordsetOptionEnum.dbFailOnError)
		Next 
		
		' Rows left over from a longer array saved earlier are removed, so LoadFloatArray stops
		' at the new length.
		nIndex = afValues.Length
		mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, nIndex, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		' Example: five stored values replaced by three deletes item numbers 3 and 4, and the seek
		' for 5 ends the loop. Delete acts on the record the preceding Seek found.
		Do While Not mrsData.NoMatch
			mrsData.Delete()
			nIndex = nIndex + 1
			mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, nIndex, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		Loop
		
		' Caches the copied array, so later changes to the caller's array do not reach the cache.
		moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), afValues)
	End Sub
	
	''' <summary>
	''' Reads the item-number -1 blob that SaveResults writes through SaveBinary and deserializes it
	''' into a SortedList of item names and Single arrays. Each entry becomes one TypeResult.
	''' Returns the entry count, or 0 with atResults left as passed when no row exists. This method
	''' reads the table only and does not use the cache.
	''' </summary>
	Public Overrides Function LoadResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef atResults() As TypeResult) As Integer
		Dim ms As MemoryStream
		Dim bf As BinaryFormatter
		Dim slData As SortedList
		Dim tRes() As TypeResult
		Dim nIndex As Integer
		
		ms = New MemoryStream(1024)
		bf = New BinaryFormatter
		' The binder limits which types the blob may turn into; any other type stops
		' deserialization with a SerializationException.
		bf.Binder = New CResultsBinder

        mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, -1, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
        If mrsData.NoMatch Then
            LoadResults = 0
        Else
            ms = New MemoryStream(CType(mrsData.Fields("DataBlob").Value, Byte()))
            slData = CType(bf.Deserialize(ms), SortedList)
            ms.Close()

            ' Entries come back in the SortedList's key order, by item name, not in the order
            ' SaveResults received them. An empty list yields an empty array and a count of 0.
            ReDim tRes(slData.Count - 1)
            For nIndex = 0 To slData.Count - 1
                tRes(nIndex).sItem = CStr(slData.GetKey(nIndex))
                tRes(nIndex).afValues = CType(slData.GetByIndex(nIndex), Single())
                tRes(nIndex).nNumValues = tRes(nIndex).afValues.Length
            Next nIndex

            atResults = tRes
            LoadResults = slData.Count
        End If
	End Function
	
	''' <summary>
	''' Only the first nNumResults entries are stored, each cut to its first nNumValues values;
	''' nNumValues of 0 stores an empty array. Two results with the same sItem collapse to one, the
	''' later winning, because the SortedList indexer replaces an existing key.
	''' </summary>
	Public Overrides Sub SaveResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal nNumResults As Integer, ByRef atResults() As TypeResult)
		Dim ms As New MemoryStream(1024)
		Dim slData As New SortedList
		Dim afValues() As Single
		Dim nIndex As Integer

		' The blob LoadResults reads: a SortedList of each result's name and its first nNumValues values.
		For nIndex = 0 To nNumResults - 1
			ReDim afValues(atResults(nIndex).nNumValues - 1)
			Array.Copy(atResults(nIndex).afValues, afValues, afValues.Length)
			slData(atResults(nIndex).sItem) = afValues
		Next nIndex
		Call New BinaryFormatter().Serialize(ms, slData)

		' Going through SaveBinary places the blob on the item number -1 row and makes the cache
		' entry for this key hold the serialized bytes.
		SaveBinary(nPeriodicity, nCompression, dDate, sItem, ms.ToArray())
	End Sub

	''' <summary>
	''' Returns the blob from the cache or from the item number -1 row, or Nothing when neither has
	''' it. A table hit is cached as an Array before being returned.
	''' </summary>
	Public Overrides Function LoadBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()
		Dim abyData() As Byte = Nothing
		Dim sCacheKey As String
		
		sCacheKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)
		If moResultsMgr.Cache.GetItem(sCacheKey, abyData) Then
			LoadBinary = abyData
		Else
            mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, -1, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            If mrsData.NoMatch Then
                LoadBinary = Nothing
            Else
                abyData = CType(mrsData.Fields("DataBlob").Value, Byte())
                moResultsMgr.Cache.AddItem(sCacheKey, CType(abyData, System.Array))
                LoadBinary = abyData
            End If
		End If
	End Function
	
	''' <summary>
	''' Writes DataBlob through AddNew for a new -1 row or Edit for an existing one. The cache gets
	''' a clone, so later changes to the caller's array do not reach it; a Nothing array stays
	''' Nothing through the null-conditional call.
	''' </summary>
	Public Overrides Sub SaveBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abyData() As Byte)
		
		mrsData.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, dDate, sItem, -1, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
		
		If mrsData.NoMatch Then
			mrsData.AddNew()
			mrsData.Fields("UniqueId").Value = msUniqueID
            mrsData.Fields("Symbol").Value = msSymbol
            mrsData.Fields("Country").Value = msCountry
            mrsData.Fields("Exchange").Value = msExchange
            mrsData.Fields("SymbolType").Value = mnSymbolType
			mrsData.Fields("Periodicity").Value = nPeriodicity
			mrsData.Fields("Compression").Value = nCompression
			mrsData.Fields("Date").Value = dDate
			mrsData.Fields("Item").Value = sItem
			mrsData.Fields("ItemNr").Value = -1
		Else
			mrsData.Edit()
		End If
		
		mrsData.Fields("DataBlob").Value = abyData
		mrsData.Update(UpdateTypeEnum.dbUpdateRegular, False)
		
		moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), CType(abyData?.Clone(), System.Array))
	End Sub
	
	''' <summary>
	''' Passes only the five identity values as query parameters, with no periodicity, date or item.
	''' No cache entry is removed here.
	''' </summary>
	Public Overrides Sub DeleteAll()
		Dim oQueryDef As QueryDef
		
		oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_DELETE_ALL_NAME)
        oQueryDef.Parameters("parUniqueID").Value = msUniqueID
        oQueryDef.Parameters("parSymbol").Value = msSymbol
        oQueryDef.Parameters("parCountry").Value = msCountry
        oQueryDef.Parameters("parExchange").Value = msExchange
        oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
		
		Call oQueryDef.Execute(RecordsetOptionEnum.dbFailOnError)
    End Sub

    ''' <summary>
    ''' No item number is set, only identity, periodicity, compression, date and item. The single
    ''' cache entry for that key is removed after the query runs without error.
    ''' </summary>
    Public Overrides Sub DeleteItem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String)
        Dim oQueryDef As dao.QueryDef

        oQueryDef = moResultsMgr.Item(msTableName & QUERYDEF_DELETE_ITEM_NAME)
        oQueryDef.Parameters("parUniqueID").Value = msUniqueID
        oQueryDef.Parameters("parSymbol").Value = msSymbol
        oQueryDef.Parameters("parCountry").Value = msCountry
        oQueryDef.Parameters("parExchange").Value = msExchange
        oQueryDef.Parameters("parSymbolType").Value = mnSymbolType
        oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
        oQueryDef.Parameters("parCompression").Value = nCompression
        oQueryDef.Parameters("parDate").Value = dDate
        oQueryDef.Parameters("parItem").Value = sItem

        Call oQueryDef.Execute(dao.RecordsetOptionEnum.dbFailOnError)

        moResultsMgr.Cache.RemoveItem(MakeKey(sItem, nPeriodicity, nCompression, dDate))
    End Sub

    ''' <summary>
    ''' Delegates to the manager for a possibly different identity; none of this object's own state
    ''' is used.
    ''' </summary>
    Public Overrides Function GetResult(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As EldeLin.CVotingResultBase
        GetResult = moResultsMgr.GetResult(sUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
    End Function

    ''' <summary>
    ''' With msKey "ID1;ABC;US;NYSE;1", item "RSI", periodicity 2 and compression 1, the key is
    ''' "ID1;ABC;US;NYSE;1;RSI;2;1;" followed by DateFormatToUS of the date. Scalar, array and blob
    ''' values saved under the same item and date therefore share one cache entry.
    ''' </summary>
    Private Function MakeKey(ByVal sItem As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date) As String
        MakeKey = msKey & ";" & sItem & ";" & CInt(nPeriodicity).ToString & ";" & nCompression.ToString + ";" + DateFormatToUS(dDate)
    End Function

    ''' <summary>
    ''' Accepts a type only when its full name is listed and its assembly name starts with
    ''' "mscorlib", ignoring case. Any other type name throws before resolution.
    ''' </summary>
    Private NotInheritable Class CResultsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Covers a SortedList of String keys and Single[] values along with the comparer and
        ''' culture objects such a list carries when serialized.
        ''' </summary>
        Private Shared ReadOnly masAllowedTypes() As String = {"System.Collections.SortedList", "System.Collections.Comparer", "System.Globalization.CompareInfo", "System.Globalization.CultureInfo", "System.Globalization.SortVersion", "System.Object[]", "System.String", "System.Single[]"}

        Public Overrides Function BindToType(ByVal sAssemblyName As String, ByVal sTypeName As String) As Type
            If Array.IndexOf(masAllowedTypes, sTypeName) < 0 OrElse Not sAssemblyName.StartsWith("mscorlib", StringComparison.OrdinalIgnoreCase) Then
                Throw New SerializationException("Unexpected type in results data: " & sTypeName)
            End If
            ' Resolves the name in the assembly that defines Object; the True argument makes an
            ' unknown name throw instead of returning Nothing.
            BindToType = GetType(Object).Assembly.GetType(sTypeName, True)
        End Function
    End Class
End Class
