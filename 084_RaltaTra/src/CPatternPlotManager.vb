' Draws chart overlays for detected patterns and for pivot points. Each pattern occurrence is kept
' as an assistant entry in matAssistantInfo, in the slot of its end record, and carries its own
' system plot. Draw clips the visible records to that array and turns the visibility settings into
' first records for pattern lines and for bullets. It then draws forming lines, formed lines,
' bullets with the text for the selected entry, and finally the pivot polyline. The mouse handlers
' run CheckForSelection, which finds the nearest bullet and stores the hit in moActivePattern.
' DrawSelectedAssistant reads that object on the next draw, and Terminate releases every plot the
' entries and the pivot line own.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

''' <summary>
''' Serves as a graph through CGraphBase and also as the graph manager for the plots it builds.
''' SetupSystemPlot and AddGraph hand Me to child plots, so those children work against this
''' object's picture and data provider.
''' </summary>
Public Class CPatternPlotManager
    Inherits CGraphBase
    Implements IOTGraphManager

    ''' <summary>
    ''' Each path is appended to AppPath() when InitializeTextures loads it. SetupAssistants later
    ''' picks one of the three loaded textures by the current bar spacing.
    ''' </summary>
    Private Const ASSISTANT_BITMAPPATH_SMALL As String = "\Textures\AssistantBullets_Small.bmp"
    Private Const ASSISTANT_BITMAPPATH_MEDIUM As String = "\Textures\AssistantBullets_Medium.bmp"
    Private Const ASSISTANT_BITMAPPATH_LARGE As String = "\Textures\AssistantBullets_Large.bmp"
    ''' <summary>
    ''' Passed to LoadTexture as the bitmap size. DrawAssistant also divides by it to get the inset
    ''' inside the texture: 0.5 / 32 = 0.015625.
    ''' </summary>
    Private Const ASSISTANT_BITMAP_SIZE As Short = 32

#Region "Private Type Declarations"

    ''' <summary>
    ''' Controls where Draw starts drawing. None moves the start past the end record, so the draw
    ''' loops run zero times. RightEdge keeps only the last nRightEdge visible records. All and
    ''' MostRecent start at the first visible record, and MostRecent also skips repeats of the same
    ''' pattern.
    ''' </summary>
    Public Enum enuPatternVisibility
        enuPatternVisibilityNone = 0
        enuPatternVisibilityMostRecent = 1
        enuPatternVisibilityRightEdge = 2
        enuPatternVisibilityAll = 3
    End Enum

    ''' <summary>
    ''' The values are single bits, so terms can be combined with Or. enuPatternTermSML is 1 Or 2 Or
    ''' 4 = 7.
    ''' </summary>
    Public Enum enuPatternTerm
        enuPatternTermOff = 0
        enuPatternTermShort = 1
        enuPatternTermMedium = 2
        enuPatternTermLong = 4
        enuPatternTermSML = enuPatternTermShort Or enuPatternTermMedium Or enuPatternTermLong
    End Enum

    ''' <summary>
    ''' A value type, so the PatternPlotSettings property hands out and takes in whole copies.
    ''' Changing a field on a copy that was read out has no effect until the copy is assigned back.
    ''' </summary>
    Friend Structure TypePatternPlotSettings
        Friend sProfileName As String

        Friend dStartDate As Date
        Friend dEndDate As Date
        Friend nStrength As enuPatternPower

        Friend sPatternName As String
        Friend sPatternKey As String
        Friend oIndicatorLib As CIndicatorLibBase
        Friend atPatternsToPlot() As CPatternSettings

        Friend oDisplaySettings As INSDisplaySettings

        ''' <summary>
        ''' Checked separately from nPatternVisibility. When None, Draw gives no bullet range and
        ''' CheckForSelection does no hit testing.
        ''' </summary>
        Friend nAssistantVisibility As enuPatternVisibility
        Friend nPatternVisibility As enuPatternVisibility
        ''' <summary>
        ''' Counted back from the clipped end record. For example, an end of 199 with nRightEdge 20
        ''' gives a first record of 180.
        ''' </summary>
        Friend nRightEdge As Integer
        ''' <summary>
        ''' enuTermNone makes InitializePivotsPlot drop the existing pivot line and build none.
        ''' </summary>
        Friend nPivotTerm As enuTerm
        ''' <summary>
        ''' Gates DrawFormingPatterns as a whole. When False, that pass draws nothing.
        ''' </summary>
        Friend bDisplayForming As Boolean
        Friend nAssistantTextColor As Integer
    End Structure

    ''' <summary>
    ''' One pattern occurrence. It is stored in the array at matAssistantInfo(nEndRec), next to
    ''' other occurrences that end on the same record.
    ''' </summary>
    Friend Structure TypeAssistantInfo
        Friend sPatternName As String
        Friend sPatternKey As String
        Friend sPatternDesc As String
        Friend nPatternType As CPatternBase.enuPatternType
        Friend nStrength As enuPatternPower
        Friend nDirection As enuPatternDirection
        Friend nTerm As enuPatternTerm
        Friend dStartDate As Date
        Friend dEndDate As Date
        ''' <summary>
        ''' Record indexes into the data provider. nFormRec and nEndRec are compared with the
        ''' visible range by the drawing passes.
        ''' </summary>
        Friend nStartRec As Integer
        Friend nFormRec As Integer
        Friend nEndRec As Integer
        ''' <summary>
        ''' X position, in time-based units, where the bullet is drawn and hit-tested.
        ''' FindCloseOccurrance skips an entry as a candidate when this is 0 or less.
        ''' </summary>
        Friend nEndTBO As Integer
        ''' <summary>
        ''' Price at which the bullet is anchored. The bullet sits mnYOffset pixels away from this
        ''' price, on the side given by nDirection.
        ''' </summary>
        Friend fPrice As Single
        ''' <summary>
        ''' Set by CheckForSelection on a hit and cleared on the next check. DrawAssistants reads it
        ''' to choose the highlighted texture cell.
        ''' </summary>
        Friend bSelected As Boolean
        ''' <summary>
        ''' Holds the lines drawn for this occurrence. DrawPattern draws each of its graphs, and
        ''' Terminate shuts it down.
        ''' </summary>
        Friend oPlot As CSystemPlotExBase
    End Structure

#End Region

#Region "Private Variable Declarations"

    ''' <summary>
    ''' SetupSystemPlot asks this manager to create every pattern plot and the pivot plot.
    ''' </summary>
    Private moGraphManager As IOTGraphManager
    Private moPicture As IOTPicture

    ''' <summary>
    ''' Read at every draw and every hit test. New settings therefore take effect on the next Draw,
    ''' except the pivot term, which is read only when the pivot line is built.
    ''' </summary>
    Private mtPlotSettings As TypePatternPlotSettings

    ''' <summary>
    ''' Records which entry is selected, by end record, index within that record, direction, price
    ''' and TBO. CheckForSelection writes it and DrawSelectedAssistant reads it.
    ''' </summary>
    Private moActivePattern As CActivePattern

    ''' <summary>
    ''' Jagged array. The outer index is a record number and the inner array lists the entries
    ''' ending on that record. A slot is Nothing when no entry ends there, and each loop that reads
    ''' the array checks for that.
    ''' </summary>
    Private matAssistantInfo()() As TypeAssistantInfo
    ''' <summary>
    ''' Polyline through alternating pivot highs and lows. It is rebuilt by InitializePivotsPlot and
    ''' drawn last by Draw.
    ''' </summary>
    Private moPivotPlot As CSystemPlotBase

    ''' <summary>
    ''' Passed as the zone to the picture's coordinate conversions in hit testing, in bullet
    ''' placement and in text placement.
    ''' </summary>
    Private mnScale As Integer

    ''' <summary>
    ''' Stored and returned through the chart zone property ID only. The drawing code uses mnScale,
    ''' not this value.
    ''' </summary>
    Private mnChartZone As enuPCDChartZone

    ''' <summary>
    ''' The texture fields below are chosen again on every DrawAssistants call by SetupAssistants,
    ''' so the bullet artwork follows the current zoom.
    ''' </summary>
    Private msBitmapPath As String
    Private mnBitmapSize As Short
    Private mnBulletSize As Short
    Private mnYOffset As Short
    Private mnTextureIDSmall As Integer
    Private mnTextureIDMedium As Integer
    Private mnTextureIDLarge As Integer
    Private mnTextureID As Integer

    ''' <summary>
    ''' Mirrors the result of the most recent mouse handler and is also exposed through Selected.
    ''' </summary>
    Private mbSelected As Boolean

#End Region

#Region "IOTGraphManagerX Implementation"

    ''' <summary>
    ''' Sets the child graph's scale from the zone, then initialises it against this object's
    ''' picture, this object as manager, and the shared data provider.
    ''' </summary>
    Public Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        Const sPROC As String = "IOTGraphManager_AddGraph"
        Dim s As String = String.Empty

        Try

            oGraph.GraphScale = nChartZone
            oGraph.Initialize(moPicture, Me, moDP)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            ' When the filter accepts the exception, it is logged together with s and not
            ' rethrown. The member then returns its default value, for example Nothing or False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the picture given to Initialize. It is Nothing before Initialize and after
    ''' Terminate.
    ''' </summary>
    Public ReadOnly Property OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Const sPROC As String = "IOTGraphManager_NSPicture"
            Dim s As String = String.Empty

            Try

                OTPicture = moPicture

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
    End Property

    Public Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        Const sPROC As String = "IOTGraphManager_CreateSystemPlot"
        Dim s As String = String.Empty

        Try
            Throw New NotImplementedException(sPROC & ": not implemented.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Const sPROC As String = "IOTGraphManager_DeleteSystemPlot"
        Dim s As String = String.Empty

        Try
            Throw New NotImplementedException(sPROC & ": not implemented.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    Public Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Const sPROC As String = "IOTGraphManager_GraphMode"
            Dim s As String = String.Empty

            Try
                Throw New NotImplementedException(sPROC & ": not implemented.")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                ' The record on which the pattern forms. DrawFormingPatterns tests it against the
                ' visible range.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
        Set(ByVal Value As enuPCDGraphMode)
            Const sPROC As String = "IOTGraphManager_GraphMode"
            Throw New NotImplementedException(sPROC & ": not implemented.")
        End Set
    End Property

    Public ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Const sPROC As String = "IOTGraphManager_SelectedGraph"
            Dim s As String = String.Empty

            Try
                Throw New NotImplementedException(sPROC & ": not implemented.")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Every coordinate conversion uses this scale.
    ''' </summary>
    Public Sub DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        Const sPROC As String = "IOTGraphManager_DeleteGraph"
        Dim s As String = String.Empty

    End Sub

    Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Const sPROC As String = "IOTGraphManager_DoubleClick"
        Dim s As String = String.Empty

    End Function

    Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
        Const sPROC As String = "IOTGraphManager_KeyDown"
        Dim s As String = String.Empty

    End Function

    Public Overloads Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Const sPROC As String = "IOTGraphManager_MouseDown"
        Dim s As String = String.Empty

    End Function

    Public Overloads Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Const sPROC As String = "IOTGraphManager_MouseMove"
        Dim s As String = String.Empty

    End Function

    Public Overloads Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Const sPROC As String = "IOTGraphManager_MouseUp"
        Dim s As String = String.Empty

    End Function

#End Region

#Region "IOTGraph Implementation"

    ''' <summary>
    ''' Stores the picture, manager and data provider, which every drawing and selection routine
    ''' reads. When no data provider is given, it stops after creating the active pattern. No pivot
    ''' plot is then built, so Draw has nothing to draw.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Const sPROC As String = "Initialize"
        Dim s As String = String.Empty

        Try

            moPicture = oPicture
            moGraphManager = oGraphManager
            moDP = oDP

            moActivePattern = New CActivePattern

            ' Leaves IsEmpty reporting True. Name also shows no symbol while moDP is Nothing.
            If moDP Is Nothing Then Exit Sub

            If mtPlotSettings.nStrength <> 0 _
            Then
                InitializePatternPlots()
            End If

            ' Runs on each Initialize. InitializePivotsPlot terminates any pivot plot left from an
            ' earlier call before it builds a new one.
            InitializePivotsPlot()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shuts down every plot this object created, then drops all shared references. After this
    ''' call, Draw exits at its picture check and IsEmpty returns True.
    ''' </summary>
    Public Overrides Sub Terminate()
        Const sPROC As String = "Terminate"
        Dim s As String = String.Empty

        Try

            ' Walks each record slot of the jagged array and skips slots that hold no entries.
            If matAssistantInfo IsNot Nothing Then
                For i As Integer = 0 To matAssistantInfo.Length - 1
                    If matAssistantInfo(i) IsNot Nothing Then
                        For j As Integer = 0 To matAssistantInfo(i).Length - 1
                            matAssistantInfo(i)(j).oPlot.Terminate(False)
                        Next j
                    End If
                Next i
            End If

            If moPivotPlot IsNot Nothing Then
                ' Called through CSystemPlotExBase, the same way InitializePivotsPlot releases the
                ' old pivot plot. The field is cleared so a later release does not run on the same
                ' plot twice.
                CType(moPivotPlot, CSystemPlotExBase).Terminate(False)
                moPivotPlot = Nothing
            End If

            ' Released last, after the plots that were built from these references have been
            ' terminated.
            moDP = Nothing
            moPicture = Nothing
            moGraphManager = Nothing
            matAssistantInfo = Nothing
            moActivePattern = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Built as "PatternPlotManager: " followed by the data provider's symbol. For a symbol "XYZ"
    ''' the result is "PatternPlotManager: XYZ", and with no provider only the prefix remains.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Const sPROC As String = "Name"
            Dim s As String = String.Empty

            Try
                Name = ""
                Name = "PatternPlotManager: "

                If moDP IsNot Nothing Then
                    Name = Name & moDP.Symbol
                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
    End Property

#Region "Graph Properties"

    ''' <summary>
    ''' Only the chart zone ID is supported. Any other ID raises an ApplicationException that names
    ''' the enum value, which goes to the shared catch filter.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropID As Short) As Object
        Const sPROC As String = "GetProperties"
        Dim s As String = String.Empty

        Try

            Select Case nPropID
                Case CShort(enuGraphProp.enuGraphPropChartZone)
                    GetProperties = mnChartZone
                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try

    End Function

    ''' <summary>
    ''' Value must convert to enuPCDChartZone under CType. The stored zone is only returned by
    ''' GetProperties.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Const sPROC As String = "SetProperties"
        Dim s As String = String.Empty

        Try

            Select Case nPropID
                Case CShort(enuGraphProp.enuGraphPropChartZone)
                    mnChartZone = CType(Value, enuPCDChartZone)
                Case Else
                    Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' The setter has no Try block. The getter returns whatever AddGraph or the host last assigned.
    ''' </summary>
    Public Overrides Property GraphScale() As Integer
        Get
            Const sPROC As String = "GraphScale"
            Dim s As String = String.Empty

            Try

                GraphScale = mnScale

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get

        Set(ByVal Value As Integer)
            mnScale = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the current selection holder, so a host can read which entry is selected.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Const sPROC As String = "GetTag"
        Dim s As String = String.Empty

        Try

            GetTag = moActivePattern

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    ''' <summary>
    ''' Replacing the tag changes which entry CheckForSelection clears first and which entry
    ''' DrawSelectedAssistant highlights.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oTag As Object)
        Const sPROC As String = "SetTag"
        Dim s As String = String.Empty

        Try

            moActivePattern = CType(oTag, CActivePattern)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports the pattern-assistant graph type, whatever settings are in force.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Const sPROC As String = "Type"
            Dim s As String = String.Empty

            Try

                Type = enuGraphType.enuGraphTypePatternAssistant

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Also overwritten by each of the three mouse handlers with the result of its hit test.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Const sPROC As String = "Selected"
            Dim s As String = String.Empty

            Try
                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns Nothing. This graph receives its settings through the PatternPlotSettings
    ''' property.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Const sPROC As String = "GetSettings"
        Dim s As String = String.Empty

        Try

            GetSettings = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    Public Overrides Sub SetSettings(ByVal oSettings() As Byte)
        Const sPROC As String = "SetSettings"
        Dim s As String = String.Empty

    End Sub


#End Region

#End Region

#Region "Object Properties"

    ''' <summary>
    ''' Get returns a copy of the structure and Set replaces the whole structure. Because the pivot
    ''' line is built only by InitializePivotsPlot, a new nPivotTerm needs that public method to run
    ''' again.
    ''' </summary>
    Friend Property PatternPlotSettings() As TypePatternPlotSettings
        Get
            PatternPlotSettings = mtPlotSettings
        End Get
        Set(ByVal value As TypePatternPlotSettings)
            mtPlotSettings = value
        End Set
    End Property

    ''' <summary>
    ''' True while no data provider is held, that is before Initialize with data and after
    ''' Terminate.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Const sPROC As String = "IsEmpty"
            Dim s As String = String.Empty

            Try
                IsEmpty = moDP Is Nothing

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Clips the visible range to the entry array and derives separate first records for pattern
    ''' lines and for bullets. Example: visible records 100 to 250 with 200 slots clip the end to
    ''' 199. RightEdge with nRightEdge 20 then starts at 180, and None starts at 200, so those loops
    ''' run zero times.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "Draw"
        Static mbIsDrawing As Boolean
        Dim s As String = String.Empty
        Dim nStartDate As Integer
        Dim nStartAssist As Integer

        Try

            If moPicture Is Nothing Then Exit Sub

            If mbIsDrawing Then Return

            Try

                ' Set inside the inner Try so the Finally clears it even when a child graph
                ' throws. Otherwise every later Draw would return at the guard.
                mbIsDrawing = True

                If Not matAssistantInfo Is Nothing _
                    AndAlso matAssistantInfo.Length > 0 _
                Then
                    ' Only the end is clipped. If nStartRec is already beyond the array, the
                    ' per-record loops get a start greater than their end and run zero times.
                    If nEndRec > matAssistantInfo.Length - 1 _
                    Then nEndRec = matAssistantInfo.Length - 1

                    ' The first record for pattern lines, passed to DrawFormedPatterns.
                    Select Case mtPlotSettings.nPatternVisibility
                        Case enuPatternVisibility.enuPatternVisibilityNone
                            nStartDate = nEndRec + 1
                        Case enuPatternVisibility.enuPatternVisibilityRightEdge
                            nStartDate = nEndRec - mtPlotSettings.nRightEdge + 1

                            If nStartDate < nStartRec Then nStartDate = nStartRec
                        Case enuPatternVisibility.enuPatternVisibilityAll
                            nStartDate = nStartRec
                        Case enuPatternVisibility.enuPatternVisibilityMostRecent
                            nStartDate = nStartRec
                    End Select

                    ' Same rules, applied to the bullet visibility setting. The result is passed
                    ' to DrawAssistants as the first bullet record.
                    Select Case mtPlotSettings.nAssistantVisibility
                        Case enuPatternVisibility.enuPatternVisibilityNone
                            nStartAssist = nEndRec + 1
                        Case enuPatternVisibility.enuPatternVisibilityRightEdge
                            nStartAssist = nEndRec - mtPlotSettings.nRightEdge + 1

                            If nStartAssist < nStartRec Then nStartAssist = nStartRec
                        Case enuPatternVisibility.enuPatternVisibilityAll
                            nStartAssist = nStartRec
                        Case enuPatternVisibility.enuPatternVisibilityMostRecent
                            nStartAssist = nStartRec
                    End Select

                    ' When a specific pattern key is set, both visibility settings are overridden
                    ' and drawing starts at the first visible record.
                    If mtPlotSettings.sPatternKey IsNot Nothing _
                    AndAlso mtPlotSettings.sPatternKey.Length > 0 Then
                        nStartDate = nStartRec
                        nStartAssist = nStartRec
                    End If

                    ' The calls run in this order: forming lines, formed lines, bullets and
                    ' selection text, then pivots, so each later call issues its items to the
                    ' picture after the earlier ones.
                    DrawFormingPatterns(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                    DrawFormedPatterns(fOri_X, fOri_Y, fWidth, fHeight, nStartDate, nStartRec, nEndRec)
                    DrawAssistants(fOri_X, fOri_Y, fWidth, fHeight, nStartAssist, nStartRec, nEndRec)
                End If

                ' Outside the assistant check, so the pivot line is drawn even when no pattern
                ' entries exist.
                DrawPivotPoints(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)

            Finally
                mbIsDrawing = False
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the cursor is on a bullet, or when a previous selection was just cleared
    ''' by moving away. Either way the selection state has changed.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROC As String = "MouseMove"
        Dim s As String = String.Empty

        Try

            If CheckForSelection(fX, fY, True) Then
                mbSelected = True
            Else
                mbSelected = False
            End If

            MouseMove = mbSelected

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the selection from the click position with the same hit test as the other mouse
    ''' handlers. The previous selection is cleared first.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROC As String = "MouseDown"
        Dim s As String = String.Empty

        Try

            If CheckForSelection(fX, fY, False) Then
                mbSelected = True
            Else
                mbSelected = False
            End If

            MouseDown = mbSelected

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function

    ''' <summary>
    ''' Same test as MouseDown, so releasing the button elsewhere can move or clear the selection.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROC As String = "MouseUp"
        Dim s As String = String.Empty

        Try

            If CheckForSelection(fX, fY, False) Then
                mbSelected = True
            Else
                mbSelected = False
            End If

            MouseUp = mbSelected

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Function
#End Region

#Region "Pattern Calculations"

    Private Sub InitializePatternPlots()
        Const sPROC As String = "InitializePatternPlots"

    End Sub

#End Region

#Region "Pattern Plots"

    ''' <summary>
    ''' Loads the three bullet textures into the picture and keeps their IDs for SetupAssistants.
    ''' moPicture must be set first. The colour argument is magenta with its top byte forced on by
    ''' the Or.
    ''' </summary>
    Private Sub InitializeTextures()
        Const sPROC As String = "InitializeTextures"

        mnTextureIDSmall = moPicture.LoadTexture(AppPath() & ASSISTANT_BITMAPPATH_SMALL, ASSISTANT_BITMAP_SIZE, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Magenta) Or &HFF000000)
        mnTextureIDMedium = moPicture.LoadTexture(AppPath() & ASSISTANT_BITMAPPATH_MEDIUM, ASSISTANT_BITMAP_SIZE, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Magenta) Or &HFF000000)
        mnTextureIDLarge = moPicture.LoadTexture(AppPath() & ASSISTANT_BITMAPPATH_LARGE, ASSISTANT_BITMAP_SIZE, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Magenta) Or &HFF000000)

    End Sub

    Private Function LoadResults(ByVal sPatternName As String, ByVal bCustom As Boolean, ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()
        Const sPROC As String = "LoadResults"

    End Function

    ''' <summary>
    ''' Builds the line-style settings ID from the pattern kind. A custom pattern gives
    ''' "Custom_Patterns_" plus CustomName. A CPRM3 pattern gives "CPRM3_Patterns_" plus UniqueID,
    ''' and any other pattern gives "Patterns_" plus UniqueID.
    ''' </summary>
    Private Function AddPatternPlot(ByVal oPattern As CPatternBase, ByVal tResult As CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CSystemPlotBase
        Const sPROC As String = "AddPatternPlot"
        Dim sSignalSettingsID As String = ""
        Dim sUnqiqueID As String

        If oPattern.Custom Then
            sSignalSettingsID = "Custom_"
            sUnqiqueID = oPattern.CustomName
        Else
            If oPattern.CPRM3 Then
                sSignalSettingsID = "CPRM3_"
            End If

            sUnqiqueID = CType(oPattern, CPatternBase).UniqueID
        End If

        ' Appended after the optional prefix, so the prefix always comes first in the ID.
        sSignalSettingsID = sSignalSettingsID & "Patterns_"

        ' The plot's name comes from CustomName, the result's key and its start date, for custom
        ' and built-in patterns alike.
        AddPatternPlot = SetupSystemPlot(oPattern.CustomName, tResult.sPatternKey, tResult.dStartDate, "CAssistantManager", moDP)
        CPlottableUtil.LoadLineStyles(oPattern, mtPlotSettings.oDisplaySettings, sSignalSettingsID & sUnqiqueID)
        ' The pattern draws itself into the new plot, limited to nStartRec through nEndRec. Line
        ' styles are loaded into the pattern just before this call.
        oPattern.PlotSpecificPattern(moDP, mtPlotSettings.oIndicatorLib, AddPatternPlot, tResult, nStartRec, nEndRec)

    End Function

    ''' <summary>
    ''' Measures the pixel width of one bar at the right edge of the chart. A width above 25 pixels
    ''' selects the large texture, above 10 the medium one, and otherwise the small one; for
    ''' example, 12 pixels selects medium. All three branches set the same sizes, so only the
    ''' texture changes.
    ''' </summary>
    Private Sub SetupAssistants()
        Const sPROC As String = "SetupAssistants"
        Dim sngPixelDistance As Single

        If moPicture Is Nothing _
        Then Exit Sub

        ' Converted in the price-plot zone rather than mnScale. The width is the device distance
        ' between RightTBO and RightTBO - 1.
        sngPixelDistance = moPicture.XUserToDev(moPicture.RightTBO, enuPCDChartZone.enuChartZonePricePlot) _
                            - moPicture.XUserToDev(moPicture.RightTBO - 1, enuPCDChartZone.enuChartZonePricePlot)

        If sngPixelDistance > 25 _
        Then
            msBitmapPath = ASSISTANT_BITMAPPATH_LARGE
            mnTextureID = mnTextureIDLarge

            mnBitmapSize = ASSISTANT_BITMAP_SIZE
            mnBulletSize = 16
            mnYOffset = 5
        ElseIf sngPixelDistance > 10 _
        Then
            msBitmapPath = ASSISTANT_BITMAPPATH_MEDIUM
            mnTextureID = mnTextureIDMedium

            mnBitmapSize = ASSISTANT_BITMAP_SIZE
            mnBulletSize = 16
            mnYOffset = 5
        Else
            msBitmapPath = ASSISTANT_BITMAPPATH_SMALL
            mnTextureID = mnTextureIDSmall

            mnBitmapSize = ASSISTANT_BITMAP_SIZE
            mnBulletSize = 16
            mnYOffset = 5
        End If

    End Sub

    ''' <summary>
    ''' Asks the manager for a plot, then terminates it and initialises it again with this object as
    ''' parent, the price-plot zone and the patterns plot type. The manager's result must be a
    ''' CSystemPlotExBase, or the CType throws.
    ''' </summary>
    Private Function SetupSystemPlot(ByVal sPatternName As String, ByVal sPatternKey As String, ByVal dStartDate As Date, ByVal sProgID As String, ByVal oDP As COTDPBase) As CSystemPlotBase
        Const sPROC As String = "SetupSystemPlot"
        Dim sGraphName As String
        Dim oPlot As CSystemPlotExBase

        ' Makes the name from symbol, pattern name, key and start date. Two plots built from the
        ' same three values get the same name.
        sGraphName = MakeGraphName(sPatternName, sPatternKey, dStartDate)

        oPlot = CType(moGraphManager.CreateSystemPlot(oDP, oDP.Periodicity, oDP.Compression, "", _
                                                      sGraphName, enuPlotType.enuPlotTypePatterns, sProgID, _
                                                      CType(Me, Object)), CSystemPlotExBase)

        ' Runs before Initialize, so the returned plot is set up against this object with the
        ' provider's periodicity and compression.
        oPlot.Terminate(False)
        oPlot.ProgID = sProgID

        oPlot.Initialize(Me, oDP, oDP.Periodicity, oDP.Compression, "", enuPlotType.enuPlotTypePatterns, enuPCDChartZone.enuChartZonePricePlot)

        ' Assigned after Initialize, so it is the last value written to the plot's name.
        oPlot.Name = sGraphName

        SetupSystemPlot = oPlot

    End Function

    ''' <summary>
    ''' Appends one entry to the list at matAssistantInfo(nEndRec). matAssistantInfo must already
    ''' have a slot for nEndRec. Example: a slot holding 2 entries grows to 3, and the new entry
    ''' goes at index 2.
    ''' </summary>
    Private Sub AddAssistant(ByVal tResult As CPatternBase.TypePatternResult, ByVal nTerm As enuPatternTerm, ByVal nDirection As enuPatternDirection, ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, ByVal nEndTBO As Integer, ByVal fPrice As Single, ByVal oPlot As CSystemPlotBase)
        Const sPROC As String = "AddAssistant"
        Dim tInfo() As TypeAssistantInfo
        Dim tAssistInfo As TypeAssistantInfo

        tInfo = matAssistantInfo(nEndRec)

        If tInfo Is Nothing _
        Then
            ' An empty slot starts as a one-element array.
            ReDim tInfo(0)

            tAssistInfo = tInfo(0)
        Else
            ' The new upper bound equals the old length, so the array grows by exactly one slot.
            ReDim Preserve tInfo(tInfo.Length)

            ' Starts from the default structure in the new slot and fills it in the lines below.
            tAssistInfo = tInfo(tInfo.Length - 1)
        End If

        tAssistInfo.sPatternName = tResult.sPatternName
        tAssistInfo.sPatternKey = tResult.sPatternKey
        tAssistInfo.sPatternDesc = tResult.sDescription
        tAssistInfo.nPatternType = tResult.nType
        tAssistInfo.nStrength = tResult.nStrength
        tAssistInfo.nDirection = nDirection
        tAssistInfo.nTerm = nTerm
        tAssistInfo.dStartDate = tResult.dStartDate
        tAssistInfo.dEndDate = tResult.dEndDate
        tAssistInfo.nStartRec = nStartRec
        tAssistInfo.nFormRec = nFormRec
        tAssistInfo.nEndRec = nEndRec
        tAssistInfo.nEndTBO = nEndTBO
        tAssistInfo.fPrice = fPrice
        ' Narrowed so that DrawPattern and Terminate can use the plot directly. The plot passed in
        ' must be a CSystemPlotExBase.
        tAssistInfo.oPlot = CType(oPlot, CSystemPlotExBase)

        ' Both branches write to the last slot, which is index 0 for a one-element array.
        If tInfo.Length - 1 > 0 _
        Then
            tInfo(tInfo.Length - 1) = tAssistInfo
        Else
            tInfo(0) = tAssistInfo
        End If

        ' Needed because ReDim Preserve allocates a new array. Without this assignment the grown
        ' list would never reach the outer slot.
        matAssistantInfo(nEndRec) = tInfo

    End Sub

    ''' <summary>
    ''' Example: symbol "XYZ", name "Wedge", key "K1" give "CPatternPlotManager: XYZ (Wedge-K1-"
    ''' then the date as text. The date text follows the current culture because it is joined with
    ''' &amp;. "NONE" is used when there is no provider.
    ''' </summary>
    Private Function MakeGraphName(ByVal sPatternName As String, ByVal sPatternKey As String, ByVal dStartDate As Date) As String
        Const sPROC As String = "MakeGraphName"
        Dim sSymbol As String

        If moDP IsNot Nothing _
        Then
            sSymbol = moDP.Symbol
        Else
            sSymbol = "NONE"
        End If
        MakeGraphName = "CPatternPlotManager: " & sSymbol & " (" & sPatternName & "-" & sPatternKey & "-" & dStartDate & ")"

    End Function

#End Region

#Region "Selection Logic"

    ''' <summary>
    ''' First clears the previous selection's flag. If bullets are visible, it converts the mouse X
    ''' to a record, finds the nearest bullet nearby, and accepts it only if the mouse falls inside
    ''' that bullet's padded box. On a hit, the entry is flagged and copied into moActivePattern. On
    ''' a miss, an existing selection is replaced with an empty one and True is returned to report
    ''' the change.
    ''' </summary>
    Private Function CheckForSelection(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal bMouseMove As Boolean) As Boolean
        Const sPROC As String = "CheckForSelection"
        Dim lRecord As Integer
        Dim dUserX As Single
        Dim dUserY As Double
        Dim nPatternIndex As Integer
        Dim nPatternRec As Integer

        If moDP Is Nothing Then
            CheckForSelection = False
            Exit Function
        End If

        If matAssistantInfo Is Nothing Then
            CheckForSelection = False
            Exit Function
        End If

        ' Relies on matAssistantInfo keeping the same layout since the selection was stored.
        ' EndRec and Pattern are used as the outer and inner indexes.
        If moActivePattern.Selected Then
            matAssistantInfo(moActivePattern.EndRec)(moActivePattern.Pattern).bSelected = False
        End If

        If mtPlotSettings.nAssistantVisibility <> enuPatternVisibility.enuPatternVisibilityNone Then
            dUserY = moPicture.YDevToUser(fMouseY, mnScale)
            dUserX = moPicture.XDevToUser(fMouseX, mnScale)

            ' Fix truncates toward zero, so 41.7 gives TBO 41. A negative record means the X
            ' position has no data record.
            lRecord = moDP.FindRecordByTBO(CInt(Fix(dUserX)))

            If lRecord < 0 Then
                CheckForSelection = False
                Exit Function
            Else
                ' nPatternRec and nPatternIndex are filled ByRef with the nearest entry's slot and
                ' index.
                If FindCloseOccurrance(fMouseX, fMouseY, lRecord, nPatternRec, nPatternIndex) Then
                    If CloseToAssistant(fMouseX, fMouseY, matAssistantInfo(nPatternRec)(nPatternIndex).nEndTBO, matAssistantInfo(nPatternRec)(nPatternIndex).fPrice, matAssistantInfo(nPatternRec)(nPatternIndex).nDirection) Then
                        matAssistantInfo(nPatternRec)(nPatternIndex).bSelected = True
                        moActivePattern.SetInformation(matAssistantInfo(nPatternRec)(nPatternIndex), nPatternRec, nPatternIndex, True)
                        CheckForSelection = True
                        Exit Function
                    End If
                End If
            End If

        End If

        ' Reached on every miss, including when bullet visibility is None. It returns True only if
        ' something had been selected before.
        If moActivePattern.Selected Then
            moActivePattern = New CActivePattern
            CheckForSelection = True
        End If

    End Function

    ''' <summary>
    ''' Scans the records within 10 of the record under the mouse and considers only forming entries
    ''' that would be drawn. For each one it computes the bullet centre in device units and keeps
    ''' the nearest to the mouse by straight-line distance. With offset 5 and bullet 16, the centre
    ''' is 5 + 8 = 13 pixels from the price.
    ''' </summary>
    Private Function FindCloseOccurrance(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal nCurrentRec As Integer, ByRef nClosestRec As Integer, ByRef nClosestPattern As Integer) As Boolean
        Const sPROC As String = "FindClosest"
        Dim nLoop As Integer
        Dim nLoop2 As Integer
        Dim dClosest As Double
        Dim bFoundClosest As Boolean
        Dim oAssist() As TypeAssistantInfo
        Dim bExclude As Boolean
        Dim fMouseTBOX As Single
        Dim fMouseTBOY As Single
        Dim nStartRecIndex As Integer
        Dim nEndRecIndex As Integer
        Dim nStartRec As Integer
        Dim nEndRec As Integer

        If moDP Is Nothing _
        OrElse moDP.NumRec <= 0 _
        Then Exit Function

        ' The visible end record is needed below for the RightEdge and MostRecent exclusions.
        If Not GetBounds(nStartRec, nEndRec) Then Exit Function

        ' The scan start stays 0 when the record is below 10. Record 4, for example, scans from 0.
        If nCurrentRec - 10 >= 0 _
        Then nStartRecIndex = nCurrentRec - 10

        ' Record 95 of 100 records ends the scan at 99, the last record, instead of 105.
        If moDP.NumRec - 1 > nCurrentRec + 10 _
        Then
            nEndRecIndex = nCurrentRec + 10
        Else
            nEndRecIndex = moDP.NumRec - 1
        End If

        ' Returns False rather than indexing past the array when the visible end or the scan end
        ' lies beyond the last slot.
        If nEndRec > matAssistantInfo.Length - 1 Then Exit Function
        If nEndRecIndex > matAssistantInfo.Length - 1 Then Exit Function

        For nLoop = nStartRecIndex To nEndRecIndex
            If matAssistantInfo(nLoop) IsNot Nothing Then
                oAssist = matAssistantInfo(nLoop)

                For nLoop2 = 0 To oAssist.Length - 1
                    ' Only forming entries are candidates, which matches the entries
                    ' DrawAssistants draws as bullets.
                    If oAssist(nLoop2).nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                        ' With a specific pattern key set, the visibility rules are ignored here,
                        ' as Draw ignores them.
                        If mtPlotSettings.sPatternKey Is Nothing _
                        OrElse mtPlotSettings.sPatternKey.Length = 0 _
                        Then
                            If mtPlotSettings.nAssistantVisibility = enuPatternVisibility.enuPatternVisibilityMostRecent _
                            Then
                                ' In MostRecent mode, the candidate counts only if it is the
                                ' latest visible entry with that pattern name.
                                bExclude = Not MostRecentAssistant(oAssist(nLoop2), nStartRec, nEndRec)
                            ElseIf mtPlotSettings.nAssistantVisibility = enuPatternVisibility.enuPatternVisibilityRightEdge _
                            Then
                                ' Example: end record 199 with nRightEdge 20 excludes entries
                                ' ending on record 179 or earlier. This matches Draw's bullet
                                ' start of 180.
                                bExclude = moDP.FindRecordByTBO(oAssist(nLoop2).nEndTBO) <= (nEndRec - mtPlotSettings.nRightEdge)
                            End If
                        End If

                        If Not bExclude _
                        Then
                            fMouseTBOX = moPicture.XUserToDev(oAssist(nLoop2).nEndTBO, mnScale)

                            If oAssist(nLoop2).nDirection = enuPatternDirection.enuShortCurrent Then
                                ' Shifts the centre by the offset plus half a bullet: added for
                                ' short-current, subtracted otherwise. This mirrors where
                                ' DrawAssistant places the bullet.
                                fMouseTBOY = moPicture.YUserToDev(oAssist(nLoop2).fPrice, mnScale) + CSng(mnYOffset + mnBulletSize / 2)
                            Else
                                fMouseTBOY = moPicture.YUserToDev(oAssist(nLoop2).fPrice, mnScale) - CSng(mnYOffset + mnBulletSize / 2)
                            End If

                            ' Entries with an end TBO of 0 or less are never candidates.
                            If oAssist(nLoop2).nEndTBO > 0 Then
                                ' The first candidate sets the baseline. A later candidate
                                ' replaces it only when strictly closer, so a tie keeps the
                                ' earlier record and index.
                                If Not bFoundClosest Then
                                    dClosest = DistPoints(New PointF(fMouseX, fMouseY), New PointF(fMouseTBOX, fMouseTBOY))

                                    nClosestRec = nLoop
                                    nClosestPattern = nLoop2
                                    bFoundClosest = True
                                Else
                                    If DistPoints(New PointF(fMouseX, fMouseY), New PointF(fMouseTBOX, fMouseTBOY)) < dClosest Then
                                        dClosest = DistPoints(New PointF(fMouseX, fMouseY), New PointF(fMouseTBOX, fMouseTBOY))

                                        nClosestRec = nLoop
                                        nClosestPattern = nLoop2
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next nLoop2
            End If
        Next nLoop

        FindCloseOccurrance = bFoundClosest

    End Function


    ''' <summary>
    ''' Turns the picture's left and right TBO into a record range. A left edge before the data is
    ''' clamped to record 0. It returns False when the right edge has no record or the range would
    ''' be reversed.
    ''' </summary>
    Private Function GetBounds(ByRef nStartRec As Integer, ByRef nEndRec As Integer) As Boolean
        Const sPROC As String = "GetBounds"

        If Me.moDP Is Nothing Then
            GetBounds = False
            Exit Function
        End If

        nStartRec = moDP.FindRecordByTBO(moPicture.LeftTBO)
        nEndRec = moDP.FindRecordByTBO(moPicture.RightTBO)

        If nStartRec < 0 _
        Then nStartRec = 0

        If nEndRec < 0 _
        Then
            GetBounds = False
            Exit Function
        End If

        If nStartRec > nEndRec Then
            GetBounds = False
            Exit Function
        End If

        GetBounds = True

    End Function


    ''' <summary>
    ''' Walks back from the visible end to the first forming entry with the same pattern name,
    ''' compared without regard to case. It is True only if that entry has the same end TBO as the
    ''' one being checked. It returns False if no such entry lies in the range.
    ''' </summary>
    Private Function MostRecentAssistant(ByVal tAssistToCheck As TypeAssistantInfo, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean
        Const sPROC As String = "MostRecentAssistant"
        Dim nLoop As Integer

        For nLoop = nEndRec To nStartRec Step -1
            If matAssistantInfo(nLoop) IsNot Nothing Then
                For Each tAssistantInfo As TypeAssistantInfo In matAssistantInfo(nLoop)
                    If tAssistantInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                        If StrComp(tAssistantInfo.sPatternName, tAssistToCheck.sPatternName, CompareMethod.Text) = 0 Then
                            Return CBool(tAssistantInfo.nEndTBO = tAssistToCheck.nEndTBO)
                        End If
                    End If
                Next
            End If
        Next

    End Function
    ''' <summary>
    ''' True when atRecent already holds a forming entry with the same key, compared without regard
    ''' to case, and the same start and end dates. Nothing or no match gives False.
    ''' </summary>
    Private Function MostRecentAssistant(ByVal sPatternKey As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal atRecent() As TypeAssistantInfo) As Boolean
        Const sPROC As String = "MostRecentAssistant"

        If atRecent Is Nothing Then
            Return CBool(False)
        Else
            For Each tAssistant As TypeAssistantInfo In atRecent
                If tAssistant.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                    If StrComp(tAssistant.sPatternKey, sPatternKey, CompareMethod.Text) = 0 _
                    And tAssistant.dStartDate = dStartDate _
                    And tAssistant.dEndDate = dEndDate _
                    Then
                        Return CBool(True)
                    End If
                End If
            Next

        End If

        Return CBool(False)

    End Function

    ''' <summary>
    ''' Straight-line distance between two points. For example, (0,0) and (3,4) give 5. Callers pass
    ''' new PointF values, so the ByRef parameters change nothing outside.
    ''' </summary>
    Private Function DistPoints(ByRef oP1 As PointF, ByRef oP2 As PointF) As Double
        Const sPROC As String = "DistPoints"

        DistPoints = System.Math.Sqrt(Math.Abs(System.Math.Pow(oP2.X - oP1.X, 2) + System.Math.Pow(oP2.Y - oP1.Y, 2)))

    End Function


    ''' <summary>
    ''' Builds the bullet's box in user units from pixel sizes, converts it back to device units,
    ''' and widens it by 10 pixels on each side. Example: a bullet centred at X 300 spans 292 to
    ''' 308, and a mouse X from 283 to 317 lies strictly inside the padded bounds of 282 and 318.
    ''' </summary>
    Private Function CloseToAssistant(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal nDirection As enuPatternDirection) As Boolean
        Const sPROC As String = "CloseToAssistant"
        Dim sngTempX1 As Single
        Dim sngTempX2 As Single
        Dim sngTempY1 As Single
        Dim sngTempY2 As Single

        Dim fX1buf As Single
        Dim fX2buf As Single
        Dim fY1buf As Single
        Dim fY2buf As Single

        ' Make sure check correctly for only those values
        ' that are actually out of bounds of the MaxDouble
        ' constant.  True plot values may take on the values
        ' -MaxDouble and MaxDouble but should not go outside.

        If fY1 < -0.1E+21 _
        Or fY1 > 0.1E+21 _
        Then Exit Function

        ' Moves the left edge half a bullet, 8 pixels at size 16, from the centre. The pixel
        ' offset is measured as the user-unit difference between device 0 and device 8.
        fX1buf = fX1 + (moPicture.XDevToUser(0, mnScale) - moPicture.XDevToUser(CSng(mnBulletSize / 2), mnScale))
        ' Adds one full bullet width, converted the same way, to get the right edge.
        fX2buf = fX1buf + (moPicture.XDevToUser(mnBulletSize, mnScale) - moPicture.XDevToUser(0, mnScale))

        ' The vertical start follows DrawAssistant: mnYOffset pixels from the price for
        ' short-current, and bullet plus offset pixels the other way otherwise.
        If nDirection = enuPatternDirection.enuShortCurrent Then
            fY1buf = fY1 + (moPicture.YDevToUser(mnYOffset, mnScale) - moPicture.YDevToUser(0, mnScale))
        Else
            fY1buf = fY1 + (moPicture.YDevToUser(0, mnScale) - moPicture.YDevToUser(mnBulletSize + mnYOffset, mnScale))
        End If

        fY2buf = fY1buf + (moPicture.YDevToUser(mnBulletSize, mnScale) - moPicture.YDevToUser(0, mnScale))

        sngTempX1 = moPicture.XUserToDev(fX1buf, mnScale)
        sngTempX2 = moPicture.XUserToDev(fX2buf, mnScale)
        sngTempY1 = moPicture.YUserToDev(fY1buf, mnScale)
        sngTempY2 = moPicture.YUserToDev(fY2buf, mnScale)

        ' The 10-pixel margin makes the bullet easier to hit than its drawn size. All four
        ' comparisons are evaluated because And does not short-circuit.
        If fMouseX > sngTempX1 - 10 And fMouseX < sngTempX2 + 10 _
        And fMouseY > sngTempY1 - 10 And fMouseY < sngTempY2 + 10 _
        Then CloseToAssistant = True

    End Function

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Picks textures for the current zoom, then draws one bullet per forming entry from nBulletRec
    ''' to nEndRec. In MostRecent mode it walks backward and skips any entry whose name and term
    ''' were already drawn. Those kept entries are collected in atAssistRecent and passed on to
    ''' DrawSelectedAssistant.
    ''' </summary>
    Private Sub DrawAssistants(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nBulletRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "DrawAssistants"
        Dim nLoop As Integer
        Dim bSelected As Boolean
        Dim bSameDirection As Boolean
        Dim tAssistInfo As TypeAssistantInfo
        Dim nNumRecent As Integer
        Dim atAssistRecent() As TypeAssistantInfo
        Dim nOldDirection As enuPatternDirection

        ' Runs on every draw, so the bullet texture always matches the current bar spacing.
        SetupAssistants()

        If mtPlotSettings.nAssistantVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent _
        Then
            ' Example for one record with entries A (up, selected), B (up) and C (down): A and B
            ' get the highlighted cell and C does not. An entry listed before the selected one in
            ' the same record is not highlighted.
            For nLoop = nBulletRec To nEndRec
                If matAssistantInfo(nLoop) IsNot Nothing Then
                    For Each tAssistInfo In matAssistantInfo(nLoop)
                        If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming _
                        Then
                            If tAssistInfo.bSelected _
                            Then
                                bSelected = True
                                nOldDirection = tAssistInfo.nDirection
                            End If

                            If bSelected _
                            Then
                                bSameDirection = (tAssistInfo.nDirection = nOldDirection)
                            End If

                            DrawAssistant(tAssistInfo.nEndTBO, tAssistInfo.fPrice, tAssistInfo.nDirection, bSameDirection)
                        End If
                    Next
                    ' Reset after each record, so highlighting never carries over to the next
                    ' record.
                    bSelected = False
                    bSameDirection = False
                End If
            Next
        Else
            ' Walking backward means the first entry kept for a name and term is the latest one.
            ' MostRecentFormed then rejects older repeats.
            For nLoop = nEndRec To nBulletRec Step -1
                If matAssistantInfo(nLoop) IsNot Nothing Then
                    For Each tAssistantInfo As TypeAssistantInfo In matAssistantInfo(nLoop)
                        If Not MostRecentFormed(tAssistantInfo, atAssistRecent) _
                        AndAlso tAssistantInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                            If tAssistantInfo.bSelected _
                            Then
                                bSelected = True
                                nOldDirection = tAssistantInfo.nDirection
                            End If

                            If bSelected _
                            Then
                                bSameDirection = (tAssistantInfo.nDirection = nOldDirection)
                            End If

                            DrawAssistant(tAssistantInfo.nEndTBO, tAssistantInfo.fPrice, tAssistantInfo.nDirection, bSameDirection)

                            ' Grows by one for each bullet drawn, so atAssistRecent lists exactly
                            ' the entries shown in this mode.
                            ReDim Preserve atAssistRecent(nNumRecent)
                            atAssistRecent(nNumRecent) = tAssistantInfo
                            nNumRecent = nNumRecent + 1
                        End If

                    Next

                    bSelected = False
                    bSameDirection = False
                End If

            Next
        End If

        ' Outside MostRecent mode, atAssistRecent is still Nothing here.
        DrawSelectedAssistant(fOri_X, fOri_Y, fWidth, fHeight, nBulletRec, nStartRec, nEndRec, atAssistRecent)

    End Sub

    ''' <summary>
    ''' Runs only when the selected entry's record lies within the bullet range. It draws the lines
    ''' of the forming entries at that record that share the selection's direction, and shows their
    ''' descriptions one per line beside the bullet.
    ''' </summary>
    Private Sub DrawSelectedAssistant(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nBulletRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal atAssistRecent() As TypeAssistantInfo)
        Const sPROC As String = "DrawSelectedAssistant"
        Dim tAssistInfo As TypeAssistantInfo
        Dim tAssistInfoToReturn As TypeAssistantInfo
        ' The graph's scale is set to the chart zone before it is initialised.
        Dim sPatternNames As String = Nothing

        ' And evaluates all three tests. EndRec is compared against the bullet range, not the
        ' whole visible range.
        If moActivePattern.Selected And moActivePattern.EndRec >= nBulletRec And moActivePattern.EndRec <= nEndRec Then

            If mtPlotSettings.nAssistantVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent _
            Then
                For Each tAssistInfo In matAssistantInfo(moActivePattern.EndRec)
                    If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming _
                    And tAssistInfo.nDirection = moActivePattern.Direction _
                    Then
                        ' With All, DrawFormedPatterns has already drawn every forming entry from
                        ' the first visible record, so the lines are not drawn a second time.
                        If mtPlotSettings.nPatternVisibility <> enuPatternVisibility.enuPatternVisibilityAll _
                        Then DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)

                        sPatternNames = sPatternNames & tAssistInfo.sPatternDesc & vbNewLine
                    End If
                Next
                ' Removes the trailing line break, so "Desc1" CR LF "Desc2" CR LF becomes two
                ' lines with nothing after them.
                sPatternNames = sPatternNames.TrimEnd(New Char() {ControlChars.Cr, ControlChars.Lf})

                DrawAssistantText(sPatternNames)
            Else
                For Each tAssistInfoToReturn In matAssistantInfo(moActivePattern.EndRec)
                    If tAssistInfoToReturn.nPatternType = CPatternBase.enuPatternType.enuPatternForming _
                    And tAssistInfoToReturn.nDirection = moActivePattern.Direction _
                    Then
                        ' In MostRecent mode, only entries that DrawAssistants actually showed,
                        ' matched by key and dates, are listed and drawn.
                        If MostRecentAssistant(tAssistInfoToReturn.sPatternKey, tAssistInfoToReturn.dStartDate, tAssistInfoToReturn.dEndDate, atAssistRecent) _
                        Then
                            DrawPattern(tAssistInfoToReturn.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                            sPatternNames = sPatternNames & tAssistInfoToReturn.sPatternDesc & vbNewLine
                        End If
                    End If
                Next
                DrawAssistantText(sPatternNames)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Chooses one quarter of the texture by fractions from 0 to 1. Unselected bullets use X up to
    ''' 0.5, with Y up to 0.5 for short-current and Y from 0.5 otherwise; selected bullets use X
    ''' from 0.5 and Y up to 0.5. The bullet is drawn mnBulletSize pixels square, centred on the
    ''' TBO.
    ''' </summary>
    Private Sub DrawAssistant(ByVal fX As Single, ByVal fY As Single, ByVal nDirection As enuPatternDirection, ByVal bSelected As Boolean)
        Const sPROC As String = "DrawAssistant"
        Dim fX1 As Single
        Dim fX2 As Single
        Dim fY1 As Single
        Dim fY2 As Single
        Dim sngRelBufferCoeff As Single
        Dim fX1Dev As Single
        Dim fy1dev As Single

        ' An inset of half a unit at the bitmap's scale: 0.5 / 32 = 0.015625. Cell edges that
        ' touch the middle of the texture are pulled in by this amount.
        sngRelBufferCoeff = 0.5! / mnBitmapSize

        If bSelected = False Then
            If nDirection = enuPatternDirection.enuShortCurrent Then
                fY1 = sngRelBufferCoeff
                fY2 = 0.5! - sngRelBufferCoeff
            Else
                fY1 = 0.5! + sngRelBufferCoeff
                fY2 = 1.0!
            End If

            fX1 = sngRelBufferCoeff
            fX2 = 0.5! - sngRelBufferCoeff
        Else
            fY1 = sngRelBufferCoeff
            fY2 = 0.5! - sngRelBufferCoeff
            fX1 = 0.5! + sngRelBufferCoeff
            fX2 = 1.0!
        End If

        fX1Dev = moPicture.XUserToDev(fX, mnScale)
        fy1dev = moPicture.YUserToDev(fY, mnScale)

        ' Set after both device positions were computed with mnScale, so the Texture call receives
        ' device coordinates.
        moPicture.DrawScale = enuPCDChartZone.enuChartZoneVolumePlot

        ' Short-current bullets start mnYOffset pixels past the price. The others start a bullet
        ' height plus offset the other way, 21 pixels at the usual sizes, so both sit clear of the
        ' price.
        If nDirection = enuPatternDirection.enuShortCurrent Then
            fy1dev = fy1dev + mnYOffset
        Else
            fy1dev = fy1dev - (mnBulletSize + mnYOffset)
        End If

        ' The left edge is the centre minus half a bullet: 8 pixels at size 16.
        moPicture.Texture(mnTextureID, &HFFFFFFFF, fY1, fX1, fY2, fX2, 0, 0, fX1Dev - CSng(mnBulletSize / 2), fy1dev, mnBulletSize, mnBulletSize)

    End Sub


    ''' <summary>
    ''' Places the selection text level with the selected bullet and picks its side by the distance,
    ''' in TBO units, to the chart edges. Example: left 100, right 500 and bullet 450 give 50 versus
    ''' 350, so Left format at the bullet's left edge. With the bullet at 150, left distance 50 is
    ''' under 200, so LeftTop to the right of the bullet.
    ''' </summary>
    Private Sub DrawAssistantText(ByVal sPatternDescs As String)
        Const sPROC As String = "DrawSelectedAssistantText"
        Dim sngDistToRight As Single
        Dim sngDistToLeft As Single
        Dim fYPrice As Single

        If moPicture Is Nothing Then Exit Sub

        moPicture.DrawScale = enuPCDChartZone.enuChartZoneVolumePlot

        ' Same vertical placement rule as DrawAssistant, applied to the active pattern's price.
        If moActivePattern.Direction = enuPatternDirection.enuShortCurrent Then
            fYPrice = moPicture.YUserToDev(moActivePattern.PriceLevel, mnScale) + mnYOffset
        Else
            fYPrice = moPicture.YUserToDev(moActivePattern.PriceLevel, mnScale) - (mnBulletSize + mnYOffset)
        End If

        sngDistToRight = moPicture.RightTBO - moActivePattern.EndTBO
        sngDistToLeft = moActivePattern.EndTBO - moPicture.LeftTBO


        Dim fOffSet As Single

        Dim fOffsetLeft As Single
        Dim fOffsetRight As Single

        ' The right offset is the centre plus half a bullet plus a 2-pixel gap. The left offset is
        ' the bullet's left edge.
        fOffsetRight = moPicture.XUserToDev(moActivePattern.EndTBO, mnScale) + CSng(mnBulletSize / 2) + 2
        fOffsetLeft = moPicture.XUserToDev(moActivePattern.EndTBO, mnScale) - CSng(mnBulletSize / 2)

        Dim enumTextFormat As enuTextFormat

        ' When the bullet is nearer the right edge and within 200 TBO, or lies well inside on both
        ' sides, Left format at the left offset is used. The other cases use LeftTop at the right
        ' offset.
        If sngDistToRight < sngDistToLeft Then
            If sngDistToRight < 200 Then
                enumTextFormat = enuTextFormat.enuTextFormatLeft
                fOffSet = fOffsetLeft
            Else
                enumTextFormat = enuTextFormat.enuTextFormatLeftTop
                fOffSet = fOffsetRight
            End If
        Else
            If sngDistToLeft < 200 Then
                ' The active pattern exists before the data check, so selection and drawing always
                ' have an object to query.
                enumTextFormat = enuTextFormat.enuTextFormatLeftTop
                fOffSet = fOffsetRight
            Else
                enumTextFormat = enuTextFormat.enuTextFormatLeft
                ' Pattern plots are built only for a nonzero strength. InitializePivotsPlot checks
                ' its own settings.
                fOffSet = fOffsetLeft
            End If
        End If

        ' Drawn in the text colour from the settings. The DrawScale set above applies here as
        ' well.
        moPicture.Text(sPatternDescs, fOffSet, fYPrice, 0, 0, mtPlotSettings.nAssistantTextColor, Nothing, enumTextFormat)

    End Sub

    ''' <summary>
    ''' Draws the lines of forming entries from nPatternRec to nEndRec. Despite the name, only
    ''' entries of the forming type are drawn. In MostRecent mode it walks backward and draws one
    ''' entry per pattern name and term, the latest one.
    ''' </summary>
    Private Sub DrawFormedPatterns(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nPatternRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "DrawFormedPatterns"
        Dim nLoop As Integer
        Dim nCount As Integer
        Dim tAssistInfo As TypeAssistantInfo
        ' Each assistant entry's plot is terminated before the references are released.
        Dim atAssistRecent() As TypeAssistantInfo

        If mtPlotSettings.nPatternVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent Then
            For nLoop = nPatternRec To nEndRec
                If matAssistantInfo(nLoop) IsNot Nothing Then
                    For Each tAssistInfo In matAssistantInfo(nLoop)
                        If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                            DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                        End If
                    Next
                End If
            Next
        Else
            For nLoop = nEndRec To nPatternRec Step -1
                If matAssistantInfo(nLoop) IsNot Nothing Then
                    For Each tAssistInfo In matAssistantInfo(nLoop)
                        If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                            ' atAssistRecent starts empty on each call, so the first entry of each
                            ' name and term is always drawn.
                            If Not MostRecentFormed(tAssistInfo, atAssistRecent) Then
                                DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)

                                ReDim Preserve atAssistRecent(nCount)
                                atAssistRecent(nCount) = tAssistInfo
                                nCount = nCount + 1
                            End If
                        End If
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Walks every record slot, not just the visible ones, because an occurrence formed in view may
    ''' end beyond it. Example with records 100 to 199 visible: a forming entry formed at 150 and
    ''' ending at 210 is drawn, but one ending at 199 is not. A formed entry ending at 199 is drawn.
    ''' </summary>
    Private Sub DrawFormingPatterns(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "DrawFormingPatterns"
        Dim nLoop As Integer
        Dim tAssistInfo As TypeAssistantInfo

        If mtPlotSettings.bDisplayForming Then
            For nLoop = 0 To matAssistantInfo.Length - 1
                If Not matAssistantInfo(nLoop) Is Nothing Then
                    For Each tAssistInfo In matAssistantInfo(nLoop)
                        ' Each type is drawn only when its form record is visible. The
                        ' type-specific tests below then compare its end record with the visible
                        ' end.
                        If tAssistInfo.nFormRec >= nStartRec And tAssistInfo.nFormRec <= nEndRec Then
                            Select Case tAssistInfo.nPatternType
                                Case CPatternBase.enuPatternType.enuPatternForming
                                    If tAssistInfo.nFormRec >= nStartRec And tAssistInfo.nFormRec <= nEndRec And tAssistInfo.nEndRec > nEndRec Then
                                        DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                                    End If
                                Case CPatternBase.enuPatternType.enuPatternFormed
                                    If tAssistInfo.nFormRec >= nStartRec And tAssistInfo.nFormRec <= nEndRec And tAssistInfo.nEndRec >= nEndRec Then
                                        DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                                    End If
                                Case CPatternBase.enuPatternType.enuPatternExpired
                                    If tAssistInfo.nEndRec >= nEndRec And tAssistInfo.nFormRec <= nEndRec Then
                                        DrawPattern(tAssistInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
                                    End If
                            End Select
                        End If

                    Next

                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Draws nothing until InitializePivotsPlot has built a line.
    ''' </summary>
    Private Sub DrawPivotPoints(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "DrawPivotPoints"

        If moPivotPlot IsNot Nothing _
        Then
            DrawPattern(CType(moPivotPlot, CSystemPlotExBase), fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
        End If

    End Sub

    ''' <summary>
    ''' Plot graphs are numbered from 1. A plot with no graphs draws nothing.
    ''' </summary>
    Private Sub DrawPattern(ByVal oPlot As CSystemPlotExBase, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Const sPROC As String = "DrawPattern"
        Dim nLoop2 As Integer

        For nLoop2 = 1 To oPlot.NumGraphs
            oPlot.GetGraph(nLoop2).Draw(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
        Next nLoop2

    End Sub

    ''' <summary>
    ''' True when atRecent already holds a forming entry with the same name, compared without regard
    ''' to case, and the same term. The callers then skip the entry as an older repeat. Example: a
    ''' short-term "Wedge" at 190 is kept, a short-term "Wedge" at 150 is skipped, and a medium-term
    ''' "Wedge" at 150 is still kept.
    ''' </summary>
    Private Function MostRecentFormed(ByVal tCompAssistInfo As TypeAssistantInfo, ByVal atRecent() As TypeAssistantInfo) As Boolean
        Const sPROC As String = "MostRecentFormed"

        If tCompAssistInfo.nPatternType <> CPatternBase.enuPatternType.enuPatternForming _
        Then Return False

        If atRecent Is Nothing Then
            Return CBool(False)
        Else
            For Each tAssistantInfo As TypeAssistantInfo In atRecent
                If tAssistantInfo.nPatternType = CPatternBase.enuPatternType.enuPatternForming Then
                    If StrComp(tAssistantInfo.sPatternName, tCompAssistInfo.sPatternName, CompareMethod.Text) = 0 _
                    And tAssistantInfo.nTerm = tCompAssistInfo.nTerm _
                    Then
                        Return CBool(True)
                    End If
                End If
            Next

        End If

        Return CBool(False)

    End Function
#End Region

#Region "Pivot Plot Calculations"

    ''' <summary>
    ''' Gets up-pivot and down-pivot record arrays from the data provider and merges them into one
    ''' alternating series. Highs are taken for up pivots and lows for down pivots, and the result
    ''' becomes a single polyline. Points are added only after both an up and a down pivot have been
    ''' seen.
    ''' </summary>
    Public Sub InitializePivotsPlot()
        Const sPROC As String = "InitializePivotsPlot"
        Dim s As String = String.Empty
        Dim nLoop As Integer
        Dim nUpPivot() As Integer
        Dim nDownPivot() As Integer
        Dim nLastPivotUp As Integer
        Dim nLastPivotDown As Integer
        Dim nPivots() As Integer
        ' Any object other than a CActivePattern or Nothing makes CType throw.
        Dim fPivotPrices() As Single

        Dim fPivotPercent() As Single

        Dim nCount As Integer

        Try

            ' A one-element percent array holding 1 is passed to the pivot calculation.
            ReDim fPivotPercent(0)
            fPivotPercent(0) = 1

            ' Released before the early exits, so turning the pivot term off or losing data
            ' removes the old line.
            If moPivotPlot IsNot Nothing Then
                CType(moPivotPlot, CSystemPlotExBase).Terminate(False)
                moPivotPlot = Nothing
            End If

            If mtPlotSettings.nPivotTerm = enuTerm.enuTermNone _
            Then Exit Sub

            If moDP Is Nothing _
            OrElse moDP.NumRec <= 0 _
            Then Exit Sub

            ' The plot is named from "PivotPoints", the key "None" and the first record's date.
            moPivotPlot = SetupSystemPlot("PivotPoints", "None", moDP.Date(0), "CPatternPlotManager", moDP)

            With moDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, mtPlotSettings.nPivotTerm, fPivotPercent)
                nUpPivot = .ArrayIntegerData(0)
                nDownPivot = .ArrayIntegerData(1)
            End With

            ' Sized from the larger upper bound of the two pivot arrays. nCount is then reused as
            ' the number of points written.
            nCount = CInt(IIf(UBound(nUpPivot) > UBound(nDownPivot), UBound(nUpPivot), UBound(nDownPivot)))

            ReDim nPivots(nCount)
            ReDim fPivotPrices(nCount)

            nCount = 0

            ' -1 means no pivot yet. Both series must pass -1 before any point is written.
            nLastPivotUp = -1
            nLastPivotDown = -1

            For nLoop = 0 To moDP.NumRec - 1
                ' When both series advance on the same record, the new points are added in
                ' alternating order. Example: last up 40, last down 30, new down 50 and up 55 give
                ' low at 50 and then high at 55, because the previous up was later.
                If nUpPivot(nLoop) > nLastPivotUp And nDownPivot(nLoop) > nLastPivotDown Then

                    If nLastPivotUp > nLastPivotDown Then
                        nLastPivotDown = nDownPivot(nLoop)

                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotDown
                            fPivotPrices(nCount) = moDP.LOW(nLastPivotDown)

                            nCount = nCount + 1

                        End If

                        nLastPivotUp = nUpPivot(nLoop)

                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotUp
                            fPivotPrices(nCount) = moDP.High(nLastPivotUp)

                            nCount = nCount + 1

                        End If

                    Else
                        nLastPivotUp = nUpPivot(nLoop)
                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotUp
                            fPivotPrices(nCount) = moDP.High(nLastPivotUp)

                            nCount = nCount + 1
                        End If

                        nLastPivotDown = nDownPivot(nLoop)
                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotDown
                            fPivotPrices(nCount) = moDP.LOW(nLastPivotDown)

                            nCount = nCount + 1
                        End If
                    End If
                Else
                    ' Here at most one series has advanced on this record, and its new pivot is
                    ' appended alone.
                    If nUpPivot(nLoop) > nLastPivotUp Then
                        nLastPivotUp = nUpPivot(nLoop)
                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotUp
                            ' True when there is no data provider.
                            fPivotPrices(nCount) = moDP.High(nLastPivotUp)

                            nCount = nCount + 1
                        End If
                    ElseIf nDownPivot(nLoop) > nLastPivotDown Then
                        nLastPivotDown = nDownPivot(nLoop)
                        If nLastPivotUp > -1 And nLastPivotDown > -1 Then
                            nPivots(nCount) = nLastPivotDown
                            fPivotPrices(nCount) = moDP.LOW(nLastPivotDown)

                            ' A single Static local guards against re-entry. In a non-shared
                            ' method VB keeps it per instance. If drawing one of the child plots
                            ' leads back into Draw on this same object, that nested call returns
                            ' at once instead of recursing.
                            nCount = nCount + 1
                        End If
                    End If
                End If
            Next

            ' Only the first nCount entries are drawn, even though the arrays may be longer.
            moPivotPlot.PlotPricePolyLine(nPivots, fPivotPrices, nCount, RGB(0, 102, 153), enuLineStyle.enuLineStyleSolid, 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, False)
        End Try
    End Sub
#End Region

End Class
