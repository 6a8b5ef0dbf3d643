' Implements a strategy block that gates its child blocks' entry signals with user-written filter
' conditions. Each filter is a pair of long and short script expressions with numeric parameters,
' stored in three per-block database tables and compiled into script objects. Loading reads and
' migrates the tables, then ApplySettings turns the rows into TypeFilterInfo entries in
' mcolFilters and generates their scripts. Analyze evaluates each enabled filter per bar,
' optionally optimising its parameters, counts passes and applies the consensus rule to strip or
' convert the child signals. Filters can run on another symbol or on a period shifted along
' mcolTimeframes, whose bars are mapped back onto the voting bars; mcolFilters is rebuilt from the
' tables whenever ApplySettings runs.
Imports EldeLin
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports OSUtility.modAppUtils
Imports OSUtility.CIni
Imports OSUtility.CStrategyBlockUtils
Imports OSUtility.CPeriod
Imports OSIndicators
Imports OSVBA
Imports OSVBA.CIDE
Imports OSVBA.CParserUtils
Imports OSVBA.CVBAFilter
Imports OSVBA.CFormulaBuildingBlocksMgr
Imports System.Globalization
Imports System.Runtime.InteropServices

<Serializable()> _
Partial Public Class CBlockFilter : Inherits CStrategyBlockBase : Implements IDisposable : Implements System.Runtime.Serialization.ISerializable
    ''' <summary>
    ''' Loop count at or above which CheckIterations asks the user to confirm a parameter sweep. For
    ''' example, a range of 0 to 100 stepped by 0.05 gives 2000 iterations and triggers the prompt.
    ''' </summary>
    Private Const ITERATION As Integer = 1000
    Private Const FLT_FLOOR As Single = -3.4028235E+38F '-Single.MaxValue

    ''' <summary>
    ''' Consensus rule used by CheckConsensus and stored as an integer under General/FilterMethod,
    ''' so the member order fixes the stored values: enuAny is 0, which is the ApplySettings
    ''' default, enuPercent is 1 and enuAll is 2.
    ''' </summary>
    Friend Enum enuFilterMethod : enuAny : enuPercent : enuAll : End Enum
    ''' <summary>
    ''' The member order matches the asMA arrays in the table conversions. The enum value written as
    ''' the Type parameter's default indexes back into the variant names; for example, enuTriangular
    ''' is 2 and selects the third name.
    ''' </summary>
    Private Enum enuMAType : enuExponential : enuSimple : enuTriangular : enuWeighted : End Enum
    ''' <summary>
    ''' One filter as the analysis code sees it, built by InitFilters from a Filters row plus its
    ''' Parameters and Conditions child rows. The seven parameter arrays are parallel, each sized
    ''' nNumParameter and ordered by parameter name, so index i means the same parameter in all of
    ''' them. This is a value type: code that changes a scalar field of a copy taken from
    ''' mcolFilters must remove and re-add the entry, as SetParameters and UpdateVBAFunctionName do.
    ''' </summary>
    Friend Structure TypeFilterInfo
        Dim sName As String
        Dim bEnabled As Boolean
        Dim bOptimize As Boolean
        ''' <summary>
        ''' Condition text from the Expression column, trimmed. It stays empty when the filter has
        ''' no condition row for that side.
        ''' </summary>
        Dim sLongCondition As String
        Dim sShortCondition As String
        ''' <summary>
        ''' Path returned by SaveScript for the generated script. It stays Nothing when the
        ''' condition starts with a comment quote or when no strategy name was given while loading.
        ''' </summary>
        Dim sLongPath As String
        Dim sShortPath As String
        ''' <summary>
        ''' Compiled script objects created from the two paths. When one is Nothing,
        ''' ApplyFilterCondition skips that side, so that side passes on every bar.
        ''' </summary>
        Dim oLongVBAFunc As CVBAFilter
        Dim oShortVBAFunc As CVBAFilter

        Dim nNumParameter As Integer
        Dim asParamNames() As String
        Dim abOptimize() As Boolean
        Dim afMinParam() As Single
        Dim afMaxParam() As Single
        Dim afIncParam() As Single
        ''' <summary>
        ''' Working buffer that OptimizeFilter resets from afDefParam before each search and that
        ''' the exhaustive optimiser fills with the best values found.
        ''' </summary>
        Dim afOptParam() As Single
        Dim afDefParam() As Single

        Public Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub

        ''' <summary>
        ''' Copies every field except the name. Array fields are assigned by reference, so
        ''' afterwards both structures share the same arrays and an element change made through one
        ''' is visible through the other. With bWithVBADelegate set, the target's existing script
        ''' objects are disposed first, unless they are the very instances being copied in, so
        ''' nothing the source still holds is disposed. UpdateVBAFunctionName passes False and
        ''' creates fresh script objects itself.
        ''' </summary>
        Public Shared Sub CopyFilter(ByVal oFromFilter As TypeFilterInfo, ByRef oToFilter As TypeFilterInfo, ByVal bWithVBADelegate As Boolean)
            oToFilter.nNumParameter = oFromFilter.nNumParameter

            oToFilter.sLongCondition = oFromFilter.sLongCondition
            oToFilter.sLongPath = oFromFilter.sLongPath
            oToFilter.sShortCondition = oFromFilter.sShortCondition
            oToFilter.sShortPath = oFromFilter.sShortPath

            oToFilter.abOptimize = oFromFilter.abOptimize
            oToFilter.afDefParam = oFromFilter.afDefParam
            oToFilter.afIncParam = oFromFilter.afIncParam
            oToFilter.afMaxParam = oFromFilter.afMaxParam
            oToFilter.afMinParam = oFromFilter.afMinParam
            oToFilter.afOptParam = oFromFilter.afOptParam
            oToFilter.asParamNames = oFromFilter.asParamNames

            oToFilter.bEnabled = oFromFilter.bEnabled
            oToFilter.bOptimize = oFromFilter.bOptimize

            If bWithVBADelegate Then
                If oToFilter.oLongVBAFunc IsNot Nothing AndAlso oToFilter.oLongVBAFunc IsNot oFromFilter.oLongVBAFunc Then
                    oToFilter.oLongVBAFunc.Dispose()
                End If
                If oToFilter.oShortVBAFunc IsNot Nothing AndAlso oToFilter.oShortVBAFunc IsNot oFromFilter.oShortVBAFunc Then
                    oToFilter.oShortVBAFunc.Dispose()
                End If
                oToFilter.oLongVBAFunc = oFromFilter.oLongVBAFunc
                oToFilter.oShortVBAFunc = oFromFilter.oShortVBAFunc
            End If
        End Sub
    End Structure
    ''' <summary>
    ''' Context handed to FilterOptimizator through the optimiser's argument list. It holds the bars
    ''' the filter is evaluated on, the record range within those bars, and whether those bars
    ''' differ from the voting bars so that ApplyFilter must map record numbers.
    ''' </summary>
    Private Structure TypeOptimizationInfo
        Dim bDiffDP As Boolean
        Dim oDPFilter As CNSDPBase
        Dim nStartRecFilter As Integer
        Dim nNumRecFilter As Integer
    End Structure
    Partial Public Structure FilterParameters
        ''' <summary>
        ''' Name, range and default of one parameter, as used by the table conversion and the
        ''' script-header helpers. Only the name and default are filled by the row and array
        ''' loaders.
        ''' </summary>
        Dim sFilterName As String 'Used for assosiate with current parameter with filtername

        Dim sName As String
        Dim fMin As Single
        Dim fMax As Single
        Dim fIncrement As Single
        Dim fDefault As Single
        Dim bOptimize As Boolean

        ''' <summary>
        ''' A parameter named sName; the caller fills in its range, default and filter.
        ''' </summary>
        Public Sub New(ByVal sName As String)
            Me.sName = sName
        End Sub
    End Structure
    ''' <summary>
    ''' Consensus settings read by ApplySettings and written by SaveINISettings. mfFilterPct is a
    ''' fraction that CheckConsensus compares against passed filters divided by evaluated filters.
    ''' </summary>
    Private mnFilterMethod As enuFilterMethod
    Private mfFilterPct As Single
    ''' <summary>
    ''' Filter entries keyed by filter name, in mdtFilters row order when InitFilters builds them.
    ''' Collection indexes are 1-based, which is why several loops run from 1 to Count.
    ''' </summary>
    Private mcolFilters As Collection 'Ver 7.0
    Private moStops As CBlockStops
    ''' <summary>
    ''' When not empty, the filters run on this symbol's bars instead of the voted symbol's bars,
    ''' through AdjustSymbol. Plot also draws nothing on charts of other symbols.
    ''' </summary>
    Private msSymbol As String
    ''' <summary>
    ''' Signed offset along the sorted mcolTimeframes list: +1 evaluates the filters one period
    ''' above the voting period, -1 one below, and 0 on the voting period itself.
    ''' </summary>
    Private mnTimeframe As Integer
    Private mnHigherTimeframesMethod As enuHigherTimeframesMethod

    '2006 R1
    Private mdtFilters As DataTable
    ''' <summary>
    ''' The three tables hold one row per filter, one per filter parameter (keyed by Name and
    ''' ParameterName) and one per filter side (keyed by Name and bLong). mdsData links the filters
    ''' table to the other two through relations named Parameters and Conditions, and every
    ''' GetChildRows call here depends on those names.
    ''' </summary>
    Private mdtParameters As DataTable
    Private mdtConditions As DataTable

    Private mdsData As DataSet
    ''' <summary>
    ''' Stops, the reversing flag and the optimisation metric are loaded and saved through
    ''' ctlOptimizationMetrics. mnOptimizeBy is the metric that OptimizeFilter passes to the
    ''' exhaustive search.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    Private mbReversingSignals As Boolean
    Private mnOptimizeBy As enuCalculationType

    'Paths
    Private msStrategyPath As String
    ''' <summary>
    ''' Taken from the strategy path in LoadSettings; used in progress text and passed to
    ''' SaveResults.
    ''' </summary>
    Private msStrategyDisplayName As String

    ''' <summary>
    ''' Filled by COptimizator while filters are optimised, keyed by vote period, back-test end date
    ''' and filter name. When global optimisation is on, RunFilters reuses the parameter arrays in
    ''' mlistGlobalResults for passes that do not optimise.
    ''' </summary>
    Private mlistResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
    Private mlistGlobalResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))

    ''' <summary>
    ''' A new block has no filters yet (LoadSettings fills the tables from the strategy) and the
    ''' settings ApplySettings gives when nothing is stored: any filter, 60 percent, the vote
    ''' period, the default stops and optimisation metric.
    ''' </summary>
    Public Sub New()
        mdtFilters = New DataTable
        mdtParameters = New DataTable
        mdtConditions = New DataTable

        ' ApplySettings rebuilds mcolFilters from mdtFilters, so the tables must exist before it
        ' runs. With empty tables and an empty CIni, every setting takes its default and no filter
        ' is built.
        ApplySettings(New CIni, "")
        ' Because the block is marked dirty, the first SaveSettings stamps a fresh settings date.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Deserialisation constructor. It runs the default constructor, replaces the tables with the
    ''' stored ones, rebuilds the relations that InitFilters needs and reapplies the stored INI
    ''' snapshot. ApplySettings gets an empty strategy name here, so no scripts are written and the
    ''' filters have no script objects until settings are applied again with a strategy name.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        Me.New()                               ' Create default object

        'Restore object       
        mdtFilters = CType(oData.GetValue("mdtFilters", GetType(DataTable)), DataTable)
        mdtParameters = CType(oData.GetValue("mdtParameters", GetType(DataTable)), DataTable)
        mdtConditions = CType(oData.GetValue("mdtConditions", GetType(DataTable)), DataTable)

        ' The relations are rebuilt before ApplySettings because only the three tables were
        ' serialised, not the DataSet that linked them.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Name", mdtParameters, "Name")
        CADOConnection.ConnectTables(mdsData, "Conditions", mdtFilters, "Name", mdtConditions, "Name")

        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, "")

        ' After a restore the block always counts as changed, and its settings date is set to the
        ' current time whatever date the snapshot carried.
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    ''' <summary>
    ''' Stores the three tables plus a fresh CIni filled by SaveINISettings. The deserialisation
    ''' constructor reads back the same four keys.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        Dim oIni As CIni = New CIni

        'Save the object       
        oData.AddValue("mdtFilters", mdtFilters, GetType(DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(DataTable))
        oData.AddValue("mdtConditions", mdtConditions, GetType(DataTable))

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    Private Sub ISerializable_GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        GetObjectData(oData, oContext)
    End Sub

    Public Overrides Function Name() As String
        Dim sEH As String = String.Empty
        Try
            Name = "Filter"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Builds the two-line block caption. The first line is the enabled-filter count when more than
    ''' one filter is enabled, the single enabled filter's name when exactly one is, or the
    ''' zero-count text otherwise. The second line is the filter symbol followed by the timeframe
    ''' shift. Deleted rows are skipped because reading their columns would throw. Example: symbol X
    ''' with mnTimeframe -2 gives X, then ", " and the localised Current text carrying " -2".
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sEH As String = String.Empty
        Try
            Description = modLocalize.TL("%1 Filters", "0")
            If mdtFilters Is Nothing Then Exit Function

            Dim nNumberOfEnableFilter As Integer = 0
            For Each oRow As DataRow In mdtFilters.Rows
                If Not oRow.RowState = DataRowState.Deleted Then
                    If CBool(oRow("Enabled")) Then
                        nNumberOfEnableFilter += 1
                    End If
                End If
            Next

            Dim sTitle As String = Nothing
            Dim sTimeFrame As String = Nothing

            If nNumberOfEnableFilter > 1 Then
                sTitle = modLocalize.TL("%1 Filters", nNumberOfEnableFilter.ToString)
            Else
                If nNumberOfEnableFilter = 1 Then
                    For Each oRow As DataRow In mdtFilters.Rows
                        If Not oRow.RowState = DataRowState.Deleted Then
                            If CBool(oRow("Enabled")) Then
                                sTitle = CStr(oRow("Name"))
                                Exit For
                            End If
                        End If
                    Next
                Else
                    ' Description already holds the zero-count text assigned at the top.
                    sTitle = Description
                End If
            End If
            'Layout: if Timeframe is not zero
            'Current +/-(Timefreame), Symbol
            If Not mnTimeframe = 0 Then
                ' With no symbol, the comma is left out, so the second line starts directly with
                ' the timeframe text.
                If Len(msSymbol) > 0 Then
                    sTimeFrame = ", "
                End If
                sTimeFrame = sTimeFrame & modLocalize.TL("Current %1", CStr(IIf(mnTimeframe > 0, " +", " -")) & _
                               Math.Abs(mnTimeframe).ToString)
            End If
            sTitle = sTitle & vbCrLf & msSymbol & sTimeFrame

            Return sTitle
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    Public Overrides Function LongDescription() As String
        Dim sEH As String = String.Empty
        Try
            LongDescription = "Performs entry signal filtering using indicators and operators"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Symbol and Timeframe from the base class always report an empty symbol and a zero offset.
    ''' The block's own settings are exposed only through SymbolEx and TimeframeEx.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sEH As String = String.Empty
            Try
                Symbol = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Friend ReadOnly Property SymbolEx() As String
        Get
            SymbolEx = msSymbol
        End Get
    End Property
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sEH As String = String.Empty
            Try
                Timeframe = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Friend ReadOnly Property TimeframeEx() As Integer
        Get
            TimeframeEx = mnTimeframe
        End Get
    End Property
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sEH As String = String.Empty
            Try
                AcceptsMultipleConnections = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sEH As String = String.Empty
            Try
                HasTracks = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sEH As String = String.Empty
            Try
                HasVote = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sEH As String = String.Empty
            Try
                HasFilters = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Overload without an open database. Passing Nothing makes the full overload open its own
    ''' connection on sStrategyPath.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sEH As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Loads this block's filter tables and INI settings from the strategy database. The order
    ''' matters: CheckVersion migrates older table layouts, CreateAllTables adds any missing current
    ''' tables, ValidateTables raises if their schema differs, and LoadFilters reads them. Only then
    ''' does ApplySettings build mcolFilters and write the scripts, using the file name as strategy
    ''' name.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
        Dim sEH As String = String.Empty
        Try
            Dim oIni As CIni
            Dim sPath As String
            ' Reusing the caller's database needs both the database object and the open
            ' connection. If either is missing, the path argument is opened directly and used as
            ' the settings path.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                sPath = sStrategyPath
            Else
                sPath = oDB.Name
            End If
            msStrategyPath = sPath
            msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(sPath)
            goProcess.ProcessMajor = modLocalize.TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

            oIni = New CIni(sPath, msUniqueID, sStrategyPassWord, oDB)
            Dim oConnection As CADOConnection = Nothing
            Try
                If oDB Is Nothing Or oADOConn Is Nothing Then
                    ' Connection string for opening the strategy file directly, with shared
                    ' access; the strategy password is passed as a separate argument.
                    oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                          "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                          "Jet OLEDB:Create System Database=False;" & _
                                          "Jet OLEDB:Database Locking Mode=1;" & _
                                          "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                          "Jet OLEDB:Encrypt Database=False;" & _
                                          "Jet OLEDB:Global Bulk Transactions=1;" & _
                                          "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                          "Jet OLEDB:Registry Path=;" & _
                                          "Jet OLEDB:SFP=False;" & _
                                          "Jet OLEDB:System database=;" & _
                                          "Extended Properties=;" & _
                                          "Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, sStrategyPassWord)
                Else
                    ' Wraps the caller's already open connection instead of opening a new one.
                    oConnection = New CADOConnection(oADOConn)
                End If

                '2006 R1: lacks of some filter condition setting tables in 2006 R1
                If oConnection.State = ConnectionState.Closed Then oConnection.Open()

                ' Migration must run before CreateAllTables and ValidateTables, because the older
                ' layouts fail validation until they are converted.
                CheckVersion(oIni, oConnection, sPath)
                CreateAllTables(oConnection, oIni)
                ValidateTables(oConnection)
                LoadFilters(oConnection)

                ' The file name without extension becomes the strategy name under which
                ' LoadFilterConditions writes the filter scripts.
                ApplySettings(oIni, System.IO.Path.GetFileNameWithoutExtension(sPath))
                ' A settings date equal to ApplySettings' fallback means none was ever stored. The
                ' current time is stamped and saved at once; RunFilters later passes this date to
                ' NeedToOptimize.
                If mdSettingsDate = DateSerial(1970, 1, 1) Then
                    mdSettingsDate = Now
                    oIni.SaveData("General", "SettingsDate", mdSettingsDate)
                End If

                mbDirty = False
            Finally
                If oConnection IsNot Nothing Then
                    oConnection.Close()
                    oConnection.Dispose()
                    oConnection = Nothing
                End If
                oIni.Dispose()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the tables and the INI settings into the strategy at sPath. A normal save pushes the
    ''' live tables' pending changes, then reapplies the settings so mcolFilters and the scripts
    ''' match what was saved. A re-save, which SetBlocks uses after dropping the old tables, first
    ''' creates the tables in the file and sends CopyAdd copies of the tables instead. The re-save
    ''' branch does not reapply settings.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sEH As String = String.Empty
        Try
            Dim oIni As New CIni(sPath, msUniqueID)
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                  "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                  "Jet OLEDB:Create System Database=False;" & _
                                  "Jet OLEDB:Database Locking Mode=1;" & _
                                  "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                  "Jet OLEDB:Encrypt Database=False;" & _
                                  "Jet OLEDB:Global Bulk Transactions=1;" & _
                                  "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                  "Jet OLEDB:Registry Path=;" & _
                                  "Jet OLEDB:SFP=False;" & _
                                  "Jet OLEDB:System database=;" & _
                                  "Extended Properties=;" & _
                                  "Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            Dim sSQL As String

            goProcess.ProcessMajor = modLocalize.TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

            ' A dirty block gets a new settings date before SaveINISettings writes it out.
            If mbDirty Then mdSettingsDate = Now
            If bReSave Then
                'HACK: Refresh() fails on reSave so we need to disable it here.
                'To fix this we need to create a copy of the current data (one per symbol), then close the connection and create a new one and apply the data copy.
                oConn.Open()
                ' The tables must exist before Update can write rows into them; DeleteSettings may
                ' have just dropped them.
                CreateAllTables(oConn, oIni)
                oConn.Close()
                sSQL = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtFilters), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtParameters), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtConditions), sSQL)

                SaveINISettings(oIni)
            Else
                sSQL = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
                ' These updates send the rows' pending changes through a select on the block's own
                ' current tables.
                oConn.Update(mdtFilters, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
                oConn.Update(mdtParameters, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
                oConn.Update(mdtConditions, sSQL)

                SaveINISettings(oIni)
                'Update all settings to subclass variables.
                ApplySettings(oIni, System.IO.Path.GetFileNameWithoutExtension(sPath))
            End If

            ' The dirty flag is cleared only after all three tables and the INI have been written.
            mbDirty = False

            oIni.Dispose()
            oConn.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Form-based editor without a finder-parameter hook. The block-maker delegate is not passed
    ''' on.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sEH As String = String.Empty
        Try
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Shows the filter editor on copies of the three tables, so Cancel leaves the block untouched.
    ''' On OK, the form writes its general settings straight into the fields. The block is marked
    ''' dirty if the INI snapshots taken before and after differ, or if any copied table or their
    ''' DataSet has pending changes. The copies then replace the live tables. mcolFilters is not
    ''' rebuilt here; that happens the next time ApplySettings runs.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                            ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sEH As String = String.Empty
        Dim evtDelegate As CStrategyBlockBase.DelegateAddStrategyFinderParameter 'moves to localized delegate
        Try
            Dim oForm As frmBlockFilter = New frmBlockFilter
            Dim dtFilters As DataTable = mdtFilters.Copy
            Dim dtParams As DataTable = mdtParameters.Copy
            Dim dtConditions As DataTable = mdtConditions.Copy
            Dim dsData As DataSet
            Dim oIni As New CIni
            Dim oIniNew As New CIni

            Dim fUseSymbol As String = msSymbol
            Dim bResult As Boolean
            '2006 R1
            mdelAddParam = delAddParam
            ' The form raises this event when a filter is renamed, so mcolFilters is re-keyed
            ' while the dialog is open.
            AddHandler oForm.UpdateVBAFunctionName, AddressOf UpdateVBAFunctionName
            oForm.BlockReadOnly = BlockReadOnly

            ' The copies get their own Parameters and Conditions relations because relations
            ' belong to a DataSet and are not carried along by DataTable.Copy.
            dsData = CADOConnection.ConnectTables("Parameters", dtFilters, "Name", dtParams, "Name")
            CADOConnection.ConnectTables(dsData, "Conditions", dtFilters, "Name", dtConditions, "Name")

            'Save current settings for later comparison.
            SaveINISettings(oIni)

            ' The finder-parameter hook goes to the form only when the caller supplied one;
            ' otherwise the form receives Nothing.
            If Not mdelAddParam Is Nothing Then
                evtDelegate = AddressOf MyBase.AddStrategyFinderParameters
            End If

            oForm.Initialize(sPath, msUniqueID, dtFilters, dtParams, dtConditions, _
                                mnFilterMethod, mfFilterPct, fUseSymbol, mnTimeframe, _
                                mnHigherTimeframesMethod, moStopNBar, moStopNPP, mbReversingSignals, _
                                mnOptimizeBy, NameRoot(sPath), evtDelegate)
            bResult = (oForm.ShowDialog = System.Windows.Forms.DialogResult.OK)
            If bResult Then
                oForm.GetValues(mnFilterMethod, mfFilterPct, msSymbol, mnTimeframe, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, mnHigherTimeframesMethod)

                ' Each check runs only while nothing has been found dirty yet, so the first
                ' difference found ends the checks.
                If Not mbDirty Then
                    SaveINISettings(oIniNew)
                    mbDirty = Not (oIni.CompareTo(oIniNew) = 0)
                End If
                If Not mbDirty Then mbDirty = Not (dtFilters.GetChanges Is Nothing)
                If Not mbDirty Then mbDirty = Not (dtParams.GetChanges Is Nothing)
                If Not mbDirty Then mbDirty = Not (dtConditions.GetChanges Is Nothing)
                If Not mbDirty Then mbDirty = Not (dsData.GetChanges Is Nothing)

                ' The edited copies, together with their DataSet, become the live tables whether
                ' or not anything changed.
                mdtFilters = dtFilters
                mdtParameters = dtParams
                mdtConditions = dtConditions
                mdsData = dsData

                ' When the form reports Compiled, the settings date is renewed even if nothing
                ' else changed.
                If oForm.Compiled Then mdSettingsDate = Now
            End If

            oForm.Dispose()
            EditSettingsEx = bResult
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Removes this block from the strategy file. It drops the three current tables, plus any table
    ''' named by the unique ID alone, each only if present. It then deletes the block's scripts. The
    ''' Finally disposes the connection only when an error stopped the method before the connection
    ''' was released and set to Nothing.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sEH As String = String.Empty
        Dim oConn As CADOConnection = Nothing
        Try

            'Delete records for this unique ID.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                  "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                  "Jet OLEDB:Create System Database=False;" & _
                                  "Jet OLEDB:Database Locking Mode=1;" & _
                                  "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                  "Jet OLEDB:Encrypt Database=False;" & _
                                  "Jet OLEDB:Global Bulk Transactions=1;" & _
                                  "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                  "Jet OLEDB:Registry Path=;" & _
                                  "Jet OLEDB:SFP=False;" & _
                                  "Jet OLEDB:System database=;" & _
                                  "Extended Properties=;" & _
                                  "Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            oConn.Open()

            If oConn.TableExists(msUniqueID & "_Filters06") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Filters06]")
            End If
            If oConn.TableExists(msUniqueID & "_Parameters06") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters06]")
            End If
            If oConn.TableExists(msUniqueID & "_Conditions06") Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Conditions06]")
            End If

            If oConn.TableExists(msUniqueID) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            End If

            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
            'Clean all strategy VBA project and delete from the path collection
            CStrategyManager.DeleteScriptsOfThisBlock(IO.Path.GetFileNameWithoutExtension(sPath), NameRoot(sPath), Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        Finally
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Drops the older table set, which has no 06 suffix. The conversion calls this only after the
    ''' converted scripts compile.
    ''' </summary>
    Private Sub DeleteTables05(ByVal oConn As CADOConnection)
        'Delete records for this unique ID.
        If oConn.TableExists(msUniqueID & "_Filters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Filters]")
        End If
        If oConn.TableExists(msUniqueID & "_Parameters") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
        End If
        If oConn.TableExists(msUniqueID & "_Conditions") Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Conditions]")
        End If
    End Sub
    ''' <summary>
    ''' Builds mcolTimeframes as a list sorted by the CPeriod comparer, with each period used as
    ''' both key and value. Offsets in mnTimeframe count along this sorted order, so index plus
    ''' mnTimeframe selects the period the filters run on. Each period may appear only once, because
    ''' SortedList.Add rejects duplicate keys.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sEH As String = String.Empty
        Try
            Dim oAnalysisPeriod As CPeriod
            Dim nPC As Integer

            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            For nPC = 0 To nNumPCs - 1
                oAnalysisPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPC), enuPeriodicity), CType(anCompression.GetValue(nPC), Short))
                mcolTimeframes.Add(oAnalysisPeriod, oAnalysisPeriod)
            Next nPC
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Describes the editable settings to the caller. For each filter, a list keyed by the filter
    ''' name holds Enabled and Optimize as booleans, plus one nested list per parameter name with
    ''' the field types of Default, Min, Max, Increment and Optimized. SetParameters reads back a
    ''' list of the same shape.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim sEH As String = String.Empty
        Dim oFilterInfo As TypeFilterInfo
        Dim colParamList As SortedList
        Dim colParam As SortedList
        Dim nNumParam As Integer
        Try
            For Each oFilterInfo In mcolFilters
                colParamList = New SortedList
                colParamList.Add("Enabled", enuFieldType.enuFieldTypeBoolean)
                colParamList.Add("Optimize", enuFieldType.enuFieldTypeBoolean)

                'Add parameters
                For nNumParam = 0 To oFilterInfo.nNumParameter - 1
                    colParam = New SortedList
                    colParam.Add("Default", enuFieldType.enuFieldTypeSingle)
                    colParam.Add("Min", enuFieldType.enuFieldTypeSingle)
                    colParam.Add("Max", enuFieldType.enuFieldTypeSingle)
                    colParam.Add("Increment", enuFieldType.enuFieldTypeSingle)
                    colParam.Add("Optimized", enuFieldType.enuFieldTypeBoolean)

                    ' Parameter lists share one key space with Enabled and Optimize, so each
                    ' parameter name must differ from those two keys and from every other
                    ' parameter name.
                    colParamList.Add(oFilterInfo.asParamNames(nNumParam), colParam)
                Next nNumParam

                colList.Add(oFilterInfo.sName, colParamList)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Applies values in the shape GetParameterList describes to both mcolFilters and the tables.
    ''' Each filter entry is copied out of the collection, changed, then removed and re-added, which
    ''' moves it to the end of the collection. A key in colList that names no filter makes
    ''' Collection.Item throw. mdSettingsDate is renewed after all filters have been applied.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim sEH As String = String.Empty
        Dim oFilterInfo As TypeFilterInfo
        Dim sName As String
        Dim colParamList As SortedList
        Dim colParam As SortedList
        Dim nNumParam As Integer
        Dim nRow As Integer

        Dim oaDataRows() As DataRow = Nothing
        Try
            For nSys As Integer = 0 To colList.Count - 1
                sName = CStr(colList.GetKey(nSys))
                oFilterInfo = DirectCast(mcolFilters.Item(sName), TypeFilterInfo)
                colParamList = CType(colList.Item(sName), SortedList)
                For nEntry As Integer = 0 To colParamList.Count - 1
                    ' These two checks do not depend on nEntry, so Enabled and Optimize are
                    ' written again on every pass over the entries; the final value is the same
                    ' each time.
                    If colParamList.Contains("Enabled") Then
                        oFilterInfo.bEnabled = CBool(colParamList.Item("Enabled"))
                        'Save all filters condition settings in the datatable.
                        For nRow = 0 To mdtFilters.Rows.Count - 1
                            If CStr(mdtFilters.Rows(nRow)("Name")) = sName Then
                                mdtFilters.Rows(nRow)("Enabled") = oFilterInfo.bEnabled
                            End If
                        Next
                    End If

                    If colParamList.Contains("Optimize") Then
                        oFilterInfo.bOptimize = CBool(colParamList.Item("Optimize"))
                        'Save all filters condition settings in the datatable.
                        For nRow = 0 To mdtFilters.Rows.Count - 1
                            If CStr(mdtFilters.Rows(nRow)("Name")) = sName Then
                                mdtFilters.Rows(nRow)("Optimize") = oFilterInfo.bOptimize
                            End If
                        Next
                    End If

                    nNumParam = oFilterInfo.nNumParameter
                    ' Only entries whose value is a nested list are parameters. The Enabled and
                    ' Optimize entries hold plain values and are skipped here.
                    If TypeOf colParamList.GetByIndex(nEntry) Is SortedList Then
                        colParam = CType(colParamList.GetByIndex(nEntry), SortedList)

                        'Get all params data rows in the table
                        For nRow = 0 To mdtFilters.Rows.Count - 1
                            If CStr(mdtFilters.Rows(nRow)("Name")) = sName Then
                                ' If several filter rows share the name, the child rows of the
                                ' last one are used. Name is the primary key, so normally there is
                                ' only one.
                                oaDataRows = mdtFilters.Rows(nRow).GetChildRows("Parameters")
                            End If
                        Next
                        If (Not oaDataRows Is Nothing) AndAlso oaDataRows.Length > 0 Then
                            ' Values are written to the child row at the parameter's struct index.
                            ' This relies on the Parameters child rows being in the same order as
                            ' asParamNames.
                            For nParam As Integer = 0 To nNumParam - 1         'Search for the parameter
                                If oFilterInfo.asParamNames(nParam) = CStr(colParamList.GetKey(nEntry)) Then
                                    If colParam.Contains("Default") Then
                                        oFilterInfo.afDefParam(nParam) = CSng(colParam.Item("Default"))
                                        oaDataRows(nParam)("DefaultValue") = oFilterInfo.afDefParam(nParam)
                                    End If

                                    If colParam.Contains("Min") Then
                                        oFilterInfo.afMinParam(nParam) = CSng(colParam.Item("Min"))
                                        oaDataRows(nParam)("MinValue") = oFilterInfo.afMinParam(nParam)
                                    End If
                                    If colParam.Contains("Max") Then
                                        oFilterInfo.afMaxParam(nParam) = CSng(colParam.Item("Max"))
                                        oaDataRows(nParam)("MaxValue") = oFilterInfo.afMaxParam(nParam)
                                    End If
                                    If colParam.Contains("Increment") Then
                                        oFilterInfo.afIncParam(nParam) = CSng(colParam.Item("Increment"))
                                        oaDataRows(nParam)("Increment") = oFilterInfo.afIncParam(nParam)
                                    End If

                                    If colParam.Contains("Optimized") Then
                                        oFilterInfo.abOptimize(nParam) = CBool(colParam.Item("Optimized"))
                                        oaDataRows(nParam)("Optimize") = oFilterInfo.abOptimize(nParam)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                'Create new filter with modified info.
                mcolFilters.Remove(oFilterInfo.sName)
                ' The changed copy replaces the old entry under the same key; this is required
                ' because the structure was changed by value.
                mcolFilters.Add(oFilterInfo, oFilterInfo.sName)
            Next
            mdSettingsDate = Now
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces this block's filters with those of another block. On the first call the source is
    ''' the block at nIndex in the base strategy; otherwise it is the block at nIndex in asStrategy,
    ''' read from that strategy's file under the user application path. msUniqueID is switched to
    ''' the source ID only while the tables and INI are read, and the Finally restores it. The base
    ''' strategy's scripts for this block are deleted first and regenerated by ApplySettings under
    ''' the base strategy name.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, _
                                      ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sEH As String = String.Empty
        Try
            Dim oConn As CADOConnection
            Dim sStrategy As String
            Dim sUniqueID As String
            Dim sPath As String
            Dim sOldUniqueID As String

            If asStrategy Is Nothing Then 'SetBlocks for the first time
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If
            sPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                  "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                  "Jet OLEDB:Create System Database=False;" & _
                                  "Jet OLEDB:Database Locking Mode=1;" & _
                                  "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                  "Jet OLEDB:Encrypt Database=False;" & _
                                  "Jet OLEDB:Global Bulk Transactions=1;" & _
                                  "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                  "Jet OLEDB:Registry Path=;" & _
                                  "Jet OLEDB:SFP=False;" & _
                                  "Jet OLEDB:System database=;" & _
                                  "Extended Properties=;" & _
                                  "Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")

            ' The block's own ID is saved here, because LoadFilters and the CIni constructor below
            ' read msUniqueID to find the source block's tables.
            sOldUniqueID = msUniqueID

            'Delete all vba scripts
            CStrategyManager.DeleteScriptsOfThisBlock(sBaseStrategy, CIDE.ScriptNameFix(NameRoot(sBaseStrategy)), Nothing)

            'Load new strategy data.
            msUniqueID = sUniqueID
            Try
                LoadFilters(oConn)

                oConn.Close()
                oConn.Dispose()

                Dim oIni As New CIni(sPath, msUniqueID, "", Nothing)
                ' The source block's settings are applied, but the scripts are named after the
                ' base strategy, which is where this block lives.
                ApplySettings(oIni, sBaseStrategy)
                oIni.Dispose()

            Finally
                msUniqueID = sOldUniqueID
            End Try

            If bSaveSettings Then
                sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                ' With bSaveSettings, DeleteSettings drops the old tables so that the re-save
                ' branch of SaveSettings recreates them and writes the loaded filters into the
                ' base strategy file.
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Draws the chart for one filter. Only filter plots are handled, and a block pinned to a
    ''' symbol draws nothing on other symbols' charts. sName may be the filter name itself or a
    ''' longer name that contains it between underscores; for example, a plot named A_Trend_1
    ''' matches the filter Trend. The first matching filter is drawn.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, _
                              ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sEH As String = String.Empty
        Dim tFilterInfo As TypeFilterInfo
        Dim bFound As Boolean
        Try
            If oPlot.PlotType <> enuPlotType.enuPlotTypeFilter Then Exit Sub

            If msSymbol.Length > 0 And oDP.Symbol <> msSymbol Then Exit Sub

            For Each tFilterInfo In mcolFilters
                If tFilterInfo.sName = sName OrElse _
                    InStr(sName, "_" & tFilterInfo.sName & "_") > 0 Then
                    bFound = True
                    Exit For
                End If
            Next
            If bFound Then
                PlotFilter(tFilterInfo, oDP, oPlot)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Attaches a plottable script object for the filter and builds the plot caption from the
    ''' filter name and its parameter lists. The long script becomes the child when present. The
    ''' short script replaces it when there is no long script or the plot has no name yet. Captions:
    ''' long only gives Trend(p); both sides with an already named plot give Trend(p, q); short only
    ''' gives Trend(q). Both scripts then draw into the same plot.
    ''' </summary>
    Private Sub PlotFilter(ByVal tFilterInfo As TypeFilterInfo, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotExBase)
        Dim sName As String = Nothing
        Dim sPlotName As String
        Dim oPlottable As CPlottableBase


        If tFilterInfo.oLongVBAFunc IsNot Nothing Then
            sPlotName = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sLongPath)
            oPlottable = CVotingEngineLib.CreatePlottableObject(tFilterInfo.sLongPath, sPlotName)
            oPlot.SetChild(oPlottable)
            oPlot.ProgID = sPlotName

            ' The plottable receives the running script's parameter values, so the chart shows the
            ' same settings the filter was built with.
            oPlottable.ArrParameterValue = tFilterInfo.oLongVBAFunc.ArrParameterValue
            'plottable object always has right click graph capability
            oPlottable.RightClickGraph = True
            ' Registers the long script's path in the global path list under its VBAFilter name.
            UpdateFilterPathCollection(tFilterInfo, True)
            sName = tFilterInfo.sName & "(" & Parameters2String(CType(tFilterInfo.oLongVBAFunc, CPlottableBase))
        End If

        If tFilterInfo.oShortVBAFunc IsNot Nothing Then
            If oPlot.Name Is Nothing OrElse sName Is Nothing Then
                sPlotName = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(tFilterInfo.sShortPath)
                oPlottable = CVotingEngineLib.CreatePlottableObject(tFilterInfo.sShortPath, sPlotName)
                oPlot.SetChild(oPlottable)
                oPlot.ProgID = sPlotName

                oPlottable.ArrParameterValue = tFilterInfo.oShortVBAFunc.ArrParameterValue
                UpdateFilterPathCollection(tFilterInfo, True)
                sName = tFilterInfo.sName & "(" & Parameters2String(CType(tFilterInfo.oShortVBAFunc, CPlottableBase)) & ")"
            Else
                sName = sName & ", " & Parameters2String(CType(tFilterInfo.oShortVBAFunc, CPlottableBase)) & ")"
            End If
        Else
            sName = sName & ")"
        End If
        ' With neither script present, the caption becomes a lone closing parenthesis, because
        ' sName starts as Nothing.
        oPlot.Name = sName
        If tFilterInfo.oLongVBAFunc IsNot Nothing Then
            tFilterInfo.oLongVBAFunc.Plot(oDP, Nothing, oPlot, Nothing, Nothing)
        End If
        If tFilterInfo.oShortVBAFunc IsNot Nothing Then
            tFilterInfo.oShortVBAFunc.Plot(oDP, Nothing, oPlot, Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' A left click without modifiers calls DoAssistant; Shift with a left click opens DoVoteProbe
    ''' for the clicked record. Other button and modifier combinations do nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, _
                                   ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, _
                                   ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, _
                                   ByVal sStrategyPath As String)
        Dim sEH As String = String.Empty
        Try
            If nButton = 1 And nShift = 0 Then
                DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oDP, oSignals, lRec)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the parameters a filter runs with. An optimised filter that has parameters gets the
    ''' optimised values from the results file, or its defaults when none are stored; any other
    ''' filter gets its defaults. bValidParams is set True on a name match and False when no array
    ''' was found. When defaults are used, the filter's own default array is returned, not a copy.
    ''' </summary>
    Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                                              ByVal oResults As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Dim sEH As String = String.Empty
        Dim oFilterInfo As TypeFilterInfo
        Dim afParams() As Single
        Try
            For Each oFilterInfo In mcolFilters
                If oFilterInfo.sName = sName Then
                    If oFilterInfo.nNumParameter > 0 And oFilterInfo.bOptimize Then
                        If Not LoadResult(oResults, nPeriodicity, nCompression, tSettings.dBTEndDate, "Filters", oFilterInfo.sName, tSettings, afParams) Then
                            afParams = oFilterInfo.afDefParam
                        End If
                    Else
                        afParams = oFilterInfo.afDefParam
                    End If

                    bValidParams = True
                    Exit For
                End If
            Next

            If afParams Is Nothing Then
                bValidParams = False
            End If
            GetParametersOfRightClickedItem = afParams
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Shows a dialog listing the parameter values of the clicked filter. With a timeframe offset,
    ''' the clicked period is first shifted along mcolTimeframes as RunFilters does, so results are
    ''' read for the period the filter ran on. For example, index 1 with mnTimeframe +2 reads index
    ''' 3, and with only three periods nothing is shown. Names are padded to the longest name plus
    ''' ten characters so the values line up.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, _
                                    ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sEH As String = String.Empty
        Dim tFilterInfo As TypeFilterInfo
        Dim afOptEx() As Single
        Dim sUse As String
        Dim sTitle As String
        Dim sText As String
        Dim nMax As Integer
        Dim nIndex As Integer
        Dim nItem As Integer
        Dim nTF As Integer

        '@Ver 7.0
        Dim oAnalysisPeriod As CPeriod
        Try
            If mnTimeframe <> 0 Then
                oAnalysisPeriod = New CPeriod(nPeriodicity, nCompression)
                nTF = mcolTimeframes.IndexOfKey(oAnalysisPeriod) + mnTimeframe
                If nTF < 0 Or nTF >= mcolTimeframes.Count Then
                    Return
                Else
                    nPeriodicity = CType(mcolTimeframes.GetByIndex(nTF), CPeriod).Periodicity
                    nCompression = CType(mcolTimeframes.GetByIndex(nTF), CPeriod).Compression
                End If
            End If

            'End @Ver 7.0

            For Each tFilterInfo In mcolFilters
                If tFilterInfo.sName = sName Then
                    sUse = sName

                    If tFilterInfo.nNumParameter > 0 Then
                        For nItem = 0 To tFilterInfo.nNumParameter - 1
                            If Len(tFilterInfo.asParamNames(nItem)) > nMax Then nMax = Len(tFilterInfo.asParamNames(nItem))
                        Next nItem

                        'Get the parameter values from the results file, if not found use the defaults from CBlock.
                        If tFilterInfo.nNumParameter > 0 And tFilterInfo.bOptimize Then
                            If Not LoadResult(oResult, nPeriodicity, nCompression, tSettings.dBTEndDate, "Filters", tFilterInfo.sName, tSettings, afOptEx) Then
                                afOptEx = tFilterInfo.afDefParam
                            End If
                        Else
                            afOptEx = tFilterInfo.afDefParam
                        End If

                        sText = "Parameters:" & vbCrLf
                        For nIndex = 0 To tFilterInfo.nNumParameter - 1
                            sText = sText & tFilterInfo.asParamNames(nIndex).PadRight(nMax + 10, " "c) & CStr(afOptEx.GetValue(nIndex)) & vbCrLf
                        Next nIndex
                        sTitle = "Assistant for " & sName
                    Else
                        sTitle = "Assistant for " & sName
                        sText = modLocalize.TL("This filter does not have any parameters.")
                    End If

                    Dim oFrm As FrmSystemAssistant = New FrmSystemAssistant(sTitle, Nothing, sUse, "", "", sText, "", False, enuSystemClass.enuSystemClassOscillator)
                    oFrm.ShowDialog()
                    oFrm.Dispose()

                    Exit For
                End If
            Next tFilterInfo
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for one voting period; nothing is done when RunGlobalOptimization returns False.
    ''' The align method with a positive offset builds one signal set per higher-timeframe bar
    ''' through RunFiltersDynamic. Every other case, including negative offsets, runs RunFilters
    ''' with the block's offset.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                 ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, _
                                 ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, _
                                 ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sEH As String = String.Empty
        Try
            Dim oAnalysisPeriod As CPeriod

            oAnalysisPeriod = New CPeriod(nPeriodicity, nCompression) '@Ver 7.0

            If COptimizator.RunGlobalOptimization(nPeriodicity, nCompression, tSettings, True, mcolFilters, mlistResults, mlistGlobalResults) = False Then Exit Sub

            If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign AndAlso mnTimeframe > 0 Then
                RunFiltersDynamic(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, oAnalysisPeriod)
            Else
                RunFilters(oDP, oSymbol, lStartRec, lNumRec, bOptimize, tSettings, oResult, oSignals, oAnalysisPeriod, mnTimeframe, False)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when running this block needs no optimisation, that is, when no enabled,
    ''' optimised filter has a parameter marked for optimisation. Even then, with the previous-bar
    ''' method a positive timeframe offset returns False; for example, mnTimeframe 1 gives False.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim sEH As String = String.Empty
        Try
            Dim oRow As DataRow
            Dim sFilterName As String
            Dim dr As DataRow

            If mdtFilters Is Nothing Then Return False

            For Each oRow In mdtFilters.Rows
                If Not oRow.RowState = DataRowState.Deleted Then
                    If CBool(oRow("Enabled")) AndAlso CBool(oRow("Optimize")) Then
                        sFilterName = CStr(oRow("Name"))
                        For Each dr In mdtParameters.Rows
                            ' Parameter rows are matched to the filter by an exact, case-sensitive
                            ' name comparison.
                            If String.Compare(sFilterName, dr("Name").ToString) = 0 Then
                                If CBool(dr("Optimize")) Then
                                    Return False
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            If mnHigherTimeframesMethod = enuHigherTimeframesMethod.enuUsePreviousBar Then
                Return (mnTimeframe <= 0)
            End If

            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Function
    ''' <summary>
    ''' Full training is offered only when some filter parameter is optimised and global
    ''' optimisation is switched on in the profile INI.
    ''' </summary>
    Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
        Get
            Dim sEH As String = String.Empty
            Try
                If NoOptimization() Then
                    Return enuAITrain.enuAITrainNone
                End If
                'Global optimization param in t.ini
                If Not goProfileIni.LoadData("Time Periods", "GlobalOptimization", False) Then Return enuAITrain.enuAITrainNone
                Return enuAITrain.enuAITrainFull
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Friend ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            HigherTimeframesMethod = mnHigherTimeframesMethod
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds mcolFilters from the current tables, writing and loading scripts when sStrategy is
    ''' not empty, then reads the general keys that SaveINISettings writes. Because InitFilters runs
    ''' first, callers must load or replace the tables before calling this.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal sStrategy As String)
        InitFilters(sStrategy)

        mnFilterMethod = CType(oIni.LoadData("General", "FilterMethod", 0), enuFilterMethod)
        mfFilterPct = oIni.LoadData("General", "FilterPct", 0.6F)
        msSymbol = oIni.LoadData("General", "Symbol", "")
        mnTimeframe = oIni.LoadData("General", "TimeFrame", 0)
        mnHigherTimeframesMethod = CType(oIni.LoadData("General", "HigherTimeframesMethod", 1), enuHigherTimeframesMethod)
        ctlOptimizationMetrics.LoadSettings(oIni, moStops, moStopNBar, moStopNPP, True, mbReversingSignals, True, mnOptimizeBy, Nothing)
        'Strategy blocks entry date in the BEditor.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", DateSerial(1970, 1, 1))
    End Sub

    ''' <summary>
    ''' Finds the period nTimeframe steps from the voting period. If that period exists, is time
    ''' based and is not calculated, it rebuilds the aligned signal sets for every bar of oDP and
    ''' returns the period through oHigherTimeframe. It returns False with no sets built when the
    ''' shifted index falls outside mcolTimeframes or the period does not qualify.
    ''' </summary>
    Private Function PrepareAlignedSignals(ByVal nTimeframe As Integer, ByVal oDP As CDP, ByVal oPeriodVote As CPeriod, ByVal oSignals As CVotingSignalsBase, ByVal bOptimize As Boolean, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, _
                             ByRef oHigherTimeframe As CPeriod) As Boolean
        Dim nStartRec As Integer = 0
        Dim nNumRec As Integer = oDP.NumRec

        Dim nTF As Integer = mcolTimeframes.IndexOfKey(oPeriodVote) + nTimeframe

        If nTF < 0 Or nTF >= mcolTimeframes.Count Then
            Return False
        Else
            oHigherTimeframe = CType(mcolTimeframes.GetByIndex(nTF), CPeriod)
            If Not oHigherTimeframe.TimeBased OrElse oHigherTimeframe.Calculated Then
                Return False
            End If

            Dim oDPVote As CNSDPBase = oDP
            Dim oSymbolVote As INSSymbol = oSymbol

            ' Old aligned sets are cleared first; without this, CreateAlignedSignals would find
            ' and keep stale sets for higher bars already seen.
            CType(oSignals, CVotingSignals).ClearAlignedSignals()
            For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                CreateAlignedSignals(CType(oDPVote, CDP), oSignals, oDPVote.Date(nRec), oPeriodVote, oHigherTimeframe, bOptimize, tSettings, oSymbolVote, oResult)
            Next

            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the filtered signal set for the higher-timeframe bar that contains dAlignToDate, once
    ''' per such bar; later voting bars inside the same higher bar find the set already stored and
    ''' return. The set is made by building aligned bars with CreateAlignedDP, running the filters
    ''' on them with symbol and timeframe shifting off, converting the filter results back to oDP's
    ''' bars, and storing the copy under the aligned bar number and date key.
    ''' </summary>
    Private Sub CreateAlignedSignals(ByVal oDP As CDP, ByVal oSignals As CVotingSignalsBase, ByVal dAlignToDate As Date, ByVal oPeriodVote As CPeriod, ByVal oAlignPeriod As CPeriod, _
        ByVal bOptimize As Boolean, _
        ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase)

        Dim oDPAlign As CDP
        Dim nAlignedRec As Integer
        Dim nAlignedBarNum As Integer
        Dim sAlignDateKey As String
        Dim nConsolidationBar As Integer = 0
        Dim nNumConsolidationBars As Integer = oDP.NumRec

        ' Returns the aligned record and sets the bar number and date key that identify the higher
        ' bar.
        nAlignedRec = CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nAlignedBarNum, sAlignDateKey)

        If Not CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nAlignedBarNum) Then
            Dim oAlignSignals As CVotingSignalsBase
            Dim oDPVote As CNSDPBase = oDP
            Dim oSymbolVote As INSSymbol = oSymbol
            Dim bDiffDP As Boolean
            Dim bNewBars As Boolean
            Dim bResult As Boolean

            ' AdjustSymbol swaps in the filter symbol's bars when msSymbol is set. bNewBars makes
            ' the Finally dispose the symbol and results objects it produced.
            bResult = AdjustSymbol(msUniqueID, oDP, msSymbol, oPeriodVote, oDPVote, bDiffDP, oSymbolVote, bNewBars, oSignals, oResult, nConsolidationBar, nNumConsolidationBars)
            If Not bResult Then Exit Sub

            Try
                If Not CStrategyMain.CreateAlignedDP(CType(oDPVote, CDP), nAlignedRec, oAlignPeriod, False, True, oDPAlign) Then
                    Exit Sub
                End If

                ' Records which aligned record this pass belongs to; the value is one past the
                ' aligned record index.
                tSettings.nDynamicConfirmId = nAlignedRec + 1
                'New CVotingSignals is only used inside for VoteLine creation and filtering
                oAlignSignals = New CVotingSignals(msUniqueID, False, False, True, 0)
                ' The parent's signals are copied into a fresh set so that RunFilters writes its
                ' votes into the copy rather than the parent.
                oSignals.CopyTo(oAlignSignals, False, True, False)

                'Aligned step: vote for higher timeframe signals
                RunFilters(oDPAlign, oSymbol, 0, oDPAlign.NumRec, bOptimize, tSettings, oResult, oAlignSignals, oPeriodVote, mnTimeframe, True)

                ' The per-filter results are mapped from the aligned bars onto the voting bars, so
                ' ApplyFilterDynamic can index them by voting record.
                oAlignSignals.ConvertFilters(oDP.Periodicity, oDP.Compression, oDPAlign, oDP, True, False)

                CType(oAlignSignals, CVotingSignals).SetUniqueId(sAlignDateKey)
                ' Renaming by date key keeps the filter names of different higher bars apart once
                ' they are added to the parent.
                CType(oAlignSignals, CVotingSignals).RenameFilters(oPeriodVote.Periodicity, oPeriodVote.Compression, sAlignDateKey)
                CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nAlignedBarNum, oAlignSignals)
            Finally
                If bNewBars Then
                    oSymbolVote.Dispose()
                    oResult.Dispose()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Align-mode counterpart of RunFilters. It clears this period's filter results, and with no
    ''' enabled filter passes child 0's signals through unfiltered. Otherwise it builds the aligned
    ''' sets and filters each child vote line or track against the set of the higher bar that each
    ''' signal falls in.
    ''' </summary>
    Private Sub RunFiltersDynamic(ByVal oDPVote As CNSDPBase, ByVal oSymbolVote As INSSymbol, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
                                   ByVal oSignals As CVotingSignalsBase, ByVal oPeriodVote As CPeriod)
        Dim oHigherTimeframe As CPeriod
        Dim oAlignSignalsArray() As CVotingSignalsBase
        Dim nFilter As Integer
        Dim nNumFiltersEnabled As Integer

        oSignals.ClearFilters(oPeriodVote.Periodicity, oPeriodVote.Compression)
        'Calculate the number of enabled filters.Need at least 1 for the rest of this routine. If none, then leave.
        For nFilter = 1 To mcolFilters.Count
            If CType(mcolFilters(nFilter), TypeFilterInfo).bEnabled Then
                nNumFiltersEnabled += 1
            End If
        Next nFilter
        If nNumFiltersEnabled <= 0 Then
            'Just filter out all lower TF tracks
            If oSignals.NumChildSignals > 0 Then
                oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
            End If
            Exit Sub
        End If

        ' An offset outside the period list, or an unsuitable higher period, ends the pass with
        ' the filter results cleared.
        If Not PrepareAlignedSignals(mnTimeframe, oDPVote, oPeriodVote, oSignals, bOptimize, tSettings, oSymbolVote, oResult, oHigherTimeframe) Then Exit Sub

        ' With no aligned set built there is nothing to filter against, and the method ends
        ' without copying child signals.
        If oSignals.GetAlignedSignals(oAlignSignalsArray) = 0 Then Exit Sub

        'Filter among the higher timeframe signals
        FilterSignalsDynamic(oSignals, False, oDPVote, oDPVote, oPeriodVote, oHigherTimeframe, oSymbolVote, tSettings, nStartRecVote, nNumRecVote)

        ' The period's tick count is raised only after a completed pass.
        oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) += 1
    End Sub

    ''' <summary>
    ''' Main filtering pass. It picks the period and bars the filters run on: the voting period
    ''' shifted by nTimeframe, and another symbol when msSymbol is set. It chooses each enabled
    ''' filter's parameters (defaults, stored optimum, global result or a fresh optimisation) and
    ''' evaluates the filter. It counts passes per bar, turns the counts into long and short
    ''' permission arrays with the consensus rule, maps them back to the voting bars and strips
    ''' disallowed entries from the child signals. The align path sets bIgnoreTimeframeSymbol
    ''' because its bars are already shifted.
    ''' </summary>
    Private Sub RunFilters(ByVal oDPVote As CNSDPBase, ByVal oSymbolVote As INSSymbol, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
                           ByVal oSignals As CVotingSignalsBase, ByVal oPeriodVote As CPeriod, ByVal nTimeframe As Integer, ByVal bIgnoreTimeframeSymbol As Boolean)
        Dim anOptiLong() As Integer
        Dim anOptiShort() As Integer
        Dim abFilterLong() As Boolean
        Dim abFilterShort() As Boolean
        Dim bNeedToOptimize As Boolean
        Dim anSig() As Integer
        Dim afOptParam() As Single
        Dim oFilterInfo As TypeFilterInfo
        Dim oOptimInfo As TypeOptimizationInfo
        Dim nEvaluated As Integer
        Dim nProgress As Integer
        Dim nLastProgress As Integer
        Dim colexOptimum As SortedList
        Dim bUseGlobalRes As Boolean
        Dim sTFName As String = Nothing
        Dim nStartRecFilter As Integer
        Dim nNumRecFilter As Integer
        Dim nStartRecAdjusted As Integer
        Dim nNumRecAdjusted As Integer

        Dim oAnalysisPeriod As CPeriod
        Dim nTF As Integer
        Dim bOptimized As Boolean

        Dim bAdjustResult As Boolean = False

        If oDPVote Is Nothing Then Exit Sub
        oSignals.ClearFilters(oPeriodVote.Periodicity, oPeriodVote.Compression)
        ' Nothing is filtered on empty data or an empty range; the filter results were already
        ' cleared just above.
        If oDPVote.NumRec = 0 OrElse nNumRecVote = 0 Then Exit Sub 'bug 1300
        Dim bDiffDP As Boolean
        Dim bNewBars As Boolean
        Dim oDPFilter As CNSDPBase
        Dim oSymbolFilter As INSSymbol

        If Not bIgnoreTimeframeSymbol AndAlso nTimeframe <> 0 Then
            nTF = mcolTimeframes.IndexOfKey(oPeriodVote) + nTimeframe
            ' An offset that leaves the sorted period list has no bars to filter on, so child 0's
            ' signals pass through unfiltered. For example, voting at index 2 of three periods
            ' with offset +1 gives index 3.
            If nTF < 0 Or nTF >= mcolTimeframes.Count Then
                oSignals.ChildSignals(0).CopyTo(oSignals, True, False, True)
                Exit Sub
            Else
                oAnalysisPeriod = CType(mcolTimeframes.GetByIndex(nTF), CPeriod)
            End If
        Else
            oAnalysisPeriod = oPeriodVote
        End If

        Dim nStartRec As Integer = nStartRecVote
        Dim nNumRec As Integer = nNumRecVote
        oDPFilter = oDPVote
        oSymbolFilter = oSymbolVote

        If Not bIgnoreTimeframeSymbol Then
            ' AdjustSymbol may replace the filter bars, their range and symbol, and sets bDiffDP
            ' when they differ from the voting bars. If it fails, the child signals also pass
            ' through unchanged.
            If Not AdjustSymbol(msUniqueID, oDPFilter, msSymbol, oAnalysisPeriod, oDPFilter, bDiffDP, oSymbolFilter, bNewBars, oSignals, oResult, nStartRec, nNumRec) Then
                oSignals.ChildSignals(0).CopyTo(oSignals, True, False, True)
                Exit Sub
            End If
        End If

        Try

            'Determine if any optimization needs to be done here.
            bNeedToOptimize = NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
            'End DP adjustment.

            'Check if we need change the global optimization speed up setting ON or OFF
            'Global optimization param in t.ini
            Dim bSpeedUp As Boolean = goProfileIni.LoadData("Time Periods", "GlobalOptimization", False)
            ' GetOptimizationIntervals returns filter and signal ranges counted on the voting
            ' bars. Only the filter range is used here, both for the child votes that are scored
            ' and for the optimisation.
            Dim nStartRecSignal As Integer = 0
            Dim nNumRecSignal As Integer = 0
            GetOptimizationIntervals(oDPVote, tSettings, nStartRecFilter, nNumRecFilter, nStartRecSignal, nNumRecSignal)
            nStartRecAdjusted = nStartRecFilter
            nNumRecAdjusted = nNumRecFilter

            ' When the filters run on other bars, the range must be mapped onto those bars. If the
            ' mapping fails, the period gets an empty vote line and the pass ends.
            If bDiffDP AndAlso Not AdjustInterval(oDPVote, oDPFilter, nStartRecAdjusted, nNumRecAdjusted) Then
                oSignals.SetVoteLine(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPVote.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                Return
            End If

            'Filters always vote for all bars, old logic using: completed signals are assumed compatible.
            ReDim anOptiLong(oDPFilter.NumRec - 1)
            ' The pass counters are sized to the filter bars, because CreateFilterData and
            ' AccumulateFilter index them by filter-bar record.
            ReDim anOptiShort(oDPFilter.NumRec - 1)

            ' The child votes in the optimisation range are what OptimizeFilter scores. When there
            ' are none, a zero array covering the range is used.
            If oSignals.VotedSignalsRange(oPeriodVote.Periodicity, oPeriodVote.Compression, nStartRecFilter, nNumRecFilter, anSig, Nothing, Nothing, Nothing) = 0 Then
                ReDim anSig(nStartRecFilter + nNumRecFilter - 1)
            End If

            ' Optimisation context for FilterOptimizator: the filter bars, the range adjusted to
            ' them, and whether records need mapping.
            oOptimInfo.oDPFilter = oDPFilter
            oOptimInfo.nStartRecFilter = nStartRecAdjusted
            oOptimInfo.nNumRecFilter = nNumRecAdjusted
            oOptimInfo.bDiffDP = bDiffDP


            'Start of filter loop.
            Dim bAllow As Boolean = modMain.goSecurity.AuthorizedRunAdvancedStrategies
            'Get the result from results file if it was produced in other Period
            'the result of filter is not dependent on higher timeframe period
            'Check global result or local result file
            For Each oFilterInfo In mcolFilters
                ' Stored optima are loaded only if at least one enabled filter is marked for
                ' optimisation; otherwise colexOptimum stays Nothing.
                If oFilterInfo.bEnabled AndAlso oFilterInfo.bOptimize Then
                    bOptimized = True
                    Exit For
                End If
            Next
            If bOptimized Then
                sTFName = CPeriod.GetDescription(oAnalysisPeriod, CPeriod.enuCPeriodDescription.enuShort)
                LoadResults(oResult, oDPFilter.Periodicity, oDPFilter.Compression, tSettings.dBTEndDate, "Filters", tSettings, colexOptimum)
            End If
            ' colParams collects, per optimised filter, the parameter array it ran with, for
            ' SaveResults.
            Dim colParams As New SortedList(mcolFilters.Count)

            For nFilterInfo As Integer = 1 To mcolFilters.Count
                oFilterInfo = CType(mcolFilters.Item(nFilterInfo), TypeFilterInfo)
                If oFilterInfo.bEnabled Then
                    afOptParam = oFilterInfo.afDefParam
                    'Disabled filters do not add parameters.
                    If oFilterInfo.bOptimize And oFilterInfo.nNumParameter > 0 Then
                        ' Without authorisation for advanced strategies, any optimised filter with
                        ' parameters empties the period's vote line and stops the pass.
                        If Not bAllow Then
                            oSignals.SetVoteLine(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPVote.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Exit Sub
                        Else

                            If colexOptimum.Contains(oFilterInfo.sName) Then
                                afOptParam = CType(colexOptimum(oFilterInfo.sName), Single())
                            Else
                                afOptParam = Nothing
                            End If

                            ' Decides whether to optimise now. With global optimisation on,
                            ' filters optimise only in the enuTrain pass. With it off, they
                            ' optimise only in the per-symbol training pass, and only when the
                            ' caller asks, when NeedToOptimize reports a change, or when no stored
                            ' optimum exists.
                            If CBool(IIf(bSpeedUp, tSettings.nPass = enuNeuralNetworkPass.enuTrain, tSettings.nPass = enuNeuralNetworkPass.enuTrainPerSymbol AndAlso (bOptimize Or bNeedToOptimize Or afOptParam Is Nothing))) Then
                                ' With an empty optimisation range, a copy of the defaults is used
                                ' and nothing is recorded for saving.
                                If nNumRecFilter > 0 Then
                                    If OptimizeFilter(oFilterInfo, oOptimInfo, oDPVote, oSymbolVote, anSig, nStartRecFilter, nNumRecFilter) Then
                                        bUseGlobalRes = True
                                    End If

                                    ' The optimised values are recorded for saving; in the
                                    ' per-symbol pass, bAdjustResult makes SaveResults run after
                                    ' the loop. A copy is used for evaluation, because the
                                    ' filter's afOptParam is the optimiser's working buffer.
                                    colParams.Add(oFilterInfo.sName, oFilterInfo.afOptParam)
                                    bAdjustResult = tSettings.nPass = enuNeuralNetworkPass.enuTrainPerSymbol

                                    ReDim afOptParam(oFilterInfo.afOptParam.Length - 1)
                                    Array.Copy(oFilterInfo.afOptParam, afOptParam, oFilterInfo.afOptParam.Length)
                                Else
                                    ReDim afOptParam(oFilterInfo.afDefParam.Length - 1)
                                    Array.Copy(oFilterInfo.afDefParam, afOptParam, oFilterInfo.afDefParam.Length)
                                End If
                            Else 'not optimizing now
                                'Global optimized grabbing
                                If bSpeedUp Then
                                    ' Not optimising now. With global optimisation on, the result
                                    ' stored for this vote period, end date and filter is used if
                                    ' present, and it is also flagged for saving. Otherwise the
                                    ' stored optimum is used, or the defaults when there is none.
                                    If Not mlistGlobalResults Is Nothing AndAlso mlistGlobalResults.ContainsKey(oPeriodVote) Then
                                        Dim listGlobalResults As SortedList(Of Date, SortedList(Of String, Single())) = mlistGlobalResults(oPeriodVote)
                                        If Not listGlobalResults Is Nothing AndAlso listGlobalResults.ContainsKey(tSettings.dBTEndDate) Then
                                            Dim listFilterResurt As SortedList(Of String, Single()) = listGlobalResults(tSettings.dBTEndDate)
                                            If Not listFilterResurt Is Nothing AndAlso listFilterResurt.ContainsKey(oFilterInfo.sName) Then
                                                afOptParam = listFilterResurt(oFilterInfo.sName)
                                                bAdjustResult = True
                                            End If
                                        End If
                                    End If
                                    If afOptParam Is Nothing Then afOptParam = oFilterInfo.afDefParam
                                End If
                                colParams.Add(oFilterInfo.sName, afOptParam)
                            End If
                            ' The chosen values of every optimised filter are handed to
                            ' COptimizator, which files them in mlistResults.
                            COptimizator.GlobalOptimizationCollectData(tSettings, oPeriodVote, tSettings.dBTEndDate, oFilterInfo.sName, oSymbolVote.Symbol, afOptParam, mlistResults)
                        End If 'If Not bAllow Then
                    Else
                        afOptParam = oFilterInfo.afDefParam
                    End If 'If oFilterInfo.bOptimize And oFilterInfo.nNumParameter > 0 Then

                    ' A filter adds to the pass counts only when at least one side has a script
                    ' that evaluated. Its per-bar permissions are also stored as a named filter
                    ' result for the period.
                    If CreateFilterData(oDPFilter, nStartRec, nNumRec, afOptParam, oFilterInfo, abFilterLong, abFilterShort) Then
                        AccumulateFilter(abFilterLong, abFilterShort, nStartRec, nNumRec, anOptiLong, anOptiShort)
                        oSignals.AddFilter(oPeriodVote.Periodicity, oPeriodVote.Compression, oFilterInfo.sName, oFilterInfo.sName, nStartRec + nNumRec, abFilterLong, abFilterShort)
                    End If

                    ' nEvaluated counts every enabled filter, including those whose scripts did
                    ' not evaluate, and it becomes the denominator in CheckConsensus.
                    nEvaluated += 1

                    goProcess.DoEvents(False)
                End If

                If bUseGlobalRes Then
                    ' Progress text appears only after an optimisation has reported success. For
                    ' example, filter 2 of 4 gives 50 percent. The next update comes when the
                    ' value is a multiple of five or more than five points above the last one.
                    nProgress = CInt(nFilterInfo / mcolFilters.Count * 100)
                    If nProgress Mod 5 = 0 Or nProgress > nLastProgress Then
                        If tSettings.nPass <> enuNeuralNetworkPass.enuTrainPerSymbol Then
                            goProcess.ProcessMajor = String.Format("{0}: Performing Global Optimization...", oDPFilter.Symbol)
                        Else
                            goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing {2} {3} ({4})%...", oDPFilter.Symbol, msStrategyDisplayName, msUniqueID, sTFName, nProgress)
                        End If
                        nLastProgress = nProgress + 5
                    End If
                End If
            Next nFilterInfo


            'End of filter loop.

            'Optimization woudn't complete and don't need
            If nEvaluated <= 0 Then
                'Just filter out all lower TF tracks
                If oSignals.NumChildSignals > 0 Then
                    ' No enabled filter ran, so child 0's signals are copied through without
                    ' filtering.
                    oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
                End If
                Exit Sub
            End If

            'Save records and indexes for each filter of this block
            If bAdjustResult Then
                ' Results are saved when this pass optimised per symbol or took global results.
                ' Whether Optimize.ini exists under the user path is passed as the last argument.
                SaveResults(oResult, oDPFilter.Periodicity, oDPFilter.Compression, tSettings.dBTEndDate, "Filters", tSettings, colParams, oSignals, msStrategyDisplayName, modAppUtils.FileExists(UserAppPath & "\Optimize.ini"))
            End If

            If bDiffDP Then
                ' Per-filter results are converted to the voting bars. The flag is True for every
                ' higher-timeframe method except the previous-bar method.
                oSignals.ConvertFilters(oPeriodVote.Periodicity, oPeriodVote.Compression, oDPFilter, oDPVote, mnHigherTimeframesMethod <> enuHigherTimeframesMethod.enuUsePreviousBar, False)  '@Ver 7.0

                ' When the filters ran on another symbol and results were saved, that symbol's run
                ' and back-test end dates are stamped.
                If bAdjustResult AndAlso oDPVote.Symbol <> oDPFilter.Symbol Then
                    oSymbolFilter.BeginUpdate()
                    oSymbolFilter.SetDate("BTRunDate", True, Now)
                    oSymbolFilter.SetDate("BTEnd", True, tSettings.dBTEndDate)
                    oSymbolFilter.EndUpdate()
                End If
            End If
            ' Once any pass optimises, tSettings stays marked as optimised for later periods.
            tSettings.bOptimized = tSettings.bOptimized Or bUseGlobalRes Or bNeedToOptimize

            'Now have summed up the signals.
            VoteFilters(nStartRec, nNumRec, nEvaluated, anOptiLong, anOptiShort, abFilterLong, abFilterShort)

            ' VoteFilters wrote the consensus into abFilterLong and abFilterShort, the last
            ' evaluated filter's arrays reused as output. The arrays are now mapped onto the
            ' voting bars when the filter bars differ.
            If bDiffDP Then
                ConvertFilterRecord(oDPFilter, oDPVote, abFilterLong, abFilterShort)
            End If
            FilterSignals(oSignals, False, oDPVote, oDPFilter, oPeriodVote, oSymbolVote, tSettings, nStartRecVote, nNumRecVote, abFilterLong, abFilterShort)

            ' A combined vote result is stored only when more than one filter was evaluated; with
            ' a single filter, its named result already holds the same permissions.
            If nEvaluated > 1 Then
                oSignals.SetVotedFilter(oPeriodVote.Periodicity, oPeriodVote.Compression, nStartRecVote + nNumRecVote, abFilterLong, abFilterShort)
            End If
            oSignals.TickCount(oPeriodVote.Periodicity, oPeriodVote.Compression) += 1
        Finally
            ' Objects that AdjustSymbol produced for another symbol are disposed here, which also
            ' releases the results file.
            If bNewBars Then
                oSymbolFilter.Dispose()
                oResult.Dispose() 'Release Results file lock.
            End If
        End Try

    End Sub



    ''' <summary>
    ''' Maps boolean arrays indexed by filter-bar record onto voting-bar records and replaces the
    ''' caller's arrays with the mapped ones. Empty filter data leaves the arrays unchanged.
    ''' </summary>
    Private Sub ConvertFilterRecord(ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
        Dim abNewLong As Boolean()
        Dim abNewShort As Boolean()

        If oDPFrom.NumRec = 0 Then Return

        CVotingSignals.TypeFilter.Convert(oDPFrom, oDPTo, abLong.Length, abLong, abShort, abNewLong, abNewShort, mnHigherTimeframesMethod <> enuHigherTimeframesMethod.enuUsePreviousBar, False) '@Ver 7.0

        abShort = abNewShort
        abLong = abNewLong
    End Sub

    ''' <summary>
    ''' Applies the permission arrays to every child's signals for this period. A voting child's
    ''' vote line over the voting range is filtered together with its AI probe records, which are
    ''' kept only for entries that survive. For a track child, each track on this period that trades
    ''' in at least one direction is filtered and its statistics are recomputed. Only lines that
    ''' ApplyFilter changed are written back. HasVote and HasTracks are rebuilt from the children,
    ''' and the return value says whether anything changed.
    ''' </summary>
    Private Function FilterSignals(ByVal oSignals As CVotingSignalsBase, ByVal bConvert As Boolean, ByVal oDPVote As CNSDPBase, ByVal oDPFilter As CNSDPBase, ByVal oPeriod As CPeriod, ByVal oSymbolVote As INSSymbol, ByVal tSettings As TypeAnalyzeSettings, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer, ByVal abLong() As Boolean, ByVal abShort() As Boolean) As Boolean
        Dim anSig() As Integer
        Dim anUnCompleted() As TypePatternSystemInfo
        Dim nChild As Integer
        Dim nTrack As Integer
        Dim sSysName As String
        Dim nSysID As Integer
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim bSignalsFiltered As Boolean
        Dim anRecAIInfo() As Integer
        Dim aoAIInfo() As CAIProbe
        Dim nNumAIInfo As Integer
        Dim aoNewAIInfo() As CAIProbe = Nothing
        Dim nNewNumAIInfo As Integer = 0

        oSignals.HasVote = False
        oSignals.HasTracks = False
        For nChild = 0 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(nChild).HasVote Then
                oSignals.HasVote = True
                If oSignals.ChildSignals(nChild).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, anUnCompleted, Nothing, Nothing) > 0 Then
                    'Children have already filtered
                    oSignals.ChildSignals(nChild).VotedSignals(oPeriod.Periodicity, oPeriod.Compression, Nothing, anRecAIInfo, Nothing, Nothing, Nothing)
                    ' Probe records are listed by record number so ApplyFilter can look up the
                    ' probe for each surviving entry.
                    nNumAIInfo = CType(oSignals.ChildSignals(nChild), CVotingSignals).GetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, aoAIInfo)

                    If ApplyFilter(anSig, bConvert, oDPVote, oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, anRecAIInfo, aoAIInfo, nNumAIInfo, aoNewAIInfo, nNewNumAIInfo) Then
                        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, anUnCompleted, Nothing, Nothing)
                        CType(oSignals, CVotingSignals).SetSignalAIInfo(oPeriod.Periodicity, oPeriod.Compression, nNewNumAIInfo, aoNewAIInfo)
                        bSignalsFiltered = True
                    End If
                End If
            Else
                oSignals.HasTracks = True

                For nTrack = 0 To oSignals.ChildSignals(nChild).NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1

                    ' Tracks from other periods, or tracks trading neither long nor short, are
                    ' left alone.
                    If oSignals.ChildSignals(nChild).TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRecVote, nNumRecVote, sSysName, bLong, bShort, nPeriodicity, nCompression, anSig, nSysID) > 0 _
                      And (bLong Or bShort) And nPeriodicity = oPeriod.Periodicity And nCompression = oPeriod.Compression Then

                        If ApplyFilter(anSig, bConvert, oDPVote, oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, Nothing, Nothing, 0, aoNewAIInfo, nNewNumAIInfo) Then
                            oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sSysName, bLong, bShort, nSysID, nStartRecVote, nNumRecVote, anSig, anUnCompleted)
                            ReApplyTrackStatistics(oSignals, nTrack, oDPVote, oSymbolVote, oPeriod, tSettings)
                            bSignalsFiltered = True
                        End If
                    End If
                Next
            End If
        Next

        Return bSignalsFiltered
    End Function

    ''' <summary>
    ''' Align-mode counterpart of FilterSignals: each signal is checked against the aligned set of
    ''' the higher bar it falls in, through ApplyFilterDynamic. Only changed vote lines and tracks
    ''' are written back, and each track gets a fresh, all-empty uncompleted array sized to the end
    ''' of the range.
    ''' </summary>
    Private Function FilterSignalsDynamic(ByVal oSignals As CVotingSignalsBase, ByVal bConvert As Boolean, ByVal oDPVote As CNSDPBase, ByVal oDPFilter As CNSDPBase, ByVal oPeriod As CPeriod, ByVal oHigherTimeframe As CPeriod, ByVal oSymbolVote As INSSymbol, ByVal tSettings As TypeAnalyzeSettings, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer) As Boolean
        Dim anSig() As Integer
        Dim anUnCompleted() As TypePatternSystemInfo
        Dim nChild As Integer
        Dim nTrack As Integer
        Dim sSysName As String
        Dim nSysID As Integer
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim bSignalsFiltered As Boolean

        For nChild = 0 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(nChild).HasVote Then
                If oSignals.ChildSignals(nChild).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, anUnCompleted, Nothing, Nothing) > 0 AndAlso _
                ApplyFilterDynamic(oSignals, anSig, oDPVote, oHigherTimeframe, nStartRecVote, nNumRecVote) Then
                    oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRecVote, nNumRecVote, anSig, anUnCompleted, Nothing, Nothing)
                    bSignalsFiltered = True
                End If
            Else
                For nTrack = 0 To oSignals.ChildSignals(nChild).NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1

                    If oSignals.ChildSignals(nChild).TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRecVote, nNumRecVote, sSysName, bLong, bShort, nPeriodicity, nCompression, anSig, nSysID) > 0 _
                      And (bLong Or bShort) And nPeriodicity = oPeriod.Periodicity And nCompression = oPeriod.Compression AndAlso ApplyFilterDynamic(oSignals, anSig, oDPVote, oHigherTimeframe, nStartRecVote, nNumRecVote) Then
                        ReDim anUnCompleted(nStartRecVote + nNumRecVote - 1)
                        oSignals.AddSystemRange(oPeriod.Periodicity, oPeriod.Compression, sSysName, bLong, bShort, nSysID, nStartRecVote, nNumRecVote, anSig, anUnCompleted)
                        ReApplyTrackStatistics(oSignals, nTrack, oDPVote, oSymbolVote, oPeriod, tSettings)
                        bSignalsFiltered = True
                    End If
                Next
            End If
        Next

        Return bSignalsFiltered
    End Function

    ''' <summary>
    ''' Recomputes one track's statistics after filtering. It uses the same optimisation and signal
    ''' ranges as RunFilters and the record found at the statistics date.
    ''' </summary>
    Private Sub ReApplyTrackStatistics(ByVal oSignals As CVotingSignalsBase, ByVal nTrack As Integer, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oPeriod As CPeriod, ByVal tSettings As TypeAnalyzeSettings)
        Dim nStatsRec As Integer

        Dim nStartRecFilter As Integer
        Dim nNumRecFilter As Integer
        Dim nStartRecSignal As Integer
        Dim nNumRecSignal As Integer


        GetOptimizationIntervals(oDP, tSettings, nStartRecFilter, nNumRecFilter, nStartRecSignal, nNumRecSignal)
        'Bug 1645: GetRecFromDate Statistics date, need to work with Filter ini.

        nStatsRec = oDP.FindRecordByDate(tSettings.dStatsDate)
        oSignals.CalcTrackStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, oPeriod.Periodicity, oPeriod.Compression, nTrack, tSettings.dBTEndDate, nStatsRec, nStartRecFilter, nNumRecFilter, nStartRecSignal, nNumRecSignal)
    End Sub

    ''' <summary>
    ''' Removes from anSig the entries that the permission arrays forbid, bar by bar over the voting
    ''' range. A forbidden entry (bit 1 for long, 2 for short) is wiped with WipeOutTrade, while a
    ''' forbidden bar carrying only 512 or 1024 loses just that bit. Signals whose bar has no filter
    ''' record, because the mapping fails or lands past the arrays, are zeroed. Returns True if
    ''' anything was removed; zeroing out-of-range signals does not count.
    ''' </summary>
    Private Function ApplyFilter(ByRef anSig() As Integer, ByVal bDiffDP As Boolean, ByVal oDPVote As CNSDPBase, ByVal oDPFilter As CNSDPBase, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer, ByVal abLong() As Boolean, ByVal abShort() As Boolean, _
        ByVal anRecAIInfo() As Integer, ByVal aoAIInfo() As CAIProbe, ByVal nNumAIInfo As Integer, ByRef aoNewAIInfo() As CAIProbe, ByRef nNewNumAIInfo As Integer) As Boolean
        Dim nRec As Integer
        Dim nFilterRec As Integer
        Dim nCurSig As Integer
        Dim bAnyFiltered As Boolean
        Dim oFilterDP As COTDPBase
        Dim oVoteDP As COTDPBase
        Dim bFilterOKNow As Boolean

        oVoteDP = CType(oDPVote, COTDPBase)
        oFilterDP = CType(oDPFilter, COTDPBase)

        nNewNumAIInfo = 0
        ReDim aoNewAIInfo(nNumAIInfo - 1)

        For nRec = nStartRecVote To nStartRecVote + nNumRecVote - 1
            nCurSig = anSig.GetValue(nRec)
            If nCurSig Then
                If bDiffDP Then
                    ' ConvertRecord maps a voting-bar record to a filter-bar record; negative
                    ' results are treated as unmapped.
                    nFilterRec = CStrategyBlockUtils.ConvertRecord(oVoteDP, oFilterDP, nRec, True, False)
                Else
                    nFilterRec = nRec
                End If
                If nFilterRec >= 0 Then
                    If nFilterRec < abLong.Length Then
                        bFilterOKNow = True
                        'Long
                        If abLong(nFilterRec) = False Then
                            If nCurSig And 1 Then
                                'Entry long or reverse to long.
                                WipeOutTrade(nRec, anSig)
                                bAnyFiltered = True
                                bFilterOKNow = False
                            ElseIf nCurSig And 512 Then
                                'Just a reverse to long.
                                anSig(nRec) = nCurSig And Not 512
                                bAnyFiltered = True
                                bFilterOKNow = False
                            End If
                        End If
                        'Short
                        If abShort(nFilterRec) = False Then
                            If nCurSig And 2 Then
                                'Entry short or reverse to short.
                                WipeOutTrade(nRec, anSig)
                                bAnyFiltered = True
                                bFilterOKNow = False
                            ElseIf nCurSig And 1024 Then
                                'Just a reverse to short.
                                anSig(nRec) = nCurSig And Not 1024
                                bAnyFiltered = True
                                bFilterOKNow = False
                            End If
                        End If

                        'Now record the AI info if entry survived.
                        If bFilterOKNow AndAlso nNumAIInfo > 0 Then
                            ' The binary search needs the first nNumAIInfo entries of anRecAIInfo
                            ' in ascending record order. A hit keeps that probe for the surviving
                            ' entry.
                            Dim i As Integer = Array.BinarySearch(anRecAIInfo, 0, nNumAIInfo, nRec)
                            If i >= 0 Then
                                'Found a curve.  Record it.
                                aoNewAIInfo(nNewNumAIInfo) = aoAIInfo(i)
                                nNewNumAIInfo += 1
                            End If
                        End If
                    Else
                        anSig.SetValue(CShort(0), nRec)
                    End If
                Else
                    anSig.SetValue(CShort(0), nRec)
                End If
            End If
        Next nRec
        ' Trims the probe buffer to the kept count. With none kept, ReDim to -1 leaves a
        ' zero-length array.
        If nNewNumAIInfo <> aoNewAIInfo.Length Then
            'Trim excess
            ReDim Preserve aoNewAIInfo(nNewNumAIInfo - 1)
        End If
        Return bAnyFiltered
    End Function
    ''' <summary>
    ''' Works like ApplyFilter, but each signal bar looks up the aligned set for its
    ''' higher-timeframe bar. It uses that set's combined vote filter, or its first track filter
    ''' when the set has no vote. A bar with no aligned set is zeroed, a set with neither filter
    ''' leaves the signal as it is, and a bar past the filter arrays is zeroed. The arrays are
    ''' indexed by voting record directly, because CreateAlignedSignals already converted them to
    ''' the voting bars.
    ''' </summary>
    Private Function ApplyFilterDynamic(ByVal oSignals As CVotingSignals, ByRef anSig() As Integer, ByVal oDPVote As CNSDPBase, ByVal oDynamicPeriod As CPeriod, ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer) As Boolean
        Dim nRec As Integer
        Dim nCurSig As Integer
        Dim bAnyFiltered As Boolean
        Dim oVoteDP As CDP

        oVoteDP = CType(oDPVote, CDP)

        For nRec = nStartRecVote To nStartRecVote + nNumRecVote - 1
            nCurSig = anSig.GetValue(nRec)
            If nCurSig Then
                Dim nAlignedBarNum As Integer
                Dim sAlignDateKey As String
                Dim oAlignedSignals As CVotingSignalsBase

                ' Only the bar number and key are needed here; passing False asks for the aligned
                ' record as looked up, not created.
                CalcAlignedDateOffset(oVoteDP, oDPVote.Date(nRec), oDynamicPeriod, False, nAlignedBarNum, sAlignDateKey)

                'Get from AlignedSignals
                If Not oSignals.TryGetAlignedSignals(oDynamicPeriod.Periodicity, oDynamicPeriod.Compression, nAlignedBarNum, oAlignedSignals) Then
                    anSig.SetValue(CShort(0), nRec)
                    Continue For
                End If

                Dim abFilterLong() As Boolean
                Dim abFilterShort() As Boolean
                Dim nNumSignals As Integer

                nNumSignals = oAlignedSignals.VotedFilter(oDPVote.Periodicity, oDPVote.Compression, abFilterLong, abFilterShort)
                If nNumSignals <= 0 Then
                    nNumSignals = oAlignedSignals.TrackFilter(oDPVote.Periodicity, oDPVote.Compression, 0, Nothing, Nothing, abFilterLong, abFilterShort)
                    If nNumSignals <= 0 Then Continue For
                End If

                If nRec < abFilterLong.Length Then
                    'Long
                    If abFilterLong(nRec) = False Then
                        If nCurSig And 1 Then
                            'Entry long or reverse to long.
                            WipeOutTrade(nRec, anSig)
                            bAnyFiltered = True
                        ElseIf nCurSig And 512 Then
                            'Just a reverse to long.
                            anSig(nRec) = nCurSig And Not 512
                            bAnyFiltered = True
                        End If
                    End If
                    'Short
                    If abFilterShort(nRec) = False Then
                        If nCurSig And 2 Then
                            'Entry short or reverse to short.
                            WipeOutTrade(nRec, anSig)
                            bAnyFiltered = True
                        ElseIf nCurSig And 1024 Then
                            'Just a reverse to short.
                            anSig(nRec) = nCurSig And Not 1024
                            bAnyFiltered = True
                        End If
                    End If
                Else
                    anSig.SetValue(CShort(0), nRec)
                End If 'If nRec < abFilterLong.Length Then
            End If 'If nCurSig Then
        Next nRec

        Return bAnyFiltered
    End Function
    ''' <summary>
    ''' Removes the trade that starts at nStartRec. Bits 1, 2, 65536 and 131072 are cleared on the
    ''' start bar, then the scan moves forward to the first later bar that carries 512, 1024 or any
    ''' bit of 496, and stops there. A 512 there becomes bits 1 and 65536, a 1024 becomes bits 2 and
    ''' 131072, and a 496 bar loses those bits together with the &amp;HC0000 bits. Bars in between
    ''' are left unchanged; if no such bar exists, the scan runs to the end of the array.
    ''' </summary>
    Private Sub WipeOutTrade(ByVal nStartRec As Integer, ByRef anSig() As Integer)
        Dim nSig As Integer
        Dim nRec As Integer

        nRec = nStartRec
        anSig(nStartRec) = anSig(nStartRec) And (Not 1) And (Not 65536) And (Not 2) And (Not 131072)
        While nRec < anSig.Length - 1
            nRec += 1
            nSig = anSig(nRec)
            If nSig And 512 Then
                nSig = (nSig And Not 512) Or 1 Or 65536
                anSig(nRec) = nSig
                Exit While
            ElseIf nSig And 1024 Then
                nSig = (nSig And Not 1024) Or 2 Or 131072
                anSig(nRec) = nSig
                Exit While
            ElseIf nSig And 496 Then
                nSig = nSig And Not 496 And Not &HC0000
                anSig(nRec) = nSig
                Exit While
            End If
        End While
    End Sub
    ''' <summary>
    ''' Writes each bar's consensus into abLong and abShort from the per-bar pass counts. Bars
    ''' outside the range keep whatever the arrays already held.
    ''' </summary>
    Private Sub VoteFilters(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nNumFilters As Integer, ByVal anLong() As Integer, ByVal anShort() As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
        Dim nRec As Integer

        For nRec = nStartRec To nStartRec + nNumRec - 1
            abLong(nRec) = CheckConsensus(anLong(nRec), nNumFilters, mnFilterMethod, mfFilterPct)
            abShort(nRec) = CheckConsensus(anShort(nRec), nNumFilters, mnFilterMethod, mfFilterPct)
        Next nRec
    End Sub
    ''' <summary>
    ''' Decides one bar. enuAny needs one pass, enuAll needs every evaluated filter, and enuPercent
    ''' needs passed divided by total to reach fFilterPct. Example with 5 filters and 3 passing: any
    ''' is True, all is False, and percent is True at 0.6 (3/5 = 0.6) but False at 0.7. The division
    ''' is floating point. RunFilters calls this only when at least one filter was evaluated.
    ''' </summary>
    Private Function CheckConsensus(ByVal nNumPassed As Integer, ByVal nNumTotal As Integer, ByVal nFilterMethod As enuFilterMethod, ByVal fFilterPct As Single) As Boolean
        Select Case nFilterMethod
            Case enuFilterMethod.enuAny
                CheckConsensus = (nNumPassed > 0)
            Case enuFilterMethod.enuAll
                CheckConsensus = ((nNumPassed / nNumTotal) = 1)
            Case enuFilterMethod.enuPercent
                CheckConsensus = ((nNumPassed / nNumTotal) >= fFilterPct)
        End Select
    End Function
    ''' <summary>
    ''' Adds one to each bar's long and short count where this filter passes. The count arrays span
    ''' all filter bars, so the range must lie inside them.
    ''' </summary>
    Private Sub AccumulateFilter(ByVal abLong() As Boolean, ByVal abShort() As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anLong() As Integer, ByRef anShort() As Integer)
        Dim nRec As Integer

        For nRec = nStartRec To nStartRec + nNumRec - 1
            If abLong(nRec) Then
                anLong(nRec) += 1
            End If
            If abShort(nRec) Then
                anShort(nRec) += 1
            End If
        Next nRec
    End Sub
    ''' <summary>
    ''' Runs an exhaustive parameter search for one filter over the optimisation range. Candidates
    ''' are scored on a copy of the voting bars made with Copy(nStartRec + nNumRec);
    ''' FilterOptimizator is called with each candidate to filter anSig. The winner is written into
    ''' afOptParam, which is first reset to the defaults. The argument list holds boxed copies of
    ''' the two structures, whose arrays are the filter's own arrays. Returns the optimiser's
    ''' success flag.
    ''' </summary>
    Private Function OptimizeFilter(ByRef tFilterInfo As TypeFilterInfo, ByRef tOptiInfo As TypeOptimizationInfo, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal anSig() As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer) As Boolean
        Dim colListArgs As SortedList = New SortedList
        Dim oFilterDP As COTDPBase
        Dim bSuccess As Boolean = False

        Try

            Dim nRec As Integer
            Dim nNumRecord As Integer

            nNumRecord = nStartRec + nNumRec
            oFilterDP = CType(CType(oDP, CDP).Copy(nNumRecord), COTDPBase)

            colListArgs.Add("FilterInfo", tFilterInfo)
            colListArgs.Add("OptiInfo", tOptiInfo)

            ' CopyTo needs afOptParam to be at least as long as afDefParam; LoadFilterParameters
            ' sizes both to the parameter count.
            tFilterInfo.afDefParam.CopyTo(tFilterInfo.afOptParam, 0)

            If gtsOptimize.TraceInfo Then
                Trace.WriteLine(oSymbol.Symbol & " - " & msUniqueID & "(" & oDP.Periodicity & ", " & oDP.Compression & "): " & tFilterInfo.sName & " filter. Default parameters:")
                For nRec = 0 To tFilterInfo.nNumParameter - 1
                    Trace.WriteLine("Param-" & nRec & " = " & tFilterInfo.afDefParam(nRec))
                Next nRec
            End If

            ' Only parameters flagged in abOptimize are swept between their Min, Max and
            ' Increment; the others stay at their defaults.
            bSuccess = COptimizator.OptimizeMultiParamsExhaustive(moStops, False, oFilterDP, oSymbol, anSig, Nothing, Nothing, nNumRecord, True, nStartRec, nNumRec, mnOptimizeBy, tFilterInfo.abOptimize, tFilterInfo.afMinParam, _
                tFilterInfo.afMaxParam, tFilterInfo.afIncParam, tFilterInfo.afDefParam, _
                tFilterInfo.afOptParam, tFilterInfo.nNumParameter, AddressOf FilterOptimizator, colListArgs)

            If gtsOptimize.TraceInfo Then
                Trace.WriteLine(tFilterInfo.sName & " filter: Optimized parameters (" & bSuccess.ToString & "):")
                For nRec = 0 To tFilterInfo.nNumParameter - 1
                    Trace.WriteLine("Param-" & nRec & " = " & tFilterInfo.afOptParam(nRec))
                Next nRec
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return bSuccess
    End Function
    ''' <summary>
    ''' Callback for one candidate. It evaluates the filter on the filter bars with afParams and
    ''' removes forbidden entries from the optimiser's signal array, mapping records when the filter
    ''' bars differ from the voting bars. Returns False when neither side has a script that
    ''' evaluated. nNumSig is not changed.
    ''' </summary>
    Private Function FilterOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDPVote As CNSDPBase, _
                                        ByVal nStartRecVote As Integer, ByVal nNumRecVote As Integer, ByVal oListArgs As SortedList, _
                                        ByVal afParams As Single()) As Boolean
        Dim tFilterInfo As TypeFilterInfo
        Dim tOptiInfo As TypeOptimizationInfo
        Dim abLong() As Boolean
        Dim abShort() As Boolean

        tFilterInfo = DirectCast(oListArgs.Item("FilterInfo"), TypeFilterInfo)
        tOptiInfo = DirectCast(oListArgs.Item("OptiInfo"), TypeOptimizationInfo)

        If CreateFilterData(tOptiInfo.oDPFilter, tOptiInfo.nStartRecFilter, tOptiInfo.nNumRecFilter, afParams, tFilterInfo, abLong, abShort) Then
            ApplyFilter(anSig, tOptiInfo.bDiffDP, oDPVote, tOptiInfo.oDPFilter, nStartRecVote, nNumRecVote, abLong, abShort, Nothing, Nothing, 0, Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Produces per-bar long and short permissions for one filter. Both arrays are sized to the end
    ''' of the range and start True inside it; each side is then ANDed with its script's result. A
    ''' side without a script stays True, and a side whose script fails to evaluate becomes all
    ''' False. Records before nStartRec stay False. Returns True when at least one side evaluated.
    ''' </summary>
    Private Function CreateFilterData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afParams() As Single, ByVal tFilterInfo As TypeFilterInfo, ByRef abLong As Boolean(), ByRef abShort As Boolean()) As Boolean
        ReDim abLong(nStartRec + nNumRec - 1)
        ReDim abShort(nStartRec + nNumRec - 1)

        Dim bResultFilter As Boolean
        Dim nRec As Integer

        For nRec = nStartRec To nNumRec + nStartRec - 1
            abLong(nRec) = True
            abShort(nRec) = True
        Next nRec

        bResultFilter = bResultFilter Or ApplyFilterCondition(oDP, afParams, nStartRec, nNumRec, tFilterInfo.oLongVBAFunc, True, abLong)
        bResultFilter = bResultFilter Or ApplyFilterCondition(oDP, afParams, nStartRec, nNumRec, tFilterInfo.oShortVBAFunc, False, abShort)

        Return bResultFilter

    End Function
    ''' <summary>
    ''' ANDs the script's boolean series into abPassed over the range. The script is evaluated from
    ''' nStartRec to the last record of the bars, not just to the end of the range, and its result
    ''' array is indexed by absolute record. A runtime error jumps to the handler, which logs the
    ''' range and bar details and returns False.
    ''' </summary>
    Private Function ApplyFilterCondition(ByVal oDP As CNSDPBase, ByVal afParams() As Single, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oVBAFuncBool As CVBAFilter, ByVal bLong As Boolean, ByRef abPassed() As Boolean) As Boolean
        Dim bPassed() As Boolean
        Dim nLabel As Integer = 1

        On Error GoTo ErrorHandler

        If oVBAFuncBool Is Nothing Then Return False
        Dim nRec As Integer
        ' A script that cannot produce its series forbids the whole range for this side.
        If Not oVBAFuncBool.GetBooleanDataWithParameters(oDP, nStartRec, oDP.NumRec - 1, afParams, Nothing, Nothing, bPassed) Then
            For nRec = nStartRec To nNumRec + nStartRec - 1
                abPassed(nRec) = False
            Next nRec
            Return False
        End If
        If bLong Then
            For nRec = nStartRec To nNumRec + nStartRec - 1
                abPassed(nRec) = abPassed(nRec) And bPassed(nRec)
            Next nRec
        Else
            For nRec = nStartRec To nNumRec + nStartRec - 1
                abPassed(nRec) = abPassed(nRec) And bPassed(nRec)
            Next nRec
        End If

        nLabel = 15
        Return True
ErrorHandler:
        EldeLin.modOTError.Log("CBlockFilter Error in ApplyFilter" & nLabel)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter: start record number " & nStartRec)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter:  number of records" & nNumRec)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter: oDP NumRec " & oDP.NumRec)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter: oDP Symbol " & oDP.Symbol)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter: oDP Periodicity " & oDP.Periodicity)
        EldeLin.modOTError.Log("CBlockFilter ApplyFilter: oDP Compression " & oDP.Compression)

    End Function

    Private Sub DoAssistant()
    End Sub
    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)
        '@Ver 7.0

        Dim oAnalysisPeriod As CPeriod
        Dim oFrm As frmBlockFilterProbe

        ' Records outside the loaded data are ignored, so the probe only opens for bars that
        ' exist.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub

        oAnalysisPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)
        oFrm = New frmBlockFilterProbe(oSignals, oAnalysisPeriod, nRec, mnFilterMethod, mfFilterPct)
        oFrm.ShowDialog()
        oFrm.Dispose()
    End Sub

#Region "Tables"
    ''' <summary>
    ''' Creates whichever of the three current tables is missing. Only creating the filters table
    ''' writes the current StrategyVersion label and makes the function return True; otherwise it
    ''' returns False.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni) As Boolean
        If Not oConn.TableExists(msUniqueID & "_Filters06") Then
            CreateFiltersTable(oConn)
            oIni.SaveData("General", "StrategyVersion", "2006 R1A")
            CreateAllTables = True
        End If
        If Not oConn.TableExists(msUniqueID & "_Parameters06") Then
            CreateParametersTable(oConn)
        End If
        If Not oConn.TableExists(msUniqueID & "_Conditions06") Then
            CreateFilterConditionsTable(oConn)
        End If
    End Function
    ''' <summary>
    ''' Checks each column's type and size, the primary keys and the column counts of the three
    ''' tables against what the Create methods build. It raises an error when any check fails;
    ''' LoadSettings runs it before reading the tables.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bValid As Boolean

        bValid = oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Name", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Enabled", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Filters06", "Optimize", OleDb.OleDbType.Boolean, 0, True, False, Nothing)
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & "_Filters06", New String() {"Name"})
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Filters06", 3)

        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Name", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "ParameterName", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Optimize", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "MinValue", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "MaxValue", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "Increment", OleDb.OleDbType.Single, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Parameters06", "DefaultValue", OleDb.OleDbType.Single, 0, True, False, Nothing)
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & "_Parameters06", New String() {"Name", "ParameterName"})
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Parameters06", 7)

        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "Name", OleDb.OleDbType.WChar, 255, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "bLong", OleDb.OleDbType.Boolean, 0, True, False, Nothing) And _
                 oConn.FieldTypeCheck(msUniqueID & "_Conditions06", "Expression", OleDb.OleDbType.WChar, 0, True, False, Nothing)
        bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & "_Conditions06", New String() {"Name", "bLong"})
        bValid = bValid And oConn.NumFieldCheck(msUniqueID & "_Conditions06", 3)

        If Not bValid Then
            Err.Raise(-1, "CBlockFilter.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub
    Private Sub CreateFiltersTable(ByVal oConn As CADOConnection)
        ' Name is the key, so each filter name appears once, which InitFilters relies on when it
        ' keys mcolFilters by name.
        Dim sSQL As String = "CREATE TABLE [" & msUniqueID & "_Filters06] ([Name]             TEXT(255) NOT NULL, [Enabled]           BIT NOT NULL, [Optimize]          BIT NOT NULL, Primary Key ([Name]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
    Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
        ' The composite key allows one row per parameter name within a filter.
        Dim sSQL As String = "CREATE TABLE [" & msUniqueID & "_Parameters06] ([Name]             TEXT(255) NOT NULL, [ParameterName]     TEXT(255) NOT NULL, [Optimize]          BIT NOT NULL, [MinValue]          SINGLE NOT NULL, [MaxValue]          SINGLE NOT NULL, [Increment]         SINGLE NOT NULL, [DefaultValue]      SINGLE NOT NULL, Primary Key ([Name], [ParameterName]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
    Private Sub CreateFilterConditionsTable(ByVal oConn As CADOConnection)
        ' Keyed by filter and side, so a filter has at most one long and one short condition; the
        ' expression is a MEMO field.
        Dim sSQL As String = "CREATE TABLE [" & msUniqueID & "_Conditions06] ([Name]             TEXT(255) NOT NULL, [bLong]             BIT NOT NULL, [Expression]        MEMO NOT NULL, Primary Key ([Name], [bLong]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
    ''' <summary>
    ''' Reads the older tables into new objects for the conversion and relates them with the same
    ''' relation names as the current tables, so the conversion can use GetChildRows on them.
    ''' </summary>
    Private Sub LoadFilters05(ByVal oConnection As CADOConnection, ByRef dtFilters As DataTable, ByRef dtConditions As DataTable, ByRef DtParams As DataTable, ByRef dsData As DataSet)
        dtFilters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Filters] ORDER BY Name ASC", msUniqueID & "_Filters")
        DtParams = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC, Parameter ASC", msUniqueID & "_Parameters")
        dtConditions = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Conditions] ORDER BY Name ASC, ConditionNum ASC", msUniqueID & "_Conditions")
        dsData = CADOConnection.ConnectTables("Parameters", dtFilters, "Name", DtParams, "Name")
        CADOConnection.ConnectTables(dsData, "Conditions", dtFilters, "Name", dtConditions, "Name")
    End Sub
    ''' <summary>
    ''' Reads the three current tables into the live fields, ordered by filter name and then by
    ''' parameter name or side, and rebuilds mdsData with the Parameters and Conditions relations.
    ''' </summary>
    Private Sub LoadFilters(ByVal oConnection As CADOConnection)
        mdtFilters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC", msUniqueID & "_Filters06")
        mdtParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC, ParameterName ASC", msUniqueID & "_Parameters06")
        mdtConditions = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC, bLong ASC", msUniqueID & "_Conditions06")
        mdsData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Name", mdtParameters, "Name")
        CADOConnection.ConnectTables(mdsData, "Conditions", mdtFilters, "Name", mdtConditions, "Name")
    End Sub
#End Region

#Region "CheckVersion"
    ''' <summary>
    ''' Brings older stored schemas up to date by running converters in order. Each converter saves
    ''' the next StrategyVersion label after it succeeds, so a failed step is retried on the next
    ''' load. The earlier steps run only when the older filters table exists; the last step runs for
    ''' any block still carrying its starting label. The label is read before CreateAllTables, so a
    ''' label written there does not change which steps run now, and an empty label matches no step.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection, ByVal sPath As String)
        Dim bCreate05 As Boolean
        Dim sVersion As String

        modSDK.UpdateVersion(oIni)

        'First check if we are on a 2005 version.
        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        'If tables do not exist then need create before moving further
        If Not oConn.TableExists(msUniqueID & "_Filters") Then bCreate05 = True
        CreateAllTables(oConn, oIni)

        ' A missing older filters table means there is nothing in the older layout to convert, so
        ' all steps but the last are skipped.
        If Not bCreate05 Then
            If String.Compare(sVersion, "2004 R1", True) = 0 Then
                ConvertFrom2004R1to2004R2(oConn)

                sVersion = "2004 R2"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If String.Compare(sVersion, "2004 R2", True) = 0 Then
                ConvertFrom2004R2to2005R1(oConn)

                sVersion = "2005 R1"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If String.Compare(sVersion, "2005 R1", True) = 0 Then
                ConvertFrom2005R1to2005R2E(oConn)

                sVersion = "2005 R2E"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
            If String.Compare(sVersion, "2005 R2E", True) = 0 Then
                ' The current tables must exist before the conversion fills them.
                CreateAllTables(oConn, oIni)
                ConvertFrom2005R2ETo2006R1(oConn, IO.Path.GetFileNameWithoutExtension(sPath))
                sVersion = "2006 R1"
                oIni.SaveData("General", "StrategyVersion", sVersion)
            End If
        End If
        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1To2006R1A(oConn)
            sVersion = "2006 R1A"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
    End Sub
#Region "Convert to 2004 R2"
    ''' <summary>
    ''' Adds the IndicatorFloat column to the older conditions table and sets it to 0 on every row.
    ''' A table that already has the column is left alone, so the step can safely run twice.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sTable As String = msUniqueID & "_Conditions"

        'Check if we're runing 05 code on a 2004 R2 version already converted.
        If oConn.FieldExists(sTable, "IndicatorFloat") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field IndicatorFloat already exists in " & sTable)
            Exit Sub
        End If

        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [IndicatorFloat] SINGLE NOT NULL")

        'Set this value for all existing conditions to 0.
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [IndicatorFloat] = 0")
    End Sub
#End Region
#Region "Convert to 2005 R1"
    ''' <summary>
    ''' Merges the four moving-average filter types into one Moving Average type. For each filter of
    ''' a variant, the Periods parameter moves to position 1 and a Type parameter is inserted at
    ''' position 0 with range 0 to 3, step 1, and the variant's enum value as default; for example,
    ''' a triangular filter gets Type 2. Three title variants then lose their Indicator suffix.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2005R1(ByVal oConn As CADOConnection)
        Dim asMA() As String = {"Moving Average (Exponential)", _
                                 "Moving Average (Simple)", _
                                 "Moving Average (Triangular)", _
                                 "Moving Average (Weighted)"}

        Dim asTitle() As String = {"Highest High Price Indicator", _
                                   "Highest Volume Indicator", _
                                   "Lowest Low Price Indicator"}

        Dim asNewTitle() As String = {"Highest High Price", _
                                      "Highest Volume", _
                                      "Lowest Low Price"}

        Dim anType() As enuMAType = {enuMAType.enuExponential, _
                                    enuMAType.enuSimple, _
                                    enuMAType.enuTriangular, _
                                    enuMAType.enuWeighted}

        Dim sTableFilters As String = msUniqueID & "_Filters"
        Dim sTableParameters As String = msUniqueID & "_Parameters"
        Dim sSQL As String

        Dim dtFilters As DataTable
        Dim sName As String
        Dim sOldName As String
        Dim sNewName As String
        Dim i As Integer
        Dim j As Integer

        For i = 0 To asMA.Length - 1
            sSQL = "SELECT * FROM [" & sTableFilters & "] WHERE Filter='" & SQLFixup(asMA(i)) & "'"
            dtFilters = oConn.GetDataTable(sSQL, sTableFilters)

            If dtFilters.Rows.Count > 0 Then
                'Insert missing "Type" parameters (one per filter).
                For j = 0 To dtFilters.Rows.Count - 1
                    sName = CStr(dtFilters.Rows(j)("Name"))

                    sSQL = "UPDATE [" & sTableParameters & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)

                    ' Numbers go through NumericToUS and the boolean through CStr, so the literal
                    ' SQL does not depend on the user's number format.
                    sSQL = "INSERT INTO [" & sTableParameters & "] ([Name], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                           "VALUES ('" & SQLFixup(sName) & "', 0, '" & SQLFixup("Type") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(3) & ", " & NumericToUS(1) & ", " & NumericToUS(CInt(anType(i))) & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next j

                'Now change the filter name.
                sSQL = "UPDATE [" & sTableFilters & "] SET Filter = 'Moving Average' WHERE Filter='" & SQLFixup(asMA(i)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
        Next i

        For i = 0 To asTitle.Length - 1
            sSQL = "SELECT * FROM [" & sTableFilters & "] WHERE Filter='" & SQLFixup(asTitle(i)) & "'"
            dtFilters = oConn.GetDataTable(sSQL, sTableFilters)

            If dtFilters.Rows.Count > 0 Then
                ' The UPDATE does not depend on j, so it repeats the same rename once per matching
                ' row; after the first pass it changes nothing.
                For j = 0 To dtFilters.Rows.Count - 1
                    sOldName = SQLFixup(asTitle(i))
                    sNewName = SQLFixup(asNewTitle(i)) 'Remove "Indicator".
                    sSQL = "UPDATE [" & sTableFilters & "] SET [" & sTableFilters & "].[Filter] = '" & sNewName & "' WHERE ((([" & sTableFilters & "].[Filter])='" & sOldName & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next j
            End If
        Next i
    End Sub
#End Region
#Region "Convert to 2005 R2 Early"
    ''' <summary>
    ''' Reverses the merge. Each Moving Average filter with a Type parameter takes the variant name
    ''' at index Type in asMA, loses the Type parameter and gets Periods back at position 0; for
    ''' example, Type 3 names the filter Moving Average (Weighted). The Type default must be 0 to 3
    ''' to index asMA. Filters without a Type parameter keep the generic name.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2E(ByVal oConn As CADOConnection)
        Dim asMA() As String = {"Moving Average (Exponential)", _
                                 "Moving Average (Simple)", _
                                 "Moving Average (Triangular)", _
                                 "Moving Average (Weighted)"}

        Dim sTableFilters As String = msUniqueID & "_Filters"
        Dim sTableParameters As String = msUniqueID & "_Parameters"
        Dim sSQL As String
        Dim dtFilters As DataTable
        Dim dtTypeParam As DataTable
        Dim sName As String
        Dim nType As Integer

        sSQL = "SELECT * FROM [" & sTableFilters & "] WHERE Filter='Moving Average'"
        dtFilters = oConn.GetDataTable(sSQL, sTableFilters)

        If dtFilters.Rows.Count > 0 Then
            For nRow As Integer = 0 To dtFilters.Rows.Count - 1
                sName = CStr(dtFilters.Rows(nRow)("Name"))
                sSQL = "SELECT * FROM [" & sTableParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND ParameterName = 'Type'"
                dtTypeParam = oConn.GetDataTable(sSQL, sTableParameters)
                If dtTypeParam.Rows.Count > 0 Then
                    nType = CInt(dtTypeParam.Rows(0)("DefaultValue"))
                    'Delete param named "Type"
                    sSQL = "DELETE * FROM [" & sTableParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
                    oConn.ExecuteNonQuery(sSQL)

                    'Reset "Periods" value to zero.
                    sSQL = "UPDATE [" & sTableParameters & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)


                    'Change type
                    sSQL = "UPDATE [" & sTableFilters & "] SET Filter = '" & SQLFixup(asMA(nType)) & "' WHERE Name='" & SQLFixup(sName) & "'"
                    oConn.ExecuteNonQuery(sSQL)


                End If
            Next nRow
        End If
    End Sub
#End Region
#Region "Convert to 2006 R1"
    'Code for parsing old condition to new scripts.
    Private Sub ConvertFrom2005R2ETo2006R1(ByVal oConn As CADOConnection, ByVal sStrategy As String)
        ' Converts the older table layout into the current one. Filter and parameter rows are
        ' copied, each filter's condition rows become long and short expressions stored as
        ' condition rows, and filters whose indicator class is on the ignore list are dropped with
        ' their parameters. Each remaining filter's scripts are then written. The old tables are
        ' dropped only if the strategy compiles; the new rows are written to the database and the
        ' in-memory tables cleared, since LoadSettings reloads them after CheckVersion.
        Dim sSaveName As String
        Dim sParamSub As String
        Dim sBuff As String
        Dim sPlot As String
        Dim dtFilters As DataTable
        Dim dtConditions As DataTable
        Dim dtParameters As DataTable
        Dim dsData As DataSet
        Dim paramNames() As FilterParameters
        Dim nNum As Integer
        Dim sNameRoot As String = NameRoot(sStrategy)
        Dim sFilterName As String
        Dim bFilterNotExist As Boolean

        'Load old tables
        LoadFilters05(oConn, dtFilters, dtConditions, dtParameters, dsData)
        'Create new table
        LoadFilters(oConn)
        'Set up the new filter and param table with name changed.
        InitFilterAndParamTable06(dtFilters, dtParameters)
        'Save all consitions into CBlcok's script and adds new parameters
        For nNum = 0 To dtFilters.Rows.Count - 1
            ' Parameter names pass through ScriptNameFix here, as InitParamRow does for the new
            ' parameter rows, so script headers and table rows use the same names.
            paramNames = LoadParamsNameWithDefaultValues(dtFilters.Rows(nNum).GetChildRows("Parameters"), True)
            GetScriptName(CStr(dtFilters.Rows(nNum)("Filter")), sSaveName, sPlot, paramNames, bFilterNotExist)
            sFilterName = CStr(dtFilters.Rows(nNum)("Name"))
            If bFilterNotExist = False Then
                FormConditions(sSaveName, sPlot, dtFilters.Rows(nNum).GetChildRows("Conditions"), sBuff, sParamSub)
                SaveRowIntoCondition06Table(sBuff, sParamSub, sFilterName)
            Else
                RemoveThisFilterAndParameters(sFilterName)
            End If
        Next nNum

        'Save scripts into VBA
        'Not need to check the blocklastcompiletion date as this one is from 2005 R2 early. it is even older than last adjusted start date.
        Dim asExcelPath(mdtConditions.Rows.Count - 1) As String
        ' asExcelPath is sized by the number of condition rows, and SaveConditionsScripts indexes
        ' it by each row's position within one filter.
        For nNum = 0 To mdtFilters.Rows.Count - 1
            ' Script names are built from the strategy name root plus the filter name, the same
            ' root that SaveCondition and LoadFilterConditions use.
            sFilterName = sNameRoot & CStr(mdtFilters.Rows(nNum)("Name"))
            paramNames = LoadParamsNameWithDefaultValues(mdtFilters.Rows(nNum).GetChildRows("Parameters"))
            SaveConditionsScripts(mdtFilters.Rows(nNum).GetChildRows("Conditions"), sStrategy, sFilterName, asExcelPath, paramNames)
        Next nNum
        'Delete old tables
        If Compile(sStrategy, False) Then DeleteTables05(oConn)

        'Save all data from datasets, fill the new params and conditions table
        SaveAll05Into06(oConn)
        ' The converted rows have just been saved, so the DataSet and tables are emptied;
        ' LoadSettings reloads them from the database.
        mdsData.Clear()

        'Clean all filter tables
        mdtFilters.Clear()
        mdtConditions.Clear()
        mdtParameters.Clear()
    End Sub
    '@2006R1A
    Private Sub ConvertFrom2006R1To2006R1A(ByVal oConn As CADOConnection)
        AlterConditionField(oConn)
    End Sub
    ''' <summary>
    ''' Deletes the filter's parameter rows and its filter row from the in-memory tables. Rows.Find
    ''' needs a primary key on mdtFilters.
    ''' </summary>
    Private Sub RemoveThisFilterAndParameters(ByVal sFilterName As String)
        Dim aRows() As DataRow = mdtParameters.Select("Name ='" & SQLFixup(sFilterName) & "'")

        If Not aRows Is Nothing Then
            For nPNum As Integer = 0 To aRows.Length - 1
                aRows(nPNum).Delete()
            Next nPNum
        End If

        Dim FilterRow As DataRow = mdtFilters.Rows.Find(sFilterName)

        If Not FilterRow Is Nothing Then
            FilterRow.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Writes one script per condition row, named with _Long or _Short according to the row's bLong
    ''' flag, with a header declaring each parameter and its default. Empty expressions are skipped,
    ''' and expressions starting with a comment quote are not saved. Saved paths go into asPaths at
    ''' the row's position.
    ''' </summary>
    Private Sub SaveConditionsScripts(ByVal oRows() As DataRow, ByVal sStrategy As String, ByVal sFileName As String, ByRef asPaths() As String, ByVal oParamsList() As FilterParameters)
        Dim sName As String
        Dim sCode As String
        Dim sPath As String
        Dim bIsLong As Boolean

        sFileName = CIDE.ScriptNameFix(sFileName).Trim
        For nNum As Integer = 0 To oRows.Length - 1
            If CBool(oRows(nNum)("bLong")) Then
                sName = sFileName & "_Long"
                bIsLong = True
            Else
                sName = sFileName & "_Short"
                bIsLong = False
            End If
            sCode = CStr(oRows(nNum)("Expression")).Trim
            If sCode.Length > 0 Then
                sPath = AddParametersIntoScript(oParamsList, sCode)
                'Save into test block
                If Not sCode.Trim.StartsWith("'") Then asPaths(nNum) = SaveScript(sName, sCode, sPath, enumVBAScriptType.enuFilter, sStrategy, True, bIsLong)
            End If
        Next nNum
    End Sub
    ''' <summary>
    ''' Copies the older filter and parameter rows into the current tables; InitParamRow makes the
    ''' parameter names script-safe.
    ''' </summary>
    Private Sub InitFilterAndParamTable06(ByVal dtFilters As DataTable, ByVal dtParams As DataTable)
        Dim nNum As Integer
        Dim NewFilterRow As DataRow
        Dim NewParamRow As DataRow

        For nNum = 0 To dtFilters.Rows.Count - 1
            NewFilterRow = mdtFilters.NewRow
            InitFilterRow(NewFilterRow, dtFilters.Rows(nNum), False)
            mdtFilters.Rows.Add(NewFilterRow)
        Next nNum

        For nNum = 0 To dtParams.Rows.Count - 1
            NewParamRow = mdtParameters.NewRow
            InitParamRow(NewParamRow, dtParams.Rows(nNum), False)
            mdtParameters.Rows.Add(NewParamRow)
        Next nNum
    End Sub
    ''' <summary>
    ''' With bUpdate set, the key column is left as it is, so an existing row can be refreshed
    ''' without changing its identity.
    ''' </summary>
    Private Sub InitFilterRow(ByRef toRow As DataRow, ByVal FromRow As DataRow, ByVal bUpdate As Boolean)
        If Not bUpdate Then toRow("Name") = FromRow("Name")
        toRow("Enabled") = FromRow("Enabled")
        toRow("Optimize") = FromRow("Optimize")
    End Sub
    Private Sub InitParamRow(ByRef toRow As DataRow, ByVal FromRow As DataRow, ByVal bUPdate As Boolean)
        If Not bUPdate Then
            toRow("Name") = FromRow("Name")
            toRow("ParameterName") = CIDE.ScriptNameFix(CStr(FromRow("ParameterName"))).Trim
        End If
        toRow("Optimize") = FromRow("Optimize")
        toRow("MinValue") = FromRow("MinValue")
        toRow("MaxValue") = FromRow("MaxValue")
        toRow("Increment") = FromRow("Increment")
        toRow("DefaultValue") = FromRow("DefaultValue")
    End Sub
    '@2006 R1A

    Friend Function Compile(ByVal sStrategy As String, ByVal bSaveScripts As Boolean) As Boolean
        ' Recompiles the strategy's user-defined scripts, optionally saving the filter scripts
        ' first. Success means the compiler returned no error text.
        If bSaveScripts Then SaveScripts(sStrategy)
        Dim sErrorCode As String
        CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileUserDefined, sStrategy, False, False, False, False, mdSettingsDate, sErrorCode)
        If sErrorCode Is Nothing OrElse sErrorCode.Length = 0 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Recompiles without naming a strategy. Here success means the error text came back as
    ''' Nothing; an empty string counts as failure, unlike in the overload above.
    ''' </summary>
    Private Function Compile() As Boolean
        Dim sErrorCode As String
        CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileUserDefined, "", False, False, False, False, mdSettingsDate, sErrorCode)
        If sErrorCode Is Nothing Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Rewrites the scripts of this block's enabled filters. This block's entries are first removed
    ''' from the global path list; each enabled filter's conditions are then saved and their paths
    ''' gathered. Finally the block's scripts whose paths were not gathered are deleted, which
    ''' removes those of disabled or removed filters. Always returns True.
    ''' </summary>
    Friend Function SaveScripts(ByVal sStrategy As String) As Boolean
        Dim structFilter As TypeFilterInfo
        'Save each scric into VBA and avoid chaning other ExcelPath alillary strouture  by reletive block developers.
        'Clean all filter vba related struture
        Dim tFiltersPath As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        CleanPartCollection(NameRoot(msStrategyPath))
        For nNum As Integer = 1 To mcolFilters.Count
            structFilter = CType(mcolFilters.Item(nNum), TypeFilterInfo)
            If structFilter.bEnabled Then
                SaveFilterConditions(structFilter, tFiltersPath)

            End If
        Next
        'Delete VBA scripts of this block which does not exist anymore
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, CIDE.ScriptNameFix(NameRoot(msStrategyPath)), tFiltersPath)
        Return True
    End Function

    ''' <summary>
    ''' Saves whichever sides have a condition; an empty side writes no script.
    ''' </summary>
    Private Sub SaveFilterConditions(ByVal tFilter As TypeFilterInfo, ByVal colExceptFiles As HashSet(Of String))
        'Save each indicator

        If tFilter.sLongCondition <> String.Empty Then
            SaveCondition(True, tFilter.sLongCondition, tFilter.sName, tFilter.nNumParameter, tFilter.asParamNames, tFilter.afDefParam, colExceptFiles)
        End If
        If tFilter.sShortCondition <> String.Empty Then
            SaveCondition(False, tFilter.sShortCondition, tFilter.sName, tFilter.nNumParameter, tFilter.asParamNames, tFilter.afDefParam, colExceptFiles)
        End If
    End Sub
    ''' <summary>
    ''' Builds the script name from the name root plus the filter name, made script-safe, with _Long
    ''' or _Short, prepends a parameter header built from the defaults and saves with overwrite.
    ''' Conditions starting with a comment quote are not saved. A saved path is added to
    ''' colExceptFiles so SaveScripts keeps it.
    ''' </summary>
    Private Sub SaveCondition(ByVal bLong As Boolean, ByVal sScript As String, ByVal sFilterName As String, ByVal nNumParams As Integer, ByVal asNames() As String, _
                          ByVal afDefaultValues() As Single, ByVal colExceptFiles As HashSet(Of String))

        Dim sName As String
        Dim sPath As String
        Dim sCode As String

        sName = NameRoot(msStrategyPath) & sFilterName
        sName = CIDE.ScriptNameFix(sName).Trim
        If bLong Then
            sName = sName & "_Long"
        Else
            sName = sName & "_Short"
        End If

        If Not (sScript Is Nothing OrElse sScript.Length = 0) Then

            ' With no parameters the header is Nothing, which concatenates as an empty string in
            ' SaveScript.
            sCode = AddParametersIntoScript(LoadParamsNameWithDefaultValuesEx(nNumParams, asNames, afDefaultValues, False), sScript)
            If Not sScript.StartsWith("'") Then
                sPath = SaveScript(sName, sScript, sCode, enumVBAScriptType.enuTechFormula, IO.Path.GetFileNameWithoutExtension(msStrategyPath), True, bLong)
                If Not colExceptFiles.Contains(sPath) Then colExceptFiles.Add(sPath)
            End If
        End If
    End Sub
    '@92
    Private Sub SaveAll05Into06(ByVal oConn As CADOConnection)
        ' Pushes the converted rows of all three tables into the current tables in the database.
        Dim sSQL As String

        sSQL = "SELECT * FROM [" & msUniqueID & "_Filters06] ORDER BY Name ASC"
        oConn.Update(mdtFilters, sSQL)

        sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters06] ORDER BY Name ASC"
        oConn.Update(mdtParameters, sSQL)

        sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions06] ORDER BY Name ASC"
        oConn.Update(mdtConditions, sSQL)
    End Sub
    ''' <summary>
    ''' Works out the long and short indicator expressions that stand for an older filter type. The
    ''' type name is first mapped by FindTheMissingFunctions. If it names a known indicator class,
    ''' classes on the ignore list set bIgnore, and a stored parameter list whose count differs from
    ''' the class's is replaced from the class. The name then comes from the formula manager, from
    ''' an enumeration parameter, or from the indicator's ShortName, and parameters may be renamed
    ''' or removed in the table on the way. Unless flagged as not found, FormFullIndi appends the
    ''' parameter names in parentheses.
    ''' </summary>
    Private Sub GetScriptName(ByVal sFilterName As String, ByRef sLongName As String, ByRef sShortName As String, ByVal atParamNames() As FilterParameters, ByRef bIgnore As Boolean)
        Dim sClassName As String
        Dim oIndi As CIndicatorBase
        Dim oFormulaMgr As CFormulaBuildingBlocksMgr = CFormulaBuildingBlocksMgr.GetInstance

        Dim bNotFoundInOSIndicators As Boolean 'Inticate if this Filter is not found in OSIndicators, if not, use filtername and changed 05 condition in scripts
        Dim asParamNames() As String = Nothing
        Dim afValue() As Single = Nothing
        Dim anIndex() As Integer
        Dim asOldSymbol() As String = Nothing
        Dim asProcName() As String = Nothing

        GetNameAndValueFromParameterStuct(atParamNames, asParamNames, afValue)
        bIgnore = False

        sFilterName = oFormulaMgr.FindTheMissingFunctions(sFilterName)

        If gcolAllIndicators.Contains(sFilterName) Then
            'No need to change any symbal in 2006R1 filter stuct 
            sClassName = CStr(gcolAllIndicators.Item(sFilterName))
            If oFormulaMgr.IsIgnoreClassNames(sClassName) Then
                bIgnore = True
                Exit Sub
            End If
            oIndi = CVotingEngineLib.CreateIndicatorObject(sClassName)
            ' The stored parameters are replaced when they do not match the class: either none are
            ' stored while the class has some, or the counts differ.
            If (asParamNames Is Nothing AndAlso oIndi.NumParameters > 0) OrElse (Not asParamNames Is Nothing AndAlso oIndi.NumParameters <> asParamNames.Length) Then
                atParamNames = LoadParamStructFromIndiClass(oIndi, sFilterName)
                Update06ParameterTable(atParamNames, False)
                GetNameAndValueFromParameterStuct(atParamNames, asParamNames, afValue)
            End If
            sLongName = oFormulaMgr.GetShortNameFromClassName(sClassName, True, bNotFoundInOSIndicators, asParamNames)
            sShortName = oFormulaMgr.GetShortNameFromClassName(sClassName, False, bNotFoundInOSIndicators, asParamNames)
            'Enumeration logic
            If sLongName.Length = 0 AndAlso oFormulaMgr.GetShortNameByEnum(sClassName, True, afValue, anIndex, sLongName) Then
                UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, Nothing, True, True)
                oFormulaMgr.GetShortNameByEnum(sClassName, False, afValue, anIndex, sShortName)
            End If
            If sLongName.Length = 0 Then
                sLongName = oIndi.ShortName
                sShortName = sLongName
                ' An indicator known only by its short name and without parameters keeps the bare
                ' name, with no parentheses added.
                If asParamNames Is Nothing OrElse asParamNames.Length = 0 Then
                    bNotFoundInOSIndicators = True
                End If
            End If
            'Change parameter's name logic
            If oFormulaMgr.ChangeParameterName(sClassName, asParamNames, anIndex, asOldSymbol) Then
                oFormulaMgr.ChangeParameterName(sClassName, asParamNames, anIndex, asOldSymbol)
                UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, asOldSymbol, False)
            End If
            'Change Enumeration to number logic
            If oFormulaMgr.HasEnumerationField(sClassName, afValue, asProcName, anIndex) Then
                UpdateAndRemoveThisParamter(sFilterName, asParamNames, anIndex, asProcName, True)
            End If
        End If

        'Use indicator name and parameter for all other none OSIndicators filters 
        If Not bNotFoundInOSIndicators Then FormFullIndi(sLongName, sShortName, asParamNames)
    End Sub
    ''' <summary>
    ''' Renames the filter in its parameter rows and its filter row. Rows.Find needs a primary key
    ''' and a row with the old name; otherwise the Item call fails.
    ''' </summary>
    Private Sub UpdateFilterName(ByVal sOldName As String, ByVal sNewName As String)
        Dim aRows() As DataRow = mdtParameters.Select("Name ='" & SQLFixup(sOldName) & "'")
        For nNum As Integer = 0 To aRows.Length - 1
            aRows(nNum).Item("Name") = sNewName
        Next
        mdtFilters.Rows.Find(sOldName).Item("Name") = sNewName
    End Sub

    ''' <summary>
    ''' Replaces every parameter row of the filter named by the first element, so atParams must hold
    ''' at least one element.
    ''' </summary>
    Private Sub Update06ParameterTable(ByVal atParams() As FilterParameters, ByVal bNeedFixName As Boolean)
        Dim aRows() As DataRow = mdtParameters.Select("Name ='" & SQLFixup(atParams(0).sFilterName) & "'")
        Dim NewRow As DataRow

        For nNum As Integer = 0 To aRows.Length - 1
            aRows(nNum).Delete()
        Next
        For nNum As Integer = 0 To atParams.Length - 1
            NewRow = mdtParameters.NewRow
            Init06ParameterRowFromStruct(NewRow, atParams(nNum), bNeedFixName)
            mdtParameters.Rows.Add(NewRow)
        Next
    End Sub
    Private Sub Init06ParameterRowFromStruct(ByRef oRow As DataRow, ByVal atParam As FilterParameters, ByVal bNeedFixName As Boolean)
        oRow("Name") = atParam.sFilterName
        If bNeedFixName Then
            oRow("ParameterName") = CIDE.ScriptNameFix(atParam.sName).Trim
        Else
            oRow("ParameterName") = atParam.sName.Trim
        End If
        oRow("Optimize") = atParam.bOptimize
        oRow("MinValue") = atParam.fMin
        oRow("MaxValue") = atParam.fMax
        oRow("Increment") = atParam.fIncrement
        oRow("DefaultValue") = atParam.fDefault
    End Sub
    ''' <summary>
    ''' Builds the parameter list from the indicator class's own names, ranges, defaults and
    ''' optimise flags, with names made script-safe.
    ''' </summary>
    Private Function LoadParamStructFromIndiClass(ByVal oIndi As CIndicatorBase, ByVal sFilterName As String) As FilterParameters()
        Dim atParams(oIndi.NumParameters - 1) As FilterParameters

        For nNum As Integer = 0 To atParams.Length - 1
            atParams(nNum) = New FilterParameters(CIDE.ScriptNameFix(oIndi.ParameterName(nNum)))
            atParams(nNum).fDefault = oIndi.ParameterFixedValue(nNum)
            atParams(nNum).fIncrement = oIndi.ParameterIncrementValue(nNum)
            atParams(nNum).fMax = oIndi.ParameterMaxValue(nNum)
            atParams(nNum).fMin = oIndi.ParameterMinValue(nNum)
            atParams(nNum).sFilterName = sFilterName
            atParams(nNum).bOptimize = oIndi.ParameterOptimized(nNum)
        Next nNum
        Return atParams
    End Function
    ''' <summary>
    ''' Splits the list into names and default values. With Nothing, the output arrays are left as
    ''' they were.
    ''' </summary>
    Private Sub GetNameAndValueFromParameterStuct(ByVal atParams() As FilterParameters, ByRef asNames() As String, ByRef afValues() As Single)
        If Not atParams Is Nothing Then
            ReDim asNames(atParams.Length - 1)
            ReDim afValues(atParams.Length - 1)
            For nNum As Integer = 0 To atParams.Length - 1
                asNames(nNum) = atParams(nNum).sName
                afValues(nNum) = atParams(nNum).fDefault
            Next nNum
        End If

    End Sub
    ''' <summary>
    ''' Overload that renames or deletes table rows without shrinking the name list.
    ''' </summary>
    Private Sub UpdateAndRemoveThisParamter(ByVal sFilterName As String, ByRef asParamName() As String, ByVal anIndex() As Integer, ByVal asData() As String, ByVal bRemove As Boolean)
        UpdateAndRemoveThisParamter(sFilterName, asParamName, anIndex, asData, bRemove, False)
    End Sub
    ''' <summary>
    ''' For each index in anIndex, finds the filter's parameter row by its current name and either
    ''' deletes it or renames it to the asData entry at the same position. With bRemoveName, the
    ''' name is also dropped from asParamName. Because earlier removals shift later names down, each
    ''' index is reduced by the number of earlier indices below it. Example: indices 0 and 2 first
    ''' remove the first name; the second index then becomes 1, where the original third name now
    ''' sits.
    ''' </summary>
    Private Sub UpdateAndRemoveThisParamter(ByVal sFilterName As String, ByRef asParamName() As String, ByVal anIndex() As Integer, ByVal asData() As String, ByVal bRemoveInTable As Boolean, ByVal bRemoveName As Boolean)
        Dim aRows() As DataRow
        Dim asNewNames() As String
        Dim nPos As Integer
        Dim nCur As Integer

        For nNum As Integer = 0 To anIndex.Length - 1
            nCur = anIndex(nNum)
            If bRemoveName Then
                For nPrev As Integer = 0 To nNum - 1
                    If anIndex(nPrev) < anIndex(nNum) Then nCur -= 1
                Next nPrev
            End If
            aRows = mdtParameters.Select("Name ='" & SQLFixup(sFilterName) & "' And ParameterName='" & SQLFixup(asParamName(nCur)) & "'")
            If aRows Is Nothing Then Exit For
            If bRemoveInTable Then
                aRows(0).Delete()
            Else
                aRows(0).Item("ParameterName") = asData(nNum)
            End If
            'Remove the name
            If bRemoveName Then
                ReDim asNewNames(asParamName.Length - 2)
                nPos = 0
                For nIndex As Integer = 0 To asParamName.Length - 1
                    If nIndex <> nCur Then 'Not changed
                        asNewNames(nPos) = asParamName(nIndex)
                        nPos += 1
                    End If
                Next nIndex
                asParamName = asNewNames
            Else
                asParamName(anIndex(nNum)) = asData(nNum)
            End If
        Next nNum
    End Sub
    ''' <summary>
    ''' Appends the argument list to both names. With a parameter list, names are trimmed and joined
    ''' with ", "; for example, Periods and Source give Name(Periods, Source). Without one, plain
    ''' price and volume names, compared case-insensitively, stay bare, and anything else gets empty
    ''' parentheses.
    ''' </summary>
    Private Sub FormFullIndi(ByRef sLongName As String, ByRef sShortName As String, ByVal asNames() As String)
        Dim sPara As String = ""
        Dim asOPHL() As String = {"close", "open", "High", "low", "Volume"}
        If asNames Is Nothing Then
            Dim bPrice As Boolean = False
            For nNum As Integer = 0 To asOPHL.Length - 1
                If StrComp(sLongName, asOPHL(nNum), CompareMethod.Text) = 0 Then
                    bPrice = True
                    Exit For
                End If
            Next nNum
            If Not bPrice Then
                sLongName = sLongName & "()"
                sShortName = sShortName & "()"
                Exit Sub
            End If
        Else
            For nNum As Integer = 0 To asNames.Length - 1
                sPara = sPara & asNames(nNum).Trim & ", "
            Next nNum
            sPara = Left(sPara, sPara.Length - 2)
            sLongName = sLongName & "(" & sPara & ")"
            sShortName = sShortName & "(" & sPara & ")"
        End If
    End Sub
    ''' <summary>
    ''' Turns one filter's older condition rows into two expressions, one per side. Each condition
    ''' is written as operand, operator and value, and conditions are joined with AndAlso; a row
    ''' with ConditionNum 0 starts its side afresh. Float or 0 on either side uses the stored float
    ''' value, and a bars-ago count above 0 adds an index only to a non-float value. Example:
    ''' Indicator, &gt;, High Price, 1 bar ago, with name RSI(Periods), gives RSI(Periods) &gt;
    ''' H[1]. Rows with an empty Indicator or Value are skipped.
    ''' </summary>
    Private Sub FormConditions(ByVal sLongName As String, ByVal sShortName As String, ByVal oRows() As DataRow, ByRef sLong As String, ByRef sShort As String)
        Dim sValue As String
        Dim sCurName As String
        Dim sOperator As String
        Dim nBAindex As Integer
        Dim nConditionNum As Integer
        Dim sOperand As String

        sLong = Nothing
        sShort = Nothing

        If oRows Is Nothing OrElse oRows.Length = 0 Then Exit Sub

        For nNum As Integer = 0 To oRows.Length - 1
            'Check if Indicator and value are valid strings
            If Not CStr(oRows(nNum)("Indicator")) Is Nothing AndAlso CStr(oRows(nNum)("Indicator")).Length <> 0 _
              AndAlso Not CStr(oRows(nNum)("Value")) Is Nothing AndAlso CStr(oRows(nNum)("Value")).Length <> 0 Then
                'get the right long/short indicator name
                If CBool(oRows(nNum)("bLong")) Then
                    sCurName = sLongName
                Else
                    sCurName = sShortName
                End If

                'Form the operand
                If StrComp(CStr(oRows(nNum)("Indicator")), "Float", CompareMethod.Text) = 0 OrElse StrComp(CStr(oRows(nNum)("Indicator")), "0", CompareMethod.Text) = 0 Then
                    sOperand = CStr(CSng(oRows(nNum)("IndicatorFloat")))
                Else
                    sOperand = FormOperand(CStr(oRows(nNum)("Indicator")), sCurName)
                End If

                'Form operator.
                sOperator = " " & CStr(oRows(nNum)("Operator")) & " "

                'Form BarsAgo
                nBAindex = CInt(oRows(nNum)("NumBarsAgo"))

                'Form value.
                If StrComp(CStr(oRows(nNum)("Value")), "Float", CompareMethod.Text) = 0 OrElse StrComp(CStr(oRows(nNum)("Value")), "0", CompareMethod.Text) = 0 Then
                    sValue = CStr(CSng(oRows(nNum)("ValueFloat")))
                Else
                    sValue = FormOperand(CStr(oRows(nNum)("Value")), sCurName)
                    'Append "[nn]" at end for x or VALx IF nn>0.
                    If nBAindex > 0 Then
                        sValue = sValue & "[" & CStr(nBAindex) & "]"
                    End If
                End If

                'Form the new condition string.
                nConditionNum = CInt(oRows(nNum)("ConditionNum")) 'New sorted condition.

                'Form long and short reversal/short reversals at end.
                If CBool(oRows(nNum)("bLong")) Then
                    If nConditionNum = 0 Then
                        sLong = sOperand & sOperator & sValue
                    Else
                        sLong = sLong & " AndAlso " & sOperand & sOperator & sValue
                    End If
                Else
                    If nConditionNum = 0 Then
                        sShort = sOperand & sOperator & sValue
                    Else
                        sShort = sShort & " AndAlso " & sOperand & sOperator & sValue
                    End If
                End If
            End If
        Next nNum
    End Sub
    ''' <summary>
    ''' Maps the older operand names to script terms: the indicator expression, or the letter of the
    ''' price or volume series. Any other text gives an empty string.
    ''' </summary>
    Private Function FormOperand(ByVal sValue As String, ByVal sIndiName As String) As String
        Dim nIndex As Integer = sIndiName.IndexOf("(")
        Select Case sValue
            Case "Indicator"
                FormOperand = sIndiName
            Case "Open Price"
                FormOperand = "O"
            Case "Close Price"
                FormOperand = "C"
            Case "Low Price"
                FormOperand = "L"
            Case "High Price"
                FormOperand = "H"
            Case "Volume"
                FormOperand = "V"
            Case Else
                FormOperand = ""
        End Select
    End Function
    ''' <summary>
    ''' Adds one condition row per side that has an expression, keyed by filter name and bLong. With
    ''' both sides, the recursive call adds the short row before the long one. Nothing is added when
    ''' both are Nothing.
    ''' </summary>
    Private Sub SaveRowIntoCondition06Table(ByVal sLong As String, ByVal sShort As String, ByVal sPrimaryKey As String)
        If sLong Is Nothing AndAlso sShort Is Nothing Then Exit Sub
        Dim ParentRow As DataRow

        ParentRow = mdtConditions.NewRow
        ParentRow("Name") = sPrimaryKey
        If Not sLong Is Nothing AndAlso sShort Is Nothing Then
            AddItmesToConditionDataRow(ParentRow, sLong, True)
        ElseIf sLong Is Nothing AndAlso Not sShort Is Nothing Then
            AddItmesToConditionDataRow(ParentRow, sShort, False)
        Else
            AddItmesToConditionDataRow(ParentRow, sLong, True)
            SaveRowIntoCondition06Table(Nothing, sShort, sPrimaryKey)
        End If
        mdtConditions.Rows.Add(ParentRow)
    End Sub

    Private Sub AddItmesToConditionDataRow(ByRef oRow As DataRow, ByVal sExpression As String, ByVal bLong As Boolean)
        oRow("bLong") = bLong
        oRow("Expression") = sExpression
    End Sub
    ''' <summary>
    ''' Adds or removes the global path-list entry named after the filter's long script, or after
    ''' its short script when there is no long path. Adding never overwrites an existing entry.
    ''' </summary>
    Private Sub UpdateFilterPathCollection(ByVal tFilterInfo As TypeFilterInfo, ByVal bAdd As Boolean)
        Dim bLong As Boolean
        Dim sListName As String
        If Not tFilterInfo.sLongPath Is Nothing Then
            sListName = "VBAFilter." & System.IO.Path.GetFileNameWithoutExtension(tFilterInfo.sLongPath)
            bLong = True
        Else
            sListName = "VBAFilter." & System.IO.Path.GetFileNameWithoutExtension(tFilterInfo.sShortPath)
            bLong = False
        End If
        If bAdd AndAlso Not gcolAllfiltersPath.ContainsKey(sListName) Then
            If bLong Then
                gcolAllfiltersPath.Add(sListName, tFilterInfo.sLongPath)
            Else
                gcolAllfiltersPath.Add(sListName, tFilterInfo.sShortPath)
            End If
        ElseIf Not bAdd AndAlso gcolAllfiltersPath.ContainsKey(sListName) Then
            gcolAllfiltersPath.Remove(sListName)
        End If
    End Sub
#End Region
#End Region
#Region "Clean up"
    ''' <summary>
    ''' Only the filters' script objects are disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sEH As String = String.Empty
        Try
            CleanVBAObjs()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
#End Region
#Region "Filter_Initialization"
    ''' <summary>
    ''' Rebuilds mcolFilters from mdtFilters in row order, disposing the previous script objects
    ''' first. Each filter's parameters and conditions come from its child rows; the primary key on
    ''' Name keeps Collection.Add from meeting a duplicate key.
    ''' </summary>
    Private Sub InitFilters(ByVal sStrategy As String)
        Dim oFilterInfo As TypeFilterInfo
        Dim sFilterName As String
        Dim nIndex As Integer

        If Not mcolFilters Is Nothing Then CleanVBAObjs()
        mcolFilters = New Collection
        For nIndex = 0 To mdtFilters.Rows.Count - 1
            sFilterName = CStr(mdtFilters.Rows(nIndex)("Name"))
            oFilterInfo = New TypeFilterInfo(sFilterName)
            oFilterInfo.bEnabled = CBool(mdtFilters.Rows(nIndex)("Enabled"))
            oFilterInfo.bOptimize = CBool(mdtFilters.Rows(nIndex)("Optimize"))
            LoadFilterParameters(oFilterInfo, mdtFilters.Rows(nIndex).GetChildRows("Parameters"))
            LoadFilterConditions(oFilterInfo, mdtFilters.Rows(nIndex).GetChildRows("Conditions"), sStrategy)
            mcolFilters.Add(oFilterInfo, oFilterInfo.sName)
        Next
    End Sub
    ''' <summary>
    ''' Disposes the script objects of every filter; the collection keeps its entries.
    ''' </summary>
    Private Sub CleanVBAObjs()
        Dim oFilterInfo As TypeFilterInfo

        If Not mcolFilters Is Nothing Then
            For Each oFilterInfo In mcolFilters
                If Not oFilterInfo.oLongVBAFunc Is Nothing Then
                    oFilterInfo.oLongVBAFunc.Dispose()
                End If
                If Not oFilterInfo.oShortVBAFunc Is Nothing Then
                    oFilterInfo.oShortVBAFunc.Dispose()
                End If
            Next oFilterInfo
        End If
    End Sub
    ''' <summary>
    ''' Single-filter form, used when a renamed filter replaces its old entry.
    ''' </summary>
    Private Sub CleanVBAObjs(ByRef oFilterInfo As TypeFilterInfo)
        If Not oFilterInfo.oLongVBAFunc Is Nothing Then
            oFilterInfo.oLongVBAFunc.Dispose()
        End If
        If Not oFilterInfo.oShortVBAFunc Is Nothing Then
            oFilterInfo.oShortVBAFunc.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Fills the parallel arrays from the parameter rows after sorting them by name with
    ''' ParameterComparator, so array positions follow name order whatever the row order. With no
    ''' rows, every array becomes zero-length.
    ''' </summary>
    Private Sub LoadFilterParameters(ByRef oFilterInfo As TypeFilterInfo, ByVal oRows() As DataRow)
        Dim nIndex As Integer
        Dim nNumRows As Integer

        nNumRows = oRows.Length
        oFilterInfo.nNumParameter = nNumRows
        ReDim oFilterInfo.asParamNames(nNumRows - 1)
        ReDim oFilterInfo.abOptimize(nNumRows - 1)
        ReDim oFilterInfo.afDefParam(nNumRows - 1)
        ReDim oFilterInfo.afOptParam(nNumRows - 1)
        ReDim oFilterInfo.afMinParam(nNumRows - 1)
        ReDim oFilterInfo.afMaxParam(nNumRows - 1)
        ReDim oFilterInfo.afIncParam(nNumRows - 1)

        Array.Sort(oRows, New ParameterComparator)

        For nIndex = 0 To nNumRows - 1
            oFilterInfo.asParamNames(nIndex) = CStr(oRows(nIndex)("ParameterName"))
            oFilterInfo.abOptimize(nIndex) = CBool(oRows(nIndex)("Optimize"))
            oFilterInfo.afDefParam(nIndex) = CSng(oRows(nIndex)("DefaultValue"))
            oFilterInfo.afMinParam(nIndex) = CSng(oRows(nIndex)("MinValue"))
            oFilterInfo.afMaxParam(nIndex) = CSng(oRows(nIndex)("MaxValue"))
            oFilterInfo.afIncParam(nIndex) = CSng(oRows(nIndex)("Increment"))
        Next nIndex
    End Sub
    ''' <summary>
    ''' Stores the long and short expressions. When a strategy name is given, each uncommented
    ''' expression is written as a script with a parameter header, without overwriting an existing
    ''' file, and its script object is created. Script names are the strategy name root plus the
    ''' filter name, made script-safe, with _Long or _Short. With an empty strategy, only the texts
    ''' are stored.
    ''' </summary>
    Private Sub LoadFilterConditions(ByRef oFilterInfo As TypeFilterInfo, ByVal oRows() As DataRow, ByVal sStrategy As String)
        Dim nIndex As Integer
        Dim sKey As String
        Dim sCondition As String
        Dim sInputParams As String
        Dim sFileRoot As String = NameRoot(sStrategy)

        'sKey = Filter Instance's Name + Long/Short.
        'bLong from row("bLong").

        If oRows Is Nothing OrElse oRows.Length = 0 Then Exit Sub

        sFileRoot = sFileRoot & CStr(oRows(0)("Name"))
        sFileRoot = CIDE.ScriptNameFix(sFileRoot).Trim
        For nIndex = 0 To oRows.Length - 1
            If CBool(oRows(nIndex)("bLong")) Then
                oFilterInfo.sLongCondition = CStr(oRows(nIndex)("Expression")).Trim
                sKey = sFileRoot & "_Long"
                sCondition = oFilterInfo.sLongCondition
                sInputParams = AddParametersIntoScript(oFilterInfo, sCondition)
                'Genereta the scripts and save
                If Not sStrategy Is Nothing AndAlso sStrategy.Length <> 0 Then
                    If Not sCondition.Trim.StartsWith("'") Then
                        oFilterInfo.sLongPath = SaveScript(sKey, sCondition, sInputParams, enumVBAScriptType.enuFilter, sStrategy, False, True)
                        oFilterInfo.oLongVBAFunc = New CVBAFilter(oFilterInfo.sLongPath)
                    End If
                End If
            Else
                oFilterInfo.sShortCondition = CStr(oRows(nIndex)("Expression")).Trim
                sKey = sFileRoot & "_Short"
                sCondition = oFilterInfo.sShortCondition
                sInputParams = AddParametersIntoScript(oFilterInfo, sCondition)
                'Genereta the scripts and save
                If Not sStrategy Is Nothing AndAlso sStrategy.Length <> 0 Then
                    If Not sCondition.Trim.StartsWith("'") Then
                        oFilterInfo.sShortPath = SaveScript(sKey, sCondition, sInputParams, enumVBAScriptType.enuFilter, sStrategy, False, False)
                        oFilterInfo.oShortVBAFunc = New CVBAFilter(oFilterInfo.sShortPath)
                    End If
                End If
            End If
        Next nIndex
    End Sub

    ''' <summary>
    ''' Writes the keys that ApplySettings reads, including the settings date; stops, the reversing
    ''' flag and the metric go through ctlOptimizationMetrics.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)

        oIni.SaveData("General", "FilterMethod", CInt(mnFilterMethod))
        oIni.SaveData("General", "FilterPct", mfFilterPct)
        oIni.SaveData("General", "Symbol", msSymbol)
        oIni.SaveData("General", "TimeFrame", mnTimeframe)
        oIni.SaveData("General", "HigherTimeframesMethod", CInt(mnHigherTimeframesMethod))
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Builds the script header that declares each parameter with its default, one line per
    ''' parameter, always using "." as the decimal separator whatever the user's culture. For
    ''' example, Periods with default 14.5 gives #Param "Periods", 14.5. Returns Nothing when the
    ''' filter has no parameters.
    ''' </summary>
    Private Function AddParametersIntoScript(ByVal tFilterInfo As TypeFilterInfo, ByVal sScript As String) As String
        Dim nNum As Integer
        Dim sParamsList As String = Nothing
        Dim cSymbol As String = """"

        Dim culInfo As CultureInfo
        culInfo = New CultureInfo("en-US")
        culInfo.NumberFormat.NumberDecimalSeparator = "."

        For nNum = 0 To tFilterInfo.nNumParameter - 1
            sParamsList = sParamsList & "#Param " & cSymbol & tFilterInfo.asParamNames(nNum) & cSymbol & ", " & tFilterInfo.afDefParam(nNum).ToString(culInfo) & vbCrLf
        Next nNum
        Return sParamsList
    End Function
#End Region
#Region "Filter_ParameterCheck"
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sEH As String = String.Empty
            Try
                VBAScriptNotifyName = Name()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority
        Get
            Dim sEH As String = String.Empty
            Try
                VBAScriptNotifyPriority = enumNotifyPriority.enuMedium
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Recompiles once when a deleted float or boolean function is called by an enabled filter. The
    ''' function name is the text after the first dot of the ProgID, and a call is recognised by the
    ''' name followed by "(" appearing in either condition, compared case-insensitively.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sEH As String = String.Empty
        Dim oFilterInfo As TypeFilterInfo
        Dim sFunctionName As String
        Try
            sFunctionName = Nothing
            If nType = enumVBAScriptType.enuFloatFunc OrElse nType = enumVBAScriptType.enuBoolFunc Then
                If Not mcolFilters Is Nothing Then
                    If sProgID.IndexOf(".") <> -1 Then
                        sFunctionName = sProgID.Substring(sProgID.IndexOf("."c) + 1)
                    End If

                    For Each oFilterInfo In mcolFilters
                        'Strategy blocks
                        'Extract the function name and compare
                        If Not sFunctionName Is Nothing AndAlso sFunctionName.Length > 0 AndAlso oFilterInfo.bEnabled AndAlso _
                            (InStr(oFilterInfo.sLongCondition, sFunctionName & "(", CompareMethod.Text) > 0 OrElse _
                            InStr(oFilterInfo.sShortCondition, sFunctionName & "(", CompareMethod.Text) > 0) Then
                            Compile()
                            Exit Sub
                        End If
                    Next
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same test for a batch of changed scripts. The settings date is renewed first on every call,
    ''' and the first match triggers one recompile and ends the method.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sEH As String = String.Empty
        Dim oFilterInfo As TypeFilterInfo
        Dim nIndex As Integer
        Dim sFunctionName As String
        Try
            sFunctionName = Nothing

            mdSettingsDate = Now

            If Not mcolFilters Is Nothing Then
                For nIndex = 0 To asProgID.Length - 1
                    If CInt(anType.GetValue(nIndex)) = enumVBAScriptType.enuFloatFunc OrElse CInt(anType.GetValue(nIndex)) = enumVBAScriptType.enuBoolFunc Then
                        If CStr(asProgID.GetValue(nIndex)).IndexOf(".") <> -1 Then
                            sFunctionName = CStr(asProgID.GetValue(nIndex)).Substring(CStr(asProgID.GetValue(nIndex)).IndexOf(".") + 1)
                        End If

                        For Each oFilterInfo In mcolFilters
                            'Strategy blocks
                            'Extract the function name and compare
                            If Not sFunctionName Is Nothing AndAlso sFunctionName.Length > 0 AndAlso oFilterInfo.bEnabled AndAlso _
                                (InStr(oFilterInfo.sLongCondition, sFunctionName & "(", CompareMethod.Text) > 0 OrElse _
                                InStr(oFilterInfo.sShortCondition, sFunctionName & "(", CompareMethod.Text) > 0) Then
                                Compile()
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()

    End Sub
#End Region
#Region "Filters_SmallUtility"
    ''' <summary>
    ''' Checks a number against the largest Single or Integer value. For example, 3E+9 passes as
    ''' Single but fails as Integer.
    ''' </summary>
    Friend Shared Function CheckLimitsOfParameters(ByVal fDataValue As Double, ByVal bSingle As Boolean) As Boolean
        If bSingle AndAlso fDataValue < Single.MaxValue Then
            Return True
        ElseIf Not bSingle AndAlso fDataValue < Integer.MaxValue Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Checks a decimal string by the length of its integer part: fewer than 38 characters for
    ''' Single, fewer than 10 for Integer. Example: 12345678901.5 has an 11-digit integer part and
    ''' fails as Integer. A leading minus sign counts toward the length.
    ''' </summary>
    Friend Shared Function CheckLimitsOfParameters(ByVal sDataValue As String, ByVal bSingle As Boolean) As Boolean
        Dim sIntegermPart As String 'Get the interger part before ".".
        Dim nMaxLength As Integer
        Dim nDotIndex As Integer

        If bSingle Then
            nMaxLength = 38
        Else
            nMaxLength = 10
        End If
        nDotIndex = sDataValue.IndexOf(".")
        If nDotIndex < 0 Then
            sIntegermPart = sDataValue
        Else
            sIntegermPart = sDataValue.Substring(0, nDotIndex)
        End If

        If sIntegermPart.Length < nMaxLength Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes a filter script and registers it in the global path list. Line breaks become spaces;
    ''' an uncommented single comparison is rewritten by GetFullScriptWithPlot to plot both sides. A
    ''' script not made plottable gets "Return " prepended unless it already starts with Return, and
    ''' the parameter header goes in front. Returns Nothing for an empty script, else the trimmed
    ''' saved path.
    ''' </summary>
    Friend Shared Function SaveScript(ByVal sFullName As String, ByVal sScript As String, ByVal sParamsCode As String, _
                                      ByVal nType As EldeLin.enumVBAScriptType, ByVal sStrategy As String, _
                                      ByVal bOverWrite As Boolean, ByVal bLong As Boolean) As String
        Dim bPlottable As Boolean = False

        If sScript Is Nothing OrElse sScript.Length = 0 Then Return Nothing
        sScript = sScript.Replace(vbCrLf, " ").Trim
        If Not sScript.StartsWith("'") Then sScript = GetFullScriptWithPlot(sScript, bLong, bPlottable)
        If Not bPlottable AndAlso InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
            sScript = "Return " & sScript
        End If
        sScript = sParamsCode & sScript

        Dim fullpath As String = CIDE.SaveScript(nType, sStrategy, sFullName, sScript, bOverWrite)

        UpdateFilterPathCollection(fullpath)

        Return fullpath.Trim
    End Function

    ''' <summary>
    ''' Registers a path under VBAFilter plus its file name without extension; an existing entry
    ''' with that name is kept.
    ''' </summary>
    Friend Shared Sub UpdateFilterPathCollection(ByVal sPath As String)
        If Not sPath Is Nothing Then
            Dim sName As String = "VBAFilter." & IO.Path.GetFileNameWithoutExtension(sPath)
            If Not gcolAllfiltersPath.ContainsKey(sName) Then
                gcolAllfiltersPath.Add(sName, sPath)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the global path list without the entries whose path contains the strategy name
    ''' between underscores (strategy level), or contains either the strategy or the block name
    ''' between underscores (block level), compared case-insensitively. Empty names leave the list
    ''' untouched.
    ''' </summary>
    Friend Shared Sub CleanPartCollection(ByVal sStrategy As String, ByVal sBlock As String, ByVal bStrategyLevel As Boolean)
        Dim colTemp As SortedList = CType(gcolAllfiltersPath.Clone, SortedList)
        Dim sValue As String
        Dim nIndex As Integer

        'remove the files from current strategy and block.
        If bStrategyLevel Then
            If Not sStrategy Is Nothing AndAlso sStrategy.Length <> 0 Then
                gcolAllfiltersPath.Clear()
                For nIndex = 0 To colTemp.Count - 1
                    sValue = CStr(colTemp.GetByIndex(nIndex))
                    If InStr(sValue, "_" & sStrategy & "_", CompareMethod.Text) <= 0 Then
                        gcolAllfiltersPath.Add(colTemp.GetKey(nIndex), colTemp.GetByIndex(nIndex))
                    End If
                Next
            End If
        End If

        If Not bStrategyLevel Then
            If Not sStrategy Is Nothing AndAlso sStrategy.Length <> 0 _
                AndAlso Not sBlock Is Nothing AndAlso sBlock.Length <> 0 Then
                gcolAllfiltersPath.Clear()
                For nIndex = 0 To colTemp.Count - 1
                    sValue = CStr(colTemp.GetByIndex(nIndex))
                    If InStr(sValue, "_" & sStrategy & "_", CompareMethod.Text) <= 0 AndAlso InStr(sValue, "_" & sBlock & "_", CompareMethod.Text) <= 0 Then
                        gcolAllfiltersPath.Add(colTemp.GetKey(nIndex), colTemp.GetByIndex(nIndex))
                    End If
                Next
            End If
        End If
    End Sub
    '@2006 R1A
    Friend Shared Sub CleanPartCollection(ByVal sNameRoot As String)
        ' Rebuilds the global path list without the entries whose path contains the given root
        ' wrapped in underscores, compared case-insensitively; an empty root changes nothing.
        Dim colTemp As SortedList = CType(gcolAllfiltersPath.Clone, SortedList)
        Dim nIndex As Integer

        If Not sNameRoot Is Nothing AndAlso sNameRoot.Length <> 0 Then
            gcolAllfiltersPath.Clear()
            For nIndex = 0 To colTemp.Count - 1
                If InStr(CStr(colTemp.GetByIndex(nIndex)), "_" & sNameRoot & "_", CompareMethod.Text) <= 0 Then
                    gcolAllfiltersPath.Add(colTemp.GetKey(nIndex), colTemp.GetByIndex(nIndex))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks backwards, so RemoveAt does not shift entries not yet visited, and removes each path
    ''' under the name root that also contains the name of any reported script error.
    ''' </summary>
    Friend Shared Sub CleanPartCollection(ByVal tErrors() As VBAErrorMsg, ByVal sNameRoot As String)
        Dim nTempIndex As Integer
        Dim nIndex As Integer
        Dim sValue As String

        If sNameRoot Is Nothing OrElse sNameRoot.Length = 0 OrElse tErrors Is Nothing Then Exit Sub
        For nTempIndex = gcolAllfiltersPath.Count - 1 To 0 Step -1
            sValue = CStr(gcolAllfiltersPath.GetByIndex(nTempIndex))
            If InStr(sValue, "_" & sNameRoot & "_", CompareMethod.Text) > 0 Then
                For nIndex = 0 To tErrors.Length - 1
                    If InStr(sValue, tErrors(nIndex).sName, CompareMethod.Text) > 0 Then
                        gcolAllfiltersPath.RemoveAt(nTempIndex)
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Prefix shared by this block's script names: the strategy file name and unique ID between
    ''' underscores. For example, a path ending in Alpha.ots with ID F1 gives _Alpha_F1_.
    ''' </summary>
    Private Function NameRoot(ByVal sPath As String) As String 'Repeated code in clockp.vb
        ' Create name root from path:
        Return "_" & IO.Path.GetFileNameWithoutExtension(sPath) & "_" & msUniqueID & "_"
    End Function

    ''' <summary>
    ''' Rewrites a single comparison so both sides are plotted. Each side is assigned to a
    ''' temporary, the temporaries are plotted green for long or red for short, and the comparison
    ''' then returns using the temporaries. Scripts containing a logical operator, or whose
    ''' relational split does not give exactly two sides, come back unchanged with bPlottable False.
    ''' A trailing comment is cut off first. Errors are logged with the last label reached and
    ''' rethrown as a CException.
    ''' </summary>
    Private Shared Function GetFullScriptWithPlot(ByVal sScript As String, ByVal bLong As Boolean, ByRef bPlottable As Boolean) As String
        Dim anCoor() As String
        Dim nLabel As Integer
        Dim sOut As String = ""
        Dim sComment As String
        Dim sParams As String
        Dim anLEq() As String = {"AndAlso", "OrElse", "Or", "And", "Xor", "Not"}

        Try
            bPlottable = True
            '2006 R1 If the condition contains other relational expression except <>,=,<,> and its combination, like Cross, OR, AND, NOT..., error should be popup
            If CParserUtils.IndexOfAnyInString(sScript, anLEq, True) <> -1 Then
                bPlottable = False
                Return sScript
            End If

            nLabel = 1
            If sScript.IndexOf("'"c) <> -1 Then
                sComment = sScript.Substring(sScript.IndexOf("'"c))
                sScript = Left(sScript, sScript.IndexOf("'"c))
            End If
            sParams = CParserUtils.GetRelationalPiece(sScript)
            nLabel = 2
            ' GetRelationalPiece is expected to return the two sides joined by "|"; any other
            ' count of pieces leaves the script unplotted.
            anCoor = sParams.Split("|"c)
            If anCoor.Length <> 2 Then
                bPlottable = False
                Return sScript
            End If
            nLabel = 3
            ' MoveLongestFnFront reorders the two sides before the replacements below.
            anCoor = CParserUtils.MoveLongestFnFront(anCoor)
            Dim ptemp1 As String = "_NATempArr1"
            nLabel = 4
            sOut = "Dim " & ptemp1 & " As Single" & vbCrLf
            Dim ptemp2 As String = "_NATempArr2"
            sOut = sOut & "Dim " & ptemp2 & " As Single" & vbCrLf
            sOut = sOut & ptemp1 & " = " & anCoor(0) & vbCrLf
            sOut = sOut & ptemp2 & " = " & anCoor(1) & vbCrLf
            nLabel = 5
            If bLong Then
                sOut = sOut & "Plot(""1"", " & ptemp1 & ", Green)" & vbCrLf
                sOut = sOut & "Plot(""2"", " & ptemp2 & ", Green)" & vbCrLf
            Else
                sOut = sOut & "Plot(""1"", " & ptemp1 & ", Red)" & vbCrLf
                sOut = sOut & "Plot(""2"", " & ptemp2 & ", Red)" & vbCrLf
            End If
            ' ReplaceStringWith substitutes each side's text with its temporary. If the sides were
            ' RSI(Periods) and 70, the script ends as Return _NATempArr1 > _NATempArr2 after the
            ' two Plot lines.
            sScript = CParserUtils.ReplaceStringWith(sScript, anCoor(0).Trim, ptemp1)
            sScript = CParserUtils.ReplaceStringWith(sScript, anCoor(1).Trim, ptemp2)
            sOut = sOut & "Return " & sScript
            Return sOut

        Catch ex As Exception
            modOTError.Log("GetFullScriptPlot: label is " & nLabel & ", script is " & sOut & ", message is " & ex.Message)
            Throw New CException(Err.Number, Err.Description, ex)
        Finally
            If Not Err.Number = 0 Then
                modOTError.Log("GetFullScriptPlot: label is " & nLabel & ", script is " & sScript & " and parserd code is " & sOut)
            End If
        End Try
    End Function
#End Region

    Friend Shared Function LoadParamsNameWithDefaultValues(ByVal oRow() As DataRow) As FilterParameters()
        Return LoadParamsNameWithDefaultValues(oRow, False)
    End Function
    ''' <summary>
    ''' Reads parameter names and defaults from parameter rows, optionally making the names
    ''' script-safe; Nothing or empty input gives Nothing.
    ''' </summary>
    Friend Shared Function LoadParamsNameWithDefaultValues(ByVal oRow() As DataRow, ByVal bFixName As Boolean) As FilterParameters()
        If oRow Is Nothing OrElse oRow.Length = 0 Then Return Nothing
        Dim nNum As Integer

        Dim oRet(oRow.Length - 1) As FilterParameters
        For nNum = 0 To oRow.Length - 1
            If bFixName Then
                oRet(nNum) = New FilterParameters(CIDE.ScriptNameFix(CStr(oRow(nNum)("ParameterName"))).Trim)
            Else
                oRet(nNum) = New FilterParameters(CStr(oRow(nNum)("ParameterName")).Trim)
            End If
            oRet(nNum).fDefault = CSng(oRow(nNum)("DefaultValue"))
        Next nNum
        Return oRet
    End Function

    ''' <summary>
    ''' Same as above, built from parallel arrays; only the name and default are set, and the other
    ''' fields stay zero.
    ''' </summary>
    Private Function LoadParamsNameWithDefaultValuesEx(ByVal nNumParams As Integer, ByVal asNames() As String, ByVal afDefaultValues() As Single, ByVal bFixName As Boolean) As FilterParameters()
        If nNumParams = 0 Then Return Nothing
        Dim nNum As Integer

        Dim oRet(nNumParams - 1) As FilterParameters
        For nNum = 0 To nNumParams - 1
            If bFixName Then
                oRet(nNum) = New FilterParameters(CIDE.ScriptNameFix(asNames(nNum)).Trim)
            Else
                oRet(nNum) = New FilterParameters(asNames(nNum).Trim)
            End If
            oRet(nNum).fDefault = afDefaultValues(nNum)
        Next nNum
        Return oRet
    End Function
    '@2006 R1
    Friend Shared Function AddParametersIntoScript(ByVal atParams() As FilterParameters, ByVal sScript As String) As String
        ' Header builder for a parameter list, in the same format as the instance overload;
        ' Nothing gives Nothing and an empty list gives an empty string.
        Dim sParamsList As String = ""
        Dim cSymbol As String = """"
        Dim nNum As Integer

        Dim culInfo As CultureInfo
        culInfo = New CultureInfo("en-US")
        culInfo.NumberFormat.NumberDecimalSeparator = "."

        If atParams Is Nothing Then Return Nothing
        For nNum = 0 To atParams.Length - 1
            sParamsList = sParamsList & "#Param " & cSymbol & atParams(nNum).sName & cSymbol & ", " & atParams(nNum).fDefault.ToString(culInfo) & vbCrLf
        Next nNum
        Return sParamsList
    End Function
    ''' <summary>
    ''' Validates a parameter sweep for the editor. A zero increment is refused with a message.
    ''' Otherwise the loop count, the absolute difference of max and min divided by the increment,
    ''' is checked, and the user must confirm at ITERATION loops or more. Example: 0 to 100 step
    ''' 0.05 gives 2000 and asks; step 1 gives 100 and passes. A count too large for an Integer is
    ''' shown as Integer.MaxValue.
    ''' </summary>
    Friend Shared Function CheckIterations(ByVal fMax As Single, ByVal fMin As Single, ByVal fInc As Single) As Boolean
        Dim nLoops As Integer
        Dim bExceed As Boolean
        Dim fResult As Single
        If fInc = 0 Then
            MsgBox(modLocalize.TL("There will be infinite iterations, please give a valid increment value?"), MsgBoxStyle.Exclamation, modLocalize.TL("Infinite iterations"))
            Return False
        End If
        fResult = Math.Abs(fMax - fMin) / fInc
        If Not CheckLimitsOfParameters(fResult, False) Then
            nLoops = Integer.MaxValue
            bExceed = True
        Else
            nLoops = CInt(fResult)
            If nLoops >= ITERATION Then
                bExceed = True
            Else
                bExceed = False
            End If
        End If
        If bExceed AndAlso MsgBox(modLocalize.TL("There will be over %1 times of iterations, do you still want to do it?", nLoops), MsgBoxStyle.YesNo, modLocalize.TL("Too many iterations")) = MsgBoxResult.No Then
            Return False
        Else
            Return True
        End If
    End Function
    '@2006 R1A
    Private Sub AlterConditionField(ByVal oConn As CADOConnection)
        Dim sSQL As String = "ALTER TABLE " & msUniqueID & "_Conditions06 ALTER COLUMN Expression MEMO"
        oConn.ExecuteNonQuery(sSQL)
    End Sub
    ''' <summary>
    ''' Seeds the older tables with a disabled filter for each known indicator not yet present. Each
    ''' gets four fixed sample conditions and one parameter row per parameter that is neither a plot
    ''' nor an enumeration. All three tables are then written to the older table set.
    ''' </summary>
    Private Sub CreateTests(ByVal dtFilters As DataTable, ByVal dtConditions As DataTable, ByVal dtParams As DataTable, ByVal oConn As CADOConnection)
        Dim sSQL As String
        Dim oFilter As CIndicatorBase
        Dim oRowFilters As DataRow
        Dim oRowParams As DataRow
        Dim oRowConditions As DataRow
        Dim nIndi As Integer
        Dim nParam As Integer

        'Copy all the indicators into the filters if the filter data does not exist
        For nIndi = 0 To gcolAllIndicators.Count - 1
            If dtFilters.Rows.Find(CStr(gcolAllIndicators.GetKey(nIndi))) Is Nothing Then
                oFilter = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators.GetByIndex(nIndi)))
                'Add the filter name to filters table
                oRowFilters = dtFilters.NewRow
                oRowFilters("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowFilters("Filter") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowFilters("Enabled") = False
                oRowFilters("Optimize") = False
                dtFilters.Rows.Add(oRowFilters)
                'Add the conditions into the conditions table
                oRowConditions = dtConditions.NewRow
                oRowConditions("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowConditions("ConditionNum") = 0
                oRowConditions("bLong") = True
                oRowConditions("Indicator") = "Indicator"
                oRowConditions("Operator") = ">"
                oRowConditions("Value") = "High Price"
                oRowConditions("ValueFloat") = 0
                oRowConditions("NumBarsAgo") = 0
                oRowConditions("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRowConditions)
                oRowConditions = dtConditions.NewRow
                oRowConditions("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowConditions("ConditionNum") = 0
                oRowConditions("bLong") = False
                oRowConditions("Indicator") = "Indicator"
                oRowConditions("Operator") = "<"
                oRowConditions("Value") = "Close Price"
                oRowConditions("ValueFloat") = 0
                oRowConditions("NumBarsAgo") = 0
                oRowConditions("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRowConditions)
                oRowConditions = dtConditions.NewRow
                oRowConditions("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowConditions("ConditionNum") = 1
                oRowConditions("bLong") = True
                oRowConditions("Indicator") = "Indicator"
                oRowConditions("Operator") = ">"
                oRowConditions("Value") = "Float"
                oRowConditions("ValueFloat") = 20
                oRowConditions("NumBarsAgo") = 0
                oRowConditions("IndicatorFloat") = 0
                dtConditions.Rows.Add(oRowConditions)
                oRowConditions = dtConditions.NewRow
                oRowConditions("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                oRowConditions("ConditionNum") = 1
                oRowConditions("bLong") = False
                oRowConditions("Indicator") = "Float"
                oRowConditions("Operator") = "<"
                oRowConditions("Value") = "Indicator"
                oRowConditions("ValueFloat") = 0
                oRowConditions("NumBarsAgo") = 1
                oRowConditions("IndicatorFloat") = 50
                dtConditions.Rows.Add(oRowConditions)
                'Add the parameters into the paameters table
                For nParam = 0 To oFilter.NumParameters - 1
                    If oFilter.ParameterType(nParam) <> enuParamType.enuParamTypePlot AndAlso oFilter.ParameterType(nParam) <> enuParamType.enuParamTypeEnum Then
                        oRowParams = dtParams.NewRow
                        oRowParams("Name") = CStr(gcolAllIndicators.GetKey(nIndi))
                        oRowParams("Parameter") = nParam
                        oRowParams("ParameterName") = oFilter.ParameterName(nParam)
                        oRowParams("Optimize") = oFilter.ParameterOptimized(nParam)
                        oRowParams("MinValue") = oFilter.ParameterMinValue(nParam)
                        oRowParams("MaxValue") = oFilter.ParameterMaxValue(nParam)
                        oRowParams("Increment") = oFilter.ParameterIncrementValue(nParam)
                        oRowParams("DefaultValue") = oFilter.ParameterFixedValue(nParam)
                        dtParams.Rows.Add(oRowParams)
                    End If
                Next nParam
            End If
        Next nIndi
        sSQL = "SELECT * FROM [" & msUniqueID & "_Filters]" & " ORDER BY Name ASC"
        oConn.Update(dtFilters, sSQL)
        sSQL = "SELECT * FROM [" & msUniqueID & "_Conditions]" & " ORDER BY Name ASC"
        oConn.Update(dtConditions, sSQL)
        sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters]" & " ORDER BY Name ASC"
        oConn.Update(dtParams, sSQL)
    End Sub

    ''' <summary>
    ''' Handler for the editor's rename event. The renamed filter is rebuilt under the new name,
    ''' with its script paths changed from _old_ to _new_, and fresh script objects are created for
    ''' the sides that had one. The old objects are disposed and the entry is re-keyed at the end of
    ''' the collection. Names compare case-insensitively, and only the first match is renamed.
    ''' </summary>
    Private Sub UpdateVBAFunctionName(ByVal sOldName As String, ByVal sNewName As String)
        Dim sEH As String = String.Empty
        Try
            '@Ver626 ADD

            Dim nNum As Integer
            Dim atTempStruct As TypeFilterInfo
            Dim atNewFilter As TypeFilterInfo

            sOldName = sOldName.Trim
            sNewName = sNewName.Trim
            For nNum = 1 To mcolFilters.Count
                atTempStruct = DirectCast(mcolFilters.Item(nNum), TypeFilterInfo)
                If StrComp(atTempStruct.sName, sOldName, CompareMethod.Text) = 0 Then
                    atNewFilter = New TypeFilterInfo(sNewName)
                    CBlockFilter.TypeFilterInfo.CopyFilter(atTempStruct, atNewFilter, False)
                    If Not atNewFilter.sLongPath Is Nothing AndAlso atNewFilter.sLongPath.Length <> 0 Then
                        atNewFilter.sLongPath = atNewFilter.sLongPath.Replace("_" & sOldName & "_", "_" & sNewName & "_")
                    End If
                    If Not atNewFilter.sShortPath Is Nothing AndAlso atNewFilter.sShortPath.Length <> 0 Then
                        atNewFilter.sShortPath = atNewFilter.sShortPath.Replace("_" & sOldName & "_", "_" & sNewName & "_")
                    End If
                    If atTempStruct.oLongVBAFunc IsNot Nothing Then atNewFilter.oLongVBAFunc = New CVBAFilter(atNewFilter.sLongPath)
                    If atTempStruct.oShortVBAFunc IsNot Nothing Then atNewFilter.oShortVBAFunc = New CVBAFilter(atNewFilter.sShortPath)
                    CleanVBAObjs(atTempStruct)
                    mcolFilters.Remove(atTempStruct.sName)
                    mcolFilters.Add(atNewFilter, atNewFilter.sName)
                    Exit For
                End If
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Orders parameter rows by ParameterName, case-insensitively, so LoadFilterParameters fills
    ''' its arrays in a fixed order.
    ''' </summary>
    Friend Class ParameterComparator : Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return StrComp(CStr(CType(x, DataRow)("ParameterName")), CStr(CType(y, DataRow)("ParameterName")), CompareMethod.Text)
        End Function
    End Class
End Class
