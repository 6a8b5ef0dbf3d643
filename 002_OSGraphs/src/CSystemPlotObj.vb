' Holds one chart overlay and draws it, hit-tests it and reports its values; its kind (text,
' signals, calculated line, polyline, histogram, dots, trendline, box, ellipse, arrow, multi-line
' set or scale labels) comes from the last Initialize call. Each Initialize method copies
' coordinates and per-record min/max arrays into fields. Initialize attaches the picture and data
' provider, and until it runs Draw and mouse handling do nothing. Draw resets the pen and calls
' DrawPlotObj, which clips the record range, picks or builds a scale in SetCurrentScale and
' branches on mnType. Mouse events reach the CloseTo tests through MouseSelection, which sets the
' flag that adds selection markers on later draws.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

''' <summary>
''' Exposed to COM through the ComClass attribute, so its public members are reachable from COM
''' clients, and as a CGraphBase subclass it supplies the overrides the graph base declares. One
''' instance holds one overlay. Most fields below mean something only for the kinds whose Initialize
''' method writes them.
''' </summary>
<ComClass("EECA21D1-7666-43BC-9D52-CDD658F29F52", "F53B4F86-F441-4959-9150-BC8AA6F64318")> Public Class CSystemPlotObj
Inherits EldeLin.CGraphBase
	
    ''' <summary>
    ''' Kind of overlay, held in mnType; DrawPlotObj, MouseSelection and GetLineValue all branch on
    ''' it. Each WithColors member shares storage with its plain counterpart and differs only in
    ''' reading per-point colors from malColor. No Initialize method here selects enuHeatMap, so
    ''' that kind arises only when PlotObjType is set to it.
    ''' </summary>
    Friend Enum enuPlotObjType
		enuText
		enuSignal
		enuCalculated
		enuCalculatedWithColors
		enuHeatMap
		enuPolyline
		enuPolylineWithColors
		enuTrendline
		enuScale
		enuHistogram
		enuHistogramWithColors
		enuEngulfRect
		enuMultiPolyLine
		enuVerticalMarker
		enuEllipse
		enuArrow
		enuDotsWithColors
	End Enum
	
	''' <summary>
	''' One scale label as built by AddLabel and sized by CalcLabel. fValue is its position in user
	''' units and fTop and fBottom its vertical extent in device units. nFormat holds the text
	''' alignment flags, and bLine says whether DrawFullScale also draws a grid line across the plot
	''' area at fValue.
	''' </summary>
	Private Structure TypeLabel
		Dim fValue As Single
		Dim sLabel As String
		Dim lColor As Integer
		Dim bLine As Boolean
		Dim nFormat As EldeLin.enuTextFormat
		Dim fTop As Single
		Dim fBottom As Single
	End Structure
	
	'Local constants
	Private Const SCALEADJUST As Single = 0.01F
	''' <summary>
	''' Marker for a missing value. GetLineValue reports False when the value it finds equals it,
	''' and the histogram loops skip bars whose value or level equals it. DetermineMinAndMaxValues
	''' leaves fMin and fMax at it when it exits before scanning.
	''' </summary>
	Private Const FLRVALUE As Single = -Single.MaxValue
	
	'Local variables
	Private moPicture As EldeLin.IOTPicture
	''' <summary>
	''' Name reported by the Name property and written into the log lines of the error handlers.
	''' </summary>
	Private msName As String
	Private mnType As enuPlotObjType
	Private mnGraphZone As EldeLin.enuPCDChartZone
	Private mnPlotScale As EldeLin.enuPlotScale
	Private mlColor As Integer
	Private mlColorScaleText As Integer
	Private mnLineStyle As EldeLin.enuLineStyle
	Private mnLineWidth As Short
	Private msText As String
	''' <summary>
	''' Scale handle created by SetCurrentScale for plot scales other than price and volume; zero
	''' means this object owns none. DrawPlotObj destroys it before a new one can be made on each
	''' draw, and Terminate destroys the last one, so at most one handle is held.
	''' </summary>
	Private mlDrawScale As Integer
	''' <summary>
	''' Scale used for every user/device conversion in drawing and hit testing: either a zone scale
	''' fetched from the picture or mlDrawScale. Hit tests reuse whatever the last draw left here,
	''' so a click before the first draw converts with scale 0.
	''' </summary>
	Private mlCurrentScale As Integer
	Private mvTag As Object
	
	
	'used by trendlines:
	Private mnNumRec As Integer
	''' <summary>
	''' Anchor coordinates shared by several kinds. Trendline and engulf box use both ends. Text,
	''' vertical marker, ellipse and arrow use mfX1 and mfY1 as their point, and the vertical marker
	''' takes mfY2 as its second height. X values are turned into records through
	''' moDP.FindRecordByTBO for visibility checks.
	''' </summary>
	Private mfX1 As Single
	Private mfX2 As Single
	Private mfY1 As Single
	Private mfY2 As Single

    ''' <summary>
    ''' Ellipse radius in device units; drawing and hit testing convert it to a user-unit span at
    ''' the current scale, so the circle keeps its on-screen size when the scale changes.
    ''' </summary>
    Private mfRadius As Single
	
	'used for multiline plot
	Private mnNumSignals As Integer
	''' <summary>
	''' Signal kinds for enuSignal, paired index by index with mafX2 and mafY2; DrawPlotObj reads
	''' the first mnNumSignals entries of all three.
	''' </summary>
	Private manSignals As EldeLin.enuSignals()
	''' <summary>
	''' Multi-line points, one row per line and one column per point. DrawMultiPolyLine reads
	''' manNumPoints(row) columns of a row, while GetLineValue reads only columns 0 and 1.
	''' </summary>
	Private mafX(,) As Single
	Private mafY(,) As Single
	
	'Used for Calculated, Polyline, Engulf and Histogram
	Private mafX2() As Single
	''' <summary>
	''' Signal y positions, used only by enuSignal. Its partner mafX2 holds x positions for every
	''' array-based kind. Calculated, histogram and dots kinds rebase it so index 0 is record
	''' mnStartRec, polylines keep the caller's whole array, and signals keep one x per signal.
	''' </summary>
	Private mafY2() As Single
	Private mafTBO() As Single
	''' <summary>
	''' Record range the object covers. Calculated, histogram and dots kinds store the requested
	''' slice. DrawPlotObj caps the visible end at mnEndRec and uses nEndRec - mnStartRec + 1 as a
	''' point count, and GetLineValue subtracts mnStartRec to index mafValue.
	''' </summary>
	Private mnStartRec As Integer
	Private mnEndRec As Integer
	Private mnNumPoints As Integer 'used for polyline
	
	''' <summary>
	''' Baseline for histogram bars and the y of histogram selection markers; dots store it but
	''' their drawing never reads it. mafValue below holds the per-point values matching mafX2.
	''' </summary>
	Private mfLevel As Single
	Private mafValue As Single()
	
	'Used by the arrow array:
	Private mnDirection As EldeLin.enuPatternDirection
    ''' <summary>
    ''' True builds the arrow by adding the offsets to mfY1, False by subtracting them; DrawArrow
    ''' and CloseToArrow must branch the same way.
    ''' </summary>
    Private mbArrowUp As Boolean
	Private mfWidth As Single
	Private mfHeight As Single
	Private mvColor As Object
	Private mvFont As Object
	Private mnFormat As EldeLin.enuTextFormat
	
	''' <summary>
	''' Label definitions for enuScale. GetScaleLabels reads values from mafLabels and optional
	''' texts from masLabels at indexes below mnNumLabels, and formats the value itself when a text
	''' is empty. mbDefLabels adds the zero, minimum and maximum marks.
	''' </summary>
	Private mnNumLabels As Short
	Private mafLabels As Single()
	Private masLabels As String()
	Private mbDefLabels As Boolean
	
	'used by multipolyline plot
    Private manStartRec() As Integer
    Private manEndRec() As Integer
    ''' <summary>
    ''' Flags for two-point rows. 0 draws a plain segment. Bit 1 draws the Line call the drawing
    ''' code marks as a box, and bit 2 draws both diagonals of the rectangle; the two bits combine.
    ''' </summary>
    Private manBox() As Integer
    Private manNumPoints() As Integer
    ''' <summary>
    ''' Index into manLineStyle, manLineWidth and malColor for each line, so many lines can share
    ''' one style entry.
    ''' </summary>
    Private manStyleIndex() As Short
    Private mnNumLines As Integer
    ''' <summary>
    ''' Colors. For the WithColors kinds and dots there is one per point, rebased to record
    ''' mnStartRec. For multi-lines there is one per style entry, picked through manStyleIndex.
    ''' </summary>
    Private malColor() As Integer
    Private manLineStyle() As EldeLin.enuLineStyle
    Private manLineWidth() As Short
	
	''' <summary>
	''' Per-record extremes used to fit a private scale for plot scales other than price and volume
	''' and to place enuScale labels. Indexes are absolute record numbers, so
	''' DetermineMinAndMaxValues reads them from nStartRec up.
	''' </summary>
	Private mafMinScaleValue As Single() 'Min value in a record for scaling
	Private mafMaxScaleValue As Single() 'Max value in a record for scaling
	
	'Local mouse selection variables
	Private mbSelected As Boolean
	
    ''' <summary>
    ''' Sets up a text overlay drawn at x = lRec and y = fValue; the optional width, height, color,
    ''' font and format go unchanged to the picture's Text call. Scale arrays are cloned when
    ''' present so later changes by the caller do not reach this object, and Nothing is kept as
    ''' Nothing.
    ''' </summary>
    Public Sub InitializeText(ByVal sName As String, ByVal lRec As Integer, ByVal fValue As Single, ByVal sText As String, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, Optional ByVal fWidth As Single = 0.0, Optional ByVal fHeight As Single = 0.0, Optional ByVal vColor As Object = Nothing, Optional ByRef vFont As Object = Nothing, Optional ByVal nFormat As EldeLin.enuTextFormat = 0)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuText
			mfX1 = lRec
			mfY1 = fValue
			msText = sText
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mfWidth = fWidth
			mfHeight = fHeight
			mvColor = vColor
			mvFont = vFont
			mnFormat = nFormat
			If afMinScaleValue Is Nothing Then
				mafMinScaleValue = Nothing
			Else
                mafMinScaleValue = afMinScaleValue.Clone
			End If
			If afMaxScaleValue Is Nothing Then
				mafMaxScaleValue = Nothing
			Else
                mafMaxScaleValue = afMaxScaleValue.Clone
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Sets up signal markers. Clone is called on anSignals, afX and afY, so all three must be
    ''' non-null, and each should hold at least nNumSignals entries because DrawPlotObj indexes 0 to
    ''' nNumSignals - 1 in every one.
    ''' </summary>
    Public Sub InitializeSignals(ByVal sName As String, ByVal nNumSignals As Integer, ByRef anSignals() As EldeLin.enuSignals, ByRef afX() As Single, ByRef afY() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuSignal
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mnNumSignals = nNumSignals
			manSignals = anSignals.Clone
			mafX2 = afX.Clone
			mafY2 = afY.Clone
			
			If afMinScaleValue Is Nothing Then
				mafMinScaleValue = Nothing
			Else
                mafMinScaleValue = afMinScaleValue.Clone
			End If
			If afMaxScaleValue Is Nothing Then
				mafMaxScaleValue = Nothing
			Else
                mafMaxScaleValue = afMaxScaleValue.Clone
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Colored calculated line. alColor is indexed by absolute record number, so with more than one
    ''' entry it must reach index nEndRec; entries nStartRec..nEndRec are copied into malColor
    ''' rebased to 0, e.g. start 10 and end 12 copy alColor(10..12) into malColor(0..2). A single
    ''' entry gives a plain calculated line in that color, and an empty array changes nothing,
    ''' leaving earlier state in place.
    ''' </summary>
    Public Sub InitializeCalculatedWithColors(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal alColor() As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			'Adapts this with color call to the base one
			'Most of code replicated to aviod error storage from InitializePolyline
			If alColor.Length > 1 Then
				
				malColor = New Integer(nEndRec - nStartRec){}
				For lIdx As Integer = nStartRec To nEndRec
					malColor(lIdx - nStartRec) = alColor(lIdx)
				Next 
				
				' InitializeCalculated sets mnType to enuCalculated and never touches malColor, so
				' the colors are stored before the call and the type is overridden after it.
				InitializeCalculated(sName, nStartRec, nEndRec, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
				
				mnType = enuPlotObjType.enuCalculatedWithColors
			ElseIf alColor.Length = 1 Then 
				InitializeCalculated(sName, nStartRec, nEndRec, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
			Else
				'Do nor draw anything
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Copies the slice nStartRec..nEndRec of afX and afValue into 0-based arrays, e.g. start 10
    ''' and end 14 give five points with mafX2(0) = afX(10). Both source arrays must reach index
    ''' nEndRec. A failed read is logged with the name and range by the inner handler and rethrown
    ''' to the outer one.
    ''' </summary>
    Public Sub InitializeCalculated(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			Try 
				msName = sName
				mnType = enuPlotObjType.enuCalculated
				mnStartRec = nStartRec
				mnEndRec = nEndRec
				ReDim mafX2(nEndRec - nStartRec)
				ReDim mafValue(nEndRec - nStartRec)
				ReDim mafMinScaleValue(nEndRec)
				ReDim mafMaxScaleValue(nEndRec)
				For lIdx As Integer = nStartRec To nEndRec
					mafX2(lIdx - nStartRec) = afX(lIdx)
					mafValue(lIdx - nStartRec) = afValue(lIdx)
				Next 
				
                ' The scale arrays are cloned whole rather than sliced because the scale code
                ' indexes them by absolute record number; these assignments replace the arrays
                ' allocated by the ReDims above.
                If afMinScaleValue Is Nothing Then
                    mafMinScaleValue = Nothing
                Else
                    mafMinScaleValue = afMinScaleValue.Clone
                End If
                If afMaxScaleValue Is Nothing Then
                    mafMaxScaleValue = Nothing
                Else
                    mafMaxScaleValue = afMaxScaleValue.Clone
                End If
				
				mnGraphZone = nGraphZone
				mnPlotScale = nPlotScale
				mnLineStyle = nLineStyle
				mnLineWidth = nLineWidth
				mlColor = lColor
			Catch exc As Exception 
				modOTError.Log("Plottee: '" & sName & "'; StartRec: " & CStr(nStartRec) & "; EndRec: " & CStr(nEndRec))
				Throw exc
			End Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Polyline through arbitrary points. afX and afValue are cloned whole, not sliced, and drawing
    ''' connects their first nNumPoints entries; nStartRec and nEndRec only decide whether the
    ''' visible range touches the line. GetLineValue uses Array.BinarySearch on the cloned x array,
    ''' so x values must ascend for value queries to be right.
    ''' </summary>
    Public Sub InitializePolyline(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afX() As Single, ByRef afValue() As Single, ByVal nNumPoints As Integer, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			Try 
				msName = sName
				mnType = enuPlotObjType.enuPolyline
				mnStartRec = nStartRec
				mnEndRec = nEndRec
				mafX2 = afX.Clone
				mafValue = afValue.Clone
				mnNumPoints = nNumPoints
				
				mnGraphZone = nGraphZone
				mnPlotScale = nPlotScale
				mnLineStyle = nLineStyle
				mnLineWidth = nLineWidth
				mlColor = lColor
				
				If afMinScaleValue Is Nothing Then
					mafMinScaleValue = Nothing
				Else
                    mafMinScaleValue = afMinScaleValue.Clone
				End If
				If afMaxScaleValue Is Nothing Then
					mafMaxScaleValue = Nothing
				Else
                    mafMaxScaleValue = afMaxScaleValue.Clone
				End If
			Catch exc As Exception 
				modOTError.Log("Plottee: '" & sName & "'; StartRec: " & CStr(nStartRec) & "; EndRec: " & CStr(nEndRec))
				Throw exc
			End Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Same color handling as InitializeCalculatedWithColors. More than one color needs alColor to
    ''' reach index nEndRec and is rebased into malColor. One color makes a plain polyline, and none
    ''' changes nothing.
    ''' </summary>
    Public Sub InitializePolylineWithColors(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afX() As Single, ByRef afValue() As Single, ByVal nNumPoints As Integer, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal alColor() As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			'Adapts this with color call to the base one
			'Most of code replicated to aviod error storage from InitializePolyline
			If alColor.Length > 1 Then
				
				malColor = New Integer(nEndRec - nStartRec){}
				For lIdx As Integer = nStartRec To nEndRec
					malColor(lIdx - nStartRec) = alColor(lIdx)
				Next 
				
				' InitializePolyline resets mnType to the plain polyline, so the colored type is
				' set after it returns.
				InitializePolyline(sName, nStartRec, nEndRec, afX, afValue, nNumPoints, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
				
				mnType = enuPlotObjType.enuPolylineWithColors
			ElseIf alColor.Length = 1 Then 
				InitializePolyline(sName, nStartRec, nEndRec, afX, afValue, nNumPoints, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
			Else
				'Do nor draw anything
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Vertical marker whose x is the record number nRec and which spans fY1 to fY2. It is drawn
    ''' only while FindRecordByTBO of that x is at or before the visible end record.
    ''' </summary>
    Public Sub InitializeVerticalMarker(ByVal sName As String, ByVal nRec As Integer, ByVal fY1 As Single, ByVal fY2 As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal nLineStyle As EldeLin.enuLineStyle, ByVal nLineWidth As Short, ByVal lColor As Integer, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuVerticalMarker
			mfX1 = nRec
			mfY1 = fY1
			mfY2 = fY2
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mnLineStyle = nLineStyle
			mnLineWidth = nLineWidth
			mlColor = lColor
            If afMinScaleValue Is Nothing Then
                mafMinScaleValue = Nothing
            Else
                mafMinScaleValue = afMinScaleValue.Clone
            End If
            If afMaxScaleValue Is Nothing Then
                mafMaxScaleValue = Nothing
            Else
                mafMaxScaleValue = afMaxScaleValue.Clone
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Circle around (fX1, fY1) with fRadius in device units; nothing is drawn while fY1 lies
    ''' outside the open band from -1E+20 to 1E+20.
    ''' </summary>
    Public Sub InitializeEllipse(ByVal sName As String, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal nLineStyle As EldeLin.enuLineStyle, ByVal nLineWidth As Short, ByVal nColor As Integer, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuEllipse
			mfX1 = fX1
			mfY1 = fY1
            mfRadius = fRadius
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mnLineStyle = nLineStyle
			mnLineWidth = nLineWidth
			mlColor = nColor
            If afMinScaleValue Is Nothing Then
                mafMinScaleValue = Nothing
            Else
                mafMinScaleValue = afMinScaleValue.Clone
            End If
            If afMaxScaleValue Is Nothing Then
                mafMaxScaleValue = Nothing
            Else
                mafMaxScaleValue = afMaxScaleValue.Clone
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Arrow at (fX1, fY1). nFillColor becomes the outline color held in mlColor, and DrawArrow ORs
    ''' &amp;HFF000000 into that field on each draw. The arrow is skipped while fX1 lies outside the
    ''' picture's LeftTBO..RightTBO span.
    ''' </summary>
    Public Sub InitializeArrow(ByVal sName As String, ByVal fX1 As Single, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal nFillColor As Integer, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuArrow
			mfX1 = fX1
			mfY1 = fY1
            mbArrowUp = bArrowUp
			mnGraphZone = nGraphZone
            mnPlotScale = nPlotScale
            mlColor = nFillColor
            If afMinScaleValue Is Nothing Then
                mafMinScaleValue = Nothing
            Else
                mafMinScaleValue = afMinScaleValue.Clone
            End If
            If afMaxScaleValue Is Nothing Then
                mafMaxScaleValue = Nothing
            Else
                mafMaxScaleValue = afMaxScaleValue.Clone
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Straight segment from (fX1, fY1) to (fX2, fY2) in user units. nNumRec is a record count:
    ''' Draw skips the trendline whenever the visible end record passes nNumRec - 1. GetLineValue
    ''' interpolates along the segment for any x between fX1 and fX2.
    ''' </summary>
    Public Sub InitializeTrendline(ByVal sName As String, ByVal nNumRec As Integer, ByVal fX1 As Single, ByVal fX2 As Single, ByVal fY1 As Single, ByVal fY2 As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuTrendline
			
			mnNumRec = nNumRec
			mfX1 = fX1
			mfX2 = fX2
			mfY1 = fY1
			mfY2 = fY2
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mnLineStyle = nLineStyle
			mnLineWidth = nLineWidth
			mlColor = lColor
            If afMinScaleValue Is Nothing Then
                mafMinScaleValue = Nothing
            Else
                mafMinScaleValue = afMinScaleValue.Clone
            End If
            If afMaxScaleValue Is Nothing Then
                mafMaxScaleValue = Nothing
            Else
                mafMaxScaleValue = afMaxScaleValue.Clone
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Box with corners (fX1, fY1) and (fX2, fY2), stored like a trendline but drawn with a
    ''' 3-device-unit adjustment on each side. nNumRec is stored, but the record-count check in Draw
    ''' applies only to trendlines.
    ''' </summary>
    Public Sub InitializeEngulfRect(ByVal sName As String, ByVal nNumRec As Integer, ByVal fX1 As Single, ByVal fX2 As Single, ByVal fY1 As Single, ByVal fY2 As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			msName = sName
			mnType = enuPlotObjType.enuEngulfRect
			
			mnNumRec = nNumRec
			mfX1 = fX1
			mfX2 = fX2
			mfY1 = fY1
			mfY2 = fY2
			mnGraphZone = nGraphZone
			mnPlotScale = nPlotScale
			mnLineStyle = nLineStyle
			mnLineWidth = nLineWidth
			mlColor = lColor

            If afMinScaleValue Is Nothing Then
                mafMinScaleValue = Nothing
            Else
                mafMinScaleValue = afMinScaleValue.Clone
            End If
            If afMaxScaleValue Is Nothing Then
                mafMaxScaleValue = Nothing
            Else
                mafMaxScaleValue = afMaxScaleValue.Clone
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Dots, one per record. Unlike the other colored variants, a single color is spread over every
    ''' point here, because the dots branch of DrawPlotObj always reads malColor. More than one
    ''' color again needs alColor to reach index nEndRec. InitializeDots already sets the dots kind,
    ''' so the assignment after it only repeats it.
    ''' </summary>
    Public Sub InitializeDotsWithColors(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal alColor() As Integer, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			'Adapts this with color call to the base one
			'Most of code replicated to aviod error storage from InitializeDots
			If alColor.Length > 1 Then
				
				malColor = New Integer(nEndRec - nStartRec){}
				For lIdx As Integer = nStartRec To nEndRec
					malColor(lIdx - nStartRec) = alColor(lIdx)
				Next 
				
				InitializeDots(sName, nStartRec, nEndRec, fLevel, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineWidth, afMinScaleValue, afMaxScaleValue)
				
				mnType = enuPlotObjType.enuDotsWithColors
			ElseIf alColor.Length = 1 Then 
				' Fills malColor with the one color, e.g. start 3 and end 5 give three copies of
				' alColor(0).
				malColor = New Integer(nEndRec - nStartRec){}
				For lIdx As Integer = 0 To nEndRec - nStartRec
					malColor(lIdx) = alColor(0)
				Next 
				InitializeDots(sName, nStartRec, nEndRec, fLevel, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineWidth, afMinScaleValue, afMaxScaleValue)
			Else
				'Do nor draw anything
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    Public Sub InitializeHistogramWithColors(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal alColor() As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			'Adapts this with color call to the base one
			'Most of code replicated to aviod error storage from InitializePolyline
			If alColor.Length > 1 Then
				
				malColor = New Integer(nEndRec - nStartRec){}
				For lIdx As Integer = nStartRec To nEndRec
					malColor(lIdx - nStartRec) = alColor(lIdx)
				Next 
				
				InitializeHistogram(sName, nStartRec, nEndRec, fLevel, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
				
				mnType = enuPlotObjType.enuHistogramWithColors
			ElseIf alColor.Length = 1 Then 
				InitializeHistogram(sName, nStartRec, nEndRec, fLevel, afX, afValue, nGraphZone, nPlotScale, alColor(0), nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
			Else
				'Do nor draw anything
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Stores one x per record from nStartRec to nEndRec, rebased to 0, and sets every value to
    ''' zero, so afValue is never read. fLevel is stored and the line style is forced to 0. It sets
    ''' mnType to enuDotsWithColors itself, and malColor must already hold a color per point before
    ''' drawing, as InitializeDotsWithColors arranges.
    ''' </summary>
    Public Sub InitializeDots(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			Try 
				msName = sName
				mnType = enuPlotObjType.enuDotsWithColors
				mnStartRec = nStartRec
				mnEndRec = nEndRec
				mfLevel = fLevel
				ReDim mafX2(nEndRec - nStartRec)
				ReDim mafValue(nEndRec - nStartRec)
				ReDim mafMinScaleValue(nEndRec)
				ReDim mafMaxScaleValue(nEndRec)
				For lIdx As Integer = nStartRec To nEndRec
					mafX2(lIdx - nStartRec) = afX(lIdx)
					mafValue(lIdx - nStartRec) = 0.0
				Next 
				
				mnGraphZone = nGraphZone
				mnPlotScale = nPlotScale
				mnLineStyle = 0
				mnLineWidth = nLineWidth
				mlColor = lColor
				
				If afMinScaleValue Is Nothing Then
					mafMinScaleValue = Nothing
				Else
                    mafMinScaleValue = afMinScaleValue.Clone
				End If
				If afMaxScaleValue Is Nothing Then
					mafMaxScaleValue = Nothing
				Else
                    mafMaxScaleValue = afMaxScaleValue.Clone
				End If
			Catch exc As Exception 
				modOTError.Log("Plottee: '" & sName & "'; StartRec: " & CStr(nStartRec) & "; EndRec: " & CStr(nEndRec))
				Throw exc
			End Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Bars from fLevel to each value for records nStartRec..nEndRec, copied into 0-based arrays as
    ''' in InitializeCalculated; both afX and afValue must reach index nEndRec. A level equal to
    ''' FLRVALUE or NaN suppresses every bar at draw time.
    ''' </summary>
    Public Sub InitializeHistogram(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afX() As Single, ByRef afValue() As Single, ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByVal lColor As Integer, ByVal nLineStyle As EldeLin.enuSystemPlotType, ByVal nLineWidth As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			Try 
				msName = sName
				mnType = enuPlotObjType.enuHistogram
				mnStartRec = nStartRec
				mnEndRec = nEndRec
				mfLevel = fLevel
				ReDim mafX2(nEndRec - nStartRec)
				ReDim mafValue(nEndRec - nStartRec)
				ReDim mafMinScaleValue(nEndRec)
				ReDim mafMaxScaleValue(nEndRec)
				For lIdx As Integer = nStartRec To nEndRec
					mafX2(lIdx - nStartRec) = afX(lIdx)
					mafValue(lIdx - nStartRec) = afValue(lIdx)
				Next 
				
				mnGraphZone = nGraphZone
				mnPlotScale = nPlotScale
				mnLineStyle = nLineStyle
				mnLineWidth = nLineWidth
				mlColor = lColor
				
				If afMinScaleValue Is Nothing Then
					mafMinScaleValue = Nothing
				Else
                    mafMinScaleValue = afMinScaleValue.Clone
				End If
				If afMaxScaleValue Is Nothing Then
					mafMaxScaleValue = Nothing
				Else
                    mafMaxScaleValue = afMaxScaleValue.Clone
				End If
			Catch exc As Exception 
				modOTError.Log("Plottee: '" & sName & "'; StartRec: " & CStr(nStartRec) & "; EndRec: " & CStr(nEndRec))
				Throw exc
			End Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Sets up a scale-label overlay for zone nZone. Both scale arrays are required, since UBound
    ''' is taken on each; the covered range becomes 0 to the smaller upper bound, e.g. bounds 99 and
    ''' 120 give records 0 to 99. Label arrays may be Nothing, but GetScaleLabels reads mnNumLabels
    ''' entries from each, so they must hold that many when nNumLabels is positive. mnPlotScale is
    ''' not set, and SetCurrentScale returns before reading it for this kind.
    ''' </summary>
    Public Sub InitializeScale(ByVal sName As String, ByVal nZone As EldeLin.enuPCDChartZone, ByVal lColorLines As Integer, ByVal lColorScaleText As Integer, ByVal nNumLabels As Short, ByRef afLabels() As Single, ByRef asLabels() As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bDefLabels As Boolean)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			mnStartRec = 0
			mnEndRec = CInt(IIf((UBound(afMinScaleValue) < UBound(afMaxScaleValue)), UBound(afMinScaleValue), UBound(afMaxScaleValue)))
			msName = sName
			mnType = enuPlotObjType.enuScale
			mnGraphZone = nZone
			mlColor = lColorLines
			mlColorScaleText = lColorScaleText
			mnNumLabels = nNumLabels
            If afLabels Is Nothing Then
                mafLabels = Nothing
            Else
                mafLabels = afLabels.Clone
            End If
            If asLabels Is Nothing Then
                masLabels = Nothing
            Else
                masLabels = asLabels.Clone
            End If
			mafMinScaleValue = afMinScaleValue.Clone
			mafMaxScaleValue = afMaxScaleValue.Clone
			mbDefLabels = bDefLabels
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' A set of nNumLines lines or boxes in one object. anStartRec and anEndRec only yield the
    ''' overall record span and are not kept. The point arrays, box flags, point counts and style
    ''' indexes are cloned and read by row, and the style, width and color arrays form a palette
    ''' indexed through anStyleIndex.
    ''' </summary>
    Public Sub InitializeMultiPolyLine(ByVal sName As String, ByVal nZone As EldeLin.enuPCDChartZone, ByVal nPlotScale As EldeLin.enuPlotScale, ByRef anStartRec() As Integer, ByRef anEndRec() As Integer, ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As EldeLin.enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Dim lIdx As Integer
		
		Try 
			Try 
				mnType = enuPlotObjType.enuMultiPolyLine
				msName = sName
				mnGraphZone = nZone
				mnPlotScale = nPlotScale
				
				' Sentinels let the loop take the smallest of all start and end records and the
				' largest of them, e.g. lines over 5..9 and 3..7 give 3..9. With nNumLines zero
				' the span stays 1000000..-1, and the range test in DrawMultiPolyLine then exits
				' for any view starting at record 0 or later.
				mnStartRec = 1000000
				mnEndRec = - 1
				
				For lIdx = 0 To nNumLines - 1
					If anStartRec(lIdx) < mnStartRec Then mnStartRec = anStartRec(lIdx)
					If anEndRec(lIdx) < mnStartRec Then mnStartRec = anEndRec(lIdx)
					If anStartRec(lIdx) > mnEndRec Then mnEndRec = anStartRec(lIdx)
					If anEndRec(lIdx) > mnEndRec Then mnEndRec = anEndRec(lIdx)
				Next 
				
				mafX = afX.Clone
				mafY = afY.Clone
				manBox = anBox.Clone
				manNumPoints = anNumPoints.Clone
				manStyleIndex = anStyleIndex.Clone
				
				mnNumLines = nNumLines
				mnGraphZone = nZone
                mnPlotScale = nPlotScale
                manLineStyle = anLineStyle.Clone
                manLineWidth = anLineWidth.Clone
				malColor = alLineColor.Clone
				If afMinScaleValue Is Nothing Then
					mafMinScaleValue = Nothing
				Else
                    mafMinScaleValue = afMinScaleValue.Clone
				End If
				If afMaxScaleValue Is Nothing Then
					mafMaxScaleValue = Nothing
				Else
                    mafMaxScaleValue = afMaxScaleValue.Clone
				End If
			Catch exc As Exception 
				modOTError.Log("Plottee: '" & sName)
				Throw exc
			End Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try
                Name = msName
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                         NativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports the object as non-empty whatever has been initialized.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try
                IsEmpty = False
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                         NativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As EldeLin.enuGraphType
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try
                Type = enuGraphType.enuGraphTypeSystem
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                         NativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the scale handle the last draw used; assignments are accepted and ignored.
    ''' </summary>
    Public Overrides Property GraphScale() As Integer
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try
                GraphScale = mlCurrentScale
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                         NativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Store your tag.
    ''' </summary>
    ''' <returns>The stored object</returns>
    ''' <remarks>Calling the GetTag procedure retrieves the object stored using the SetTag procedure.</remarks>
    Public Overrides Function GetTag() As Object
        Dim NativeExceptionInfo As String = String.Empty
        Try
            GetTag = mvTag
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores an object that can be later retrieved by using GetTag.
    ''' </summary>
    ''' <param name="Value">Value - The object to be stored; it can be a Dictionary object or any other valid data type.</param>
    ''' <remarks>
    ''' Objects and data types that the can be passed as Value include all standard data types such as integers, strings, and Booleans, 
    ''' and any public interfaces to Automation objects.
    ''' </remarks>
    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim NativeExceptionInfo As String = String.Empty
        Try
            mvTag = Value
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Sub
	
	
    ''' <summary>
    ''' Lets code in the same assembly read or replace the kind directly, bypassing the Initialize
    ''' methods. It is the only way in this class to reach enuHeatMap, and the new kind has to suit
    ''' the data already in the fields.
    ''' </summary>
    Friend Property PlotObjType() As enuPlotObjType
		Get
			PlotObjType = mnType
		End Get
        Set(ByVal Value As enuPlotObjType)
            mnType = Value
        End Set
	End Property

    Public Overrides Property Selected() As Boolean
        Get
            Dim NativeExceptionInfo As String = String.Empty
            Try
                Selected = mbSelected
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                         NativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' No property ids are handled: the getter returns Nothing and SetProperties ignores its input.
    ''' GetSettings and SetSettings below do the same for serialized settings, so nothing about this
    ''' object passes through them.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim NativeExceptionInfo As String = String.Empty
        Try
            GetProperties = Nothing
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Function
	
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim NativeExceptionInfo As String = String.Empty
        Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Sub

    Public Overrides Function GetSettings() As Byte()
        Dim NativeExceptionInfo As String = String.Empty
        Try
            GetSettings = Nothing
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Function

    Public Overrides Sub SetSettings(ByVal Value As Byte())
        Dim NativeExceptionInfo As String = String.Empty
        Try
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point from the graph host. The origin and size arguments are not used, because
    ''' placement comes from the picture's scales. Nothing happens until Initialize supplies a
    ''' picture, and a trendline is skipped once the visible end record passes nNumRec - 1. Pen
    ''' mode, width and style are set from this object's fields first, since multi-line, heat map
    ''' and scale draws leave other widths and styles on the picture.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim NativeExceptionInfo As String = String.Empty
        Try
            If moPicture Is Nothing Then Exit Sub
            If mnType = enuPlotObjType.enuTrendline Then If nEndRec > mnNumRec - 1 Then Exit Sub

            moPicture.DrawMode = enuPCDDrawMode.enuDrawCopyPen
            moPicture.LineWidth = mnLineWidth
            moPicture.LineStyle = mnLineStyle
            DrawPlotObj(nStartRec, nEndRec)
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Sub

	''' <summary>
	''' Clips the record range, sets the scale, then draws by kind. nStartRec and nEndRec are the
	''' visible records. Several branches draw from the start of their stored arrays up to the
	''' clipped end rather than from nStartRec.
	''' </summary>
	Private Sub DrawPlotObj(ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim lRecIdx As Integer
		Dim lStep As Integer
		Dim lIdx As Integer
		Dim lColor As Integer
        Dim fX1 As Single
        Dim fX2 As Single
        Dim fY1 As Single
		Dim fY2 As Single
		Dim fWidth As Single
		Dim fOffSet As Single
		
		'Check if there is something to draw
		If Not (((mnType <> enuPlotObjType.enuCalculated) And (mnType <> enuPlotObjType.enuCalculatedWithColors) And (mnType <> enuPlotObjType.enuHeatMap)) _
			And (mnType <> enuPlotObjType.enuHistogram) And (mnType <> enuPlotObjType.enuHistogramWithColors)) Or mnType = enuPlotObjType.enuDotsWithColors Then
			' Only the calculated, heat map, histogram (plain and colored) and dots kinds get this
			' check. They exit when the view and mnStartRec..mnEndRec do not overlap, and nEndRec
			' is capped at mnEndRec because their branches use nEndRec - mnStartRec as a last
			' local index. Polylines, multi-lines and scales repeat the overlap test in their own
			' code.
			If nStartRec > mnEndRec Or nEndRec < mnStartRec Then Exit Sub
			If nEndRec > mnEndRec Then nEndRec = mnEndRec
		End If
		
		' The private scale from the previous draw is released before SetCurrentScale may create
		' another.
		If mlDrawScale <> 0 Then
			moPicture.DestroyScale(mlDrawScale)
			mlDrawScale = 0
		End If
		
		' SetCurrentScale fails when a private scale finds no valid extremes in range, and then
		' nothing is drawn.
		If Not SetCurrentScale(nStartRec, nEndRec) Then
			'Exit if scale couldn't be established
			Exit Sub
		End If
		
		moPicture.DrawScale = mlCurrentScale
		lColor = mlColor
		
		Select Case mnType
			Case enuPlotObjType.enuText
				moPicture.Text(msText, mfX1, mfY1, mfWidth, mfHeight, mvColor, mvFont, mnFormat)
				
			Case enuPlotObjType.enuSignal
				If mnGraphZone = enuPCDChartZone.enuChartZonePricePlot Then
					' In the price plot zone, signals are offset by the user-unit height of 10
					' device units; elsewhere fWidth stays 0 and signals sit at their y values.
					' Short signals move by -fWidth and all other kinds by +fWidth, so the two
					' fall on opposite sides.
					fWidth = moPicture.YDevToUser(0, mlCurrentScale) - moPicture.YDevToUser(10, mlCurrentScale)
				End If
				
				For lIdx = 0 To mnNumSignals - 1
                    moPicture.DrawSignal(manSignals(lIdx), mafX2(lIdx), mafY2(lIdx) + CSng(IIf(manSignals(lIdx) = enuSignals.enuSignalsShort, -fWidth, fWidth)))
				Next 
			Case enuPlotObjType.enuCalculated
                ' Draws from the first stored point to the clipped end, e.g. mnStartRec 100 and
                ' nEndRec 150 give 51 points, whatever nStartRec is.
                moPicture.PolyLine(mafX2, mafValue, nEndRec - mnStartRec + 1, lColor)

                'Draw selection
                If mbSelected Then
                    ' Markers go at steps of about a fifth of the visible span, at least 1,
                    ' walking back from the last drawn point. A view of records 100 to 200 with
                    ' mnStartRec 100 gives step 20 and markers at local indexes 100, 80, 60, 40,
                    ' 20 and 0.
                    lStep = CInt((nEndRec - nStartRec) / 5)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    For lIdx = nEndRec - mnStartRec To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mafValue(lIdx))
                    Next lIdx
                End If
			'Draws calculated and the heat map
			Case enuPlotObjType.enuCalculatedWithColors, enuPlotObjType.enuHeatMap
                ' For a heat map, the pen width becomes the magnitude of the last value
                ' GetScaleInfo returns, divided by mnLineWidth, rounded, plus one. A value of 40
                ' with width 4 gives CInt(10) + 1 = 11, and a result below 1 becomes 1. This
                ' replaces the width Draw set, until the next Draw.
                If mnType = enuPlotObjType.enuHeatMap Then
                    With moPicture
                        .GetScaleInfo(mlCurrentScale, False, 0, 0, 0, fOffSet)
                    End With
                    fWidth = CInt(Abs(fOffSet) / (mnLineWidth)) + 1
                    If fWidth < 1 Then fWidth = 1
                    moPicture.LineWidth = CShort(fWidth)
                End If

                ' Colors come point by point from malColor, which the WithColors initializers
                ' rebase to mnStartRec like the values.
                moPicture.PolyLineWithColors(mafX2, mafValue, nEndRec - mnStartRec + 1, malColor)

                'Draw selection
                If mbSelected Then
                    lStep = CInt((nEndRec - nStartRec) / 5)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    For lIdx = nEndRec - mnStartRec To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mafValue(lIdx))
                    Next lIdx
                End If
			Case enuPlotObjType.enuPolyline
				'Check if there is something to draw
				If nStartRec > mnEndRec Or nEndRec < mnStartRec Then Exit Sub
				If nEndRec > mnEndRec Then nEndRec = mnEndRec
                ' The polyline always draws all mnNumPoints stored points; the capped nEndRec is
                ' not used for drawing.
                moPicture.PolyLine(mafX2, mafValue, mnNumPoints, mlColor)

                'Draw selection
                If mbSelected Then
                    ' Markers are spread over the stored points at steps of about an eleventh,
                    ' e.g. 33 points give step 3 and markers at 32, 29 and so on down to 2.
                    lStep = CInt(mnNumPoints / 11)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    For lIdx = mnNumPoints - 1 To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mafValue(lIdx))
                    Next lIdx
                End If
                'Draws Calculated With colors
			Case enuPlotObjType.enuPolylineWithColors
				'Check if there is something to draw
				If nStartRec > mnEndRec Or nEndRec < mnStartRec Then Exit Sub
				If nEndRec > mnEndRec Then nEndRec = mnEndRec
                moPicture.PolyLineWithColors(mafX2, mafValue, mnNumPoints, malColor)

                'Draw selection
                If mbSelected Then
                    lStep = CInt(mnNumPoints / 11)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    For lIdx = mnNumPoints - 1 To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mafValue(lIdx))
                    Next lIdx
                End If
			Case enuPlotObjType.enuTrendline
				'check if trendline values are not null and the last and first record
				' of trendline object are within the screen
				If mfY1 > -1.0E+20 And mfY1 < 1.0E+20 And mfY2 > -1.0E+20 And mfY2 < 1.0E+20 Then
					If moDP.FindRecordByTBO(CInt(mfX2)) <= nEndRec Then
						If Not (moDP.FindRecordByTBO(CInt(mfX1)) > nEndRec) Then
                            moPicture.Line(0S, mfX1, mfY1, mfX2, mfY2, 0, lColor)
						End If
					End If
				End If
			Case enuPlotObjType.enuEngulfRect
				'check if engulf values are not null and the last and first record
				' of engulf object are within the screen
				If mfY1 > -1.0E+20 And mfY1 < 1.0E+20 And mfY2 > -1.0E+20 And mfY2 < 1.0E+20 Then
					If moDP.FindRecordByTBO(CInt(mfX2)) <= nEndRec Then
						If Not (moDP.FindRecordByTBO(CInt(mfX1)) > nEndRec) Then
                            ' The box is pulled in horizontally at each end by the user width of 3
                            ' device units and shifted vertically by the user height of 3 device
                            ' units, fY1 one way and fY2 the other. It is then drawn with the Line
                            ' call the multi-line code marks as a box.
                            fX1 = mfX1 + (moPicture.XDevToUser(3, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
                            fX2 = mfX2 - (moPicture.XDevToUser(3, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
                            fY1 = mfY1 - (moPicture.YDevToUser(3, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                            fY2 = mfY2 + (moPicture.YDevToUser(3, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                            moPicture.Line(22, fX1, fY1, fX2, fY2, 0, mlColor)
                        End If
                    End If
                End If
            Case enuPlotObjType.enuHistogram
                For lRecIdx = 0 To nEndRec - mnStartRec
                    ' A bar is drawn only when both its value and the baseline are neither
                    ' FLRVALUE nor NaN. The loop runs over local indexes 0 to the capped end, so
                    ' bars before the view are drawn as well.
                    If mafValue(lRecIdx) <> FLRVALUE AndAlso Not Single.IsNaN(mafValue(lRecIdx)) AndAlso mfLevel <> FLRVALUE AndAlso Not Single.IsNaN(mfLevel) Then
                        moPicture.Line(0S, mafX2(lRecIdx), mfLevel, mafX2(lRecIdx), mafValue(lRecIdx), 0, lColor)
                    End If
                Next

                'Draw selection
                If mbSelected Then
                    ' Markers sit on the baseline rather than the bar tops, at steps of about a
                    ' fifth of the view as in the calculated branch.
                    lStep = CInt((nEndRec - nStartRec) / 5)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    If nEndRec - mnStartRec < 0 Then Exit Sub
                    For lIdx = nEndRec - mnStartRec To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mfLevel)
                    Next lIdx
                End If
                'Draws Histogram With colors
            Case enuPlotObjType.enuHistogramWithColors
                ' Same as the plain histogram, except each bar takes its own color from malColor
                ' at the same local index.
                For lRecIdx = 0 To nEndRec - mnStartRec
                    If mafValue(lRecIdx) <> FLRVALUE AndAlso Not Single.IsNaN(mafValue(lRecIdx)) AndAlso mfLevel <> FLRVALUE AndAlso Not Single.IsNaN(mfLevel) Then
                        moPicture.Line(0S, mafX2(lRecIdx), mfLevel, mafX2(lRecIdx), mafValue(lRecIdx), 0, malColor(lRecIdx))
                    End If
                Next

                'Draw selection
                If mbSelected Then
                    lStep = CInt((nEndRec - nStartRec) / 5)
                    lStep = CInt(IIf(lStep <= 0, 1, lStep))
                    If nEndRec - mnStartRec < 0 Then Exit Sub
                    For lIdx = nEndRec - mnStartRec To 0 Step -lStep
                        DrawSelection(mafX2(lIdx), mfLevel)
                    Next lIdx
                End If
			Case enuPlotObjType.enuMultiPolyLine
				DrawMultiPolyLine(nStartRec, nEndRec)
			Case enuPlotObjType.enuScale
				DrawFullScale(nStartRec, nEndRec)
			Case enuPlotObjType.enuVerticalMarker
				' The marker is drawn when the record found for its x is at or before the visible
				' end, and that x serves as both ends of the line from mfY1 to mfY2.
				If Not (moDP.FindRecordByTBO(CInt(mfX1)) > nEndRec) Then
                    moPicture.VerticalMarker(0S, mfX1, mfY1, mfX1, mfY2, mlColor)
                End If
			Case enuPlotObjType.enuEllipse
				If mfY1 > -1.0E+20 AndAlso mfY1 < 1.0E+20 Then
                    ' The radius is turned from device units into user spans at the current scale,
                    ' giving Arc a bounding box of mfX1 ± span by mfY1 ± span. CloseToEllipse
                    ' builds the same box.
                    fX1 = mfX1 + (moPicture.XDevToUser(mfRadius, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
                    fX2 = mfX1 - (moPicture.XDevToUser(mfRadius, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
                    fY1 = mfY1 - (moPicture.YDevToUser(mfRadius, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                    fY2 = mfY1 + (moPicture.YDevToUser(mfRadius, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))

                    moPicture.Arc(fX1, fY1, fX2, fY2, 0, 0, mlColor, 0, 0, 0)
                End If
            Case enuPlotObjType.enuArrow
                'Draw arrow
                DrawArrow()

            Case enuPlotObjType.enuDotsWithColors
                ' Each dot's half-size is 3 device units converted to user spans. The vertical
                ' bounds are fY1 and -fY1, centered on user y zero, which matches the zero values
                ' InitializeDots stores. Fill and outline both use the point's color from
                ' malColor.
                fX1 = (moPicture.XDevToUser(3, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
                fY1 = moPicture.YDevToUser(3, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)

                For lRecIdx = 0 To nEndRec - mnStartRec
                    moPicture.Ellipse(mafX2(lRecIdx) - fX1, fY1, mafX2(lRecIdx) + fX1, -fY1, malColor(lRecIdx), malColor(lRecIdx), 0, 0, 0)
                Next
            Case Else
                'Do not add any code here
		End Select
	End Sub
	
	''' <summary>
	''' Draws every stored row whenever the view touches the set's overall record span. Of the rows,
	''' only plain two-point segments are checked against the visible end record.
	''' </summary>
	Private Sub DrawMultiPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim lIdx As Integer
		Dim lRecIdx As Integer
		Dim fX() As Single
		Dim fY() As Single
        Dim bSelLeft As Boolean
		Dim lColor As Integer
		Dim lStep As Integer
		
		'Exit if the drawing process does not include the current line
		If nStartRec > mnEndRec Or nEndRec < mnStartRec Then
			Exit Sub
		End If
		
		'Cycle to draw all segments
		For lIdx = 0 To mnNumLines - 1
			
			'Select line style
            moPicture.LineStyle = manLineStyle(manStyleIndex(lIdx))
            ' Style, width and color come from the palette entry chosen by manStyleIndex, and they
            ' stay on the picture after this method returns.
            moPicture.LineWidth = manLineWidth(manStyleIndex(lIdx))
			lColor = malColor(manStyleIndex(lIdx))
			
			'Draw line or trendline					
			If manNumPoints(lIdx) = 2 Then
				' A two-point row is either a plain segment, shown once its start x maps to a
				' record at or before the visible end, or a box drawn per the manBox bits. Rows
				' with any other point count are copied into 1-D arrays for PolyLine.
				If manBox(lIdx) = 0 Then
					'Draw line (not a box)					
                    If Not (moDP.FindRecordByTBO(CInt(Me.mafX(lIdx, 0))) > nEndRec) Then
                        moPicture.Line(0S, mafX(lIdx, 0), mafY(lIdx, 0), mafX(lIdx, 1), mafY(lIdx, 1), 0, lColor)
                    End If
                Else
                    'Draw box (rectangle)
                    If (manBox(lIdx) And 1) <> 0 Then moPicture.Line(22, mafX(lIdx, 0), mafY(lIdx, 0), mafX(lIdx, 1), mafY(lIdx, 1), 0, lColor)
                    ' Bit 2 draws both diagonals, from (x0, y0) to (x1, y1) and from (x0, y1) to
                    ' (x1, y0), so together with bit 1 the box is drawn crossed.
                    If (manBox(lIdx) And 2) <> 0 Then
                        moPicture.Line(0S, mafX(lIdx, 0), mafY(lIdx, 0), mafX(lIdx, 1), mafY(lIdx, 1), 0, lColor)
                        moPicture.Line(0S, mafX(lIdx, 0), mafY(lIdx, 1), mafX(lIdx, 1), mafY(lIdx, 0), 0, lColor)
                    End If
                End If
            Else
                'Draw polyline
                ReDim fX(manNumPoints(lIdx) - 1)
                ReDim fY(manNumPoints(lIdx) - 1)

                For lRecIdx = 0 To manNumPoints(lIdx) - 1
                    fX(lRecIdx) = Me.mafX(lIdx, lRecIdx)
                    fY(lRecIdx) = Me.mafY(lIdx, lRecIdx)
                Next

                moPicture.PolyLine(fX, fY, manNumPoints(lIdx), lColor)
            End If
        Next
		
		'Draw selection
		If mbSelected Then
			' The step is (mnNumLines - 1) / 10, rounded and at least 1, walking down from the
			' last row. bSelLeft starts False, so the first marker goes on the last point of the
			' last row and the next on a first point, alternating. For example, 21 rows give step
			' 2 and markers on rows 20, 18 and so on down to 0.
			lStep = CInt((mnNumLines - 1) / 10)
			lStep = CInt(IIf(lStep <= 0, 1, lStep))
			For lIdx = mnNumLines - 1 To 0 Step -lStep
                lRecIdx = CInt(IIf(bSelLeft, 0, manNumPoints(lIdx) - 1))
                DrawSelection(mafX(lIdx, lRecIdx), mafY(lIdx, lRecIdx))
                bSelLeft = Not bSelLeft
            Next lIdx
        End If
    End Sub

    ''' <summary>
    ''' Draws labels and grid lines for the visible records. It fits a temporary scale with 1%
    ''' padding to the records' extremes in the scale zone, plus a matching one in the plot zone
    ''' that GetPlotArea pairs with it. Labels go in the first and grid lines across the second, and
    ''' both are destroyed before returning, so no handle is held between draws.
    ''' </summary>
    Private Sub DrawFullScale(ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim fMin As Single
        Dim fMax As Single
        Dim atLabels() As TypeLabel
        Dim lScale As Integer
        Dim lPlotArea As Integer
        Dim lNumLabels As Integer
        Dim lIdx As Integer
        Dim fYOffset As Single
        Dim fLeft As Single
        Dim fTop As Single
        Dim fBottom As Single

        'Check if there is something to draw
        If nStartRec > mnEndRec Or nEndRec < mnStartRec Then
            Exit Sub
        End If

        'Determine Min and Max values to be plotted
        Call DetermineMinAndMaxValues(mafMinScaleValue, mafMaxScaleValue, nStartRec, nEndRec, fMin, fMax)

        ' The padding is 1% of the range on each side. Min 10 and max 20 give an offset of 0.1, a
        ' top of 20.1 and a height of 10 - 0.1 - 20.1 = -10.2, the negative of the padded range.
        fYOffset = SCALEADJUST * (fMax - fMin)

        ' Invalid extremes, such as the 1E+20 and -1E+20 pair DetermineMinAndMaxValues leaves when
        ' no value is usable, skip the whole scale.
        If fMin > -1.0E+20 And fMin < 1.0E+20 And fMax > -1.0E+20 And fMax < 1.0E+20 Then

            'Remember... width must be negative in user coordinates
            With moPicture
                .LineWidth = 0
                ' The x axis spans 0 to 1, so fLeft is 0 for a left price scale and 1 otherwise.
                ' fTop and fBottom are the device rows of the maximum and minimum, the limits
                ' CalcLabel keeps labels within.
                lScale = .CreateScale(mnGraphZone, 0, fMax + fYOffset, 1, fMin - fYOffset - (fMax + fYOffset))

                fTop = .YUserToDev(fMax, lScale)
                fBottom = .YUserToDev(fMin, lScale)
                fLeft = CSng(IIf(.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft, 0, 1))

                'Define a drawing scale for the plot area
                lPlotArea = .CreateScale(GetPlotArea(mnGraphZone), 0, fMax + fYOffset, 1, fMin - fYOffset - (fMax + fYOffset))

                .DrawScale = lScale

                'Obtain the label list
                lNumLabels = GetScaleLabels(fMin, fMax, fTop, fBottom, lScale, atLabels)

                'Draw scale lines and values
                For lIdx = 0 To lNumLabels - 1
                    .DrawScale = lScale
                    .Text(atLabels(lIdx).sLabel, fLeft, atLabels(lIdx).fValue, 0, 0, mlColorScaleText, Nothing, atLabels(lIdx).nFormat Or enuTextFormat.enuTextFormatEndEllipsis)
                    ' Text is drawn in the scale zone with the end-ellipsis flag added to its
                    ' format. Labels with bLine also get a line from x 0 to x 1 in the plot-area
                    ' scale, in the label's own color.
                    If atLabels(lIdx).bLine Then
                        .DrawScale = lPlotArea
                        moPicture.Line(0, 0, atLabels(lIdx).fValue, 1, atLabels(lIdx).fValue, 0, atLabels(lIdx).lColor)
                    End If
                Next

                .DestroyScale(lScale)
                .DestroyScale(lPlotArea)
            End With
        End If
    End Sub
	
	''' <summary>
	''' Draws an arrow as a seven-point polygon: a head 12 device units wide and 6 tall and a stem 4
	''' wide and 7 tall. The points are built in user units at the current scale and converted to
	''' device units before Polygon. In the price plot zone the tip stands off mfY1 by the user
	''' height of 14 device units; elsewhere the tip sits at mfY1. CloseToArrow rebuilds the same
	''' outline, so size changes here must be matched there.
	''' </summary>
	Private Sub DrawArrow()
        Dim lFillColor As Integer
        Dim fX As Single
        Dim fX1 As Single
        Dim fX2 As Single
        Dim fX3 As Single
		Dim fY1 As Single
        Dim fY2 As Single
		Dim fY3 As Single
		Dim fRift As Single
		Dim fX4 As Single
		Dim fX5 As Single
		Dim afX() As Single
		Dim afY() As Single

        'Exit if the record object is offscreen
        If mfX1 < moPicture.LeftTBO OrElse mfX1 > moPicture.RightTBO Then Exit Sub

        'check if arrow value is not null
        If mfY1 > -1.0E+20 AndAlso mfY1 < 1.0E+20 Then

            ' The fill becomes 0 or 16777215 depending on the BackColor test. Fill and outline
            ' then get the top byte set with &HFF000000. mlColor is changed in place, and
            ' repeating the OR on later draws leaves it unchanged.
            If moPicture.BackColor Or -16777216 > 0 Then
                lFillColor = 0
            Else
                lFillColor = 16777215
            End If

            lFillColor = lFillColor Or &HFF000000

            mlColor = mlColor Or &HFF000000

            'Determine width
            If mnGraphZone = enuPCDChartZone.enuChartZonePricePlot Then fX = moPicture.YDevToUser(14, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)

            fRift = moPicture.YDevToUser(7, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)

            'Calculate 3 points
            fX1 = mfX1 - (moPicture.XDevToUser(6, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
            fX2 = mfX1 + (moPicture.XDevToUser(6, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))

            'Calculate horizontal line points
            fX4 = mfX1 - (moPicture.XDevToUser(2, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
            fX5 = mfX1 + (moPicture.XDevToUser(2, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))

            ' Up and down arrows mirror each other: the tip fY1, head base fY2 and stem end fY3
            ' are stacked by adding the spans when mbArrowUp is True and subtracting them
            ' otherwise.
            If mbArrowUp Then
                fY1 = mfY1 + fX
                fY2 = fY1 + (moPicture.YDevToUser(6, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                fY3 = fY2 + fRift
            Else
                fY1 = mfY1 - fX
                fY2 = fY1 - (moPicture.YDevToUser(6, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                fY3 = fY2 - fRift
            End If

            'Change coordinates to device points
            fX1 = moPicture.XUserToDev(fX1, mlCurrentScale)
            fX2 = moPicture.XUserToDev(fX2, mlCurrentScale)
            fX3 = moPicture.XUserToDev(mfX1, mlCurrentScale)
            fY1 = moPicture.YUserToDev(fY1, mlCurrentScale)
            fY2 = moPicture.YUserToDev(fY2, mlCurrentScale)
            fX4 = moPicture.XUserToDev(fX4, mlCurrentScale)
            fX5 = moPicture.XUserToDev(fX5, mlCurrentScale)
            fY3 = moPicture.YUserToDev(fY3, mlCurrentScale)

            'Draw triangle
            afX = New Single() {fX1, fX3, fX2, fX5, fX5, fX4, fX4}
            ' Vertices in order: head left, tip, head right, stem top right, stem end right, stem
            ' end left, stem top left. The last lies on the head base line like the first.
            afY = New Single() {fY2, fY1, fY2, fY2, fY3, fY3, fY2}

            moPicture.Polygon(afX, afY, afX.Length, lFillColor, mlColor)

        Else
            'Avoid drawing the object
        End If
    End Sub

    ''' <summary>
    ''' Draws one highlight square, 6 device units on a side, centered on a point given in user
    ''' units. Points with y outside the ±1E+20 band are skipped. Line style, width and draw mode
    ''' are saved before drawing and restored afterwards.
    ''' </summary>
    Private Sub DrawSelection(ByVal fUserX As Single, ByVal fUserY As Single)
        Dim fDevX As Single
        Dim fDevY As Single
        Dim nDrawMode As EldeLin.enuPCDDrawMode
        Dim nLineStyle As EldeLin.enuLineStyle
        Dim nLineWidth As Short

        If fUserY < -1.0E+20 Or fUserY > 1.0E+20 Then Exit Sub

        'Saves the existing draw mode and set it to DrawMode_Not
        nDrawMode = moPicture.DrawMode
        nLineStyle = moPicture.LineStyle
        nLineWidth = moPicture.LineWidth

        moPicture.LineStyle = 0
        moPicture.LineWidth = 1
        moPicture.DrawScale = 0
        ' The conversions name mlCurrentScale explicitly because DrawScale has just been set to 0
        ' so the square can be drawn in device units.
        fDevX = moPicture.XUserToDev(fUserX, mlCurrentScale)
        fDevY = moPicture.YUserToDev(fUserY, mlCurrentScale)
        ' The color comes from HighLightColor applied to the background color, and the square uses
        ' the Line call the multi-line code marks as a box.
        moPicture.Line(22, fDevX - 3, fDevY - 3, fDevX + 3, fDevY + 3, 0, OSUtility.modGraphUtils.HighLightColor(moPicture.BackColor))

        'Restores current color
        moPicture.LineStyle = nLineStyle
        moPicture.LineWidth = nLineWidth
        moPicture.DrawMode = nDrawMode
    End Sub

    ''' <summary>
    ''' Finds the smallest and largest valid values over records nStartRec..nEndRec, reading both
    ''' arrays for both results and ignoring entries at or beyond ±1E+20. An upper bound of 0 in
    ''' either array, or a start past either array's end, leaves both results at FLRVALUE. An end
    ''' past either array is cut to the smaller bound. Exceptions are logged with the array bounds
    ''' and rethrown.
    ''' </summary>
    Private Sub DetermineMinAndMaxValues(ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef fMin As Single, ByRef fMax As Single)
        Dim lIdx As Integer
        Dim lBoundMinScaleValue As Integer
        Dim lBoundMaxScaleValue As Integer

        ' Where the two exits below leave nothing to scale, fMin and fMax stay at FLRVALUE.
        fMin = FLRVALUE
        fMax = FLRVALUE
        Try

            lBoundMinScaleValue = UBound(afMinScaleValue)
            lBoundMaxScaleValue = UBound(afMaxScaleValue)

            If lBoundMinScaleValue = 0 Or lBoundMaxScaleValue = 0 Then Exit Sub
            If nStartRec > lBoundMinScaleValue Or nStartRec > lBoundMaxScaleValue Then Exit Sub 'nothing to draw
            If nEndRec > lBoundMinScaleValue Or nEndRec > lBoundMaxScaleValue Then nEndRec = CInt(IIf((lBoundMinScaleValue < lBoundMaxScaleValue), lBoundMinScaleValue, lBoundMaxScaleValue))

            'remove values not in [min, max] for screen
            fMin = afMinScaleValue(nStartRec)
            ' The start record seeds the results. A seed below -1E+20 becomes 1E+20 for fMin, and
            ' one above 1E+20 becomes -1E+20 for fMax, so any valid value in the loop replaces it.
            ' If none does, the pair stays 1E+20 and -1E+20, which callers reject because their
            ' valid band excludes ±1E+20 itself.
            If (fMin < -1.0E+20) Then
                fMin = 1.0E+20F
            End If

            fMax = afMaxScaleValue(nStartRec)
            If (fMax > 1.0E+20) Then
                fMax = -1.0E+20F
            End If

            ' Example: records 5 to 7 with minima 3, 2, 4 and maxima 6, 9, 7 seed fMin 3 and fMax
            ' 6. Record 6 then lowers fMin to 2 and raises fMax to 9, and record 7 changes
            ' nothing.
            For lIdx = nStartRec + 1 To nEndRec
                If afMinScaleValue(lIdx) > -1.0E+20 And afMinScaleValue(lIdx) < 1.0E+20 Then
                    If afMinScaleValue(lIdx) < fMin Then fMin = afMinScaleValue(lIdx)
                    If afMinScaleValue(lIdx) > fMax Then fMax = afMinScaleValue(lIdx)
                End If
                If afMaxScaleValue(lIdx) > -1.0E+20 And afMaxScaleValue(lIdx) < 1.0E+20 Then
                    If afMaxScaleValue(lIdx) < fMin Then fMin = afMaxScaleValue(lIdx)
                    If afMaxScaleValue(lIdx) > fMax Then fMax = afMaxScaleValue(lIdx)
                End If
            Next

        Catch exc As Exception
            modOTError.Log("Plottee: '" & msName & "'; StartRec: " & CStr(nStartRec) & "; EndRec: " & CStr(nEndRec) & "; UBound(afMin..): " & CStr(UBound(afMinScaleValue)) & "; UBound(afmax..): " & CStr(UBound(afMaxScaleValue)))
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Maps a scale zone to the plot zone it labels, so DrawFullScale can draw grid lines across
    ''' the plot. Any zone not listed, plot zones included, maps to plot 1.
    ''' </summary>
    Private Function GetPlotArea(ByVal nPlotScaleArea As EldeLin.enuPCDChartZone) As EldeLin.enuPCDChartZone
        Select Case nPlotScaleArea
            Case enuPCDChartZone.enuChartZonePriceScale
                GetPlotArea = enuPCDChartZone.enuChartZonePricePlot
            Case enuPCDChartZone.enuChartZoneVolumeScale
                GetPlotArea = enuPCDChartZone.enuChartZoneVolumePlot
            Case enuPCDChartZone.enuChartZonePlotScale1
                GetPlotArea = enuPCDChartZone.enuChartZonePlot1
            Case enuPCDChartZone.enuChartZonePlotScale2
                GetPlotArea = enuPCDChartZone.enuChartZonePlot2
            Case enuPCDChartZone.enuChartZonePlotScale3
                GetPlotArea = enuPCDChartZone.enuChartZonePlot3
            Case enuPCDChartZone.enuChartZonePlotScale4
                GetPlotArea = enuPCDChartZone.enuChartZonePlot4
            Case enuPCDChartZone.enuChartZonePlotScale5
                GetPlotArea = enuPCDChartZone.enuChartZonePlot5
            Case enuPCDChartZone.enuChartZonePlotScale6
                GetPlotArea = enuPCDChartZone.enuChartZonePlot6
            Case enuPCDChartZone.enuChartZonePlotScale7
                GetPlotArea = enuPCDChartZone.enuChartZonePlot7
            Case enuPCDChartZone.enuChartZonePlotScale8
                GetPlotArea = enuPCDChartZone.enuChartZonePlot8
            Case enuPCDChartZone.enuChartZonePlotScale9
                GetPlotArea = enuPCDChartZone.enuChartZonePlot9
            Case enuPCDChartZone.enuChartZonePlotScale10
                GetPlotArea = enuPCDChartZone.enuChartZonePlot10
            Case enuPCDChartZone.enuChartZonePlotScale11
                GetPlotArea = enuPCDChartZone.enuChartZonePlot11
            Case enuPCDChartZone.enuChartZonePlotScale12
                GetPlotArea = enuPCDChartZone.enuChartZonePlot12
            Case enuPCDChartZone.enuChartZonePlotScale13
                GetPlotArea = enuPCDChartZone.enuChartZonePlot13
            Case enuPCDChartZone.enuChartZonePlotScale14
                GetPlotArea = enuPCDChartZone.enuChartZonePlot14
            Case enuPCDChartZone.enuChartZonePlotScale15
                GetPlotArea = enuPCDChartZone.enuChartZonePlot15
            Case enuPCDChartZone.enuChartZonePlotScale16
                GetPlotArea = enuPCDChartZone.enuChartZonePlot16
            Case Else
                GetPlotArea = enuPCDChartZone.enuChartZonePlot1
        End Select
    End Function

    ''' <summary>
    ''' Formats a scale value with fewer decimals as it grows. Zero gives 0, and magnitudes below
    ''' 0.001 use the Scientific named format. Below 10 there are three decimals (3.14159 gives
    ''' 3.142), below 100 two and below 1000 one. From 1000 up the value is divided by 1000, shown
    ''' without decimals and suffixed K, so 12345 gives 12K.
    ''' </summary>
    Private Function FormatNumber_Renamed(ByVal fNumber As Single) As String
        Dim sNumberFormat As String
        Dim sMultiplier As String = ""

        If fNumber = 0 Then
            sNumberFormat = "0"
        ElseIf Math.Abs(fNumber) < 0.001 Then
            sNumberFormat = "scientific"
        ElseIf Math.Abs(fNumber) < 10 Then
            sNumberFormat = "0.000"
        ElseIf Math.Abs(fNumber) < 100 Then
            sNumberFormat = "0.00"
        ElseIf Math.Abs(fNumber) < 1000 Then
            sNumberFormat = "0.0"
        Else
            sNumberFormat = "0"
            fNumber = fNumber / 1000
            sMultiplier = "K"
        End If

        FormatNumber_Renamed = Format(fNumber, sNumberFormat) & sMultiplier
        ' Drops the zero after E- in an exponent, so E-04 becomes E-4; the match ignores case.
        FormatNumber_Renamed = Replace(FormatNumber_Renamed, "E-0", "E-", 1, , CompareMethod.Text)

        ' A leading space is added for a left price scale and a trailing one otherwise, the same
        ' padding GetScaleLabels gives user texts.
        If moPicture.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft Then
            FormatNumber_Renamed = " " & FormatNumber_Renamed
        Else
            FormatNumber_Renamed = FormatNumber_Renamed & " "
        End If
    End Function
	
    ''' <summary>
    ''' Attaches the picture to draw on and the data provider whose FindRecordByTBO, TBO and NumRec
    ''' the drawing and hit tests use; the graph manager argument is not kept.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As EldeLin.IOTPicture, ByVal oGraphManager As EldeLin.IOTGraphManager, ByVal oDP As EldeLin.COTDPBase)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			moPicture = oPicture
            moDP = oDP
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Releases the private scale only while a picture is attached but clears the handle either
    ''' way, then drops both references, so later Draw and mouse calls return at once.
    ''' </summary>
    Public Overrides Sub Terminate()
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			If mlDrawScale <> 0 Then
				If Not (moPicture Is Nothing) Then
					moPicture.DestroyScale(mlDrawScale)
				End If
				mlDrawScale = 0
			End If
			moPicture = Nothing
            moDP = Nothing
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
	''' <summary>
	''' Sends a click, in device units, to the hit test for the current kind. Text, signals, scales,
	''' engulf boxes, vertical markers and dots are never selectable. Any exception, such as an
	''' index past a stored array, is logged with name and kind, and the click counts as a miss.
	''' </summary>
	Private Function MouseSelection(ByVal fX As Single, ByVal fY As Single) As Boolean
		
		Try 
			If moPicture Is Nothing Then
				Exit Function
			End If
			
			Select Case mnType
				Case enuPlotObjType.enuCalculated, enuPlotObjType.enuCalculatedWithColors, enuPlotObjType.enuHeatMap
					MouseSelection = CloseToCalculated(fX, fY)
				Case enuPlotObjType.enuTrendline
					MouseSelection = CloseToTrendline(fX, fY, mfX1, mfY1, mfX2, mfY2, True)
                Case enuPlotObjType.enuPolyline, enuPlotObjType.enuPolylineWithColors
                    MouseSelection = CloseToPolyline(fX, fY, mafX2, mafValue, mnNumPoints)
				Case enuPlotObjType.enuMultiPolyLine
					MouseSelection = CloseToMultiPolyline(fX, fY)
				Case enuPlotObjType.enuHistogram, enuPlotObjType.enuHistogramWithColors
					MouseSelection = CloseToHistogram(fX, fY)
				Case enuPlotObjType.enuEllipse
					MouseSelection = CloseToEllipse(fX, fY)
				Case enuPlotObjType.enuArrow
					MouseSelection = CloseToArrow(fX, fY)
				Case enuPlotObjType.enuText
					MouseSelection = False
				Case enuPlotObjType.enuSignal
					MouseSelection = False
				Case enuPlotObjType.enuScale
					MouseSelection = False
				Case enuPlotObjType.enuEngulfRect
					MouseSelection = False
				Case enuPlotObjType.enuVerticalMarker
					MouseSelection = False
				Case enuPlotObjType.enuDotsWithColors
					MouseSelection = False
			End Select
		Catch exc As Exception
			modOTError.Log("MouseSelection.msName: " & msName & "; " & CStr(mnType))
		End Try
	End Function
	
	''' <summary>
	''' Hit test against the segment under the click. The click x becomes a truncated TBO and
	''' FindRecordByTBO gives its record. The next record is the segment end while it is below both
	''' NumRec and mnEndRec, otherwise the same record is used. Both records are rebased to
	''' mnStartRec and must hold valid values. moDP must be a CNSDPBase for the NumRec casts.
	''' </summary>
	Private Function CloseToCalculated(ByVal fX As Single, ByVal fY As Single) As Boolean
		Dim fValue As Single
		Dim lTBO1 As Integer
		Dim lTBO2 As Integer
		Dim lIndex1 As Integer
		Dim lIndex2 As Integer
		Dim fDist As Single
		
		fValue = moPicture.YDevToUser(fY, mlCurrentScale)
		lTBO1 = CInt(Fix(moPicture.XDevToUser(fX, mlCurrentScale)))
        lIndex1 = moDP.FindRecordByTBO(lTBO1)
        If lIndex1 + 1 < DirectCast(moDP, EldeLin.CNSDPBase).NumRec And lIndex1 + 1 < mnEndRec Then
            lIndex2 = lIndex1 + 1
        Else
            lIndex2 = lIndex1
        End If

        If lIndex2 < 0 Or lIndex2 >= DirectCast(moDP, EldeLin.CNSDPBase).NumRec Then Exit Function
        lTBO2 = moDP.TBO(lIndex2)
        lIndex1 = lIndex1 - mnStartRec
        lIndex2 = lIndex2 - mnStartRec

        If lIndex1 < 0 Or lIndex2 < 0 Then Exit Function
        If lIndex1 < 0 Or lIndex1 >= mnEndRec - mnStartRec + 1 Or lIndex2 < 0 Or lIndex2 >= mnEndRec - mnStartRec + 1 Then Exit Function
        'Out of map
        If mafValue(lIndex1) < -1.0E+20 Or mafValue(lIndex1) > 1.0E+20 Or mafValue(lIndex2) < -1.0E+20 Or mafValue(lIndex2) > 1.0E+20 Then Exit Function
        ' The distance is measured to the infinite line through the two points, and a hit needs
        ' less than 10 device units. With the same record at both ends, DistPointToLine falls back
        ' to the distance to that point.
        fDist = DistPointToLine(fX, fY, moPicture.XUserToDev(CSng(lTBO1), mlCurrentScale), moPicture.YUserToDev(mafValue(lIndex1), mlCurrentScale), moPicture.XUserToDev(CSng(lTBO2), mlCurrentScale), moPicture.YUserToDev(mafValue(lIndex2), mlCurrentScale))
        CloseToCalculated = lIndex1 >= 0 And fDist < 10.0#
    End Function
	
    ''' <summary>
    ''' Hit test on the bar at the clicked record. The click x is truncated to a TBO and mapped to a
    ''' local index, which must fall inside mafValue and hold a valid value. The bar from mfLevel to
    ''' that value, placed at the clicked TBO rather than the bar's stored x, is passed to
    ''' PointOnSegment with a tolerance of 10.
    ''' </summary>
    Private Function CloseToHistogram(ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim fValue As Single
        Dim fTBO As Single
        Dim lIndex As Integer

        fValue = moPicture.YDevToUser(fY, mlCurrentScale)
        fTBO = Fix(moPicture.XDevToUser(fX, mlCurrentScale))
        lIndex = moDP.FindRecordByTBO(CInt(fTBO)) - mnStartRec

        If mafValue Is Nothing OrElse lIndex > (mafValue.Length - 1) Then Exit Function 'Out of map

        If lIndex < 0 Then Exit Function

        If mafValue(lIndex) < -1.0E+20 Or mafValue(lIndex) > 1.0E+20 Then Exit Function 'Out of map

        CloseToHistogram = OSUtility.modGraphUtils.PointOnSegment(fX, fY, moPicture.XUserToDev(fTBO, mlCurrentScale), moPicture.YUserToDev(mfLevel, mlCurrentScale), moPicture.XUserToDev(fTBO, mlCurrentScale), moPicture.YUserToDev(mafValue(lIndex), mlCurrentScale), 10)
    End Function

    ''' <summary>
    ''' Tests each consecutive pair among the first nNumPoints points as a segment in user units;
    ''' with fewer than two points no pair is tested and the result is False.
    ''' </summary>
    Private Function CloseToPolyline(ByVal fX As Single, ByVal fY As Single, ByRef afX() As Single, ByRef afY() As Single, ByVal nNumPoints As Integer) As Boolean
        Dim lIdx As Integer

        For lIdx = 0 To nNumPoints - 2
            If CloseToTrendline(fX, fY, afX(lIdx), afY(lIdx), afX(lIdx + 1), afY(lIdx + 1), True) = True Then
                CloseToPolyline = True
                Exit Function
            End If
        Next
        CloseToPolyline = False
    End Function

    ''' <summary>
    ''' Mirrors the branching of DrawMultiPolyLine, so each row is tested the way it is drawn: plain
    ''' segment, box edges for bit 1, both diagonals for bit 2, or polyline. The first hit returns
    ''' True, and plain segments are tested whatever their record.
    ''' </summary>
    Private Function CloseToMultiPolyline(ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim lIdx As Integer
        Dim lPointIdx As Integer
        Dim fX1() As Single
        Dim fY1() As Single

        For lIdx = 0 To mnNumLines - 1
            If manNumPoints(lIdx) = 2 Then
                If manBox(lIdx) = 0 Then
                    'Draw line (not a box)
                    If CloseToTrendline(fX, fY, Me.mafX(lIdx, 0), Me.mafY(lIdx, 0), Me.mafX(lIdx, 1), Me.mafY(lIdx, 1), True) = True Then
                        CloseToMultiPolyline = True
                        Exit Function
                    End If
                Else
                    'Draw box (rectangle)
                    If (manBox(lIdx) And 1) <> 0 Then
                        If CloseToBox(fX, fY, Me.mafX(lIdx, 0), Me.mafY(lIdx, 0), Me.mafX(lIdx, 1), Me.mafY(lIdx, 1)) = True Then
                            CloseToMultiPolyline = True
                            Exit Function
                        End If
                    End If
                    If (manBox(lIdx) And 2) <> 0 Then
                        If CloseToTrendline(fX, fY, Me.mafX(lIdx, 0), Me.mafY(lIdx, 0), Me.mafX(lIdx, 1), Me.mafY(lIdx, 1), True) = True Then
                            CloseToMultiPolyline = True
                            Exit Function
                        End If
                        If CloseToTrendline(fX, fY, Me.mafX(lIdx, 0), Me.mafY(lIdx, 1), Me.mafX(lIdx, 1), Me.mafY(lIdx, 0), True) = True Then
                            CloseToMultiPolyline = True
                            Exit Function
                        End If
                    End If
                End If
            Else
                'Draw polyline
                ReDim fX1(manNumPoints(lIdx) - 1)
                ReDim fY1(manNumPoints(lIdx) - 1)
                For lPointIdx = 0 To manNumPoints(lIdx) - 1
                    fX1(lPointIdx) = Me.mafX(lIdx, lPointIdx)
                    fY1(lPointIdx) = Me.mafY(lIdx, lPointIdx)
                Next
                If CloseToPolyline(fX, fY, fX1, fY1, manNumPoints(lIdx)) = True Then
                    CloseToMultiPolyline = True
                    Exit Function
                End If
            End If
        Next lIdx
    End Function

    ''' <summary>
    ''' True when the click lies within 4 device units of the segment. With bScale the ends are
    ''' converted from user to device units; without it they must already be device units. Ends at
    ''' or beyond ±1E+20 never match. fR is the click's projection onto the segment as a fraction of
    ''' its length: inside 0..1 the perpendicular distance counts, outside it the distance to the
    ''' nearer end.
    ''' </summary>
    Private Function CloseToTrendline(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal bScale As Boolean) As Boolean
        Dim fDistP1P2 As Single
        Dim fOriX1 As Single
        Dim fOriY1 As Single
        Dim fOriX2 As Single
        Dim fOriY2 As Single
        Dim fR As Single
        Dim fDistP1 As Single
        Dim fDistP2 As Single

        If fY1 < -1.0E+20 Or fY1 > 1.0E+20 Or fY2 < -1.0E+20 Or fY2 > 1.0E+20 Then Exit Function

        If bScale Then
            fOriX1 = moPicture.XUserToDev(fX1, mlCurrentScale)
            fOriX2 = moPicture.XUserToDev(fX2, mlCurrentScale)
            fOriY1 = moPicture.YUserToDev(fY1, mlCurrentScale)
            fOriY2 = moPicture.YUserToDev(fY2, mlCurrentScale)
        Else
            fOriX1 = fX1
            fOriX2 = fX2
            fOriY1 = fY1
            fOriY2 = fY2
        End If

        'Calculate distance between pnts 1 at 2              
        fDistP1P2 = GetDistBetweenPoints(fOriX1, fOriY1, fOriX2, fOriY2)
        'Calculate the r factor, the intersection point between the line from (X1,Y1) and (X2,Y1)
        'and the line passing through (X,Y)
        fR = ((fX - fOriX1) * (fOriX2 - fOriX1) + (fY - fOriY1) * (fOriY2 - fOriY1)) / (fDistP1P2 ^ 2)

        'Assign the smaller distance from p1 or p2 to pnt in case that r is outside (0,1)
        If (fR < 0 Or fR > 1) Then
            ' Example: segment (0,0) to (10,0) and click (12,3) give fR = 120 / 100 = 1.2, so the
            ' distance is to (10,0): the square root of 13, about 3.6, under 4 and a hit.
            fDistP1 = GetDistBetweenPoints(fX, fY, fOriX1, fOriY1)
            fDistP2 = GetDistBetweenPoints(fX, fY, fOriX2, fOriY2)
            fDistP1P2 = System.Math.Min(fDistP1, fDistP2)
        Else
            ' A zero-length segment gives fR = 0 / 0, which is NaN. Both comparisons above are
            ' then false, so this branch runs and DistPointToLine treats the coincident ends as
            ' one point.
            fDistP1P2 = DistPointToLine(fX, fY, fOriX1, fOriY1, fOriX2, fOriY2)
        End If

        CloseToTrendline = fDistP1P2 < 4
    End Function

    ''' <summary>
    ''' Rebuilds the bounding box DrawPlotObj gives Arc, converts it to device units and passes it
    ''' with the click and a tolerance of 4 to PointOnArc.
    ''' </summary>
    Private Function CloseToEllipse(ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single

        fX1 = mfX1 + (moPicture.XDevToUser(mfRadius, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
        fX2 = mfX1 - (moPicture.XDevToUser(mfRadius, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
        fY1 = mfY1 - (moPicture.YDevToUser(mfRadius, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
        fY2 = mfY1 + (moPicture.YDevToUser(mfRadius, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))

        fX1 = moPicture.XUserToDev(fX1, mlCurrentScale)
        fY1 = moPicture.YUserToDev(fY1, mlCurrentScale)
        fX2 = moPicture.XUserToDev(fX2, mlCurrentScale)
        fY2 = moPicture.YUserToDev(fY2, mlCurrentScale)

        CloseToEllipse = OSUtility.modGraphUtils.PointOnArc(fX, fY, fX1, fY1, fX2, fY2, 4)
    End Function

    ''' <summary>
    ''' Rebuilds the DrawArrow outline with the same 14, 6, 2 and 7 device-unit spans and tests its
    ''' seven edges in device units. Names are shifted against DrawArrow: here fY2 is the tip, fY3
    ''' the head base and fY4 the stem end. An invalid mfY1 returns False.
    ''' </summary>
    Private Function CloseToArrow(ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim fWidth As Single
        Dim fRift As Single
        Dim fX1 As Single
        Dim fX2 As Single
        Dim fX3 As Single
		Dim fX4 As Single
		Dim fY2 As Single
		Dim fY3 As Single
		Dim fY4 As Single
		Dim fSmallR As Single
		Dim fFullR As Single
		Dim fX5 As Single

        'Check if valid
        If mfY1 > -1.0E+20 AndAlso mfY1 < 1.0E+20 Then
            'Determine width
            If mnGraphZone = enuPCDChartZone.enuChartZonePricePlot Then fWidth = moPicture.YDevToUser(14, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)
            'Get the right factor
            fSmallR = moPicture.XDevToUser(4, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale)
            fFullR = moPicture.YDevToUser(4, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)
            fRift = moPicture.YDevToUser(7, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale)

            'Calculate points
            fX1 = mfX1 - (moPicture.XDevToUser(6, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
            fX2 = mfX1 + (moPicture.XDevToUser(6, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))

            'Calculate horizontal line points
            fX4 = mfX1 - (moPicture.XDevToUser(2, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))
            fX5 = mfX1 + (moPicture.XDevToUser(2, mlCurrentScale) - moPicture.XDevToUser(0, mlCurrentScale))

            If mbArrowUp Then
                fY2 = mfY1 + fWidth
                fY3 = fY2 + (moPicture.YDevToUser(6, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                fY4 = fY3 + fRift
            Else
                fY2 = mfY1 - fWidth
                fY3 = fY2 - (moPicture.YDevToUser(6, mlCurrentScale) - moPicture.YDevToUser(0, mlCurrentScale))
                fY4 = fY3 - fRift
            End If

            'Change coordinates to device points
            fX1 = moPicture.XUserToDev(fX1, mlCurrentScale)
            fX2 = moPicture.XUserToDev(fX2, mlCurrentScale)
            fX3 = moPicture.XUserToDev(mfX1, mlCurrentScale)
            fY2 = moPicture.YUserToDev(fY2, mlCurrentScale)
            fY3 = moPicture.YUserToDev(fY3, mlCurrentScale)
            fX4 = moPicture.XUserToDev(fX4, mlCurrentScale)
            fX5 = moPicture.XUserToDev(fX5, mlCurrentScale)
            fY4 = moPicture.YUserToDev(fY4, mlCurrentScale)

            ' Edges in order: head left to tip, tip to head right, head right to stem, stem right
            ' side, stem end, stem left side, and stem back to head left. bScale is False because
            ' the points are already in device units.
            If CloseToTrendline(fX, fY, fX1, fY3, fX3, fY2, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX3, fY2, fX2, fY3, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX2, fY3, fX5, fY3, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX5, fY3, fX5, fY4, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX5, fY4, fX4, fY4, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX4, fY4, fX4, fY3, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
            If CloseToTrendline(fX, fY, fX4, fY3, fX1, fY3, False) = True Then
                CloseToArrow = True
                Exit Function
            End If
        Else
            'Not valid
        End If
    End Function

    ''' <summary>
    ''' Euclidean distance, e.g. (0,0) to (3,4) gives 5.
    ''' </summary>
    Private Function GetDistBetweenPoints(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
        GetDistBetweenPoints = CSng(Math.Abs(Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2)))
    End Function

    ''' <summary>
    ''' Tests the four edges of the axis-aligned rectangle with corners (fX1, fY1) and (fX2, fY2),
    ''' converted from user units, against the 4-device-unit tolerance.
    ''' </summary>
    Private Function CloseToBox(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        If CloseToTrendline(fX, fY, fX1, fY1, fX1, fY2, True) = True Then
            CloseToBox = True
            Exit Function
        End If
        If CloseToTrendline(fX, fY, fX1, fY2, fX2, fY2, True) = True Then
            CloseToBox = True
            Exit Function
        End If
        If CloseToTrendline(fX, fY, fX2, fY2, fX2, fY1, True) = True Then
            CloseToBox = True
            Exit Function
        End If
        If CloseToTrendline(fX, fY, fX2, fY1, fX1, fY1, True) = True Then
            CloseToBox = True
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Distance from (x, y) to the infinite line through (x0, y0) and (x1, y1): the line equation
    ''' evaluated at the point, divided by the segment length. For line (0,0)-(10,0) and point (5,3)
    ''' this gives |10 × 3| / 10 = 3. Coincident ends fall back to the distance to that point, which
    ''' avoids a zero divisor.
    ''' </summary>
    Private Function DistPointToLine(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single) As Single
        If x1 = x0 And y1 = y0 Then
            'Distance to a point
            DistPointToLine = CSng(Math.Abs(Math.Sqrt((x1 - x) * (x1 - x) + (y1 - y) * (y1 - y))))
            Exit Function
        End If
        'Distance to a line
        DistPointToLine = CSng(Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) /
                Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))))
    End Function
	
    ''' <summary>
    ''' Only the left button changes selection: a hit selects and returns True, a miss deselects and
    ''' returns False. Other buttons leave mbSelected as it is. The new state shows on the next
    ''' draw, and MouseUp below repeats the same test on release.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			If nButton = EldeLin.enuMouseButtons.enuLeftButton Then
				If MouseSelection(fX, fY) Then
					mbSelected = True
					MouseDown = True
				Else
					mbSelected = False
				End If
			End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Function
	
    Public Overrides Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim NativeExceptionInfo As String = String.Empty
        Try
            If nButton = EldeLin.enuMouseButtons.enuLeftButton Then
                If MouseSelection(fX, fY) Then
                    mbSelected = True
                    MouseUp = True
                Else
                    mbSelected = False
                End If
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try
    End Function
	
    ''' <summary>
    ''' Builds the sorted, non-overlapping label list for DrawFullScale and returns its count. User
    ''' labels inside fMin..fMax are added first. With mbDefLabels they are followed by a zero line
    ''' when the range crosses zero and by unlined marks at fMin and fMax in the background palette
    ''' color. Each label is then sized by CalcLabel and dropped when it falls outside the scale or
    ''' overlaps the label kept before it.
    ''' </summary>
    Private Function GetScaleLabels(ByVal fMin As Single, ByVal fMax As Single, ByVal fTopScale As Single, ByVal fBottomScale As Single, ByVal lScale As Integer, ByRef atLabels() As TypeLabel) As Integer

        'Create a list of labels
        'The list is sorted in the order price values
        'since new labels can only be added in correct order

        Dim lNumLabels As Integer
        Dim nIdx As Integer
        Dim lIdx As Integer
        Dim bValidLabel As Boolean
        Dim sLabel As String
        Dim bLine As Boolean

        ' Sized for every user label plus the three default marks.
        ReDim atLabels(mnNumLabels + 3)
        moPicture.DrawScale = 0
        With moPicture
            'Add scale values, line will be added for all but Min and Max
            For lIdx = 0 To mnNumLabels - 1
                ' Labels outside the visible range are skipped. Given texts get the same space
                ' padding as formatted numbers: leading for a left price scale, trailing
                ' otherwise.
                If (mafLabels(lIdx) >= fMin And mafLabels(lIdx) <= fMax) Then
                    If Len(masLabels(lIdx)) > 0 Then
                        sLabel = masLabels(lIdx)
                        If .PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft Then
                            sLabel = " " & sLabel
                        Else
                            sLabel = sLabel & " "
                        End If
                    Else
                        sLabel = FormatNumber_Renamed(mafLabels(lIdx))
                    End If
                    ' Labels exactly at either end of the range get no grid line.
                    bLine = (mafLabels(lIdx) <> fMin) And (mafLabels(lIdx) <> fMax)

                    AddLabel(sLabel, mafLabels(lIdx), mlColor, bLine, atLabels, lNumLabels)
                End If
            Next

            'If there are no scale values other than Max and Min, add values
            If mbDefLabels Then
                'If the Min and Max have different signs then add a line arround 0
                If fMin < 0 And fMax > 0 Then
                    ' The zero line is added only when the range strictly crosses zero, e.g. -5 to
                    ' 5 but not 0 to 5. A user label already at 0 keeps its place because AddLabel
                    ' drops equal values.
                    AddLabel("", 0, .Palette(enuPCDPalette.enuPalBackground), True, atLabels, lNumLabels)
                End If

                'Always add Min and Max scale marks
                AddLabel("", fMin, .Palette(enuPCDPalette.enuPalBackground), False, atLabels, lNumLabels)
                AddLabel("", fMax, .Palette(enuPCDPalette.enuPalBackground), False, atLabels, lNumLabels)
            End If
        End With

        'Calculate the top, bottom and format for every label
        nIdx = 0
        ' nIdx advances only when a label survives. After a removal, the next label shifts into
        ' the same slot and is tested against the same predecessor.
        Do While (nIdx < lNumLabels)
            CalcLabel(atLabels(nIdx), fMin, fMax, fTopScale, fBottomScale, lScale)

            'If a label is out of the scale or overlaps with another on a superior
            'value then delete it.
            bValidLabel = True
            If atLabels(nIdx).fTop < fTopScale Or atLabels(nIdx).fBottom > fBottomScale Then
                'Label outside the scale
                bValidLabel = False
            ElseIf nIdx > 0 Then
                ' Overlap means either edge of this label falls inside the previous label's
                ' top-to-bottom span. The later label is always removed. If it has a grid line and
                ' the previous one does not, it first replaces the previous one, so a lined label
                ' wins over an unlined one.
                If (atLabels(nIdx).fTop >= atLabels(nIdx - 1).fTop And atLabels(nIdx).fTop <= atLabels(nIdx - 1).fBottom) Or _
                   (atLabels(nIdx).fBottom >= atLabels(nIdx - 1).fTop And atLabels(nIdx).fBottom <= atLabels(nIdx - 1).fBottom) Then
                    'Current label overlaps with a superior one

                    If (atLabels(nIdx).bLine <> atLabels(nIdx - 1).bLine) Then
                        If atLabels(nIdx).bLine Then atLabels(nIdx - 1) = atLabels(nIdx)
                    End If

                    'Current one is inferior
                    bValidLabel = False
                End If
            End If

            If (bValidLabel = False) Then
                'Remove current label
                For lIdx = nIdx To lNumLabels - 2
                    atLabels(lIdx) = atLabels(lIdx + 1)
                Next

                lNumLabels = lNumLabels - 1
            Else
                nIdx = nIdx + 1
            End If
        Loop

        GetScaleLabels = lNumLabels

    End Function
	
	''' <summary>
	''' Inserts a label keeping the list sorted by ascending value. A label whose value is already
	''' present is ignored, so the first one added wins. Example: values 1, 3, 5 and a new 4 give
	''' position 2; 5 moves to index 3 and 4 goes into index 2. An empty text is replaced with the
	''' formatted value.
	''' </summary>
	Private Sub AddLabel(ByVal sLabel As String, ByVal fValue As Single, ByVal lColor As Integer, ByVal bLine As Boolean, ByRef atLabels() As TypeLabel, ByRef nNumLabels As Integer)
		'Add a label sorted by its signed value
		Dim lPos As Integer
		Dim lIdx As Integer
		
		lPos = nNumLabels
		For lIdx = 0 To nNumLabels - 1
			If (fValue = atLabels(lIdx).fValue) Then 'Repeated label
				Exit Sub
			ElseIf fValue < atLabels(lIdx).fValue Then 'New label
				lPos = lIdx
				Exit For
			End If
		Next 
		
		' Shifts entries from lPos upward, starting from the end, so no entry is overwritten
		' before it is copied.
		For lIdx = nNumLabels To lPos + 1 Step - 1
			atLabels(lIdx) = atLabels(lIdx - 1)
		Next 
		
		If Len(sLabel) > 0 Then
			atLabels(lPos).sLabel = sLabel
		Else
			atLabels(lPos).sLabel = FormatNumber_Renamed(fValue)
		End If
		atLabels(lPos).fValue = fValue
		atLabels(lPos).lColor = lColor
		atLabels(lPos).bLine = bLine
		nNumLabels = nNumLabels + 1
	End Sub
	
	''' <summary>
	''' Gives a label its device extent and alignment. It is centered on its value's row with a
	''' height of 0.75 times the text height. If that reaches above the scale top it is pinned to
	''' the top with the default format; if below the bottom, it is pinned there with the outside
	''' format. Example: row 2, height 12 and top 0 give -4..8, pinned to 0..12.
	''' </summary>
	Private Sub CalcLabel(ByRef tLabel As TypeLabel, ByVal fMin As Single, ByVal fMax As Single, ByVal fTopScale As Single, ByVal fBottomScale As Single, ByVal lScale As Integer)
		
		Dim fY As Single
		Dim nDefaultFormat As EldeLin.enuTextFormat
		Dim nFormatInside As EldeLin.enuTextFormat
		Dim nFormatOutside As EldeLin.enuTextFormat
        Dim fHt As Single
		
		' Alignment depends on the price scale side: right-aligned formats for a left scale,
		' left-aligned otherwise. The inside format adds the bottom flag to the default one.
		nDefaultFormat = DirectCast(IIf(moPicture.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft, enuTextFormat.enuTextFormatRightTop, enuTextFormat.enuTextFormatLeftTop), EldeLin.enuTextFormat)
        nFormatInside = DirectCast(IIf(moPicture.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft, enuTextFormat.enuTextFormatRightTop, enuTextFormat.enuTextFormatLeftTop), EldeLin.enuTextFormat) Or enuTextFormat.enuTextFormatBottom
        nFormatOutside = DirectCast(IIf(moPicture.PriceScalePosition = enuPriceScalePosition.enuPriceScaleLeft, enuTextFormat.enuTextFormatRightBottom, enuTextFormat.enuTextFormatLeftBottom), EldeLin.enuTextFormat)

        fY = moPicture.YUserToDev(tLabel.fValue, lScale)
        fHt = CSng(0.75 * moPicture.TextHeight(tLabel.sLabel))

        'Set the initial value
        tLabel.nFormat = nFormatInside
        tLabel.fTop = fY - fHt / 2
        tLabel.fBottom = fY + fHt / 2

        'Check if the label is outside the scale
        If tLabel.fTop < fTopScale Then
            tLabel.nFormat = nDefaultFormat
            tLabel.fTop = fTopScale
            tLabel.fBottom = fTopScale + fHt
        ElseIf tLabel.fBottom > fBottomScale Then
            tLabel.nFormat = nFormatOutside
            tLabel.fTop = fBottomScale - fHt
            tLabel.fBottom = fBottomScale
        End If

    End Sub

    ''' <summary>
    ''' Chooses mlCurrentScale for this draw. Price and volume plot scales reuse the picture's zone
    ''' scales. Any other plot scale gets a new scale fitted to the visible records' extremes, kept
    ''' in mlDrawScale so DrawPlotObj and Terminate can release it. It returns False only when no
    ''' valid extremes exist, and the scale kind returns True at once, leaving the current scale as
    ''' it was.
    ''' </summary>
    Private Function SetCurrentScale(ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean

        'Determine Min and Max values to be plotted
        Dim fMin As Single
        Dim fMax As Single

        Dim fTBO1 As Integer
        Dim fTBO2 As Integer

        Dim fYOffset As Single

        fTBO1 = moPicture.LeftTBO
        fTBO2 = moPicture.RightTBO

        ' X starts half a record before LeftTBO and spans RightTBO - LeftTBO + 1 records, e.g. 100
        ' to 149 give left 99.5 and width 50, so each TBO sits at the middle of a one-record slot.
        Dim lLeft As Single = fTBO1 - 0.5F
        Dim lWidth As Single = fTBO2 - fTBO1 + 1

        If mnType = enuPlotObjType.enuScale Then
            Return True
        End If

        Select Case mnPlotScale
            Case enuPlotScale.enuPlotScalePrice
                mlCurrentScale = moPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
            Case enuPlotScale.enuPlotScaleVolume
                mlCurrentScale = moPicture.GetScale(enuPCDChartZone.enuChartZoneVolumePlot)
            Case Else

                'Determine Min and Max values to be plotted
                Call DetermineMinAndMaxValues(mafMinScaleValue, mafMaxScaleValue, nStartRec, nEndRec, fMin, fMax)
                If Not (fMin > -1.0E+20 And fMin < 1.0E+20 And fMax > -1.0E+20 And fMax < 1.0E+20) Then
                    Return False
                End If

                ' Y gets the same 1% padding as DrawFullScale, starting at the padded maximum with
                ' a negative height.
                fYOffset = SCALEADJUST * (fMax - fMin)
                mlDrawScale = moPicture.CreateScale(mnGraphZone, lLeft, fMax + fYOffset, lWidth, fMin - fYOffset - (fMax + fYOffset))
                mlCurrentScale = mlDrawScale

                moPicture.SetChartAreaUserScaleFrom(mnGraphZone, mlCurrentScale)
        End Select

        SetCurrentScale = True

    End Function

    ''' <summary>
    ''' Puts the object's value at a record or TBO into fValue and returns True when one exists and
    ''' is not FLRVALUE. Trendlines and polylines interpolate by TBO. Multi-lines use the first row
    ''' whose first two x values bracket the TBO. Every other kind reads the stored value at nRec
    ''' rebased to mnStartRec. If the handler catches an exception, the result stays False.
    ''' </summary>
    Public Function GetLineValue(ByVal nRec As Integer, ByVal fTBO As Single, ByRef fValue As Single) As Boolean
        Dim NativeExceptionInfo As String = String.Empty

        Try
            fValue = 0
            If mnType = enuPlotObjType.enuTrendline Then
                If fTBO < mfX1 OrElse fTBO > mfX2 Then
                    Return False
                End If
                If mfX2 - mfX1 = 0 Then
                    Return False ' we don't return error on this because asstools calls each object on each bar and that would be 
                    ' triggering many errors while plot from fix to def much larger window than the delacre period for trendline
                End If
                ' Linear interpolation, e.g. from (100, 10) to (200, 20) at TBO 150 gives 10 + 10
                ' × 50 / 100 = 15. TBOs outside mfX1..mfX2 and segments with equal x ends return
                ' False.
                fValue = mfY1 + (mfY2 - mfY1) * (fTBO - mfX1) / (mfX2 - mfX1)
            ElseIf mnType = enuPlotObjType.enuPolyline OrElse mnType = enuPlotObjType.enuPolylineWithColors Then
                If (mafValue Is Nothing OrElse mafX2 Is Nothing) Then
                    Return False
                End If
                ' A miss returns the complement of the first larger index, so after the flip lIdx
                ' is the upper neighbor. x {1, 2, 4}, values {10, 20, 40} and TBO 3 give lIdx 2
                ' and 20 + 20 × 1 / 2 = 30. Index 0 means the TBO is at or before the first x and
                ' returns False, while an exact hit at a later index yields that point's own
                ' value.
                Dim lIdx As Integer = Array.BinarySearch(mafX2, fTBO)

                If lIdx < 0 Then
                    ' If the item is not found, ~index is the nearest index that is greater. 
                    lIdx = Not lIdx
                End If
                If lIdx = 0 Then
                    Return False
                End If
                If lIdx >= mafValue.Length Then
                    Return False
                End If

                If mafX2(lIdx) - mafX2(lIdx - 1) = 0 Then
                    Return False
                End If
                fValue = mafValue(lIdx - 1) + (mafValue(lIdx) - mafValue(lIdx - 1)) * (fTBO - mafX2(lIdx - 1)) / (mafX2(lIdx) - mafX2(lIdx - 1))
            ElseIf mnType = enuPlotObjType.enuMultiPolyLine Then
                If mafX Is Nothing Then Return False
                ' Only columns 0 and 1 of each row are used, so a longer polyline in the set is
                ' interpolated along its first segment only; rows with equal x ends are skipped.
                For i As Integer = 0 To mafX.GetLength(0) - 1
                    If (fTBO >= mafX(i, 0) AndAlso fTBO <= mafX(i, 1)) AndAlso (mafX(i, 1) - mafX(i, 0) <> 0) Then
                        fValue = mafY(i, 0) + (mafY(i, 1) - mafY(i, 0)) * (fTBO - mafX(i, 0)) / (mafX(i, 1) - mafX(i, 0))
                        Return fValue <> FLRVALUE
                    End If
                Next
                Return False
            Else
                ' Example: mnStartRec 100 and nRec 103 read mafValue(3), and records outside the
                ' stored slice return False.
                If mafValue Is Nothing Then Return False
                nRec = nRec - mnStartRec 'adjust index
                If nRec < 0 OrElse nRec >= mafValue.Length Then Return False
                fValue = mafValue(nRec)
            End If
            Return fValue <> FLRVALUE

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
        End Try

    End Function
	
    ''' <summary>
    ''' Hands out the stored arrays themselves, not copies, so changes the caller makes reach this
    ''' object's scale fitting.
    ''' </summary>
    Public Sub GetScaleValues(ByRef afMinValues() As Single, ByRef afMaxValues() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			afMinValues = mafMinScaleValue
			afMaxValues = mafMaxScaleValue
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
	
    ''' <summary>
    ''' Stores the given arrays without cloning, unlike the Initialize methods, so caller and object
    ''' share them afterwards.
    ''' </summary>
    Public Sub SetScaleValues(ByVal afMinValues() As Single, ByVal afMaxValues() As Single)
        Dim NativeExceptionInfo As String = String.Empty
		Try 
			mafMinScaleValue = afMinValues
			mafMaxScaleValue = afMaxValues
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), NativeExceptionInfo)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                     NativeExceptionInfo, False)
		End Try
	End Sub
End Class
