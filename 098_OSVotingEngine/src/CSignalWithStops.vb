Imports EldeLin

''' <summary>
''' Besides drawing itself, the class acts as IOTGraphManager for child graphs it owns (AddGraph
''' passes Me as their manager) and as IOTVBAScriptNotify, so that script notifications re-run the
''' stops table reconciliation.
''' </summary>
Public Class CSignalWithStops
    Inherits CGraphBase
    Implements IOTGraphManager
    Implements IOTVBAScriptNotify

    ''' <summary>
    ''' Half-size in device units of the square grab boxes drawn on each vertex, and the hit radius
    ''' DoSelection uses for them; MouseMove also keeps vertices at least 2 * BOX_DIM = 6 units
    ''' apart.
    ''' </summary>
    Private Const BOX_DIM As Short = 3
    ''' <summary>
    ''' Settings blobs with this version lack the EntryCalcOption column, which LoadSettings adds to
    ''' the stops table when it reads one.
    ''' </summary>
    Private Const VERSION_1 As Short = 1
    ''' <summary>
    ''' Stamped into every blob SaveSettings writes, so reloaded blobs skip the version-1 column
    ''' upgrade.
    ''' </summary>
    Private Const CURRENT_VERSION As Short = 2

    ''' <summary>
    ''' Marker height divided by base width; CalcDeviceCoords and MouseMove both use it, so a base
    ''' 20 units wide gives a height of 24.
    ''' </summary>
    Private Const SIG_RATIO As Single = 1.2

    ''' <summary>
    ''' Which part of the marker a mouse press landed on: one of the three vertex grab boxes, the
    ''' body, or nothing. MouseMove uses it to choose whether a drag reshapes or moves the marker.
    ''' </summary>
    Private Enum enuSelect As Integer
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectPoint3 = 3
        enuSelectAll = 4
    End Enum

    ''' <summary>
    ''' Property IDs accepted by GetProperties and SetProperties alongside the enuGraphProp IDs;
    ''' both enums share one Short ID space in those Select statements.
    ''' </summary>
    Public Enum enuSignalProp
        enuSignal = 0
        enuDate1 = 1
        enuPrice1 = 2
        enuWidth = 3
        enuNoClip = 4
        enuReal = 5
        enuTag = 6
    End Enum

    ''' <summary>
    ''' moPicture is the drawing surface and coordinate converter for every paint and hit test;
    ''' moGraphManager is the outside manager that creates and deletes the system plot the stops
    ''' draw into.
    ''' </summary>
    Private moPicture As IOTPicture
    Private moGraphManager As IOTGraphManager

    ''' <summary>
    ''' True from a left-button press on the marker until MouseUp. While it is set, Draw keeps the
    ''' device coordinates that MouseMove edits instead of recomputing them, and drawing uses the
    ''' XOR pen.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Part grabbed at MouseDown, cleared to enuSelectNone by MouseUp.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean

    ''' <summary>
    ''' False until the marker has a position. The first left click places it, SetSettings and the
    ''' enuReal property set it, and Initialize clears it when the saved date equals
    ''' Date.FromOADate(0). DoSelection treats an unplaced marker as hit everywhere.
    ''' </summary>
    Private mbRealSignal As Boolean

    '
    ' Object coordinates
    '
    Private mfX1 As Single
    ''' <summary>
    ''' Apex position in user coordinates: mfX1 is the TBO x position (rounded to a whole value on
    ''' MouseUp) and mfY1 the price. Both are the source for the device vertices below.
    ''' </summary>
    Private mfY1 As Single
    ''' <summary>
    ''' Chart zone found under the last MouseDown; Draw falls back to the price plot when it is
    ''' enuChartZoneNone.
    ''' </summary>
    Private mPlotArea As enuPCDChartZone
    '
    ' Device coordinates
    '
    Private mfDevX1 As Single
    Private mfDevY1 As Single
    Private mfDevX2 As Single
    Private mfDevY2 As Single
    Private mfDevX3 As Single
    Private mfDevY3 As Single

    '
    ' Variables used to save original values (used during mouse move events)
    '
    Private mfX1Orig As Single
    ''' <summary>
    ''' Apex and width captured at MouseDown, so MouseUp can tell whether a drag changed anything
    ''' before notifying the picture.
    ''' </summary>
    Private mfY1Orig As Single
    Private mfWidthOrig As Single

    '
    ' Used during mouse events
    '
    Private mfX As Single
    ''' <summary>
    ''' Cursor position in user coordinates at the previous mouse event. A whole-body drag adds the
    ''' difference from it to the apex, so each move applies only its own increment.
    ''' </summary>
    Private mfY As Single

    ''' <summary>
    ''' Last view origin and size passed to Draw or MouseDown.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Persisted signal state. dX1 and fY1 here are updated from mfX1 and mfY1 only by GetSettings,
    ''' while fWidth is edited directly by the mouse code.
    ''' </summary>
    Private mtSettings As TypeSignalSettings

    ''' <summary>
    ''' Enabled stops built by InitStops, keyed by stop name. Each entry is a CStopsInfo holding the
    ''' stop object, its parameters and the signals RunStops produced for it.
    ''' </summary>
    Private mcolStops As SortedList
    ''' <summary>
    ''' System plot the stops draw into; DrawStops creates it on first use, and DeleteStopsPlots and
    ''' TerminateStops release it through moGraphManager.
    ''' </summary>
    Private moPlot As CSystemPlotExBase

    ''' <summary>
    ''' Stops configuration (one row per stop, key Stop) and its parameters (key Stop plus Parameter
    ''' index); mdsData holds them once they are related.
    ''' </summary>
    Private mdtStops As DataTable
    Private mdtParameters As DataTable
    Private mdsData As DataSet
    ''' <summary>
    ''' Child graphs keyed by the integer tag AddGraph assigns; mnGraphKey is the next tag to hand
    ''' out.
    ''' </summary>
    Private mcolGraphs As SortedList
    Private mnGraphKey As Integer
    Private Shared mbUpdateFlag As Boolean
    Private mnVBAScriptUniqueID As Integer

    ''' <summary>
    ''' Registers a child graph. The graph is tagged with the next key and stored under the tag it
    ''' reports back, then put on the requested chart zone and initialized with this object as its
    ''' manager. Keys go 0, 1, 2 and so on until DeleteGraph(Nothing) resets the counter.
    ''' </summary>
    Public Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        Dim sDesc As String = String.Empty

        Try
            oGraph.SetTag(mnGraphKey)

            mnGraphKey += 1
            mcolGraphs.Add(oGraph.GetTag(), oGraph)

            oGraph.GraphScale = nChartZone
            oGraph.Initialize(moPicture, Me, moDP)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one child graph, or every child graph when passed Nothing. The single case
    ''' terminates the graph and removes it by its tag; the Nothing case terminates all of them,
    ''' replaces the list and restarts tag numbering at 0.
    ''' </summary>
    Public Sub DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        Dim sDesc As String = String.Empty

        Try
            Dim oGraphLocal As IOTGraph

            If oGraph Is Nothing Then
                For Each oGraphLocal In mcolGraphs.Values
                    oGraphLocal.Terminate()
                Next

                mcolGraphs = New SortedList
                mnGraphKey = 0
            Else
                oGraphLocal = oGraph
                oGraphLocal.Terminate()
                mcolGraphs.Remove(oGraphLocal.GetTag)
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public ReadOnly Property OTPicture() As EldeLin.IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Dim sDesc As String = String.Empty

            Try
                OTPicture = moPicture
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    Public Function CreateSystemPlot(ByVal oDP As EldeLin.IOTDP, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As EldeLin.enuPlotType, _
        ByVal sProgId As String, ByVal oChild As Object) As EldeLin.IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        Dim sDesc As String = String.Empty

        Try
            Throw New NotImplementedException("IOTGraphManager_CreateSystemPlot: not implemented.")
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    Public Sub DeleteSystemPlot(ByVal oSystemPlot As EldeLin.IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Dim sDesc As String = String.Empty

        Try
            Throw New NotImplementedException("IOTGraphManager_DeleteSystemPlot: not implemented.")
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public Property GraphMode() As EldeLin.enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Dim sDesc As String = String.Empty

            Try
                Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuPCDGraphMode)
            Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
        End Set
    End Property

    Public ReadOnly Property SelectedGraph() As EldeLin.IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Dim sDesc As String = String.Empty

            Try
                Throw New NotImplementedException("IOTGraphManager_SelectedGraph: not implemented.")
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    Private Function IOTGraphManager_DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Throw New NotImplementedException("IOTGraphManager_DoubleClick: not implemented.")
    End Function

    Private Function IOTGraphManager_KeyDown(ByVal nKeyCode As Short, ByVal nShift As EldeLin.enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
        Throw New NotImplementedException("IOTGraphManager_KeyDown: not implemented.")
    End Function

    Private Function IOTGraphManager_MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Throw New NotImplementedException("IOTGraphManager_MouseDown: not implemented.")
    End Function

    Private Function IOTGraphManager_MouseMove(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Throw New NotImplementedException("IOTGraphManager_MouseMove: not implemented.")
    End Function

    Private Function IOTGraphManager_MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Throw New NotImplementedException("IOTGraphManager_MouseUp: not implemented.")
    End Function

    ''' <summary>
    ''' Binds the picture, the outside graph manager and moDP, then prepares the stops. An unplaced
    ''' marker builds its stops tables (from the picture's default signal settings when there are
    ''' any, otherwise as empty tables), reconciles and initializes them, and records the current
    ''' data periodicity, compression and exchange. A placed marker instead restores its apex from
    ''' the saved date and runs its stops.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sDesc As String = String.Empty

        Try
            moPicture = oPicture
            moGraphManager = oGraphManager

            moDP = oDP

            ' Without moDP no date or TBO conversion is possible, so the marker stays bound but
            ' unconfigured.
            If moDP Is Nothing Then Exit Sub

            If Not mbRealSignal Then
                Dim abySettings As Object
                Dim bDeleteStopsTable As Boolean

                ' Default settings supply only the stops and parameters tables; SetDefaultSettings
                ' discards the rest of the blob. bDeleteStopsTable stays False, so UpdateStops
                ' reconciles those tables instead of refilling them.
                If moPicture.GetDefaultSettings(enuGraphType.enuGraphTypeSignal, abySettings) Then
                    SetDefaultSettings(CType(abySettings, Byte()))
                Else
                    ' CreateAllTables returns True only when it has just built the stops table's
                    ' columns, which makes UpdateStops fill that table with every registered stop
                    ' and enable the default ones.
                    bDeleteStopsTable = CreateAllTables()
                End If

                '
                ' Must call UpdateStops() before stops are initialized
                '
                UpdateStops(bDeleteStopsTable)
                '
                ' Initialize stops (will load them in order to draw them)
                '
                InitStops(True)

                ' These overwrite whatever periodicity, compression and exchange the loaded
                ' settings held, so the marker follows the data it is bound to.
                mtSettings.nPeriodicity = moDP.Periodicity
                mtSettings.nCompression = moDP.Compression

                mtSettings.sTPExchange = moDP.TradePeriodPC.Exchange

                mtSettings.bShowAcrossTimeframes = False
            Else
                ' A placed marker whose saved date equals Date.FromOADate(0) has no usable
                ' position and is demoted to unplaced; otherwise the apex is converted from its
                ' saved date and price.
                If mtSettings.dX1 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(mtSettings.dX1)
                    mfY1 = mtSettings.fY1
                Else
                    mbRealSignal = False
                End If
            End If

            ' Only a placed marker has a bar to run stops from. An unplaced one gets its signals
            ' after the first click places it, when Draw calls RunStops during the drag.
            If mbRealSignal Then
                RunStops()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the stops plot, forgets the stop objects, terminates every child graph and restarts
    ''' child tag numbering.
    ''' </summary>
    Public Overrides Sub Terminate()
        Dim sDesc As String = String.Empty

        Try
            DeleteStopsPlots()
            mcolStops.Clear()

            Dim oGraph As CGraphBase
            For Each oGraph In mcolGraphs.Values
                oGraph.Terminate()
            Next

            mnGraphKey = 0
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Display name is a fixed prefix plus moDP's symbol when bound, so before Initialize it is the
    ''' prefix alone.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sDesc As String = String.Empty

            Try
                Dim sName As String
                sName = "CSignalWithStops: "
                If Not moDP Is Nothing Then sName = sName & moDP.Symbol
                Name = sName
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads one property by ID. IDs 0-6 are enuSignalProp values served from mtSettings or
    ''' mbRealSignal, and the rest are shared enuGraphProp values. An unknown ID raises
    ''' ApplicationException, whose message casts the ID to enuGraphProp to name it.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropID As Short) As Object
        Dim sDesc As String = String.Empty

        Try
            ' Select Case takes the first matching Case, so an enuGraphProp value equal to one of
            ' the signal IDs would be answered as the signal property.
            Select Case nPropID

                Case enuSignalProp.enuSignal
                    GetProperties = mtSettings.nSignal
                Case enuSignalProp.enuDate1
                    GetProperties = mtSettings.dX1
                Case enuSignalProp.enuPrice1
                    GetProperties = mtSettings.fY1
                Case enuSignalProp.enuWidth
                    GetProperties = mtSettings.fWidth
                Case enuSignalProp.enuNoClip
                    GetProperties = mtSettings.bNoClip
                Case enuSignalProp.enuReal
                    GetProperties = mbRealSignal
                Case enuSignalProp.enuTag
                    Return mtSettings.nTag

                Case enuGraphProp.enuGraphPropChartZone
                    Return mtSettings.nChartZone
                Case enuGraphProp.enuGraphPropDataPeriod
                    Return mtSettings.nPeriodicity
                Case enuGraphProp.enuGraphPropDataCompression
                    Return mtSettings.nCompression
                Case enuGraphProp.enuGraphTPExchange
                    Return mtSettings.sTPExchange
                Case enuGraphProp.enuGraphPropShowAcrossAllTimeframes
                    Return mtSettings.bShowAcrossTimeframes


                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes one property by ID, using the same ID set as GetProperties. Values arrive as Object
    ''' and are converted implicitly to the field's type, except compression, which Convert.ToInt16
    ''' converts explicitly. Setting enuReal changes only the flag, not the apex position.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim sDesc As String = String.Empty

        Try
            Select Case nPropID
                Case enuSignalProp.enuSignal
                    mtSettings.nSignal = Value
                Case enuSignalProp.enuDate1
                    mtSettings.dX1 = Value
                Case enuSignalProp.enuPrice1
                    mtSettings.fY1 = Value
                Case enuSignalProp.enuWidth
                    mtSettings.fWidth = Value
                Case enuSignalProp.enuTag
                    mtSettings.nTag = Value
                Case enuSignalProp.enuNoClip
                    mtSettings.bNoClip = Value
                Case enuSignalProp.enuReal
                    mbRealSignal = Value

                Case enuGraphProp.enuGraphPropChartZone
                    mtSettings.nChartZone = Value
                Case enuGraphProp.enuGraphPropDataPeriod
                    mtSettings.nPeriodicity = Value
                Case enuGraphProp.enuGraphPropDataCompression
                    mtSettings.nCompression = Convert.ToInt16(Value)
                Case enuGraphProp.enuGraphTPExchange
                    mtSettings.sTPExchange = Value
                Case enuGraphProp.enuGraphPropShowAcrossAllTimeframes
                    mtSettings.bShowAcrossTimeframes = Value

                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' The tag lives in mtSettings, so it is written into and restored from the settings blob with
    ''' the rest of the signal; SetTag converts it with CInt.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sDesc As String = String.Empty

        Try
            Return mtSettings.nTag
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sDesc As String = String.Empty

        Try
            mtSettings.nTag = CInt(Value)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sDesc As String = String.Empty

            Try
                Return enuGraphType.enuGraphTypeSignal
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The setter draws the grab boxes only when the value actually changes, so assigning the same
    ''' value twice does not draw them again; in XOR mode a second draw would erase them.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Dim sDesc As String = String.Empty

            Try
                Selected = mbSelected
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim bChanged As Boolean

            bChanged = (mbSelected <> Value)
            mbSelected = Value

            If bChanged Then
                DrawSelection()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Serializes the signal, or returns Nothing when IsEmpty. With moDP bound, the saved date and
    ''' price are first refreshed from the current apex, so the blob records the apex where the user
    ''' left it: for example, mfX1 = 152 is saved as the date of TBO 152.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sDesc As String = String.Empty

        Try
            If IsEmpty Then
                GetSettings = Nothing
            Else
                If Not moDP Is Nothing Then
                    mtSettings.dX1 = ConvertTBOToDate(mfX1)
                    mtSettings.fY1 = mfY1
                End If

                GetSettings = SaveSettings(mtSettings, mdtStops, mdtParameters)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Restores a blob produced by GetSettings. On a type match the stops and parameters tables are
    ''' replaced, the loaded settings are adopted whole and the marker becomes placed. The tables
    ''' are then reconciled with the registry (notifying the picture when that changed them), the
    ''' stop objects are rebuilt with their tables related, and the stops are run.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oSettings() As Byte)
        Dim sDesc As String = String.Empty

        Try
            Dim tSettings As TypeSignalSettings
            Dim nType As enuGraphType

            If LoadSettings(oSettings, nType, tSettings, mdtStops, mdtParameters) Then
                ' Only a marker that is already placed and bound moves its apex here; its device
                ' vertices are recomputed at once from the loaded date and price.
                If Not moDP Is Nothing And mbRealSignal Then
                    mfX1 = ConvertDateToTBO(tSettings.dX1)
                    mfY1 = tSettings.fY1
                    CalcDeviceCoords()
                End If

                ConvertSettings(tSettings, mtSettings)

                mbRealSignal = True

                ' UpdateStops must run before InitStops. It removes rows for stops no longer
                ' registered and repairs parameter rows whose count no longer matches the stop,
                ' and InitStopParameters reads those rows by position.
                If UpdateStops(False) And Not moPicture Is Nothing Then
                    moPicture.GraphChange(Me)
                End If

                '
                ' Initialize stops
                '
                InitStops(True)
                '
                ' Run the stops
                '
                RunStops()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property IsEmpty() As Boolean
        '
        ' A signal is empty if x1 or width are zero
        '
        Get
            Dim sDesc As String = String.Empty

            Try
                ' All three conditions must hold: moDP bound, not selected, and a zero apex x or
                ' width. A new, unselected marker with mfX1 = 0 is empty and saves as Nothing; a
                ' selected marker, or one with no moDP, is never empty.
                IsEmpty = ((Not moDP Is Nothing) And (Not mbSelected) And ((mfX1 = 0) Or (mtSettings.fWidth = 0)))
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Hit-tests the marker's body only, without the vertex boxes. On a hit it removes the stops
    ''' plot and repaints; it returns whether the point hit.
    ''' </summary>
    Public Overrides Function Delete(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sDesc As String = String.Empty

        Try
            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function

            Dim bSel As Boolean
            ' DoSelection returns an enuSelect; assigning it to a Boolean maps enuSelectNone (0)
            ' to False and any hit to True.
            bSel = DoSelection(x, y, fOri_X, fOri_Y, fWidth, fHeight, False)
            If bSel Then
                DeleteStopsPlots()
                moPicture.Refresh()
            End If
            Return bSel
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    '
    ' Support functions
    '
    Private Function GetChartArea(ByVal X As Single, ByVal Y As Single, ByVal bIncludeBorder As Boolean) As enuPCDChartZone
        ' Finds the chart zone containing a device point, checking the price plot, then the volume
        ' plot, then Plot1 through Plot16 in order. The first match wins; enuChartZoneNone means
        ' no zone contains the point.
        Dim nArea As enuPCDChartZone

        '
        ' Try the price area first
        '

        nArea = enuPCDChartZone.enuChartZonePricePlot

        If moPicture.WithinArea(nArea, X, Y, bIncludeBorder) Then
            GetChartArea = nArea
        Else
            '
            ' Try the volume area
            '

            nArea = enuPCDChartZone.enuChartZoneVolumePlot

            If moPicture.WithinArea(nArea, X, Y, bIncludeBorder) Then
                GetChartArea = nArea
            Else
                '
                ' Now try the other areas
                '

                For nArea = enuPCDChartZone.enuChartZonePlot1 To enuPCDChartZone.enuChartZonePlot16
                    If moPicture.WithinArea(nArea, X, Y, bIncludeBorder) Then
                        GetChartArea = nArea
                        Exit Function
                    End If
                Next

                '
                ' No area found
                '

                GetChartArea = enuPCDChartZone.enuChartZoneNone
            End If
        End If
    End Function

    ''' <summary>
    ''' Tests two segments, p1-p2 and p3-p4, for a crossing and returns it in pIX, pIY. All
    ''' arguments are ByRef, so the border helpers can pass array elements and have the crossing
    ''' written straight into the output slot. When IntersectLines finds nothing, pIX and pIY are
    ''' left untouched.
    ''' </summary>
    Private Function IntersectSegments(ByRef p1X As Single, ByRef p1Y As Single, ByRef p2X As Single, _
        ByRef p2Y As Single, ByRef p3X As Single, ByRef p3Y As Single, ByRef p4X As Single, ByRef _
        p4Y As Single, ByRef pIX As Single, ByRef pIY As Single, ByRef bParallel As Boolean) As Boolean

        Dim fDist As Single
        Dim fTemp As Single

        '
        ' Checks for intersection of two segments.  Note, intersect lines first to avoid DBZ error.
        '

        If Not IntersectLines(p1X, p1Y, p2X, p2Y, p3X, p3Y, p4X, p4Y, pIX, pIY, bParallel) Then
            IntersectSegments = False

        ElseIf PointOnSegment(pIX, pIY, p1X, p1Y, p2X, p2Y, 0) Then
            IntersectSegments = True

        ElseIf PointOnSegment(pIX, pIY, p3X, p3Y, p4X, p4Y, 0) Then
            IntersectSegments = True

        Else
            ' Fallback when PointOnSegment's zero tolerance rejects the point. fTemp is the
            ' point's position along each segment (dot product over squared length), and both
            ' positions must lie in [0, 1]: for p1 = (0,0), p2 = (10,0) and a point at (4,0),
            ' fTemp = 40 / 100 = 0.4. A zero-length segment has already given IntersectLines a
            ' zero denominator, so fDist is not zero here.
            fDist = GetDistBetweenPoints(p1X, p1Y, p2X, p2Y)
            fTemp = ((pIX - p1X) * (p2X - p1X) + (pIY - p1Y) * (p2Y - p1Y)) / fDist ^ 2
            If fTemp < 0 Or fTemp > 1 Then
                IntersectSegments = False
            Else
                fDist = GetDistBetweenPoints(p3X, p3Y, p4X, p4Y)
                fTemp = ((pIX - p3X) * (p4X - p3X) + (pIY - p3Y) * (p4Y - p3Y)) / fDist ^ 2
                If fTemp < 0 Or fTemp > 1 Then
                    IntersectSegments = False
                Else
                    IntersectSegments = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Solves the two segments parametrically: t runs along p1-p2 and u along p3-p4. A crossing
    ''' counts only when both lie in [0, 1], so this is a segment test despite the name. bParallel
    ''' reports a zero denominator, which covers parallel, collinear and zero-length inputs.
    ''' </summary>
    Private Function IntersectLines(ByRef p1X As Single, ByRef p1Y As Single, ByRef p2X As Single, _
        ByRef p2Y As Single, ByRef p3X As Single, ByRef p3Y As Single, ByRef p4X As Single, ByRef _
        p4Y As Single, ByRef pIX As Single, ByRef pIY As Single, ByRef bParallel As Boolean) As Boolean

        Dim fDenominator As Single
        Dim fNumeratorT As Single
        Dim fNumeratorU As Single
        Dim fT As Single
        Dim fU As Single

        '
        ' Check for the intersection of two lines
        '

        fDenominator = (p4Y - p3Y) * (p2X - p1X) - (p4X - p3X) * (p2Y - p1Y)

        ' A zero denominator returns before any division and leaves pIX and pIY untouched.
        If fDenominator = 0 Then
            bParallel = True
            Return False
        End If

        bParallel = False

        ' Worked example: p1 (0,0), p2 (2,2), p3 (0,2) and p4 (2,0) give a denominator of -8 and
        ' both numerators -4, so t = u = 0.5 and the crossing is (1,1).
        fNumeratorT = (((p4X) - p3X) * (p1Y - p3Y)) - (((p4Y) - p3Y) * (p1X - p3X))

        fNumeratorU = (((p2X) - p1X) * (p1Y - p3Y)) - (((p2Y) - p1Y) * (p1X - p3X))

        fT = fNumeratorT / fDenominator
        fU = fNumeratorU / fDenominator

        If fT >= 0 And fT <= 1 And (fU >= 0 And fU <= 1) Then
            pIX = p1X + fT * (p2X - p1X)
            pIY = p1Y + fT * (p2Y - p1Y)
            IntersectLines = True
        Else
            IntersectLines = False
        End If
    End Function

    ''' <summary>
    ''' Plain Euclidean distance; the square root is never negative, so Math.Abs does not change it.
    ''' </summary>
    Private Function GetDistBetweenPoints(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
        Return Math.Abs(Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2))
    End Function

    ''' <summary>
    ''' Inclusive rectangle test, with x between fX_TL and fX_BR and y between fY_BR and fY_TL, so a
    ''' point exactly on a border counts as inside.
    ''' </summary>
    Private Function IsInArea(ByVal fX As Single, ByVal fY As Single, ByVal fX_TL As Single, ByVal fY_TL As Single, ByVal fX_BR As Single, ByVal fY_BR As Single) As Boolean
        If fX_TL <= fX And fX <= fX_BR And fY_BR <= fY And fY <= fY_TL Then
            IsInArea = True
        Else
            IsInArea = False
        End If
    End Function

    ''' <summary>
    ''' The border helpers each intersect one side of the area rectangle with one triangle edge and
    ''' write any crossing into afIX(n), afIY(n). Corners come from DrawClipTriangle: 0 is the scale
    ''' origin, 1 adds the width, 2 adds width and height, 3 adds the height. Top runs 3 to 2,
    ''' bottom 1 to 0, left 0 to 3 and right 2 to 1. Triangle vertex 0 is the apex and vertices 1
    ''' and 2 are the base corners, so edge 01 runs apex to vertex 1, 12 is the base and 20 runs
    ''' vertex 2 back to the apex.
    ''' </summary>
    Private Function IntersectTopBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(3), afAreaY(3), _
            afAreaX(2), afAreaY(2), _
            afX(0), afY(0), _
            afX(1), afY(1), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectBottomBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(1), afAreaY(1), _
            afAreaX(0), afAreaY(0), _
            afX(0), afY(0), _
            afX(1), afY(1), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectTopBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(3), afAreaY(3), _
            afAreaX(2), afAreaY(2), _
            afX(2), afY(2), _
            afX(0), afY(0), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectBottomBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(1), afAreaY(1), _
            afAreaX(0), afAreaY(0), _
            afX(2), afY(2), _
            afX(0), afY(0), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectLeftBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(0), afAreaY(0), _
            afAreaX(3), afAreaY(3), _
            afX(0), afY(0), _
            afX(1), afY(1), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectRightBorderAndLine01(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(2), afAreaY(2), _
            afAreaX(1), afAreaY(1), _
            afX(0), afY(0), _
            afX(1), afY(1), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectLeftBorderAndLine12(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(0), afAreaY(0), _
            afAreaX(3), afAreaY(3), _
            afX(1), afY(1), _
            afX(2), afY(2), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectRightBorderAndLine12(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(2), afAreaY(2), _
            afAreaX(1), afAreaY(1), _
            afX(1), afY(1), _
            afX(2), afY(2), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectLeftBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(0), afAreaY(0), _
            afAreaX(3), afAreaY(3), _
            afX(2), afY(2), _
            afX(0), afY(0), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    Private Function IntersectRightBorderAndLine20(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByVal n As Integer) As Boolean

        Dim bParallel As Boolean

        Return IntersectSegments(afAreaX(2), afAreaY(2), _
            afAreaX(1), afAreaY(1), _
            afX(2), afY(2), _
            afX(0), afY(0), _
            afIX(n), afIY(n), _
            bParallel)
    End Function

    ''' <summary>
    ''' Closes the polygon by copying its first point into slot n; the closing point is included in
    ''' the count the caller gets back.
    ''' </summary>
    Private Sub AddEndPoint(ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
        afIX(n) = afIX(0)
        afIY(n) = afIY(0)
        n = n + 1
    End Sub

    ''' <summary>
    ''' The four corner adders each append one area corner at slot n and advance n. Their names map
    ''' upper-left to corner 3, upper-right to 2, lower-right to 1 and lower-left to 0.
    ''' </summary>
    Private Sub AddUpperLeftAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
        afIX(n) = afAreaX(3)
        afIY(n) = afAreaY(3)
        n = n + 1
    End Sub

    Private Sub AddUpperRightAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
        afIX(n) = afAreaX(2)
        afIY(n) = afAreaY(2)
        n = n + 1
    End Sub

    Private Sub AddLowerRightAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
        afIX(n) = afAreaX(1)
        afIY(n) = afAreaY(1)
        n = n + 1
    End Sub

    Private Sub AddLowerLeftAreaPoint(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer)
        afIX(n) = afAreaX(0)
        afIY(n) = afAreaY(0)
        n = n + 1
    End Sub

    ''' <summary>
    ''' Case where only vertex 0 lies inside the area. The outline starts at vertex 0, follows edge
    ''' 01 out through the border it crosses, adds the corners passed along the border, picks up the
    ''' re-entry of edge 20 and closes. Each recognised sequence of crossings returns True with n as
    ''' the point count; any other layout returns False, and DrawClipTriangle then draws nothing.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointZeroInsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        ' Slot n doubles as scratch: an intersect helper writes it only on a hit, and in this
        ' function n is advanced only when the helper returns True. A failed test therefore leaves
        ' nothing counted, and the next point overwrites the slot.
        n = 0

        afIX(n) = afX(0)
        afIY(n) = afY(0)
        n = n + 1

        ' Edge 01 leaves through the left border. If the base then crosses left and right and edge
        ' 20 crosses right, the shape is vertex 0, four crossings and the closing point: six
        ' points in all.
        If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            Else
                ' The base does not re-cross the left border, so the outline turns through a left
                ' corner. Comparing the y of vertices 0 and 1 picks corner 0 or corner 3; edge 20
                ' is then looked for on the matching horizontal border or, failing that, past the
                ' next corner on the right border.
                If afY(0) < afY(1) Then
                    AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)

                    If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                Else
                    AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)

                    If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
        Else
            ' Edge 01 leaves through the bottom or the top border instead. Edge 20 is looked for
            ' on the same border, or on the right border after the corner between them.
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            Else
                If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Case where only vertex 1 is inside. The outline starts at vertex 1 and follows edge 01 back
    ''' toward the apex to the top or bottom border, then looks for edge 20 and the base on the
    ''' borders ahead, adding a right-hand corner when the crossing lies beyond it, and closes.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointOneInsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        afIX(n) = afX(1)
        afIY(n) = afY(1)
        n = n + 1

        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                End If
                n = n + 1
                If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                End If
                n = n + 1
                AddEndPoint(afIX, afIY, n)
                Return True
            Else
                AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                End If
            End If
        Else
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    End If
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    End If
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            Else
                ' With neither a top nor a bottom crossing, edge 01 must leave through the right
                ' border and the base must come back through it.
                If IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Mirror of the vertex-1 case for vertex 2. The outline starts at vertex 2 and follows edge 20
    ''' toward the apex to the top or bottom border, then looks for edge 01 and the base, adding a
    ''' left-hand corner when needed, and closes.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointTwoInsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        afIX(n) = afX(2)
        afIY(n) = afY(2)
        n = n + 1

        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                End If
                n = n + 1
                If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                End If
                n = n + 1
                AddEndPoint(afIX, afIY, n)
                Return True
            Else
                AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                End If
            End If
        Else
            If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    End If
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    End If
                    n = n + 1
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            Else
                ' With no top or bottom crossing, edge 20 must leave through the left border and
                ' the base must return through it.
                If IntersectLeftBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Case where vertex 0 alone is outside. Edge 01 is tested against the top and then the bottom
    ''' border, the vertices are copied, edge 20 is tested the same way and the outline is closed.
    ''' Only the crossing of edge 20 decides the return value.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointZeroOutsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        Dim bIntersected As Boolean = False
        n = 0

        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
        Else
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If
        End If

        afIX(n) = afX(n)
        afIY(n) = afY(n)
        n = n + 1

        afIX(n) = afX(n)
        afIY(n) = afY(n)
        n = n + 1

        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            bIntersected = True
        Else
            If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersected = True
            End If
        End If

        AddEndPoint(afIX, afIY, n)

        Return bIntersected
    End Function

    ''' <summary>
    ''' Case where vertex 1 alone is outside. Edge 01 is tested against the left and then the right
    ''' border, the base likewise, and the outline is closed; only the base crossing decides the
    ''' return value.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointOneOutsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        Dim bIntersected As Boolean = False
        n = 0

        afIX(n) = afX(n)
        afIY(n) = afY(n)
        n = n + 1

        If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
        Else
            If IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If
        End If

        If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            bIntersected = True
        Else
            If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersected = True
            End If
        End If

        afIX(n) = afX(n - 1)
        afIY(n) = afY(n - 1)
        n = n + 1

        AddEndPoint(afIX, afIY, n)

        Return bIntersected
    End Function

    ''' <summary>
    ''' Case where vertex 2 alone is outside. Vertices 0 and 1 are copied, the base is tested
    ''' against the left and then the right border, edge 20 against the right and then the left, and
    ''' the outline is closed; only the edge 20 crossing decides the return value.
    ''' </summary>
    Private Function GetIntersectPointsOnlyPointTwoOutsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        Dim bIntersected As Boolean = False
        n = 0

        afIX(n) = afX(n)
        afIY(n) = afY(n)
        n = n + 1

        afIX(n) = afX(n)
        afIY(n) = afY(n)
        n = n + 1

        If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
        Else
            If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
            End If
        End If

        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            bIntersected = True
        Else
            If IntersectLeftBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                bIntersected = True
            End If
        End If

        AddEndPoint(afIX, afIY, n)

        Return bIntersected
    End Function

    ''' <summary>
    ''' All three vertices are outside, edge 01 misses the area, and the other two edges each cross
    ''' it twice. Edge 20 enters through the top or bottom and leaves right, the base crosses right
    ''' and then left, and the corner on the entry side (3 for top, 0 for bottom) completes the
    ''' outline.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine01NotInChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        Else
            If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and the base misses the area. Edge 01 crosses the top or bottom and
    ''' then a side, edge 20 crosses the borders on the way back, and corners 0, 1, 2 or 3 are
    ''' inserted wherever the outline runs along a border between crossings.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine12NotInChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                Else
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            Else
                If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        Else
                            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    Else
                        ' Writes corner 1 inline, the same point AddLowerRightAreaPoint would add.
                        afIX(n) = afAreaX(1)
                        afIY(n) = afAreaY(1)
                        n = n + 1
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Else
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    Else
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                Else
                    If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        Else
                            AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                    n = n + 1
                                    AddEndPoint(afIX, afIY, n)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and edge 20 misses the area. Edge 01 enters through the top or
    ''' bottom and leaves left, the base crosses left and then right, and the corner on the entry
    ''' side (2 for top, 1 for bottom) closes the outline.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine20NotInChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        Else
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and only edge 01 touches the area. Its two crossings bound the
    ''' outline, and the corners listed for each pair of borders complete it; for example, top then
    ''' left gives the two crossings plus corners 0, 1 and 2.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine01InChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddEndPoint(afIX, afIY, n)
                Return True
            Else
                If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    If IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        Else
            If IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            Else
                If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                Else
                    If IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        Else
                            If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                                AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                                AddEndPoint(afIX, afIY, n)
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and only the base touches the area. It must cross both the left and
    ''' the right border, then two corners on one side are added: 2 and 3 when vertex 0 has a
    ''' smaller y than vertex 1, otherwise 1 and 0.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine12InChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If afY(0) < afY(1) Then
                    AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                Else
                    AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                End If
                AddEndPoint(afIX, afIY, n)
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and only edge 20 touches the area. The pair of borders it crosses
    ''' fixes which corners follow the two crossings; when it crosses the left border, the y order
    ''' of vertices 0 and 1 chooses between the corner sequences.
    ''' </summary>
    Private Function GetIntersectPointsOnlyLine20InChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            n = n + 1
            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                AddEndPoint(afIX, afIY, n)
                Return True
            Else
                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                    AddEndPoint(afIX, afIY, n)
                    Return True
                Else
                    If IntersectLeftBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) And afY(0) >= afY(1) Then
                        n = n + 1
                        AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    End If
                End If
            End If
        Else
            If IntersectLeftBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If afY(0) < afY(1) Then
                    If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                Else
                    If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        afIX(n) = afAreaX(3)
                        afIY(n) = afAreaY(3)
                        n = n + 1
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            Else
                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                        AddEndPoint(afIX, afIY, n)
                        Return True
                    Else
                        If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
                            AddEndPoint(afIX, afIY, n)
                            Return True
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' All vertices are outside and no edge crosses any border. The triangle is rejected when all
    ''' three vertices lie beyond the same side of the area; otherwise the whole area rectangle
    ''' (corners 0, 1, 2 and 3 plus the closing point) becomes the polygon.
    ''' </summary>
    Private Function GetIntersectPointsNoLinesInChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        ' Any border crossing means one of the earlier cases should have applied, so this case
        ' gives up.
        If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectRightBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectLeftBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return False
        ElseIf afX(0) <= afAreaX(0) And afX(1) <= afAreaX(0) And afX(2) <= afAreaX(0) Then
            Return False
        ElseIf afX(0) >= afAreaX(1) And afX(1) >= afAreaX(1) And afX(2) >= afAreaX(1) Then
            Return False
        ElseIf afY(0) <= afAreaY(3) And afY(1) <= afAreaY(3) And afY(2) <= afAreaY(3) Then
            Return False
        ElseIf afY(0) >= afAreaY(0) And afY(1) >= afAreaY(0) And afY(2) >= afAreaY(0) Then
            Return False
        Else
            AddLowerLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
            AddLowerRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
            AddUpperRightAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
            AddUpperLeftAreaPoint(afAreaX, afAreaY, afIX, afIY, n)
            AddEndPoint(afIX, afIY, n)
            Return True
        End If
    End Function

    ''' <summary>
    ''' All vertices are outside and every edge crosses the border twice, giving a six-sided outline
    ''' of seven points including the closing one. When vertex 0 has the smaller y the chain runs
    ''' top, left, left, right, right, top; otherwise bottom replaces top.
    ''' </summary>
    Private Function GetIntersectPointsAllLinesInChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If afY(0) < afY(1) Then
            If IntersectTopBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                If IntersectTopBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                    n = n + 1
                                    AddEndPoint(afIX, afIY, n)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            If IntersectBottomBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                n = n + 1
                If IntersectLeftBorderAndLine01(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                    n = n + 1
                    If IntersectLeftBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                        n = n + 1
                        If IntersectRightBorderAndLine12(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                            n = n + 1
                            If IntersectRightBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                n = n + 1
                                If IntersectBottomBorderAndLine20(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
                                    n = n + 1
                                    AddEndPoint(afIX, afIY, n)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries the all-outside layouts in a fixed order and keeps the first that recognises the
    ''' shape. Every attempt restarts at n = 0 and overwrites the arrays from slot 0, so points left
    ''' by a failed attempt are ignored once a later one sets the count.
    ''' </summary>
    Private Function GetIntersectPointsNoPointsInsideChartArea(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef n As Integer) As Boolean

        n = 0

        If GetIntersectPointsAllLinesInChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine01NotInChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine12NotInChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine20NotInChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine01InChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine12InChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsOnlyLine20InChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        ElseIf GetIntersectPointsNoLinesInChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, n) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clips the device-space triangle to the area rectangle. Each vertex is classified as inside
    ''' or outside, and the eight combinations go to the matching case function; when all three are
    ''' inside, the vertices are copied unchanged with nPts = 3. On True, afIX and afIY hold nPts
    ''' outline points ready for Polygon.
    ''' </summary>
    Private Function GetIntersectPointsBetweenTriangleAndChartBorder(ByRef afAreaX() As Single, ByRef afAreaY() As Single, ByRef afX() As Single, _
        ByRef afY() As Single, ByRef afIX() As Single, ByRef afIY() As Single, ByRef nPts As Integer) As Boolean

        Dim i As Integer
        Dim abInChartArea(2) As Boolean

        '
        ' Verify that all the points are within the chart area
        '

        For i = 0 To 2
            abInChartArea(i) = IsInArea(afX(i), afY(i), afAreaX(0), afAreaY(0), afAreaX(2), afAreaY(2))
        Next i
        '
        ' If all are inside, then no clipping is necessary and the sizes do not change
        '
        If abInChartArea(0) And abInChartArea(1) And abInChartArea(2) Then
            For i = 0 To 2
                afIX(i) = afX(i)
                afIY(i) = afY(i)
            Next i
            nPts = 3
            Return True
            '
            ' Deal with the exit cases
            '
        ElseIf Not abInChartArea(0) And abInChartArea(1) And abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointZeroOutsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        ElseIf abInChartArea(0) And Not abInChartArea(1) And abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointOneOutsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        ElseIf abInChartArea(0) And abInChartArea(1) And Not abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointTwoOutsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
            '
            ' Deal with the entry cases
            '
        ElseIf Not abInChartArea(0) And Not abInChartArea(1) And abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointTwoInsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        ElseIf Not abInChartArea(0) And abInChartArea(1) And Not abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointOneInsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        ElseIf abInChartArea(0) And Not abInChartArea(1) And Not abInChartArea(2) Then
            Return GetIntersectPointsOnlyPointZeroInsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        ElseIf Not abInChartArea(0) And Not abInChartArea(1) And Not abInChartArea(2) Then
            Return GetIntersectPointsNoPointsInsideChartArea(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the area rectangle from the zone's scale origin and extents, clips the triangle
    ''' against it, and fills the resulting polygon with the signal's line and fill colours; when
    ''' clipping fails nothing is drawn. afIX and afIY hold up to ten points.
    ''' </summary>
    Private Sub DrawClipTriangle(ByVal nArea As enuPCDChartZone, ByVal afX() As Single, ByVal afY() As Single, ByVal fLinecolor As Long, ByVal fFillColor As Long)
        Dim fXScl As Single, fYScl As Single
        Dim afIX(9) As Single, afIY(9) As Single
        Dim nPts As Integer
        Dim afAreaX(3) As Single, afAreaY(3) As Single

        ' GetScaleInfo yields the origin (corner 0) and the x and y extents; the other corners add
        ' one or both extents. For example, origin (50, 400) with extents (300, -200) gives
        ' corners (50,400), (350,400), (350,200) and (50,200).
        moPicture.GetScaleInfo(nArea, False, afAreaX(0), afAreaY(0), fXScl, fYScl)

        afAreaX(1) = afAreaX(0) + fXScl
        afAreaY(1) = afAreaY(0)
        afAreaX(2) = afAreaX(0) + fXScl
        afAreaY(2) = afAreaY(0) + fYScl
        afAreaX(3) = afAreaX(0)
        afAreaY(3) = afAreaY(0) + fYScl

        If GetIntersectPointsBetweenTriangleAndChartBorder(afAreaX, afAreaY, afX, afY, afIX, afIY, nPts) Then

            moPicture.Polygon(afIX, afIY, nPts, GetLineColor(mtSettings.nSignal), GetFillColor(mtSettings.nSignal))
        End If
    End Sub

    Private Function DistPointToLine(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single) As Single
        Dim fDist As Single

        '
        ' Handle the case where the two points are identical
        '

        If x1 = x0 And y1 = y0 Then
            fDist = Math.Abs(Math.Sqrt((x1 - x) * (x1 - x) + (y1 - y) * (y1 - y)))
        Else
            fDist = Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0)))
        End If

        DistPointToLine = fDist
    End Function

    ''' <summary>
    ''' Paints the loaded stops first, then the vertical line at the apex x, then the marker. The
    ''' marker is either the full triangle with an outline or, when the picture's Clip reports a
    ''' crossing, the clipped polygon; selection boxes go on top. Draw mode, clipping and line style
    ''' are saved first and put back at the end.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sDesc As String = String.Empty

        Try
            Dim nDrawMode As enuPCDDrawMode, nNewDrawMode As enuPCDDrawMode
            Dim nLineStyle As enuLineStyle
            Dim nLineColor As Integer
            Dim bUseClip As Boolean
            Dim afPointX(3) As Single, afPointY(3) As Single
            Dim fDevWidth As Single, fDevHeight As Single
            Dim bClip As Boolean
            Dim nArea As enuPCDChartZone
            Dim fScaleOfx As Single, fScaleOfy As Single, fWidth2 As Single, fHeight2 As Single

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Between drags the user-space apex is the source of truth, so the device vertices are
            ' rebuilt for the current scroll and zoom; during a drag the vertices MouseMove set
            ' are used as they are.
            If Not mbMouseIn Then CalcDeviceCoords()

            If mcolStops.Count > 0 Then
                ' During a drag the stops are re-run, so their plotted results follow the apex as
                ' it moves.
                If mbMouseIn Then
                    RunStops()
                End If
                DrawStops(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
            End If

            '
            ' Store original settings
            '
            nDrawMode = moPicture.DrawMode
            bUseClip = moPicture.UseClip
            nLineStyle = moPicture.LineStyle

            '
            ' Set drawmode for drawing verticle line
            '

            moPicture.DrawScale = 0
            moPicture.LineStyle = 0
            ' The XOR pen while dragging lets the next paint of the same shape erase this one;
            ' otherwise the normal copy pen is used.
            nNewDrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
            moPicture.DrawMode = nNewDrawMode
            ' bNoClip switches the picture's own clipping off for this marker.
            moPicture.UseClip = Not mtSettings.bNoClip

            moPicture.LineWidth = 1

            If mcolStops.Count > 0 Then
                ' The vertical line spans the full view height at the apex x and is drawn only
                ' when at least one enabled stop is loaded.
                moPicture.Line(0, mfDevX1, fOri_Y, mfDevX1, fOri_Y + fHeight, 0, GetVerticalLineColor(mtSettings.nSignal))
            End If

            '
            ' mfDevY1 will be greater than mfDevY2
            ' mfDevX2 will be less than mfDevX3
            '
            fDevWidth = mfDevX3 - mfDevX2
            ' The absolute value gives the same positive height whichever side of the apex the
            ' base lies on.
            fDevHeight = System.Math.Abs(mfDevY2 - mfDevY1)

            ' MouseDown resets any zone other than the price plot back to it, so this fallback
            ' only matters for a marker drawn before its first MouseDown.
            If mPlotArea = enuPCDChartZone.enuChartZoneNone Then mPlotArea = enuPCDChartZone.enuChartZonePricePlot
            nArea = mPlotArea

            moPicture.GetScaleInfo(nArea, False, fScaleOfx, fScaleOfy, fWidth2, fHeight2)

            ' Clip is asked about a box the size of the triangle, anchored at the apex with a
            ' horizontal offset of minus half the width; the vertical offset is 0 for long markers
            ' and -fDevHeight for short ones.
            If SigSign(mtSettings.nSignal) > 0 Then
                bClip = moPicture.Clip(nArea, mfX1, mfY1, fDevWidth, fDevHeight, -fDevWidth / 2, 0)
            Else
                bClip = moPicture.Clip(nArea, mfX1, mfY1, fDevWidth, fDevHeight, -fDevWidth / 2, -fDevHeight)
            End If

            If Not bClip Then
                ' Unclipped path: an outline triangle grown by one unit on every side is drawn
                ' first, and the filled triangle at the exact vertices is drawn over it. For a
                ' long marker, apex (100,50) and base (90,74), (110,74) give an outline of
                ' (100,49), (89,75), (111,75); index 3 repeats index 0 to close both shapes.
                afPointX(0) = mfDevX1
                afPointX(1) = mfDevX2 - 1
                afPointX(2) = mfDevX3 + 1
                afPointX(3) = afPointX(0)
                If SigSign(mtSettings.nSignal) > 0 Then
                    afPointY(0) = mfDevY1 - 1
                    afPointY(1) = mfDevY2 + 1
                    afPointY(2) = mfDevY3 + 1
                    afPointY(3) = afPointY(0)
                Else
                    afPointY(0) = mfDevY1 + 1
                    afPointY(1) = mfDevY2 - 1
                    afPointY(2) = mfDevY3 - 1
                    afPointY(3) = afPointY(0)
                End If

                ' Filled long and short markers get an outline of &HFFFFFF; pending ones use their
                ' line colour.
                If (mtSettings.nSignal = enuSignals.enuSignalsLong) Or (mtSettings.nSignal = enuSignals.enuSignalsShort) Then
                    nLineColor = &HFFFFFF
                Else
                    nLineColor = Me.GetLineColor(mtSettings.nSignal)
                End If
                moPicture.PolyLine(afPointX, afPointY, 4, nLineColor)

                afPointX(0) = mfDevX1
                afPointX(1) = mfDevX2
                afPointX(2) = mfDevX3
                afPointX(3) = afPointX(0)
                afPointY(0) = mfDevY1
                afPointY(1) = mfDevY2
                afPointY(2) = mfDevY3
                afPointY(3) = afPointY(0)
                moPicture.Polygon(afPointX, afPointY, 4, Me.GetLineColor(mtSettings.nSignal), Me.GetFillColor(mtSettings.nSignal))
            Else
                ' Clipped path: the exact vertices go to DrawClipTriangle, which draws only the
                ' part inside the zone.
                afPointX(0) = mfDevX1
                afPointX(1) = mfDevX2
                afPointX(2) = mfDevX3
                afPointX(3) = afPointX(0)
                afPointY(0) = mfDevY1
                afPointY(1) = mfDevY2
                afPointY(2) = mfDevY3
                afPointY(3) = afPointY(0)
                DrawClipTriangle(nArea, afPointX, afPointY, Me.GetLineColor(mtSettings.nSignal), Me.GetFillColor(mtSettings.nSignal))
            End If

            If mbSelected Then
                DrawSelection()
            End If

            '
            ' Reset original settings
            '
            moPicture.DrawScale = 0
            moPicture.DrawMode = nDrawMode
            moPicture.UseClip = bUseClip
            moPicture.LineStyle = nLineStyle
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a selection or drag. Presses outside the price plot are refused. Otherwise a stale
    ''' drag is closed, the marker is hit-tested and then child graphs get the press. On a left
    ''' press the current apex and width are saved, the drag begins if anything was hit, and an
    ''' unplaced marker is placed at the cursor. Returns whether anything was hit and sets Selected
    ''' to match.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sDesc As String = String.Empty

        Try
            Dim nSelect As enuSelect

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function

            '
            ' Get the plotting area (if PCDCZ_NULL then cursor is not inside any plotting area)
            '
            mPlotArea = GetChartArea(x, y, False)
            '
            ' If the cursor is not within the price chart then exit
            '
            If mPlotArea <> enuPCDChartZone.enuChartZonePricePlot Then
                ' The function then returns False; mPlotArea is put back to the price plot, so
                ' after any MouseDown it names the price plot.
                mPlotArea = enuPCDChartZone.enuChartZonePricePlot
                Exit Function
            End If

            '
            ' Sometimes we don't get a mouse up event so we need to simulate one here based upon if mbMouseIn is True.
            '
            If mbMouseIn Then
                ' MouseUp still sees mbMouseIn as True here, so it rounds the apex and notifies
                ' the picture if the unfinished drag changed anything, before the new drag starts.
                MouseUp(nButton, Shift, x, y, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            nSelect = DoSelection(x, y, fOri_X, fOri_Y, fWidth, fHeight, True)

            ' The marker's own hit test wins. Only on a miss are child graphs asked, and the first
            ' one that accepts the press counts as a whole-body hit.
            If nSelect = enuSelect.enuSelectNone Then
                Dim oGraph As IOTGraph
                For Each oGraph In mcolGraphs.Values
                    If oGraph.MouseDown(nButton, Shift, x, y, fOri_X, fOri_Y, fWidth, fHeight) Then
                        nSelect = enuSelect.enuSelectAll
                        Exit For
                    End If
                Next
            End If

            ' Bit test: any button combination that includes the left button starts a drag.
            If (nButton And enuMouseButtons.enuLeftButton) Then
                mfX1Orig = mfX1
                mfY1Orig = mfY1
                mfWidthOrig = mtSettings.fWidth
                mnSelect = nSelect
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)
                mfX = moPicture.XDevToUser(x, mlScale)
                mfY = moPicture.YDevToUser(y, mlScale)

                ' First click on an unplaced marker: DoSelection has reported enuSelectAll, the
                ' apex goes to the cursor, and the width becomes the user-space span of 6 device
                ' units with a minimum of 1. If 6 units span 0.4 in x, the width is 1.
                If Not mbRealSignal Then
                    mbRealSignal = True
                    mfX1 = mfX
                    mfY1 = mfY
                    mtSettings.fWidth = (moPicture.XDevToUser(6, mlScale)) - (moPicture.XDevToUser(0, mlScale))

                    If mtSettings.fWidth < 1 Then
                        mtSettings.fWidth = 1
                    End If
                End If
                CalcDeviceCoords()
            End If

            MouseDown = (nSelect <> enuSelect.enuSelectNone)

            Selected = (nSelect <> enuSelect.enuSelectNone)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Applies a drag while mbMouseIn is set and always returns True in that case. The cursor is
    ''' converted to user coordinates using the picture's PriceMagnet setting. Vertex drags edit
    ''' device coordinates and derive the user values with CalcUserCoords; a body drag moves the
    ''' user-space apex and rebuilds the device vertices.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sDesc As String = String.Empty

        Try
            Dim fDevX As Single, fDevY As Single
            Dim fSigHeight As Single, fFst As Single

            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function
            If Not mbMouseIn Then Exit Function

            MouseMove = True

            moPicture.PointDevToUser(x, y, fDevX, fDevY, moPicture.PriceMagnet, mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    ' Apex drag: the apex is held at least 2 * BOX_DIM units from the base, at a
                    ' smaller y for long markers and a larger y for short ones. The base is then
                    ' rebuilt around the apex x with width = height / SIG_RATIO, at least 6. For a
                    ' long marker with the base at y 200 and the cursor at 140, the height is 60,
                    ' the base width 50, and the corners sit at DevX1 -/+ 25.
                    If SigSign(mtSettings.nSignal) < 0 Then
                        If y < mfDevY2 + 2 * BOX_DIM Then
                            y = mfDevY2 + 2 * BOX_DIM
                        End If
                    Else
                        If y > mfDevY2 - 2 * BOX_DIM Then
                            y = mfDevY2 - 2 * BOX_DIM
                            moPicture.PointDevToUser(x, y, fDevX, fDevY, moPicture.PriceMagnet, mlScale)
                        End If
                    End If
                    '
                    ' This is to maintain the width and height of the signal
                    '
                    fSigHeight = System.Math.Abs(mfDevY2 - y)
                    fFst = fSigHeight / SIG_RATIO

                    If fFst < 2 * BOX_DIM Then
                        fFst = 2 * BOX_DIM
                    End If

                    mfDevY1 = y
                    mfDevX2 = mfDevX1 - fFst / 2
                    mfDevX3 = mfDevX1 + fFst / 2
                    mfY1 = fDevY
                    CalcUserCoords()
                Case enuSelect.enuSelectPoint2
                    '
                    ' We don't want the height to be greater than the width
                    '
                    If x > mfDevX1 - BOX_DIM Then
                        x = mfDevX1 - BOX_DIM
                        moPicture.PointDevToUser(x, y, fDevX, fDevY, moPicture.PriceMagnet, mlScale)
                    End If
                    '
                    ' This is to maintain the width and height of the signal
                    '
                    fFst = System.Math.Abs(mfDevX3 - x)
                    ' Left-corner drag: the corner stays at least BOX_DIM left of the apex x and
                    ' the right corner stays fixed. The new base width is the distance to the
                    ' right corner, and the height is width * SIG_RATIO. With DevX3 = 130 and the
                    ' cursor at 90, the width is 40, the height 48, the apex x 110, and the apex y
                    ' DevY2 - 48 for a long marker.
                    fSigHeight = fFst * SIG_RATIO

                    If fFst < 2 * BOX_DIM Then
                        fFst = 2 * BOX_DIM
                    End If

                    mfDevX2 = x
                    mfDevX1 = mfDevX2 + fFst / 2
                    mfDevY1 = mfDevY2 - SigSign(mtSettings.nSignal) * fSigHeight

                    CalcUserCoords()
                Case enuSelect.enuSelectPoint3
                    '
                    ' We don't want the height to be greater than the width
                    '
                    If x < mfDevX1 + BOX_DIM Then
                        x = mfDevX1 + BOX_DIM
                        moPicture.PointDevToUser(x, y, fDevX, fDevY, moPicture.PriceMagnet, mlScale)
                    End If
                    '
                    ' This is to maintain the with and height of the signal
                    '
                    fFst = System.Math.Abs(x - mfDevX2)
                    ' Right-corner drag mirrors the left one with corner 2 fixed: DevX2 = 80 and
                    ' the cursor at 150 give a width of 70, a height of 84 and an apex x of 115.
                    fSigHeight = fFst * SIG_RATIO

                    If fFst < 2 * BOX_DIM Then
                        fFst = 2 * BOX_DIM
                    End If

                    mfDevX3 = x
                    mfDevX1 = mfDevX3 - fFst / 2
                    mfDevY1 = mfDevY3 - SigSign(mtSettings.nSignal) * fSigHeight

                    CalcUserCoords()
                Case enuSelect.enuSelectAll
                    ' Body drag: the apex moves by the user-space change since the previous event
                    ' (a move from x 100 to 103 adds 3 to mfX1), and the device vertices follow.
                    mfX1 = mfX1 + (fDevX - mfX)
                    mfY1 = mfY1 + (fDevY - mfY)
                    CalcDeviceCoords()
            End Select

            ' Remembered so the next body-drag step is measured from here.
            mfX = fDevX
            mfY = fDevY
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. The apex x and width are rounded to whole values with Math.Round's
    ''' round-half-to-even rule (101.6 becomes 102; a width of 2.5 becomes 2), and the selected part
    ''' is cleared. The picture is told of the change only when the apex or width differs from what
    ''' MouseDown saved.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sDesc As String = String.Empty

        Try
            If moPicture Is Nothing Or moDP Is Nothing Then Exit Function
            If Not mbMouseIn Then Exit Function

            '
            ' In order to display the signal correctly since the user has changed the direction of draw orientation
            '
            mfX1 = CSng(Math.Round(mfX1))
            mtSettings.fWidth = CSng(Math.Round(mtSettings.fWidth))
            '
            ' set the select to nothing so we can run the stops
            '
            mnSelect = enuSelect.enuSelectNone

            '
            ' Only index change if x changed.
            '
            If mfX1Orig <> mfX1 Or mfY1Orig <> mfY1 Or mfWidthOrig <> mtSettings.fWidth Then
                Call moPicture.GraphChange(Me)
            End If

            mbMouseIn = False

            MouseUp = True
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows the stops settings dialog on copies of the two tables, related under the name
    ''' Parameters, so Cancel leaves the live tables untouched. On OK the copies replace the live
    ''' tables and dataset; when they carry pending changes, the stops are rebuilt without
    ''' reconnecting, re-run, and the picture is notified. The dialog is disposed and the picture
    ''' repainted on both paths.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal varParent As Object) As Boolean
        Dim sDesc As String = String.Empty

        Try
            Dim oParams As DataTable
            Dim oStops As DataTable
            Dim oData As DataSet
            Dim frmSettings As frmSignalWithStopsSettings

            '
            ' Prepare settings dialog
            '
            oStops = mdtStops.Copy()
            oParams = mdtParameters.Copy()
            oData = OSUtility.CADOConnection.ConnectTables("Parameters", oStops, "Stop", oParams, "Stop")

            frmSettings = New frmSignalWithStopsSettings
            frmSettings.Initialize(Me, moPicture, CBlockStops.enumExitExecution.enuStopMarket, enuCalculationType.enuCalculationTypeNetProfit, oStops, oParams, oData)
            If frmSettings.ShowDialog() = DialogResult.OK Then
                '
                ' Save new settings
                '
                mdtStops = oStops
                mdtParameters = oParams
                mdsData = oData
                ' GetChanges returns Nothing when a table has no added, modified or deleted rows,
                ' so an OK with neither copy changed skips rebuilding the stops.
                If Not oStops.GetChanges() Is Nothing Or Not oParams.GetChanges() Is Nothing Then
                    '
                    ' Update stops
                    '
                    InitStops(False)
                    '
                    ' Update plot
                    '
                    RunStops()
                    Call moPicture.GraphChange(Me)
                End If
            Else
                ' Cancel disposes the copies and their dataset; the live tables were never
                ' touched.
                oStops.Dispose()
                oParams.Dispose()
                oData.Dispose()
            End If
            frmSettings.Dispose()
            Call moPicture.Refresh()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try

    End Function

    ''' <summary>
    ''' Decides whether a saved signal no longer fits the given data. A date outside dMinX..dMaxX,
    ''' an invalid periodicity or non-positive compression, or a converted TBO x outside fX1..fX2 or
    ''' a price outside fY1..fY2 each make it outdated.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim sDesc As String = String.Empty

        Try
            With mtSettings
                Dim fX As Single

                '
                ' The only time a signal is outdated is when the date is outside of the
                ' datetime range of the first and last record of transformed bars.
                '
                If .dX1 < dMinX Or .dX1 > dMaxX Then
                    IsOutdated = True
                    Exit Function
                End If

                '
                ' If a pass thru signal is outdated (i.e., runned stop - not normal stop)
                ' then always say that it's outdated so that it gets reloaded.
                ' This will cause the stop-based signals to be run against a newly transformed bar
                '
                If .nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid Or .nPeriodicity = EldeLin.enuPeriodicity.enuPeriodInvalid Or .nCompression <= 0 Then
                    IsOutdated = True
                    Exit Function
                End If
                '
                ' If the signal's x is within the range of the first and last
                ' transformed record, then convert the x to a tbo location and make
                ' sure that pass thru and converted datetimes are close.
                '
                fX = oDP.ConvertDateToTBO(.dX1, .nPeriodicity, .nCompression)
                ' The conversion uses the signal's own saved periodicity and compression, not the
                ' current ones; a date that maps to TBO 250 against a window of 0 to 200 is
                ' outdated.
                If fX < fX1 Or fX > fX2 Or .fY1 < fY1 Or .fY1 > fY2 Then
                    IsOutdated = True
                    Exit Function
                End If
            End With
            IsOutdated = False
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Lets other code hand in ready tables and their dataset. InitStops(False) does not reconnect
    ''' them, so the stops rows must already have a child relation named Parameters for InitStop to
    ''' read; the stops are then rebuilt and run.
    ''' </summary>
    Friend Sub SetStopsData(ByVal dtStops As DataTable, ByVal dtParameters As DataTable, ByVal dsData As DataSet)
        mdtStops = dtStops
        mdtParameters = dtParameters
        mdsData = dsData

        '
        ' Initialize stops
        '
        InitStops(False)
        '
        ' Run stops
        '
        RunStops()
    End Sub

    ''' <summary>
    ''' Takes only the stops and parameters tables from a default settings blob. The settings fields
    ''' and type read alongside are discarded, and a blob of another graph type leaves the tables as
    ''' they were.
    ''' </summary>
    Private Sub SetDefaultSettings(ByVal abySettings() As Byte)
        '
        ' Load stops information
        '
        Dim nType As enuGraphType
        Dim oSettings As TypeSignalSettings

        LoadSettings(abySettings, nType, oSettings, mdtStops, mdtParameters)
    End Sub

    ''' <summary>
    ''' Reads a settings blob: a 4-byte size (skipped), a type byte, the TypeSignalSettings fields,
    ''' then the stops table and the parameters table. Returns False without touching tSettings or
    ''' the tables when the type byte is not the signal type.
    ''' </summary>
    Private Function LoadSettings(ByVal abySettings() As Byte, ByRef nType As enuGraphType, ByRef tSettings As TypeSignalSettings, ByRef dtStops As DataTable, ByRef dtParameters As DataTable) As Boolean
        Dim oStream As New IO.MemoryStream(abySettings)
        Dim oReader As New IO.BinaryReader(oStream)

        Try
            oReader.ReadInt32() 'Size    As DWORD
            nType = oReader.ReadByte() 'nType   As enuGraphType
            If nType <> enuGraphType.enuGraphTypeSignal Then Return False

            tSettings.FromBinary(oReader)
            '
            ' Load stops information
            '
            LoadStops(oReader, dtStops, dtParameters)
            ' Version-1 blobs lack EntryCalcOption. The column is added and every existing row
            ' gets enuEntry, so InitStop can read it.
            If tSettings.nVersion = VERSION_1 Then
                If Not dtStops.Columns.Contains("EntryCalcOption") Then
                    dtStops.Columns.Add(New DataColumn("EntryCalcOption", GetType(Integer)))
                    For Each drData As DataRow In dtStops.Rows
                        drData("EntryCalcOption") = INSStops.enuEntryCalcOptions.enuEntry
                    Next
                End If
            End If

            Return True
        Finally
            ' Closing the reader also closes the memory stream, on both the success path and the
            ' early False path.
            oReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds the blob LoadSettings reads. The settings arrive by value, so stamping
    ''' CURRENT_VERSION does not change mtSettings.
    ''' </summary>
    Private Function SaveSettings(ByVal tSettings As TypeSignalSettings, ByVal dtStops As DataTable, ByVal dtParameters As DataTable) As Byte()
        If IsEmpty Then
            Return Nothing
        Else
            Dim oStream As New IO.MemoryStream
            Dim oWriter As New IO.BinaryWriter(oStream)

            Try
                ' Placeholder for the size: Write(0) writes a 4-byte Integer, overwritten once the
                ' length is known.
                oWriter.Write(0)
                oWriter.Write(CByte(enuGraphType.enuGraphTypeSignal))

                tSettings.nVersion = CURRENT_VERSION
                tSettings.ToBinary(oWriter)
                '
                ' Save stops information
                '
                SaveStops(oWriter, dtStops, dtParameters)

                ' Rewinds and replaces the placeholder with the total length as a UInt32 of the
                ' same 4 bytes; a 180-byte blob starts with 180.
                oStream.Position = 0
                oWriter.Write(Convert.ToUInt32(oStream.Length))

                SaveSettings = oStream.GetBuffer()
            Finally
                oWriter.Close()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Structure assignment copies every field, so tDstSettings becomes a separate copy of the
    ''' loaded settings.
    ''' </summary>
    Private Sub ConvertSettings(ByRef tSrcSettings As TypeSignalSettings, ByRef tDstSettings As TypeSignalSettings)
        tDstSettings = tSrcSettings
    End Sub

    ''' <summary>
    ''' Draws the three grab boxes, each spanning -BOX_DIM to +BOX_DIM around a vertex (6 units
    ''' across), in a colour that contrasts with the background; while dragging they use the XOR
    ''' pen, so drawing them again erases them.
    ''' </summary>
    Private Sub DrawSelection()
        Dim nOrgDrawMode As enuPCDDrawMode
        Dim nOrgLineStyle As enuLineStyle
        Dim nOrgLineWidth As Short
        Dim nColor As Integer

        With moPicture
            '
            ' Store original settings
            '
            nOrgDrawMode = .DrawMode
            nOrgLineStyle = .LineStyle
            nOrgLineWidth = .LineWidth
            '
            ' Prepare to draw selection box
            '
            .DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
            .LineStyle = enuLineStyle.enuLineStyleSolid
            .LineWidth = 1
            nColor = Me.HighLightColor(.BackColor)
            .ForeColor = nColor
            .DrawScale = 0
            '
            ' Draw selection box
            '
            .Line(22, mfDevX1 - BOX_DIM, mfDevY1 - BOX_DIM, mfDevX1 + BOX_DIM, mfDevY1 + BOX_DIM, 0, nColor)
            .Line(22, mfDevX2 - BOX_DIM, mfDevY2 - BOX_DIM, mfDevX2 + BOX_DIM, mfDevY2 + BOX_DIM, 0, nColor)
            .Line(22, mfDevX3 - BOX_DIM, mfDevY3 - BOX_DIM, mfDevX3 + BOX_DIM, mfDevY3 + BOX_DIM, 0, nColor)

            '
            ' Restore original settings
            '
            .LineStyle = nOrgLineStyle
            .LineWidth = nOrgLineWidth
            .DrawMode = nOrgDrawMode
        End With
    End Sub

    ''' <summary>
    ''' Classifies a device point against the marker. An unplaced marker is hit everywhere as a
    ''' whole. Otherwise, with bBoxes set, the apex box is tested first and then the two base boxes,
    ''' each within BOX_DIM on both axes; after that, any edge within 4 units or the interior counts
    ''' as the whole body. Delete passes bBoxes as False, so only body hits count there.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal bBoxes As Boolean) As enuSelect
        DoSelection = enuSelect.enuSelectNone
        If Not mbRealSignal Then
            DoSelection = enuSelect.enuSelectAll
        Else
            ' Device vertices are recomputed first, so the test matches the current scale rather
            ' than the last drawing.
            CalcDeviceCoords()

            If bBoxes And Math.Abs(x - mfDevX1) <= BOX_DIM And Math.Abs(y - mfDevY1) <= BOX_DIM Then
                DoSelection = enuSelect.enuSelectPoint1
            ElseIf bBoxes And Math.Abs(x - mfDevX2) <= BOX_DIM And Math.Abs(y - mfDevY2) <= BOX_DIM Then
                DoSelection = enuSelect.enuSelectPoint2
            ElseIf bBoxes And Math.Abs(x - mfDevX3) <= BOX_DIM And Math.Abs(y - mfDevY3) <= BOX_DIM Then
                DoSelection = enuSelect.enuSelectPoint3
            ElseIf PointOnSegment(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, 4) Or PointOnSegment(x, y, mfDevX2, mfDevY2, mfDevX3, mfDevY3, 4) Or PointOnSegment(x, y, mfDevX3, mfDevY3, mfDevX1, mfDevY1, 4) Or PointInsideTriangle(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, mfDevX3, mfDevY3) Then
                ' PointInsideTriangle rejects points exactly on an edge, so the 4-unit edge tests
                ' are what catch clicks on the outline.
                DoSelection = enuSelect.enuSelectAll
            End If
        End If
    End Function

    ''' <summary>
    ''' Fill colour per signal: long uses RGB(0, 192, 0) and short the palette's Sysplot3 entry,
    ''' both with the alpha byte forced to &amp;HFF; pending signals fill white. Any other signal
    ''' value returns 0.
    ''' </summary>
    Private Function GetFillColor(ByVal nSignal As enuSignals) As Integer
        Select Case nSignal
            Case enuSignals.enuSignalsLong
                GetFillColor = RGB(0, 192, 0) Or CInt(&HFF000000)
            Case enuSignals.enuSignalsShort
                GetFillColor = moPicture.Palette(enuPCDPalette.enuPalSysplot3) Or CInt(&HFF000000)
            Case enuSignals.enuSignalsPendingLong, enuSignals.enuSignalsPendingShort
                GetFillColor = Color.White.ToArgb
        End Select
    End Function

    ''' <summary>
    ''' Outline colour: long and short take the gridline palette colour with its RGB bits inverted
    ''' and its alpha kept; pending long uses the enuPalSigShort entry and pending short Sysplot3,
    ''' both made opaque. Other signal values return 0.
    ''' </summary>
    Private Function GetLineColor(ByVal nSignal As enuSignals) As Integer
        Dim nAlpha As Integer

        Select Case nSignal
            Case enuSignals.enuSignalsLong, enuSignals.enuSignalsShort
                nAlpha = (moPicture.Palette(enuPCDPalette.enuPalGridlines) And &HFF000000)
                ' And binds tighter than Or, so this is ((Not rgb) And &HFFFFFF) Or alpha: a
                ' gridline colour of &HFFC0C0C0 gives &HFF3F3F3F.
                GetLineColor = (Not (moPicture.Palette(enuPCDPalette.enuPalGridlines) And &HFFFFFF)) And &HFFFFFF Or nAlpha
            Case enuSignals.enuSignalsPendingLong
                GetLineColor = moPicture.Palette(enuPCDPalette.enuPalSigShort) Or CInt(&HFF000000)
            Case enuSignals.enuSignalsPendingShort
                GetLineColor = moPicture.Palette(enuPCDPalette.enuPalSysplot3) Or CInt(&HFF000000)
        End Select
    End Function

    ''' <summary>
    ''' Colour of the vertical line at the apex: the fixed RGB(0, 192, 0) for both long kinds and
    ''' the Sysplot3 palette entry for both short kinds, with no alpha forced; other values return
    ''' 0.
    ''' </summary>
    Private Function GetVerticalLineColor(ByVal nSignal As enuSignals) As Integer
        Select Case nSignal
            Case enuSignals.enuSignalsLong, enuSignals.enuSignalsPendingLong
                GetVerticalLineColor = RGB(0, 192, 0)
            Case enuSignals.enuSignalsShort, enuSignals.enuSignalsPendingShort
                GetVerticalLineColor = moPicture.Palette(enuPCDPalette.enuPalSysplot3)
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the three device vertices from the apex and width. The width's device span sets the
    ''' base, centred under the apex, and the base sits SIG_RATIO times that span away on the side
    ''' SigSign gives. A width spanning 20 units puts the corners at DevX1 -/+ 10 and, for a long
    ''' marker, both at DevY1 + 24.
    ''' </summary>
    Private Sub CalcDeviceCoords()
        Dim fFst As Single

        ' A zero width, apex x or price skips the update and keeps the previous device vertices.
        If mtSettings.fWidth = 0 Or mfX1 = 0 Or mfY1 = 0 Then Exit Sub

        mfDevX1 = moPicture.XUserToDev(mfX1, mlScale)
        mfDevY1 = moPicture.YUserToDev(mfY1, mlScale)

        ' Span in device units of fWidth user units, measured from user 0 so that only the scale
        ' matters, not the offset.
        fFst = moPicture.XUserToDev(mtSettings.fWidth, mlScale) - moPicture.XUserToDev(0, mlScale)

        mfDevX2 = mfDevX1 - fFst / 2
        mfDevX3 = mfDevX1 + fFst / 2

        fFst = fFst * SIG_RATIO

        mfDevY2 = mfDevY1 + SigSign(mtSettings.nSignal) * fFst

        mfDevY3 = mfDevY2
    End Sub

    ''' <summary>
    ''' Inverse of CalcDeviceCoords after a vertex drag: the apex comes back from DevX1 and DevY1,
    ''' and the width from the user-space distance between the base corners. Skipped when DevX1 or
    ''' DevY1 is 0.
    ''' </summary>
    Private Sub CalcUserCoords()
        If mfDevX1 = 0 Or mfDevY1 = 0 Then Exit Sub

        mfX1 = moPicture.XDevToUser(mfDevX1, mlScale)
        mfY1 = moPicture.YDevToUser(mfDevY1, mlScale)

        mtSettings.fWidth = System.Math.Abs(moPicture.XDevToUser(mfDevX3, mlScale) - moPicture.XDevToUser(mfDevX2, mlScale))
    End Sub

    ''' <summary>
    ''' +1 for long and pending long, -1 for every other signal; the base lies at a larger device y
    ''' than the apex for +1 and a smaller one for -1.
    ''' </summary>
    Private Function SigSign(ByVal nSignal As enuSignals) As Single
        SigSign = IIf(nSignal = enuSignals.enuSignalsLong Or nSignal = enuSignals.enuSignalsPendingLong, 1, -1)
    End Function

    ''' <summary>
    ''' Both conversions use moDP's current periodicity and compression. ConvertTBOToDate first
    ''' rounds with CInt, which rounds halves to even, so 10.5 maps to bar 10 and 11.5 to bar 12.
    ''' </summary>
    Private Function ConvertDateToTBO(ByVal dDate As Date) As Single
        ConvertDateToTBO = moDP.ConvertDateToTBO(dDate, moDP.Periodicity, moDP.Compression)
    End Function

    Private Function ConvertTBOToDate(ByVal fTBO As Single) As Date
        ConvertTBOToDate = moDP.ConvertTBOToDate(CInt(fTBO), moDP.Periodicity, moDP.Compression)
    End Function

    ''' <summary>
    ''' Picks a colour that stands out against lColor. Alpha is dropped, each channel becomes 255 if
    ''' below 128 and 0 otherwise, and the result is packed with alpha &amp;HFF, nBlue at bits
    ''' 16-23, nGreen at 8-15 and nRed at 0-7.
    ''' </summary>
    Private Function HighLightColor(ByVal lColor As Integer) As Integer
        Dim nRed As Integer
        Dim nGreen As Integer
        Dim nBlue As Integer

        lColor = lColor And &HFFFFFF

        nRed = (lColor \ &H10000 Mod &H100)
        nGreen = (lColor \ &H100 Mod &H100)
        nBlue = (lColor \ &H1 Mod &H100)

        '
        ' Note, to make color more visible, the brightness is enhanced
        '
        nBlue = IIf((nBlue < 128), &HFF, &H0)
        nGreen = IIf((nGreen < 128), &HFF, &H0)
        nRed = IIf((nRed < 128), &HFF, &H0)

        ' All-zero and all-255 results get a fixed substitute: a white background (all channels 0
        ' after the flip) gives &HFFFF0000, and a black background gives &HFFFFFF40.
        If nRed = 0 And nGreen = 0 And nBlue = 0 Then
            nBlue = &HFF
        ElseIf nBlue = &HFF And nGreen = &HFF And nRed = &HFF Then
            nRed = &H40 'Make it dark gray
        End If

        HighLightColor = &HFF000000 + nBlue * &H10000 + nGreen * &H100 + nRed
    End Function

    ''' <summary>
    ''' True when the point is within fTolerance of the segment: first a bounding-box test grown by
    ''' the tolerance, then the perpendicular distance to the line. For segment (0,0)-(10,0), point
    ''' (5,3) and tolerance 4, the distance is 3, so the point is on it. A zero-length segment
    ''' matches only the exact point, and points outside the grown box return False.
    ''' </summary>
    Private Function PointOnSegment(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean
        If x0 = x1 And y0 = y1 Then
            PointOnSegment = (x = x0) And (y = y0)
        ElseIf x >= System.Math.Min(x0, x1) - fTolerance And x <= System.Math.Max(x0, x1) + fTolerance And y >= System.Math.Min(y0, y1) - fTolerance And y <= System.Math.Max(y0, y1) + fTolerance Then
            PointOnSegment = (System.Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / System.Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))) <= fTolerance)
        End If
    End Function

    ''' <summary>
    ''' Inside test using the signs of the edge cross products: the point is inside only when all
    ''' three have the same strict sign, which works for either vertex order. Points on an edge or a
    ''' vertex, and any point of a degenerate triangle, give a zero product and return False.
    ''' Triangle (0,0), (10,0), (0,10) with point (2,2) gives 20, 60 and 20: inside.
    ''' </summary>
    Friend Function PointInsideTriangle(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single) As Boolean
        Dim fZ12 As Single, fZ23 As Single, fZ31 As Single

        fZ12 = (fY - fY1) * (fX2 - fX1) - (fX - fX1) * (fY2 - fY1)
        fZ31 = (fY - fY3) * (fX1 - fX3) - (fX - fX3) * (fY1 - fY3)
        fZ23 = (fY - fY2) * (fX3 - fX2) - (fX - fX2) * (fY3 - fY2)

        If fZ12 * fZ23 > 0 And fZ23 * fZ31 > 0 Then
            PointInsideTriangle = True
        Else
            PointInsideTriangle = False
        End If

    End Function

    ''' <summary>
    ''' Runs every enabled stop from the bar under the apex, with entry at that bar's close and
    ''' evaluation from the next bar; long and pending long run long, everything else short. Each
    ''' CalculateExit writes tExitInfo, whose exit bar is clamped to the last record. A second loop
    ''' then gives every enabled stop a fresh signal list holding the entry and the exit bar that
    ''' tExitInfo holds after the first loop, provided that bar is not before the entry.
    ''' </summary>
    Private Sub RunStops()
        If moDP Is Nothing Then Exit Sub

        Dim nSignal As enuSignals
        Dim oStops As CStopsInfo
        Dim nRec As Integer
        Dim tExitInfo As INSStops.TypeExitInfo

        If mtSettings.nSignal = enuSignals.enuSignalsLong Or mtSettings.nSignal = enuSignals.enuSignalsPendingLong Then
            nSignal = enuSignals.enuSignalsLong
        Else
            nSignal = enuSignals.enuSignalsShort
        End If

        ' CInt rounds the apex x to a whole TBO. If no record matches, the stops keep their
        ' previous signal lists.
        nRec = moDP.FindRecordByTBO(CInt(mfX1))

        If nRec < 0 Then Exit Sub

        ' tExitInfo starts zeroed, so the exit bar defaults to the last record; NumRec 500 gives
        ' 499.
        If tExitInfo.nExitBar <= 0 Then tExitInfo.nExitBar = moDP.NumRec - 1
        For Each oStops In mcolStops.Values
            If oStops.bEnabled Then
                '
                ' Set stop parameters
                '
                SetStopParams(oStops.oStop, oStops.afDefParam)

                '
                ' Calculate stop for entire price series
                '
                oStops.oStop.CalculateExit(nSignal = enuSignals.enuSignalsLong, moDP, New OSIndi.CIndicatorLib, nRec + 1, moDP.Close(nRec), False, Nothing, Nothing, tExitInfo)
                ' An exit bar at or past NumRec is clamped to the last record, so 520 with NumRec
                ' 500 becomes 499.
                If tExitInfo.nExitBar >= moDP.NumRec Then
                    tExitInfo.nExitBar = moDP.NumRec - 1
                End If

            End If
        Next

        For Each oStops In mcolStops.Values
            If oStops.bEnabled Then
                '
                ' Create signal object and place the signal come from
                '
                oStops.oSignals = New OSUtility.CSignals
                If tExitInfo.nExitBar >= nRec Then
                    ' Entry at the apex bar's close, exit at the shared exit bar. When that bar
                    ' lies before the entry the stop keeps an empty list, and DrawStop skips it.
                    oStops.oSignals.AddSignal(nSignal, moDP.Close(nRec), nRec)
                    oStops.oSignals.AddSignal(enuSignals.enuSignalsExit, tExitInfo.nExitBar)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the stop's parameter values by index and resets each output line to its default
    ''' colour and style with width 1. When a template manager exists, the default chart template
    ''' then applies its own plot settings on top. afParam needs at least NumParameters entries.
    ''' </summary>
    Private Sub SetStopParams(ByVal oStop As CStopBase, ByVal afParam() As Single)
        Dim i As Integer


        For i = 0 To oStop.NumParameters - 1
            oStop.ParameterValue(CShort(i)) = afParam(i)
        Next i


        For i = 0 To oStop.NumLines - 1
            oStop.LineColor(CShort(i)) = oStop.LineColorDefault(CShort(i))
            oStop.LineStyle(CShort(i)) = oStop.LineStyleDefault(CShort(i))
            oStop.LineWidth(CShort(i)) = 1
        Next i

        If OSUtility.modUtilityMain.goChartTemplateManager IsNot Nothing Then
            OSUtility.modUtilityMain.goChartTemplateManager.GetTemplate(OSUtility.modUtilityMain.goChartTemplateManager.GetDefaultTemplate, False).LoadPlottable(oStop)
        End If
    End Sub

    ''' <summary>
    ''' Ensures the stops system plot exists, then plots each enabled stop's signals into it and
    ''' draws the child graphs. A Static flag, which VB keeps per instance here, makes nested calls
    ''' return at once; it is cleared in Finally, which also runs on the early Exit Sub.
    ''' </summary>
    Private Overloads Sub DrawStops(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Static bReEntrant As Boolean

        Dim oStops As CStopsInfo
        Dim oGraph As IOTGraph

        '
        ' Don't re-enter this method
        '
        If bReEntrant Then Exit Sub

        Try
            '
            ' Prevent re-entrance of this method
            '
            bReEntrant = True

            If mcolStops.Count = 0 Then Exit Sub

            ' On first use the plot is created through the outside graph manager, passed through
            ' Terminate(False), and initialized with this object as owner and with moDP's
            ' periodicity and compression. Later draws pass it through Terminate(True) before
            ' plotting again.
            If moPlot Is Nothing Then
                moPlot = CType(moGraphManager.CreateSystemPlot(moDP, moDP.Periodicity, moDP.Compression, "", "CSignalWithStops", enuPlotType.enuPlotTypeIndicator, "CSignalWithStops", Me), CSystemPlotExBase)
                moPlot.Terminate(False)
                moPlot.ProgID = "CSignalWithStops"
                moPlot.Initialize(Me, moDP, moDP.Periodicity, moDP.Compression, "", enuPlotType.enuPlotTypeIndicator, -1)
                moPlot.Name = "CSignalWithStops"
            Else
                moPlot.Terminate(True)
            End If


            '
            ' Draw stops
            '
            For Each oStops In mcolStops.Values
                If oStops.bEnabled Then
                    DrawStop(oStops)
                End If
            Next

            '
            ' Draw graphs
            '
            For Each oGraph In mcolGraphs.Values
                ' Child graphs are drawn after the stops, so they paint over them.
                oGraph.Draw(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
            Next
        Finally
            '
            ' Allow drawing again
            '
            bReEntrant = False
        End Try
    End Sub

    ''' <summary>
    ''' Plots one stop's entry and exit signals into the shared plot; skipped until RunStops has
    ''' given the stop a non-empty signal list.
    ''' </summary>
    Private Sub DrawStop(ByRef oStopInfo As CStopsInfo)
        '
        ' Draw signals and entry/exit arrows
        '
        If oStopInfo.oSignals Is Nothing Then Exit Sub
        If oStopInfo.oSignals.NumberOfSignals = 0 Then Exit Sub

        oStopInfo.oStop.Plot(moDP, oStopInfo.oSignals, New OSIndi.CIndicatorLib, moPlot, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Hands the stops plot back to the outside graph manager and forgets it, so the next DrawStops
    ''' creates a new one.
    ''' </summary>
    Private Sub DeleteStopsPlots()
        If moPlot IsNot Nothing Then
            moGraphManager.DeleteSystemPlot(moPlot)
            moPlot = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Makes sure both tables exist with their columns. Returns True only when the stops table had
    ''' no columns and was just built; an existing stops table returns False even if the parameters
    ''' table had to be built.
    ''' </summary>
    Private Function CreateAllTables() As Boolean
        '
        ' If the data sets were not created (i.e., when group doesn't have
        ' a signal with stops), then create them now.
        '
        If mdtStops Is Nothing Then
            mdtStops = New DataTable("Stops")
        End If
        If mdtStops.Columns.Count = 0 Then
            CreateStopsTable()
            CreateAllTables = True
        End If

        If mdtParameters Is Nothing Then
            mdtParameters = New DataTable("Parameters")
        End If
        If mdtParameters.Columns.Count = 0 Then
            CreateParametersTable()
        End If

    End Function

    ''' <summary>
    ''' Six required columns; Stop is the primary key, so each stop name can appear only once.
    ''' </summary>
    Private Sub CreateStopsTable()
        Dim i As Integer
        Dim dc() As DataColumn
        Dim dcPK() As DataColumn

        '
        ' Create columns
        '
        ReDim dc(5)
        dc(0) = New DataColumn("Stop", GetType(String))
        dc(1) = New DataColumn("Enabled", GetType(Boolean))
        dc(2) = New DataColumn("Optimize", GetType(Boolean))
        dc(3) = New DataColumn("Unit", GetType(Integer))
        dc(4) = New DataColumn("ClosePrices", GetType(Boolean))
        dc(5) = New DataColumn("EntryCalcOption", GetType(Integer))
        '
        ' Set primary key
        '
        ReDim dcPK(0)
        dcPK(0) = dc(0)
        '
        ' Add columns
        '
        For i = 0 To dc.Length - 1
            dc(i).AllowDBNull = False
            mdtStops.Columns.Add(dc(i))
        Next i
        mdtStops.PrimaryKey = dcPK
    End Sub

    ''' <summary>
    ''' Eight required columns with the key (Stop, Parameter), giving one row per parameter index
    ''' per stop.
    ''' </summary>
    Private Sub CreateParametersTable()
        Dim i As Integer
        Dim dc() As DataColumn
        Dim dcPK() As DataColumn

        '
        ' Create columns
        '
        ReDim dc(7)
        dc(0) = New DataColumn("Stop", GetType(String))
        dc(1) = New DataColumn("Parameter", GetType(Integer))
        dc(2) = New DataColumn("ParameterName", GetType(String))
        dc(3) = New DataColumn("Optimize", GetType(Boolean))
        dc(4) = New DataColumn("MinValue", GetType(Single))
        dc(5) = New DataColumn("MaxValue", GetType(Single))
        dc(6) = New DataColumn("Increment", GetType(Single))
        dc(7) = New DataColumn("DefaultValue", GetType(Single))
        '
        ' Set primary key
        '
        ReDim dcPK(1)
        dcPK(0) = dc(0)
        dcPK(1) = dc(1)
        '
        ' Add columns
        '
        For i = 0 To dc.Length - 1
            dc(i).AllowDBNull = False
            mdtParameters.Columns.Add(dc(i))
        Next i
        mdtParameters.PrimaryKey = dcPK
    End Sub

    ''' <summary>
    ''' Reconciles the tables with the global stop registry and returns True when it changed them.
    ''' When not newly creating, it drops rows for stops no longer registered, together with their
    ''' parameter rows, and re-adds parameters whose count differs from the stop's. It then adds
    ''' registered stops that are not position-based: all of them for a new table, where only two
    ''' named stops start enabled, and otherwise only the missing ones, which start disabled.
    ''' </summary>
    Private Function UpdateStops(ByVal bNewlyCreating As Boolean) As Boolean
        '
        ' Synchronize the stops with the recordset
        '   Removing items that are no longer there and
        '   adding items that were created.
        '
        Dim rs As DataRow
        Dim oView As DataView
        Dim rsParams() As DataRow
        Dim oParamView As DataView
        Dim oStop As CStopBase
        Dim sName As String
        Dim i As Integer
        Dim j As Integer

        '
        ' Delete stop from recordset if the stop was deleted in the GUI
        '
        If bNewlyCreating = False Then
            ' Walks backwards, so deleting row i never shifts the rows still to be visited.
            For i = mdtStops.Rows.Count - 1 To 0 Step -1
                rs = mdtStops.Rows(i)
                sName = rs("Stop")
                If Not modSDK.gcolAllStops.ContainsKey(sName) Then
                    EldeLin.modOTError.Log("Deleting stop: '" & sName & "'")
                    '
                    ' Remove row from stops table
                    '
                    rs.Delete()

                    '
                    ' Remove associated rows from parameters table
                    '
                    rsParams = mdtParameters.Select("Stop='" & OSUtility.modDBUtils.SQLFixup(sName) & "'")
                    For j = 0 To rsParams.Length - 1
                        rsParams(j).Delete()
                    Next j

                    '
                    ' Indicate that recordset update was done
                    '
                    UpdateStops = True
                End If
            Next i

            ' AcceptChanges removes the deleted rows for good, so the index loops and the view
            ' below see only surviving rows.
            mdtStops.AcceptChanges()
            mdtParameters.AcceptChanges()
        End If

        '
        ' Sort the recordset by signal name
        '
        oView = New DataView(mdtStops)
        ' Sorted on Stop so that Find can look up a stop name; the view also reflects rows added
        ' later in this method.
        oView.Sort = "Stop"
        oView.RowStateFilter = DataViewRowState.CurrentRows
        oParamView = New DataView(mdtParameters)
        '
        ' Add stop parameters which are not in tables
        '

        If bNewlyCreating = False Then
            ' Every remaining row names a registered stop, since the loop above removed the
            ' others, so the registry lookup finds it.
            For i = 0 To mdtStops.Rows.Count - 1
                sName = mdtStops.Rows(i)("Stop")
                oStop = CVotingEngineLib.CreateStopObject(modSDK.gcolAllStops(sName))

                If Not oStop.PositionBased Then
                    oParamView.RowFilter = "Stop='" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
                    ' InitStopParameters reads parameter rows by position up to NumParameters, so
                    ' a count mismatch is repaired by deleting and re-adding that stop's parameter
                    ' rows.
                    If oParamView.Count <> oStop.NumParameters Then
                        EldeLin.modOTError.Log(EldeLin.modLocalize.TL("Mismatch between number of parameters (%1) in table, and in the stop (%2). Re-adding parameters for: %3", oParamView.Count, oStop.NumParameters, sName))
                        AddStopParametersToTable(oStop, sName)
                        UpdateStops = True
                    End If
                End If

                oStop.Dispose()
            Next i
        End If

        '
        ' Add stops to recordset if they were added to the dictionary
        ' but not added to the recordset
        '
        For i = 0 To modSDK.gcolAllStops.Count - 1
            sName = modSDK.gcolAllStops.GetKey(i)
            '
            ' Always create an instance of the stops because we need to get the unique wrapper name
            '
            oStop = CVotingEngineLib.CreateStopObject(modSDK.gcolAllStops.GetByIndex(i))

            '
            ' Verify that the stop is not position based, since position based
            ' exit stops aren't available in the exit stops listbox.
            '
            If Not oStop.PositionBased Then
                If bNewlyCreating Then
                    Dim bEnabled As Boolean

                    ' Only "Fixed Loss Stop" and "Eights Stop", compared case-insensitively, start
                    ' enabled in a fresh table.
                    bEnabled = bNewlyCreating And (StrComp(oStop.Name, "Fixed Loss Stop", CompareMethod.Text) = 0 Or StrComp(oStop.Name, "Eights Stop", CompareMethod.Text) = 0)
                    AddStopToTable(oStop, bEnabled)
                    AddStopParametersToTable(oStop, oStop.Name)
                    UpdateStops = True

                ElseIf oView.Find(sName) < 0 Then
                    '
                    ' Add stop to table
                    '
                    AddStopToTable(oStop, bNewlyCreating)
                    ' bNewlyCreating is False on this branch, so a stop registered after the table
                    ' was built is added disabled.
                    AddStopParametersToTable(oStop, oStop.Name)
                    UpdateStops = True
                End If
            End If

            ' Each temporary stop object is disposed on every iteration, whether or not a row was
            ' added.
            oStop.Dispose()
        Next i
    End Function

    ''' <summary>
    ''' Script changed and deleted notifications land here: the tables are created if missing and
    ''' reconciled with the registry, with freshly built tables treated as new. The stop objects in
    ''' mcolStops are not rebuilt here.
    ''' </summary>
    Private Sub UpdateSingleStopsCausedByVBA()
        Dim bNewlyCreating As Boolean

        bNewlyCreating = CreateAllTables()
        '
        ' Must call UpdateStops() before stops are initialized
        '
        UpdateStops(bNewlyCreating)

    End Sub

    ''' <summary>
    ''' Appends one stops row from the stop's current unit, close-price and entry settings, after
    ''' deleting any row already under that name so the primary key stays unique; SQLFixup prepares
    ''' the name for the Select filter.
    ''' </summary>
    Private Sub AddStopToTable(ByVal oStop As CStopBase, ByVal bEnable As Boolean)
        Dim rs As DataRow() = mdtStops.Select("Stop='" & OSUtility.modDBUtils.SQLFixup(oStop.Name) & "'")
        Dim drStop As DataRow
        Dim i As Integer

        '
        ' Delete any duplicate stop names
        '
        For i = 0 To rs.Length - 1
            rs(i).Delete()
        Next i

        '
        ' Add stop to table
        '
        drStop = mdtStops.NewRow()
        drStop("Stop") = oStop.Name
        drStop("Enabled") = bEnable
        drStop("Optimize") = False
        drStop("Unit") = oStop.Unit
        drStop("ClosePrices") = oStop.UseClosePrice
        drStop("EntryCalcOption") = oStop.EntryCalcOption

        mdtStops.Rows.Add(drStop)
    End Sub

    ''' <summary>
    ''' Replaces all parameter rows for the stop with one row per parameter, numbered from 0,
    ''' holding the stop's optimize flag, range and increment, with its fixed value as the default.
    ''' </summary>
    Private Sub AddStopParametersToTable(ByVal oStop As CStopBase, ByVal sName As String)
        Dim rs As DataRow() = mdtParameters.Select("Stop='" & OSUtility.modDBUtils.SQLFixup(oStop.Name) & "'")
        Dim drParam As DataRow
        Dim i As Integer

        '
        ' Delete any duplicate stop parameters
        '
        For i = 0 To rs.Length - 1
            rs(i).Delete()
        Next i

        '
        ' Add stop parameters to table
        '
        For i = 0 To oStop.NumParameters - 1
            drParam = mdtParameters.NewRow()
            drParam("Stop") = oStop.Name
            ' The index is stored as text and converted by the Integer column.
            drParam("Parameter") = CStr(i)
            drParam("ParameterName") = OSUtility.modDBUtils.SQLFixup(oStop.ParameterName(i))
            drParam("Optimize") = oStop.ParameterOptimized(i)
            drParam("MinValue") = OSUtility.modDBUtils.NumericToUS(oStop.ParameterMinValue(i))
            drParam("MaxValue") = OSUtility.modDBUtils.NumericToUS(oStop.ParameterMaxValue(i))
            drParam("Increment") = OSUtility.modDBUtils.NumericToUS(oStop.ParameterIncrementValue(i))
            drParam("DefaultValue") = OSUtility.modDBUtils.NumericToUS(oStop.ParameterFixedValue(i))

            mdtParameters.Rows.Add(drParam)
        Next i
    End Sub

    ''' <summary>
    ''' Reads the two tables in the order SaveStops writes them, stops first; the reader's base
    ''' stream must be positioned just after the settings fields.
    ''' </summary>
    Private Sub LoadStops(ByVal oReader As IO.BinaryReader, ByRef dtStops As DataTable, ByRef dtParameters As DataTable)
        Dim odt As OSUtility.CBinaryDataTable

        odt = OSUtility.CBinaryDataTable.Deserialize(oReader.BaseStream)
        dtStops = odt.DataTable

        odt = OSUtility.CBinaryDataTable.Deserialize(oReader.BaseStream)
        dtParameters = odt.DataTable
    End Sub

    ''' <summary>
    ''' Writes the stops table and then the parameters table to the same stream; LoadStops depends
    ''' on that order.
    ''' </summary>
    Private Sub SaveStops(ByVal oWriter As IO.BinaryWriter, ByVal dtStops As DataTable, ByVal dtParameters As DataTable)
        Dim oData As New OSUtility.CBinaryDataTable(dtStops)
        Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

        oFormatter.Serialize(oWriter.BaseStream, oData)

        oData = New OSUtility.CBinaryDataTable(dtParameters)
        oFormatter.Serialize(oWriter.BaseStream, oData)
    End Sub

    ''' <summary>
    ''' Rebuilds the stop objects from the table. The old plot and stop objects are dropped and the
    ''' tables are optionally related; then a CStopsInfo is made for each enabled row whose stop
    ''' name is still registered, keyed by the stop's Name.
    ''' </summary>
    Private Sub InitStops(ByVal bConnectTables As Boolean)
        Dim oStops As CStopsInfo
        Dim oStop As CStopBase
        Dim sName As String
        Dim sWrapperName As String
        Dim i As Integer

        '
        ' Delete old stops
        '
        TerminateStops()

        '
        ' Initialize database connection
        '
        If bConnectTables Then
            ' InitStop reads parameters through a child relation named Parameters, the name passed
            ' here.
            mdsData = OSUtility.CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")
        End If

        '
        ' Initialize stops collection
        '
        mcolStops = New SortedList(mdtStops.Rows.Count + 2)

        '
        ' Loop through stops
        '
        For i = 0 To mdtStops.Rows.Count - 1
            ' Disabled rows and rows naming unregistered stops are skipped, so mcolStops holds
            ' only enabled, available stops.
            If mdtStops.Rows(i)("Enabled") Then
                '
                ' Check if stop is valid
                '
                sName = mdtStops.Rows(i)("Stop")
                If modSDK.gcolAllStops.Contains(sName) Then
                    '
                    ' Create stop object
                    '
                    sWrapperName = modSDK.gcolAllStops(sName)

                    '
                    ' Initialize new stop
                    '
                    InitStop(mdtStops.Rows(i), sWrapperName, oStop, oStops)
                    '
                    ' Add stop object to collection
                    '
                    mcolStops.Add(oStop.Name, oStops)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Creates the stop object from its registry wrapper name and applies the row's unit,
    ''' close-price and entry options. The object is wrapped with its enabled and optimize flags,
    ''' and its parameters are loaded from the related rows. The default chart template is applied
    ''' when a template manager exists.
    ''' </summary>
    Private Sub InitStop(ByVal drStop As DataRow, ByVal sProgID As String, ByRef oStop As CStopBase, ByRef oStopInfo As CStopsInfo)
        '
        ' Initialize stop
        '
        oStop = CVotingEngineLib.CreateStopObject(sProgID)
        oStop.Unit = drStop("Unit")
        oStop.UseClosePrice = drStop("ClosePrices")
        oStop.EntryCalcOption = drStop("EntryCalcOption")
        '
        ' Create stop info object
        '
        oStopInfo = New CStopsInfo(oStop)
        oStopInfo.bEnabled = drStop("Enabled")
        oStopInfo.bOptimize = drStop("Optimize")
        '
        ' Init stop parameters
        '
        InitStopParameters(oStopInfo, drStop.GetChildRows("Parameters"))

        If OSUtility.modUtilityMain.goChartTemplateManager IsNot Nothing Then
            OSUtility.modUtilityMain.goChartTemplateManager.GetTemplate(OSUtility.modUtilityMain.goChartTemplateManager.GetDefaultTemplate, False).LoadPlottable(oStop)
        End If
    End Sub

    ''' <summary>
    ''' Sizes the per-parameter arrays to NumParameters and fills them from the related rows by
    ''' position, not by the Parameter column, so at least NumParameters rows are needed. A stop
    ''' with no parameters gets zero-length arrays, since ReDim to -1 creates them empty.
    ''' </summary>
    Private Sub InitStopParameters(ByRef oStopInfo As CStopsInfo, ByVal rsParams() As DataRow)
        Dim i As Integer
        Dim nParams As Integer

        nParams = oStopInfo.oStop.NumParameters

        ReDim oStopInfo.abOptimize(nParams - 1)
        ReDim oStopInfo.afDefParam(nParams - 1)
        ReDim oStopInfo.afOptParam(nParams - 1)
        ReDim oStopInfo.afMinParam(nParams - 1)
        ReDim oStopInfo.afMaxParam(nParams - 1)
        ReDim oStopInfo.afIncParam(nParams - 1)

        For i = 0 To nParams - 1
            oStopInfo.abOptimize(i) = rsParams(i)("Optimize")
            oStopInfo.afDefParam(i) = rsParams(i)("DefaultValue")
            oStopInfo.afMinParam(i) = rsParams(i)("MinValue")
            oStopInfo.afMaxParam(i) = rsParams(i)("MaxValue")
            oStopInfo.afIncParam(i) = rsParams(i)("Increment")
        Next i
    End Sub

    ''' <summary>
    ''' Same release as DeleteStopsPlots, plus clearing the stop objects; the Nothing check lets it
    ''' run before InitStops has ever built mcolStops.
    ''' </summary>
    Private Sub TerminateStops()
        If Not moPlot Is Nothing Then
            moGraphManager.DeleteSystemPlot(moPlot)
            moPlot = Nothing
        End If
        If Not mcolStops Is Nothing Then
            mcolStops.Clear()
        End If
    End Sub

    Public ReadOnly Property VBAScriptNotifyName() As String Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyName
        Get
            Dim sDesc As String = String.Empty

            Try
                VBAScriptNotifyName = "CSignalWithStops"
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    Public Property VBAScriptNotifyUniqueID() As Integer Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Get
            Dim sDesc As String = String.Empty

            Try
                VBAScriptNotifyUniqueID = mnVBAScriptUniqueID
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
        Set(ByVal nVBAScriptUniqueID As Integer)
            mnVBAScriptUniqueID = nVBAScriptUniqueID
        End Set
    End Property

    Public ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyPriority
        Get
            Dim sDesc As String = String.Empty

            Try
                VBAScriptNotifyPriority = enumNotifyPriority.enuLowest
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Both script notifications trigger the same reconcile of the stops tables.
    ''' </summary>
    Public Sub VBAScriptDeleted(ByVal nType As EldeLin.enumVBAScriptType, ByVal sProgID As String) Implements EldeLin.IOTVBAScriptNotify.VBAScriptDeleted
        Dim sDesc As String = String.Empty

        Try
            UpdateSingleStopsCausedByVBA()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public Sub VBAScriptChanged(ByRef anType() As EldeLin.enumVBAScriptType, ByRef asProgID() As String) Implements EldeLin.IOTVBAScriptNotify.VBAScriptChanged
        Dim sDesc As String = String.Empty

        Try
            UpdateSingleStopsCausedByVBA()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDesc)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDesc, False)
        End Try
    End Sub

    Public Sub VBAScriptChangedFinalCall() Implements EldeLin.IOTVBAScriptNotify.VBAScriptChangedFinalCall
        Dim sDesc As String = String.Empty
    End Sub

    Public Sub DelegatesUpdated(ByVal nType As EldeLin.enuVBACompileProject) Implements EldeLin.IOTVBAScriptNotify.DelegatesUpdated
        Dim sDesc As String = String.Empty
    End Sub

    ''' <summary>
    ''' Per-stop runtime record: the stop object fixed at construction, the signals RunStops last
    ''' produced for it, the flags from its table row, and per-parameter arrays sized by
    ''' InitStopParameters.
    ''' </summary>
    Private Class CStopsInfo
        Public ReadOnly oStop As CStopBase
        Public oSignals As CSignalsExBase
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single

        Public Sub New(ByVal oStop As CStopBase)
            Me.oStop = oStop
        End Sub
    End Class

    ''' <summary>
    ''' Persisted signal fields, written and read one by one in the order below; changing the order
    ''' or a field's width breaks existing blobs.
    ''' </summary>
    Private Structure TypeSignalSettings
        Public nVersion As Short
        Public nSignal As enuSignals
        Public dX1 As Date
        Public fY1 As Single
        Public fWidth As Single
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        Public sTPExchange As String
        Public bNoClip As Boolean
        Public nTag As Integer
        Public nChartZone As enuPCDChartZone
        Public bShowAcrossTimeframes As Boolean

        ''' <summary>
        ''' Reads the layout ToBinary writes: an Int16 version, an Int32 signal, an OLE date as a
        ''' Double, two Singles, Int16 periodicity and compression, a length-prefixed string, a
        ''' byte, an Int32 tag and two Int16 values.
        ''' </summary>
        Public Sub FromBinary(ByVal oReader As IO.BinaryReader)
            nVersion = oReader.ReadInt16()
            nSignal = oReader.ReadInt32()
            dX1 = Date.FromOADate(oReader.ReadDouble())
            fY1 = oReader.ReadSingle()
            fWidth = oReader.ReadSingle()
            nPeriodicity = oReader.ReadInt16()
            nCompression = oReader.ReadInt16()
            sTPExchange = oReader.ReadString()
            ' Any nonzero byte or short reads back as True; VB converts True to 255 through CByte
            ' and to -1 through CShort on the write side.
            bNoClip = (oReader.ReadByte() <> 0)
            nTag = oReader.ReadInt32()
            nChartZone = oReader.ReadInt16
            bShowAcrossTimeframes = oReader.ReadInt16
        End Sub

        Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
            oWriter.Write(nVersion)
            oWriter.Write(Convert.ToInt32(nSignal))
            oWriter.Write(dX1.ToOADate())
            oWriter.Write(fY1)
            oWriter.Write(fWidth)
            oWriter.Write(Convert.ToInt16(nPeriodicity))
            oWriter.Write(Convert.ToInt16(nCompression))
            ' A Nothing exchange is written as an empty string, so it reads back as String.Empty.
            oWriter.Write(If(sTPExchange, String.Empty))
            oWriter.Write(CByte(bNoClip))
            oWriter.Write(Convert.ToInt32(nTag))
            oWriter.Write(Convert.ToInt16(nChartZone))
            oWriter.Write(CShort(bShowAcrossTimeframes))
        End Sub
    End Structure

End Class
