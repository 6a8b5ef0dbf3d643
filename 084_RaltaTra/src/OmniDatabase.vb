' Declares shared types for the database layer: a holder of five sorted lists nested in
' CFileDatabase, a field-description structure, and a time-limited cache of per-symbol fundamental
' data arrays. CFundamentalDataCache keys its entries on two levels: an outer key built from
' symbol, country, exchange, symbol type and field, and an inner key built from the first and last
' requested dates plus the record count. The Get methods return a cached array only while it is
' younger than CacheTimeout and its length equals the requested count, and they drop stale entries
' as they find them. The Add methods create or overwrite entries and restamp them, and Reset
' empties both caches.
Option Explicit On

Imports EldeLin
Imports EldeLin.OTCore
Imports EldeLin.OTFunc
Imports EldeLin.OTUtil
Imports OSUtility.Formatting
Imports OSUtility.StringsUtility


Partial Public Class CFileDatabase
    Inherits COmniDatabase

    ''' <summary>
    ''' The enumeration skips zero: -1 marks an invalid type and the valid kinds run from 1 to 4, so
    ''' a variable left at its default value of 0 matches none of the named members.
    ''' </summary>
    Public Enum enuDatabaseType
        enuInvalid = -1
        enuWorking = 1
        enuOriginalV1 = 2
        enuOriginal = 3
        enuInstall = 4
    End Enum

    ' Class to abstract QuoteFile, CorrectionFile and DividendFile caches
    Private Class CCachedData

        ''' <summary>
        ''' Each property hands back the list instance created in the constructor, so callers that
        ''' add or remove entries change the shared list held by this object.
        ''' </summary>
        Public ReadOnly Property QuoteFiles() As SortedList
            Get
                Return moListQuoteFiles
            End Get
        End Property
        Public ReadOnly Property CorrectionFiles() As SortedList
            Get
                Return moListCorrectionFiles
            End Get
        End Property
        Public ReadOnly Property CacheCorrectionFiles() As SortedList
            Get
                Return moListCacheCorrectionFiles
            End Get
        End Property
        Public ReadOnly Property SplitFiles() As SortedList
            Get
                Return moListSplitFiles
            End Get
        End Property
        Public ReadOnly Property DividendFiles() As SortedList
            Get
                Return moListDividendFiles
            End Get
        End Property

        ''' <summary>
        ''' All five lists are created here, so none of the properties returns Nothing for the life
        ''' of the object.
        ''' </summary>
        Public Sub New()

            moListQuoteFiles = New SortedList
            moListCorrectionFiles = New SortedList
            moListCacheCorrectionFiles = New SortedList
            moListSplitFiles = New SortedList
            moListDividendFiles = New SortedList

        End Sub

        Private moListQuoteFiles As SortedList
        Private moListCorrectionFiles As SortedList
        Private moListCacheCorrectionFiles As SortedList
        Private moListSplitFiles As SortedList
        Private moListDividendFiles As SortedList

    End Class

End Class

Public Structure TypeOmniField

    Public Enum enuFieldDisplayType
        enuNone = -1
        enuDefault = 0
        enuRange = 1
        enuCheck = 2
        enuRadio = 3
        enuCombo = 4
        enuList = 5
    End Enum

    ''' <summary>
    ''' The MarshalAs attribute makes these string fields travel as COM BSTR values when the
    ''' structure is passed to unmanaged code.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sName As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sAbbreviation As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sDescription As String
    Public nType As enuFieldType
    Public nDisplayType As enuFieldDisplayType
    Public nWidth As Integer
    Public decMin As Decimal
    Public decMax As Decimal
    Public nNumPoints As Integer
    Public adPointValues() As Double

    Public ReadOnly Property IsNumeric() As Boolean
        Get
            Dim sEx As String = String.Empty

            Try
                ' Only the Long, Single and Double field types count as numeric, and every other
                ' enuFieldType value yields False; if the filtered catch runs, the getter falls
                ' through and also returns False.
                Return nType = enuFieldType.enuFieldTypeLong OrElse nType = enuFieldType.enuFieldTypeSingle OrElse nType = enuFieldType.enuFieldTypeDouble
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
            End Try
        End Get
    End Property

End Structure

Public Class CFundamentalDataCache

    ''' <summary>
    ''' If never assigned, the timeout is TimeSpan.Zero, and the age-less-than-timeout test in the
    ''' Get methods then fails for any entry of non-negative age, so each lookup removes what it
    ''' finds and returns Nothing.
    ''' </summary>
    Public Property CacheTimeout() As TimeSpan
        Get
            Dim sEx As String = String.Empty

            Try
                Return mtCacheTimeout
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
            mtCacheTimeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties both outer lists, dropping every Single and Date entry at once whatever its age.
    ''' </summary>
    Public Sub Reset()

        Dim sEx As String = String.Empty

        Try
            mcolDataArraysSingle.Clear()
            mcolDataArraysDate.Clear()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Sub

    Public Function GetDataArraySingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sField As String, ByVal adDates() As Date, ByVal nNumRec As Integer, ByRef dFundamentalsDate As Date) As Single()
        Dim sEx As String = String.Empty

        Try
            Dim anValues() As Single
            Dim dataArray As DataArraysSingle = Nothing
            Dim colArraySet As SortedList(Of String, DataArraysSingle) = Nothing
            ' There is no separator between the symbol type and the field, so symbol ABC, country
            ' US, exchange X, type 1 and field PE give the key "ABC-US-X-1PE".
            Dim sArraySetKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & sField
            Dim sArrayKey As String

            dFundamentalsDate = Nothing

            ' The by-reference date has already been reset, so a caller that gets Nothing back
            ' also sees the default Date.
            If adDates Is Nothing OrElse adDates.Length = 0 Then Return Nothing

            ' Only the first and last dates and the count form the key: ticks 100 and 900 with
            ' nNumRec 5 give "100-900_5", so two date arrays with the same ends and count share
            ' one entry.
            sArrayKey = CStr(adDates(0).Ticks) & "-" & CStr(adDates(adDates.Length - 1).Ticks) & "_" & nNumRec.ToString

            If mcolDataArraysSingle.TryGetValue(sArraySetKey, colArraySet) AndAlso colArraySet.TryGetValue(sArrayKey, dataArray) Then
                Dim dtNow As Date = Date.Now

                ' An entry is served only while the time since its Updated stamp is strictly below
                ' the timeout; with a 10-minute timeout, an entry stamped 9 minutes ago is
                ' returned and one stamped 10 minutes ago is not.
                If dtNow.Subtract(dataArray.Updated) < mtCacheTimeout Then
                    anValues = dataArray.Data
                    ' A cached array whose length differs from the requested count is treated as a
                    ' miss and returns Nothing, but unlike an expired entry it stays in the cache.
                    If anValues Is Nothing OrElse anValues.Length <> nNumRec Then Exit Function

                    dFundamentalsDate = dataArray.FundamentalsDate

                    Return anValues
                Else
                    ' The expired entry is removed and control falls to the end, returning
                    ' Nothing; the outer entry is kept even if this leaves its inner list empty.
                    colArraySet.Remove(sArrayKey)
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            ' Exceptions that pass the FilterNativeException filter are logged with the native
            ' details in sEx, and the function then returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Function

    ''' <summary>
    ''' Keys are built exactly as in GetDataArraySingle, so a value stored here is found only by a
    ''' lookup with the same symbol, country, exchange, type, field, first date, last date and
    ''' count.
    ''' </summary>
    Public Sub AddDataArraySingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sField As String, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal afValues() As Single, ByVal dFundamentalsDate As Date)

        Dim sEx As String = String.Empty

        Try
            Dim dataArray As DataArraysSingle
            Dim colArraySet As SortedList(Of String, DataArraysSingle)
            Dim sArraySetKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & sField
            Dim sArrayKey As String = CStr(adDates(0).Ticks) & "-" & CStr(adDates(adDates.Length - 1).Ticks) & "_" & nNumRec.ToString

            ' Three cases: a new outer key gets a new inner list holding this entry, an existing
            ' inner key is overwritten in place, and otherwise the entry is added to the existing
            ' inner list.
            If Not mcolDataArraysSingle.TryGetValue(sArraySetKey, colArraySet) Then
                colArraySet = New SortedList(Of String, DataArraysSingle)
                colArraySet.Add(sArrayKey, New DataArraysSingle(afValues, dFundamentalsDate))
                mcolDataArraysSingle.Add(sArraySetKey, colArraySet)
            ElseIf colArraySet.TryGetValue(sArrayKey, dataArray) Then
                dataArray.Data = afValues
                dataArray.FundamentalsDate = dFundamentalsDate
                dataArray.Updated = Now
            Else
                colArraySet.Add(sArrayKey, New DataArraysSingle(afValues, dFundamentalsDate))
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Sub

    ''' <summary>
    ''' Works like GetDataArraySingle but on Date arrays in a separate collection, so the same
    ''' arguments can hold a Single entry and a Date entry independently, each with its own age.
    ''' </summary>
    Public Function GetDataArrayDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sField As String, ByVal adDates() As Date, ByVal nNumRec As Integer, ByRef dFundamentalsDate As Date) As Date()

        Dim sEx As String = String.Empty

        Try
            Dim adValues() As Date
            Dim dataArray As DataArraysDate = Nothing
            Dim colArraySet As SortedList(Of String, DataArraysDate) = Nothing
            Dim sArraySetKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & sField
            Dim sArrayKey As String

            dFundamentalsDate = Nothing

            If adDates Is Nothing OrElse adDates.Length = 0 Then Return Nothing

            sArrayKey = CStr(adDates(0).Ticks) & "-" & CStr(adDates(adDates.Length - 1).Ticks) & "_" & nNumRec.ToString

            If mcolDataArraysDate.TryGetValue(sArraySetKey, colArraySet) AndAlso colArraySet.TryGetValue(sArrayKey, dataArray) Then
                Dim dtNow As Date = Date.Now

                If dtNow.Subtract(dataArray.Updated) < mtCacheTimeout Then
                    adValues = dataArray.Data
                    ' As with Single arrays, a length mismatch returns Nothing without removing
                    ' the entry.
                    If adValues Is Nothing OrElse adValues.Length <> nNumRec Then Exit Function

                    dFundamentalsDate = dataArray.FundamentalsDate

                    Return adValues
                Else
                    colArraySet.Remove(sArrayKey)
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors AddDataArraySingle but writes into mcolDataArraysDate, and here afValues carries
    ''' Date values.
    ''' </summary>
    Public Sub AddDataArrayDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sField As String, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal afValues() As Date, ByVal dFundamentalsDate As Date)

        Dim sEx As String = String.Empty

        Try
            Dim dataArray As DataArraysDate
            Dim colArraySet As SortedList(Of String, DataArraysDate)
            Dim sArraySetKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & sField
            Dim sArrayKey As String = CStr(adDates(0).Ticks) & "-" & CStr(adDates(adDates.Length - 1).Ticks) & "_" & nNumRec.ToString

            If Not mcolDataArraysDate.TryGetValue(sArraySetKey, colArraySet) Then
                colArraySet = New SortedList(Of String, DataArraysDate)
                colArraySet.Add(sArrayKey, New DataArraysDate(afValues, dFundamentalsDate))
                mcolDataArraysDate.Add(sArraySetKey, colArraySet)
            ElseIf colArraySet.TryGetValue(sArrayKey, dataArray) Then
                dataArray.Data = afValues
                dataArray.FundamentalsDate = dFundamentalsDate
                dataArray.Updated = Now
            Else
                colArraySet.Add(sArrayKey, New DataArraysDate(afValues, dFundamentalsDate))
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Sub

    ''' <summary>
    ''' Holds one cached array together with its fundamentals date and the time it was last written;
    ''' the Get methods compare Updated with CacheTimeout.
    ''' </summary>
    Private Class DataArraysSingle

        Public Property Data As Single()
        Public Property Updated As Date
        Public Property FundamentalsDate As Date

        Public Sub New(ByVal afData() As Single, ByVal dFundamentalsDate As Date)

            Me.Data = afData
            Me.FundamentalsDate = dFundamentalsDate
            ' Stamping the creation time starts this entry's timeout as soon as it is stored.
            Me.Updated = Now

        End Sub

    End Class

    Private Class DataArraysDate

        Public Property Data As Date()
        Public Property Updated As Date
        Public Property FundamentalsDate As Date

        ''' <summary>
        ''' Same shape as DataArraysSingle, so new Date entries also start their timeout at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal adData() As Date, ByVal dFundamentalsDate As Date)

            Me.Data = adData
            Me.FundamentalsDate = dFundamentalsDate
            Me.Updated = Now

        End Sub

    End Class

    ''' <summary>
    ''' Shared by both Get methods as the maximum age of a served entry.
    ''' </summary>
    Private mtCacheTimeout As TimeSpan
    ''' <summary>
    ''' The outer key is the symbol-and-field string, and each inner list maps a
    ''' date-range-and-count key to one cached array.
    ''' </summary>
    Private mcolDataArraysSingle As SortedList(Of String, SortedList(Of String, DataArraysSingle))
    Private mcolDataArraysDate As SortedList(Of String, SortedList(Of String, DataArraysDate))

End Class
