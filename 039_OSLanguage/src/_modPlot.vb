' Collects the output requested through the language functions and draws it on a CSystemPlotBase
' target. Each managed thread keeps a stack of TypePlotData records, opened by PushPlotObject and
' closed by PopPlotObject, and a stack of enable flags the plotting calls check first. The Plot,
' PlotText, PlotHist and trend-line families add or update named PlotStruct entries and bind each
' to a line of the CPlottableBase object; _PlotMultiple then fills data gaps, derives per-bar
' scales when none were set, and draws every group. Since the record is a structure, updates pop
' it, change the copy and push it back under one ReaderWriterLock.
Option Explicit On

Imports EldeLin
Imports OSUtility.modUtility
Imports _modIndicators._IndicatorLibBase
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Threading


<System.CLSCompliant(False)> _
Public Module _modPlot


#Region "Definitions"
   ''' <summary>
   ''' One named series or trend line with its drawing settings. Series kinds use afValues (and
   ''' asText for text) between nStartRec and nEndRec; trend kinds use the _x/_y end points. The
   ''' scale arrays, bRealMinMax and fLevel are filled in later by the scale and histogram code, and
   ''' nLineIndex ties the entry to a line of the CPlottableBase object.
   ''' </summary>
   Private Structure PlotStruct
      Dim sName As String
      Dim nType As enuPlotType
      Dim nStartRec As Integer
      Dim nEndRec As Integer
      ''' <summary>
      ''' Per-bar values; FLRVALUE or NaN marks a bar with no value, which FixInputData either
      ''' leaves outside the valid range at the ends or bridges by linear interpolation inside it.
      ''' </summary>
      Dim afValues() As Single
      Dim asText() As String
      Dim lLineColor As Integer
      ''' <summary>
      ''' Per-bar Win32 colours; when this is not Nothing the drawing code chooses the WithColors
      ''' variants instead of the single lLineColor.
      ''' </summary>
      Dim alLineColor() As Integer
      Dim nLineStyle As enuLineStyle
      Dim nLineWidth As Short
      ''' <summary>
      ''' Per-bar lower and upper scale bounds for this entry, built by GetMinMax and
      ''' GetRealMinAndMaxArray and folded into the whole-plot scale by GetMinAndMaxForWholePlot.
      ''' </summary>
      Dim afScaleMinValue() As Single
      Dim afScaleMaxvalue() As Single
      ''' <summary>
      ''' Index of the matching line on the CPlottableBase object, found by name or taken from
      ''' CreateNewLine; ResetInstanceOfPlotStruct reads and writes that line's properties through
      ''' it.
      ''' </summary>
      Dim nLineIndex As Integer
      ''' <summary>
      ''' True once the scale arrays hold computed bounds, so GetMinMax and GetMinAndMaxForWholePlot
      ''' do not compute them again.
      ''' </summary>
      Dim bRealMinMax As Boolean
      ''' <summary>
      ''' Trend-line end points: X is a bar index, rounded with CInt when drawn, and Y a value; only
      ''' the fourth constructor sets them.
      ''' </summary>
      Dim _x1 As Single
      Dim _x2 As Single
      Dim _y1 As Single
      Dim _y2 As Single
      ''' <summary>
      ''' Base level of a histogram entry; GetMinAndMaxForWholePlot widens the combined scale so
      ''' this level is inside it at every bar.
      ''' </summary>
      Dim fLevel As Single

      ''' <summary>
      ''' Copies afValues into a new array, so later changes to the caller's array do not reach the
      ''' stored entry; asText is copied only when given.
      ''' </summary>
      Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal nStart As Integer, _
      ByVal nEnd As Integer, ByVal afValues As Single(), ByVal asText As String(), _
      ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

         Me.sName = sName
         Me.nType = nType
         Me.nStartRec = nStart
         Me.nEndRec = nEnd
         ReDim Me.afValues(afValues.Length - 1)
         Array.Copy(afValues, Me.afValues, afValues.Length)
         If Not asText Is Nothing Then
            ' The text array is sized from the value count, so asText is expected to be no longer
            ' than afValues.
            ReDim Me.asText(afValues.Length - 1)
            Array.Copy(asText, Me.asText, asText.Length)
         End If
         Me.lLineColor = lLineColor
         Me.nLineStyle = nLineStyle
         Me.nLineWidth = nLineWidth
      End Sub
      ''' <summary>
      ''' Same as the first constructor without text; asText stays Nothing.
      ''' </summary>
      Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal nStart As Integer, _
      ByVal nEnd As Integer, ByVal afValues As Single(), _
      ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

         Me.New(sName, nType, nStart, nEnd, afValues, Nothing, lLineColor, nLineStyle, nLineWidth)
      End Sub
      ''' <summary>
      ''' Constructor for per-bar colour entries: copies the values and allocates alLineColor with
      ''' one zero entry per value, leaving lLineColor at 0 and asText Nothing for the caller to
      ''' fill per bar.
      ''' </summary>
      Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal nStart As Integer, _
      ByVal nEnd As Integer, ByVal afValues As Single(), _
  ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

         Me.sName = sName
         Me.nType = nType
         Me.nStartRec = nStart
         Me.nEndRec = nEnd
         ReDim Me.afValues(afValues.Length - 1)
         Array.Copy(afValues, Me.afValues, afValues.Length)
         Me.nLineStyle = nLineStyle
         Me.nLineWidth = nLineWidth
         ReDim Me.alLineColor(afValues.Length - 1)
      End Sub
      ''' <summary>
      ''' Trend-line constructor: stores only the two end points and drawing settings; afValues is
      ''' assigned afterwards by CreateNewTrendStruct.
      ''' </summary>
      Public Sub New(ByVal sName As String, ByVal nType As enuPlotType, ByVal afX1 As Single, _
      ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal lLineColor As Integer, _
      ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
         Me.sName = sName
         Me.nType = nType
         Me._x1 = afX1
         Me._x2 = afX2
         Me._y1 = afY1
         Me._y2 = afY2
         Me.lLineColor = lLineColor
         Me.nLineStyle = nLineStyle
         Me.nLineWidth = nLineWidth
      End Sub

   End Structure

   ''' <summary>
   ''' Everything one plotting context has gathered: the drawing target, the line owner, the Plotted
   ''' flag, the next line number and one PlotStruct array per plot kind, plus optional scales and
   ''' labels. It is a value type, so copies taken with PeekPlotData do not see later updates; only
   ''' the arrays inside are shared by reference.
   ''' </summary>
   Private Structure TypePlotData
      Dim oPlot As CSystemPlotBase
      Dim oPlottable As CPlottableBase
      Dim bPlotted As Boolean
      ''' <summary>
      ''' Next free line index handed out by CreateNewLine; in the shown code it is only ever
      ''' incremented while the record is on the stack.
      ''' </summary>
      Dim nLineCounter As Integer
      Dim atPlotStructs() As PlotStruct
      ''' <summary>
      ''' Price and volume entries are drawn by PlotPlotsNoScales on their own areas and take no
      ''' part in the shared scale.
      ''' </summary>
      Dim atPlotPriceStructs() As PlotStruct
      Dim atPlotVolStructs() As PlotStruct
      Dim atPlotTrend() As PlotStruct
      Dim atPlotPriceTrend() As PlotStruct
      Dim atPlotVolTrend() As PlotStruct
      Dim atPlotHist() As PlotStruct
      Dim atPlotText() As PlotStruct
      ''' <summary>
      ''' Per-bar scale bounds for the scaled groups; set by SetScales or _SetScales, otherwise
      ''' _PlotMultiple derives them from the plotted data each time it runs.
      ''' </summary>
      Dim afMinScales() As Single
      Dim afMaxScales() As Single
      ''' <summary>
      ''' Values appended by AddLabels; when present, _PlotMultiple draws a custom scale with these
      ''' levels instead of the automatic one.
      ''' </summary>
      Dim afLabels As Single()
   End Structure

   ''' <summary>
   ''' Selects which array of TypePlotData an entry lives in and which drawing routine handles it.
   ''' </summary>
   Private Enum enuPlotType
      Plot
      PlotPrice
      PlotVol
      PlotTrend
      PlotPriceTrend
      PlotVolTrend
      PlotHist
      PlotText
   End Enum

   ''' <summary>
   ''' Lowest finite Single value, used together with NaN as the marker for a bar without data:
   ''' CreatePlotInstanceWithBar fills new arrays with it and the scale and gap code skip it.
   ''' </summary>
   Private Const FLRVALUE As Single = -3.4028235E+38
   ''' <summary>
   ''' Milliseconds to wait for moDataLock; ReaderWriterLock throws ApplicationException when the
   ''' wait runs out.
   ''' </summary>
   Private Const TIMEOUT As Integer = 10000

   ''' <summary>
   ''' Guards both per-thread collections below; writers hold it for every pop-and-push update so no
   ''' reader sees a record missing from its stack.
   ''' </summary>
   Private moDataLock As New ReaderWriterLock
   ''' <summary>
   ''' Per managed thread id, a stack of plot records; the top one is the current plotting context,
   ''' and PushPlotObject and PopPlotObject calls must pair on the same thread.
   ''' </summary>
   Private mcolPlotData As New SortedList(Of Integer, Stack(Of TypePlotData))()
   ''' <summary>
   ''' Per thread id, a stack of plot-enable flags; PeekPlotFlag reads the top and every public
   ''' plotting call returns immediately when it is False.
   ''' </summary>
   Private mcolPlotStack As New SortedList(Of Integer, Stack(Of Boolean))

#End Region
#Region "Methods and properties for internal use only"
   'load the variables with the corresponding values for the later use
   Friend Sub PushPlotObject(ByVal oPlot As CSystemPlotBase, ByVal oPlottable As CPlottableBase)
      ' Starts a fresh record with no plots and a line counter of 0, bound to the given drawing
      ' target and line owner, and makes it the current thread's top record.
      Dim tPlotData As New TypePlotData
      tPlotData.oPlot = oPlot
      tPlotData.oPlottable = oPlottable
      tPlotData.bPlotted = False
      PushPlotData(tPlotData)
   End Sub
   'unload the lists with the variables and reinitialize this module
   Friend Sub PopPlotObject()
      ' Discards the current thread's top record and whatever it gathered; the record underneath,
      ' if any, becomes current again.
      PopPlotData()
   End Sub

   ''' <summary>
   ''' Creates the thread's stack on first use, so a thread's first record call must be a push; the
   ''' writer lock is released in Finally even if Add or Push throws.
   ''' </summary>
   Private Sub PushPlotData(ByVal tPlotData As TypePlotData)
      moDataLock.AcquireWriterLock(TIMEOUT)

      Try
         If mcolPlotData.ContainsKey(Thread.CurrentThread.ManagedThreadId) = False Then
            mcolPlotData.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of TypePlotData))
         End If

         mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

      Finally
         moDataLock.ReleaseWriterLock()
      End Try
   End Sub

   ''' <summary>
   ''' Throws KeyNotFoundException if the thread never pushed and InvalidOperationException if its
   ''' stack is empty.
   ''' </summary>
   Private Function PopPlotData() As TypePlotData
      moDataLock.AcquireWriterLock(TIMEOUT)

      Try
         Return mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()

      Finally
         moDataLock.ReleaseWriterLock()
      End Try
   End Function

   ''' <summary>
   ''' Returns a copy of the top record under a reader lock; fields changed on that copy are not
   ''' stored, which is why writers pop, change and push instead.
   ''' </summary>
   Private Function PeekPlotData() As TypePlotData
      moDataLock.AcquireReaderLock(TIMEOUT)

      Try
         Return mcolPlotData(Thread.CurrentThread.ManagedThreadId).Peek()

      Finally
         moDataLock.ReleaseReaderLock()
      End Try
   End Function

   'returns the next free line index of the current plot data
   Private Function CreateNewLine() As Integer
      ' Holds the writer lock for the whole read-increment-write so two calls never hand out the
      ' same index. Example: with nLineCounter at 2 it returns 2 and leaves 3 on the record.
      ' Callers holding a peeked copy must re-pop afterwards, or pushing their copy would restore
      ' the old counter.
      moDataLock.AcquireWriterLock(TIMEOUT)
      Dim nLineIndex As Integer

      Try
         ' The record is a structure, so the counter is changed on the popped copy and that copy
         ' pushed back in place of the original.
         Dim tPlotData As TypePlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
         nLineIndex = tPlotData.nLineCounter
         tPlotData.nLineCounter += 1
         mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

      Finally
         moDataLock.ReleaseWriterLock()
      End Try

      Return nLineIndex
   End Function


#End Region
#Region "Language functions"

   ''' <summary>
   ''' Whether anything has been plotted in the current record. The getter reads a peeked copy; if
   ''' it throws and FilterNativeException accepts the exception, it is logged and the getter
   ''' returns False.
   ''' </summary>
   Public Property _Plotted() As Boolean
      Get
         Dim sNativeExceptionInfo As String = String.Empty

         Try
            Return PeekPlotData.bPlotted
         Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
         End Try
      End Get
      Set(ByVal value As Boolean)
         ' Uses pop, change and push under the writer lock because changing a peeked copy would be
         ' lost. Callers such as AddLabels set it before taking the lock themselves, so the two
         ' lock sections follow each other rather than nest.
         moDataLock.AcquireWriterLock(TIMEOUT)
         Try
            Dim tPlotData As TypePlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.bPlotted = value
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)
         Finally
            moDataLock.ReleaseWriterLock()
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Pushes whether plotting is enabled for the following calls on this thread, creating the
   ''' thread's flag stack on first use; each push is expected to be balanced by PopPlotFlag.
   ''' </summary>
   Public Sub PushPlotFlag(ByVal bPlot As Boolean)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            If mcolPlotStack.ContainsKey(Thread.CurrentThread.ManagedThreadId) = False Then
               mcolPlotStack.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of Boolean))
            End If

            mcolPlotStack(Thread.CurrentThread.ManagedThreadId).Push(bPlot)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Restores the previous enable state by dropping the top flag; popping with no flag pushed
   ''' throws, and the exception is logged only if FilterNativeException accepts it.
   ''' </summary>
   Public Sub PopPlotFlag()
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            Call mcolPlotStack(Thread.CurrentThread.ManagedThreadId).Pop()

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Top enable flag for this thread. With no stack or an empty one the lookup throws; when the
   ''' filter accepts that, it is logged and False is returned, so callers skip plotting.
   ''' </summary>
   Public Function PeekPlotFlag() As Boolean
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         moDataLock.AcquireReaderLock(TIMEOUT)

         Try
            Return mcolPlotStack(Thread.CurrentThread.ManagedThreadId).Peek()

         Finally
            moDataLock.ReleaseReaderLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Function

#Region "Plot functions"
   ' Only this overloaded function is visible to the user in the Toolbox.
   ' All the overloaded functions of same type are grouped together.
   <Editor.COTLanguageFunctions()> Public Sub Plot(ByVal sName As String, ByVal afData() As Single)

      ' Adds or refreshes a named series in the general group with default blue, width 1 and solid
      ' style. GivenProperty.None means that for a new series ResetInstanceOfPlotStruct copies the
      ' colour, width and style already set on the CPlottableBase line into the entry.
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         ' A copy of the record; only its atPlotStructs reference is used, and that array may be
         ' replaced when HandlePlotInstanceNoBar grows it through its ByRef parameter.
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         ' May call CreateNewLine and set _Plotted, each of which pops and pushes the record
         ' itself, so no lock is held across this call.
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            ' Re-pops instead of pushing the earlier copy so that the line counter and Plotted
            ' flag changed during the call are kept; only the possibly reallocated array is
            ' written back.
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' Same as the plain Plot but with GivenProperty.Color: the given colour is pushed to the line's
   ''' LineColorChanged, while a new entry still takes width and style from the line.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub Plot(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0, ColorName, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' GivenProperty.ColorWidth: colour and width are pushed to the line, the width capped at 10;
   ''' for a new entry only the style comes from the line.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub Plot(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Per-bar form: sets the value of one bar, creating on the first call for the name, when nBar
   ''' is in range, an entry of NumRec bars filled with FLRVALUE. No colour array is used, so the
   ''' entry keeps a single colour.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _Plot(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         ' bColorArray False: the existing-entry branch in HandlePlotInstanceWithbar only stores
         ' the value and records no colour for the bar.
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, Nothing, 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' With a colour, bColorArray is True: the entry keeps one Win32 colour per bar, so bars can
   ''' differ in colour and drawing uses the WithColors variants.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _Plot(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, Nothing, 0.0!, ColorName, 1, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' As the colour form, also pushing the width, capped at 10, through GivenProperty.ColorWidth.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _Plot(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, Nothing, 0.0!, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.Plot, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Stores values with a text per bar in the text group; PlotTextWithScales later draws each text
   ''' at its bar's value. asText is copied into an array sized like afData.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotText(ByVal sName As String, ByVal afData() As Single, ByVal asText() As String)

      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotText
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, asText, 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotText, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotText = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)
         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Per-bar text: sets one bar's value and text; bars never set keep FLRVALUE and a Nothing text.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotText(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, ByVal sText As String)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotText
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, sText, 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotText, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotText = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Price-group series: stored in atPlotPriceStructs and drawn on the price area without the
   ''' shared scale. For this group FindValidIndex also treats a value of 0 as missing when finding
   ''' the first and last bars.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotPrice(ByVal sName As String, ByVal afData() As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotPrice(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, ColorName, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotPrice(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Per-bar price value; the empty text is not kept because only PlotText entries store text per
   ''' bar.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotPrice(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotPrice(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, ColorName, 1, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotPrice(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotPriceStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotPrice, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotPriceStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Volume-group series, drawn by PlotPlotsNoScales with the volume routines; as in the general
   ''' group, only FLRVALUE and NaN count as missing.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotVolume(ByVal sName As String, ByVal afData() As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try

         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotVolume(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try

         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, ColorName, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotVolume(ByVal sName As String, ByVal afData() As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, 0.0!, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Per-bar volume value; the colour overloads below keep per-bar colours as _Plot does.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotVolume(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotVolume(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try

         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, ColorName, 1, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotVolume(ByVal nBar As Integer, ByVal sName As String, ByVal ffData As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotVolStructs
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, ffData, "", 0.0!, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotVol, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotVolStructs = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' Adds a trend line in the general group from (X1,Y1) to (X2,Y2), X being bar indices; this
   ''' group is drawn against the shared scale arrays and its entries also feed the automatic scale.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotTrendLine(ByVal Name As String, ByVal aFX1 As Single, ByVal aFY1 As Single, ByVal aFX2 As Single, ByVal aFY2 As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, enuPlotType.PlotTrend, _
         CPlottableBase.GivenProperty.None)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   <Editor.COTLanguageFunctions()> Public Sub PlotTrendLine(ByVal Name As String, ByVal aFX1 As Single, ByVal aFY1 As Single, ByVal aFX2 As Single, ByVal aFY2 As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, ColorName, 1, enuLineStyle.enuLineStyleSolid, enuPlotType.PlotTrend, _
         CPlottableBase.GivenProperty.Color)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   <Editor.COTLanguageFunctions()> Public Sub PlotTrendLine(ByVal Name As String, ByVal aFX1 As Single, ByVal aFY1 As Single, ByVal aFX2 As Single, ByVal aFY2 As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, aFX1, aFY1, aFX2, aFY2, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, enuPlotType.PlotTrend, _
         CPlottableBase.GivenProperty.ColorWidth)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' Price-area trend line, drawn with PlotPriceLine and not part of the shared scale.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotPriceTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, _
         enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.None)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotPriceTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, 1, enuLineStyle.enuLineStyleSolid, _
         enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.Color)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotPriceTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, _
         enuPlotType.PlotPriceTrend, CPlottableBase.GivenProperty.ColorWidth)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Volume-area trend line, drawn with PlotVolumeLine and not part of the shared scale.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotVolumeTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, _
          enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.None)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotVolumeTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, 1, enuLineStyle.enuLineStyleSolid, _
         enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.Color)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions()> Public Sub PlotVolumeTrendLine(ByVal Name As String, ByVal FX1 As Single, ByVal FY1 As Single, ByVal FX2 As Single, ByVal FY2 As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         HandleTrend(Name, FX1, FY1, FX2, FY2, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, _
         enuPlotType.PlotVolTrend, CPlottableBase.GivenProperty.ColorWidth)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Histogram series whose base level is the value of afBaseLevel at the last bar. Example: with
   ''' NumRec 100, afBaseLevel(99) becomes fLevel for every bar, so afBaseLevel must hold at least
   ''' NumRec elements.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotHist(ByVal sName As String, ByVal afData() As Single, ByVal afBaseLevel() As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         ' An empty series is turned away before the base level is read; the other plot kinds
         ' leave this check to HandlePlotInstanceNoBar.
         If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, afBaseLevel(SymbolData.NumRec - 1), Color.Blue, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   <Editor.COTLanguageFunctions()> Public Sub PlotHist(ByVal sName As String, ByVal afData() As Single, ByVal afBaseLevel() As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, afBaseLevel(SymbolData.NumRec - 1), ColorName, nWidth, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   <Editor.COTLanguageFunctions()> Public Sub PlotHist(ByVal sName As String, ByVal afData() As Single, ByVal afBaseLevel() As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         If afData Is Nothing OrElse afData.Length = 0 Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceNoBar(tPlotData.oPlottable, sName, afData, Nothing, afBaseLevel(SymbolData.NumRec - 1), ColorName, 1, enuLineStyle.enuLineStyleSolid, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' Per-bar histogram value; fBaseLevel is stored only when the entry is first created, so later
   ''' calls for the same name keep the first level.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotHist(ByVal nBar As Integer, ByVal sName As String, ByVal fData As Single, ByVal fBaseLevel As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, fData, "", fBaseLevel, Color.Blue, 1, enuLineStyle.enuLineStyleSolid, False, CPlottableBase.GivenProperty.None, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotHist(ByVal nBar As Integer, ByVal sName As String, ByVal fData As Single, ByVal fBaseLevel As Single, <COTLangIgnore()> ByVal ColorName As Color, ByVal nWidth As Short)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, fData, "", fBaseLevel, ColorName, nWidth, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.ColorWidth, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   <Editor.COTLanguageFunctions(False)> Public Sub _PlotHist(ByVal nBar As Integer, ByVal sName As String, ByVal fData As Single, ByVal fBaseLevel As Single, <COTLangIgnore()> ByVal ColorName As Color)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim atPlots As PlotStruct() = tPlotData.atPlotHist
         HandlePlotInstanceWithbar(tPlotData.oPlottable, nBar, sName, fData, "", fBaseLevel, ColorName, 1, enuLineStyle.enuLineStyleSolid, True, CPlottableBase.GivenProperty.Color, False, enuPlotType.PlotHist, 0.0F, 0.0F, atPlots)
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.atPlotHist = atPlots
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Sets the shared scale at one bar. On the first call, with no arrays yet, it allocates
   ''' NumRec-long arrays and fills every bar with the given bounds; later calls change only bar
   ''' nBar, and only when 0 &lt;= nBar &lt; NumRec. Unlike the public calls it has no exception
   ''' handler.
   ''' </summary>
   Public Sub _SetScales(ByVal nBar As Integer, ByVal fMinScale As Single, ByVal fMaxScale As Single)
      If PeekPlotFlag() = True Then
         Dim nNumrec As Integer = SymbolData.NumRec
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim afMaxScales() As Single = tPlotData.afMaxScales
         Dim afMinScales() As Single = tPlotData.afMinScales
         ' A missing, FLRVALUE or too small maximum collapses to the minimum. Example: min 10 with
         ' max NaN gives 10 for both; min 10 with max 5 also gives 10.
         If Single.IsNaN(fMaxScale) OrElse fMaxScale = FLRVALUE OrElse fMaxScale < fMinScale Then fMaxScale = fMinScale

         ' If either array is missing both are reallocated; a NaN or FLRVALUE bound leaves its
         ' array at zeros on the first call and leaves the bar unchanged on later calls.
         If afMinScales Is Nothing OrElse afMaxScales Is Nothing Then
            ReDim afMinScales(nNumrec - 1)
            ReDim afMaxScales(nNumrec - 1)

            If Not (Single.IsNaN(fMinScale)) AndAlso Not (fMinScale = FLRVALUE) Then InitSingleArray(afMinScales, fMinScale)

            If Not (Single.IsNaN(fMaxScale)) AndAlso Not (fMaxScale = FLRVALUE) Then InitSingleArray(afMaxScales, fMaxScale)
         Else
            If nBar < nNumrec AndAlso nBar >= 0 Then
               If Not (Single.IsNaN(fMinScale)) AndAlso Not (fMinScale = FLRVALUE) Then afMinScales(nBar) = fMinScale

               If Not (Single.IsNaN(fMaxScale)) AndAlso Not (fMaxScale = FLRVALUE) Then afMaxScales(nBar) = fMaxScale
            End If
         End If
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.afMaxScales = afMaxScales
            tPlotData.afMinScales = afMinScales
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try
      End If
   End Sub
   ''' <summary>
   ''' Replaces both shared scale arrays with the caller's arrays by reference, without copying;
   ''' once afMinScales is set, _PlotMultiple uses these bounds instead of deriving them.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub SetScales(ByVal afMinScales() As Single, ByVal afMaxScales() As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         moDataLock.AcquireWriterLock(TIMEOUT)

         Try
            Dim tPlotData As TypePlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
            tPlotData.afMaxScales = afMaxScales
            tPlotData.afMinScales = afMinScales
            mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

         Finally
            moDataLock.ReleaseWriterLock()
         End Try

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Adds only the last element of afValues as a scale label; an empty or Nothing array adds none.
   ''' </summary>
   <Editor.COTLanguageFunctions()> Public Sub PlotLabel(ByVal afValues() As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         If afValues Is Nothing OrElse afValues.Length = 0 Then Exit Sub
         AddLabels(afValues(afValues.Length - 1))
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Adds fValue as a label only on the last bar, so a call made for every bar adds the label once
   ''' per pass.
   ''' </summary>
   <Editor.COTLanguageFunctions(False)> Public Sub _PlotLabel(ByVal nBar As Integer, ByVal fValue As Single)
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         If PeekPlotFlag() = False Then Exit Sub
         If nBar = SymbolData.NumRec - 1 Then
            AddLabels(fValue)
         End If
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Appends one label to the record and marks it as plotted. Example: labels {10} plus 20 become
   ''' {10, 20}. A repeated value is appended again, since nothing checks for duplicates.
   ''' </summary>
   Private Sub AddLabels(ByVal fValue As Single)
      _Plotted = True

      moDataLock.AcquireWriterLock(TIMEOUT)

      Try
         Dim tPlotData As TypePlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()

         If tPlotData.afLabels Is Nothing Then
            ReDim tPlotData.afLabels(0)
         Else
            ' ReDim Preserve grows the array by one element while keeping the labels already
            ' stored.
            ReDim Preserve tPlotData.afLabels(tPlotData.afLabels.Length + 1 - 1)
         End If
         tPlotData.afLabels(tPlotData.afLabels.Length - 1) = fValue

         mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

      Finally
         moDataLock.ReleaseWriterLock()
      End Try
   End Sub

   'Method which will plots the datas in the plot structures
   Public Sub _PlotMultiple()
      ' Draws everything the current record holds. Trend lines first get their valid range; if no
      ' scale was set, per-bar bounds are built from the trend, general, histogram and text
      ' groups; then each group is drawn, and finally a scale is drawn when any scaled group has
      ' entries, custom when labels exist. With no drawing target nothing happens.
      Dim sNativeExceptionInfo As String = String.Empty

      Try
         Dim bFirstRun As Boolean = False
         Dim tPlotData As TypePlotData = PeekPlotData()
         Dim oPlot As CSystemPlotBase = tPlotData.oPlot
         If oPlot Is Nothing Then Exit Sub

         ' Trend entries hold the close series as afValues; for the PlotTrend kind FixInputData
         ' only sets nStartRec and nEndRec and does not interpolate.
         If Not (tPlotData.atPlotTrend Is Nothing) Then
            For index As Integer = 0 To tPlotData.atPlotTrend.Length - 1
               FixInputData(tPlotData.atPlotTrend(index), enuPlotType.PlotTrend)
            Next index
         End If

         ' bFirstRun is passed ByRef through all four calls: the first non-empty group seeds afMin
         ' and afMax from its first entry and later groups fold into them. The result lives only
         ' in this local copy, so it is built again on every call while no scale is set.
         If tPlotData.afMinScales Is Nothing Then
            Dim nNumrec As Integer = SymbolData.NumRec
            Dim afMin(nNumrec - 1) As Single
            Dim afMax(nNumrec - 1) As Single
            GetMinAndMaxForWholePlot(tPlotData.atPlotTrend, nNumrec, bFirstRun, afMin, afMax)
            GetMinAndMaxForWholePlot(tPlotData.atPlotStructs, nNumrec, bFirstRun, afMin, afMax)
            GetMinAndMaxForWholePlot(tPlotData.atPlotHist, nNumrec, bFirstRun, afMin, afMax)
            GetMinAndMaxForWholePlot(tPlotData.atPlotText, nNumrec, bFirstRun, afMin, afMax)
            tPlotData.afMinScales = afMin
            tPlotData.afMaxScales = afMax
         End If

         ' Drawing order decides which group is drawn over which; the general group also draws the
         ' automatic scale and the signals inside PlotPlotsWithScales.
         PlotPlotsWithScales(oPlot, enuPlotType.Plot, tPlotData.atPlotStructs, tPlotData.afMinScales, tPlotData.afMaxScales)
         PlotTextWithScales(oPlot, enuPlotType.PlotText, tPlotData.atPlotText, tPlotData.afMinScales, tPlotData.afMaxScales)
         PlotPlotsNoScales(oPlot, enuPlotType.PlotPrice, tPlotData.atPlotPriceStructs)
         PlotPlotsNoScales(oPlot, enuPlotType.PlotVol, tPlotData.atPlotVolStructs)
         PlotTrendLines(oPlot, enuPlotType.PlotTrend, tPlotData.atPlotTrend, tPlotData.afMinScales, tPlotData.afMaxScales)
         PlotTrendLines(oPlot, enuPlotType.PlotPriceTrend, tPlotData.atPlotPriceTrend, tPlotData.afMinScales, tPlotData.afMaxScales)
         PlotTrendLines(oPlot, enuPlotType.PlotVolTrend, tPlotData.atPlotVolTrend, tPlotData.afMinScales, tPlotData.afMaxScales)
         PlotPlotsWithScales(oPlot, enuPlotType.PlotHist, tPlotData.atPlotHist, tPlotData.afMinScales, tPlotData.afMaxScales)

         ' VB And binds tighter than OrElse, so this is true when any of the four scaled groups is
         ' non-empty; price and volume entries alone never draw a scale here.
         If Not (tPlotData.atPlotStructs Is Nothing) AndAlso tPlotData.atPlotStructs.Length > 0 OrElse _
         Not (tPlotData.atPlotTrend Is Nothing) AndAlso tPlotData.atPlotTrend.Length > 0 OrElse _
         Not (tPlotData.atPlotHist Is Nothing) AndAlso tPlotData.atPlotHist.Length > 0 OrElse _
         Not (tPlotData.atPlotText Is Nothing) AndAlso tPlotData.atPlotText.Length > 0 Then

            If tPlotData.afLabels Is Nothing Then
               Call oPlot.PlotFullScaleAuto(tPlotData.afMinScales, tPlotData.afMaxScales)
            Else
               PlotScaleLabels(oPlot, tPlotData.afMinScales, tPlotData.afMaxScales, tPlotData.afLabels)
            End If
         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
      End Try
   End Sub

   ''' <summary>
   ''' Draws every entry of one trend group; the X coordinates are rounded to bar indices with CInt,
   ''' so 2.5 becomes 2 and 3.5 becomes 4. Only the general group passes the shared scale arrays to
   ''' the drawing call.
   ''' </summary>
   Private Sub PlotTrendLines(ByVal oPlot As CSystemPlotBase, ByVal nType As enuPlotType, ByVal atPlots() As PlotStruct, _
     ByVal afMinScales As Single(), ByVal afMaxScales As Single())

      If atPlots Is Nothing Then Exit Sub
      Dim nNumrecs As Integer = atPlots.Length
      _Plotted = True

      If nType = enuPlotType.PlotTrend Then
         For nCount As Integer = 0 To nNumrecs - 1
            oPlot.PlotFullLine(CInt(atPlots(nCount)._x1), _
            atPlots(nCount)._y1, CInt(atPlots(nCount)._x2), atPlots(nCount)._y2, _
            atPlots(nCount).lLineColor, atPlots(nCount).nLineStyle, atPlots(nCount).nLineWidth, _
            afMinScales, afMaxScales)
         Next nCount
      ElseIf nType = enuPlotType.PlotPriceTrend Then
         For nCount As Integer = 0 To nNumrecs - 1
            oPlot.PlotPriceLine(CInt(atPlots(nCount)._x1), _
            atPlots(nCount)._y1, CInt(atPlots(nCount)._x2), atPlots(nCount)._y2, _
            atPlots(nCount).lLineColor, atPlots(nCount).nLineStyle, atPlots(nCount).nLineWidth)
         Next nCount
      ElseIf nType = enuPlotType.PlotVolTrend Then
         For nCount As Integer = 0 To nNumrecs - 1
            oPlot.PlotVolumeLine(CInt(atPlots(nCount)._x1), _
            atPlots(nCount)._y1, CInt(atPlots(nCount)._x2), atPlots(nCount)._y2, _
            atPlots(nCount).lLineColor, atPlots(nCount).nLineStyle, atPlots(nCount).nLineWidth)
         Next nCount
      End If

   End Sub

   'Plots plots
   Private Sub PlotPlotsWithScales(ByVal oPlot As CSystemPlotBase, ByVal nType As enuPlotType, ByVal atPlots() As PlotStruct, _
      ByVal afMinScales As Single(), ByVal afMaxScales As Single())

      ' Draws the general or histogram group against the shared per-bar scale, choosing per entry
      ' between a single colour and per-bar colours; any other kind draws nothing but still sets
      ' Plotted.
      If atPlots Is Nothing Then Exit Sub
      Dim nNumrecs As Integer = atPlots.Length
      _Plotted = True
      Dim afLevel() As Single

      If nType = enuPlotType.Plot Then
         For nCount2 As Integer = 0 To nNumrecs - 1
            If atPlots(nCount2).alLineColor Is Nothing Then
               oPlot.PlotFullIndicator(atPlots(nCount2).nStartRec, _
               atPlots(nCount2).nEndRec, atPlots(nCount2).afValues, _
               atPlots(nCount2).lLineColor, atPlots(nCount2).nLineStyle, _
               atPlots(nCount2).nLineWidth, afMinScales, afMaxScales)
            Else
               oPlot.PlotFullIndicatorWithColors(atPlots(nCount2).nStartRec, atPlots(nCount2).nEndRec, _
                  atPlots(nCount2).afValues, atPlots(nCount2).alLineColor, atPlots(nCount2).nLineStyle, _
                  atPlots(nCount2).nLineWidth, afMinScales, afMaxScales)
            End If
         Next nCount2
         ' After all general series, the automatic scale and the signal markers from GetSignalObj
         ' are drawn once per call rather than once per entry.
         oPlot.PlotFullScaleAuto(afMinScales, afMaxScales)
         oPlot.PlotFullSignals(GetSignalObj(), afMinScales, afMaxScales)
      ElseIf nType = enuPlotType.PlotHist Then
         ReDim afLevel(nNumrecs - 1)
         For nCount As Integer = 0 To nNumrecs - 1
            afLevel(nCount) = atPlots(nCount).fLevel
         Next nCount
         ' Each histogram entry is drawn from its own fLevel over its nStartRec to nEndRec range.
         For nCount2 As Integer = 0 To nNumrecs - 1
            If atPlots(nCount2).alLineColor Is Nothing Then
               oPlot.PlotFullHistogram(atPlots(nCount2).nStartRec, atPlots(nCount2).nEndRec, atPlots(nCount2).fLevel, _
               atPlots(nCount2).afValues, atPlots(nCount2).lLineColor, atPlots(nCount2).nLineStyle, atPlots(nCount2).nLineWidth, _
               afMinScales, afMaxScales)
            Else
               oPlot.PlotFullHistogramWithColors(atPlots(nCount2).nStartRec, atPlots(nCount2).nEndRec, _
               atPlots(nCount2).fLevel, atPlots(nCount2).afValues, atPlots(nCount2).alLineColor, _
               atPlots(nCount2).nLineStyle, atPlots(nCount2).nLineWidth, afMinScales, afMaxScales)
            End If
         Next nCount2
      End If
   End Sub

   ''' <summary>
   ''' Draws each text entry bar by bar from nStartRec to nEndRec at that bar's value with
   ''' PlotPriceText. Bars set only by per-bar calls still hold FLRVALUE and a Nothing text within
   ''' that range.
   ''' </summary>
   Private Sub PlotTextWithScales(ByVal oPlot As CSystemPlotBase, ByVal nType As enuPlotType, ByVal atPlots() As PlotStruct, _
      ByVal afMinScales As Single(), ByVal afMaxScales As Single())

      If atPlots Is Nothing Then Exit Sub
      Dim nNumrecs As Integer = atPlots.Length
      _Plotted = True

      If nType = enuPlotType.PlotText Then
         For nCount As Integer = 0 To nNumrecs - 1 'in all the texts
            If atPlots(nCount).nType = enuPlotType.PlotText Then
               For ncount2 As Integer = atPlots(nCount).nStartRec To atPlots(nCount).nEndRec
                  oPlot.PlotPriceText(ncount2, atPlots(nCount).afValues(ncount2), atPlots(nCount).asText(ncount2))
               Next
            End If
         Next
      End If
   End Sub

   ''' <summary>
   ''' Turns each label level into its text with CStr and draws a custom scale with one mark per
   ''' level; the count is narrowed to Short, which throws OverflowException above 32767 labels.
   ''' </summary>
   Private Sub PlotScaleLabels(ByVal oPlot As CSystemPlotBase, ByVal afMin() As Single, ByVal afMax() As Single, ByVal afLevels() As Single)
      Dim asLabels(afLevels.Length - 1) As String

      For nIndex As Integer = 0 To asLabels.Length - 1
         asLabels(nIndex) = CStr(afLevels(nIndex))
      Next

      oPlot.PlotFullScaleCustom(CShort(afLevels.Length), afLevels, asLabels, afMin, afMax, True, 255)
   End Sub


   'Plots plots which has no scales
   Private Sub PlotPlotsNoScales(ByVal oPlot As CSystemPlotBase, ByVal nType As enuPlotType, ByVal atLocal() As PlotStruct)
      ' Bridges gaps in each entry with FixInputData, which changes the stored values in place
      ' through ByRef, then draws it on the price or volume area without scale arrays; per-bar
      ' colours select the WithColors variant.
      If atLocal Is Nothing Then Exit Sub
      _Plotted = True
      Dim nCount As Integer
      Dim nNumrecs As Integer = atLocal.Length

      If nType = enuPlotType.PlotPrice Then
         For nCount = 0 To nNumrecs - 1
            FixInputData(atLocal(nCount), nType)
            If atLocal(nCount).alLineColor Is Nothing Then
               oPlot.PlotPriceIndicator(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).lLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            Else
               oPlot.PlotPriceIndicatorWithColors(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).alLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            End If
         Next nCount
      ElseIf nType = enuPlotType.PlotText Then
         For nCount = 0 To nNumrecs - 1
            FixInputData(atLocal(nCount), nType)
            If atLocal(nCount).alLineColor Is Nothing Then
               oPlot.PlotPriceIndicator(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).lLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            Else
               oPlot.PlotPriceIndicatorWithColors(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).alLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            End If
         Next nCount
      ElseIf nType = enuPlotType.PlotVol Then
         For nCount = 0 To nNumrecs - 1
            FixInputData(atLocal(nCount), nType)
            If atLocal(nCount).alLineColor Is Nothing Then
               oPlot.PlotVolumeIndicator(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).lLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            Else
               oPlot.PlotVolumeIndicatorWithColors(atLocal(nCount).nStartRec, atLocal(nCount).nEndRec, atLocal(nCount).afValues, _
               atLocal(nCount).alLineColor, atLocal(nCount).nLineStyle, atLocal(nCount).nLineWidth)
            End If
         Next
         ' Volume signals are drawn once after all volume entries.
         oPlot.PlotVolumeSignals(GetSignalObj())
      End If
   End Sub

#End Region
#Region "Set the scale arrays"
   'This Sub will set the scale to the scale arrays
   Private Sub SetMinMaxScaleInArray(ByRef afScales As Single(), ByVal fValue As Single, ByVal bMinScale As Boolean)
      ' Clamps every element toward fValue: with bMinScale each element above fValue is lowered to
      ' it, otherwise each element below is raised. Example: {3, 8} with a minimum of 5 becomes
      ' {3, 5}; with a maximum of 5 it becomes {5, 8}.
      Dim nCount As Integer
      If bMinScale Then
         For nCount = 0 To afScales.Length - 1
            If afScales(nCount) > fValue Then
               afScales(nCount) = fValue
            End If
         Next
      Else
         For nCount = 0 To afScales.Length - 1
            If afScales(nCount) < fValue Then
               afScales(nCount) = fValue
            End If
         Next
      End If
   End Sub

   'InitialiZations
   Private Sub InitMinAndMaxInStruct(ByVal fMin As Single, ByVal fMax As Single, ByVal nNumRec As Integer, _
       ByVal bGetReal As Boolean, ByRef tPlot As PlotStruct)
      ' Starts both bound arrays at the fixed fMin and fMax for all NumRec bars, then lets
      ' GetRealMinAndMaxArray, when bGetReal is set, combine them with the entry's values and copy
      ' the result into the entry's scale arrays.
      Dim afMinScale(nNumRec - 1) As Single
      Dim afMaxScale(nNumRec - 1) As Single

      InitSingleArray(afMinScale, fMin)
      InitSingleArray(afMaxScale, fMax)
      'Call the GetRealMinAndMax to store the real min and max values
      GetRealMinAndMaxArray(tPlot, afMinScale, afMaxScale, bGetReal, 0, nNumRec - 1, True)
   End Sub

   'Find the specified plot with the name
   Private Function FindIndexOfThisLineByName(ByVal oPlottable As CPlottableBase, ByVal sName As String) As Integer
      ' Looks for an existing line on the CPlottableBase object with the same trimmed name,
      ' ignoring case, so a series of that name maps to the line already there instead of a new
      ' one.
      Dim nCount As Integer
      For nCount = 0 To oPlottable.NumLines - 1
         ' The first unnamed line ends the search with -1; lines after it are not examined.
         If oPlottable.LineName(nCount) Is Nothing OrElse oPlottable.LineName(nCount).Length = 0 Then Return -1
         If StrComp(oPlottable.LineName(nCount).Trim, sName.Trim, CompareMethod.Text) = 0 Then
            Return nCount
         End If
      Next nCount

      Return -1
   End Function

   'Keep the real minimun and maximum values of the plot structure into the arrayed ones
   Private Sub GetRealMinAndMaxArray(ByRef tPlot As PlotStruct, ByVal afMin() As Single, ByVal afMax() As Single, _
   ByVal bGetReal As Boolean, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal bCopyToStructScales As Boolean)

      ' With bGetReal, passes the bounds and the entry's values over nStart..nEnd to indMinArray
      ' and indMaxArray and uses the returned arrays; either way bRealMinMax records the choice.
      ' The optional copy step fills the entry's own scale arrays for all NumRec bars.
      If bGetReal Then
         afMin = _IndicatorLibBase.indMinArray(nStart, nEnd - nStart + 1, afMin, tPlot.afValues)
         afMax = _IndicatorLibBase.indMaxArray(nStart, nEnd - nStart + 1, afMax, tPlot.afValues)
         tPlot.bRealMinMax = True
      Else
         tPlot.bRealMinMax = False
      End If

      If bCopyToStructScales Then
         Dim nCount As Integer

         If tPlot.afScaleMinValue Is Nothing Then ReDim tPlot.afScaleMinValue(SymbolData.NumRec - 1)
         If tPlot.afScaleMaxvalue Is Nothing Then ReDim tPlot.afScaleMaxvalue(SymbolData.NumRec - 1)

         ' Bars outside the range take the nearest edge value. Example: NumRec 6, nStart 2, nEnd
         ' 3: bars 0 and 1 take the bounds of bar 2, bars 4 and 5 those of bar 3, and bars 2 and 3
         ' are copied.
         For nCount = 0 To nStart - 1
            tPlot.afScaleMaxvalue(nCount) = afMax(nStart)
            tPlot.afScaleMinValue(nCount) = afMin(nStart)
         Next

         For nCount = nEnd + 1 To SymbolData.NumRec - 1
            tPlot.afScaleMaxvalue(nCount) = afMax(nEnd)
            tPlot.afScaleMinValue(nCount) = afMin(nEnd)
         Next

         Array.Copy(afMin, nStart, tPlot.afScaleMinValue, nStart, nEnd - nStart + 1)
         Array.Copy(afMax, nStart, tPlot.afScaleMaxvalue, nStart, nEnd - nStart + 1)
      End If
   End Sub

#End Region
#Region "Fix input data"
   'Fix the incoming data for the plot
   Private Sub FixInputData(ByRef tLocals As PlotStruct, ByVal nType As enuPlotType)

      ' Sets nStartRec and nEndRec to the first and last valid bars and, for the general, price,
      ' volume and text kinds, replaces each run of missing values between them with a straight
      ' line between the neighbouring valid values. It changes the entry in place through ByRef;
      ' with no values or NumRec 0 nothing happens.
      Dim fSlope As Single
      Dim fStart As Single = -1
      Dim fEnd As Single = -1
      Dim fStartVal As Single = -1
      Dim fEndVal As Single = -1
      Dim ncount As Integer
      Dim flagstart As Boolean = False
      Dim intersection As Single
      If tLocals.afValues Is Nothing Then Exit Sub
      If SymbolData.NumRec = 0 Then Exit Sub

      ' When no bar is valid both searches return 0, so the range becomes the single bar 0.
      Dim nStartIndex As Integer = FindValidIndex(tLocals.afValues, True, nType)
      Dim nEndIndex As Integer = FindValidIndex(tLocals.afValues, False, nType)
      tLocals.nStartRec = nStartIndex
      tLocals.nEndRec = nEndIndex

      If nType = enuPlotType.Plot OrElse nType = enuPlotType.PlotPrice OrElse _
         nType = enuPlotType.PlotVol OrElse nType = enuPlotType.PlotText Then

         ' Walks the valid range: a missing bar opens a gap anchored at the bar before it, and the
         ' next valid bar closes it. Example: {1, NaN, NaN, 4} gives start 0 (value 1), end 3
         ' (value 4), slope 1 and intercept 1, filling 1, 2, 3, 4. Bar 0 never opens a gap since
         ' it has no bar before it.
         For ncount = nStartIndex To nEndIndex
            If flagstart = False Then 'Find the beginnig
               If ncount > 0 Then
                  If ((tLocals.afValues(ncount) = FLRVALUE) OrElse (Single.IsNaN(tLocals.afValues(ncount)))) Then
                     fStart = ncount - 1
                     fStartVal = tLocals.afValues(ncount - 1)
                     flagstart = True
                  End If
               End If
            Else
               If Not ((tLocals.afValues(ncount) = FLRVALUE) OrElse (Single.IsNaN(tLocals.afValues(ncount)))) Then
                  flagstart = False
                  fEnd = ncount
                  fEndVal = tLocals.afValues(ncount)
                  fSlope = CalculateSlope(fStart, fStartVal, fEnd, fEndVal, intersection)
                  FillInValues(tLocals, fSlope, fStart, fEnd, intersection)
               End If
            End If
         Next
      End If
   End Sub

   'Fill in the unassigned values
   Private Sub FillInValues(ByRef tLocal As PlotStruct, ByVal fSlope As Single, ByVal fStart As Single, ByVal fEnd As Single, ByVal fIntersection As Single)
      ' Writes fSlope * bar + fIntersection for every bar from fStart to fEnd inclusive, which
      ' also rewrites both anchor bars with their own values up to Single rounding.
      For Index As Integer = CInt(fStart) To CInt(fEnd)
         tLocal.afValues(Index) = fSlope * Index + fIntersection
         ' With per-bar colours, the colour of the gap's first bar is carried forward through
         ' fEnd. Example: colours A, B, C, D over bars 0..3 become A, A, A, A.
         If ((Not tLocal.alLineColor Is Nothing) AndAlso Index < fEnd) Then
            tLocal.alLineColor(Index + 1) = tLocal.alLineColor(Index)
         End If
      Next
   End Sub
   'Calculates the slope from the plot's beginning and end data
   Private Function CalculateSlope(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByRef fIntesection As Single) As Single
      ' Line through (fX1, fY1) and (fX2, fY2): the slope is the rise over the bar distance and
      ' the intercept, returned ByRef, is fY2 minus slope times fX2. Example: (0, 1) and (3, 4)
      ' give slope 1 and intercept 1. FixInputData always passes fX2 greater than fX1.
      Dim fSlope As Single
      fSlope = (fY2 - fY1) / (fX2 - fX1)
      fIntesection = fY2 - (fSlope * fX2)
      Return fSlope
   End Function
   'Get the index pf the first or the last data which is not COT_NA.
   Private Function FindValidIndex(ByVal afValues() As Single, ByVal bStartFlag As Boolean, ByVal nType As enuPlotType) As Integer
      ' Scans at most min(NumRec, array length) bars, from the front or from the back, and returns
      ' the first bar that is neither FLRVALUE nor NaN. If none qualifies the function's default 0
      ' is returned.
      Dim nTotalDataCount As Integer
      If SymbolData.NumRec < afValues.Length Then
         nTotalDataCount = SymbolData.NumRec
      Else
         nTotalDataCount = afValues.Length
      End If

      Dim ncount As Integer
      If bStartFlag = True Then
         ' For the price kind a value of 0 also counts as missing, so leading or trailing zero
         ' bars fall outside the drawn range.
         If nType = enuPlotType.PlotPrice Then
            For ncount = 0 To nTotalDataCount - 1
               If Not (afValues(ncount) = FLRVALUE) _
                  AndAlso Not (Single.IsNaN(afValues(ncount))) _
                  AndAlso afValues(ncount) <> 0 Then
                  FindValidIndex = ncount
                  Exit For
               End If
            Next
         Else
            For ncount = 0 To nTotalDataCount - 1
               If Not (afValues(ncount) = FLRVALUE) AndAlso Not (Single.IsNaN(afValues(ncount))) Then
                  FindValidIndex = ncount
                  Exit For
               End If
            Next
         End If
      Else
         If nType = enuPlotType.PlotPrice Then
            For ncount = nTotalDataCount - 1 To 0 Step -1
               If Not (afValues(ncount) = FLRVALUE) _
                  AndAlso Not (Single.IsNaN(afValues(ncount))) _
                  AndAlso afValues(ncount) <> 0 Then
                  FindValidIndex = ncount
                  Exit For
               End If
            Next
         Else
            For ncount = nTotalDataCount - 1 To 0 Step -1
               If Not (afValues(ncount) = FLRVALUE) AndAlso Not (Single.IsNaN(afValues(ncount))) Then
                  FindValidIndex = ncount
                  Exit For
               End If
            Next
         End If
      End If
   End Function
#End Region
#Region "Special dedicated function for the plot functions"
   'finds if the structure is in the collection plot and returns the index
   Private Function IsInPlotStructsCollection(ByVal sName As String, ByVal atLocal() As PlotStruct, ByRef nIndex As Integer) As Boolean
      ' Returns the first entry whose trimmed name matches ignoring case and sets nIndex to it;
      ' with no match nIndex keeps whatever the caller put in it.
      If atLocal Is Nothing OrElse atLocal.Length = 0 Then Return False
      For nCount As Integer = 0 To atLocal.Length - 1
         If StrComp(atLocal(nCount).sName.Trim, sName.Trim, CompareMethod.Text) = 0 Then
            nIndex = nCount
            Return True
         End If
      Next nCount

      Return False
   End Function

   'Get the Max and the Min of the values
   Private Sub GetMinMax(ByVal nNumRec As Integer, ByRef tPlot As PlotStruct, ByVal nStart As Integer, ByVal nEnd As Integer)

      ' Fills the entry's per-bar scale arrays from its own values when they are missing, widens a
      ' flat line so its scale has height, and marks the scale as real. Existing arrays are used
      ' directly, so changes below write into the entry itself.
      Dim afScaleMin(), afScaleMax() As Single
      Dim afValues() As Single = tPlot.afValues
      Dim bModifiedScale As Boolean

      ' nNumRec is used as a Boolean here, so any non-zero count passes. The copies take the first
      ' nNumRec values, so afValues must hold at least that many.
      If Not (tPlot.afValues Is Nothing) AndAlso nNumRec Then
         'Do we have min/max arrays available ?
         If tPlot.afScaleMinValue Is Nothing Then
            ReDim afScaleMin(nNumRec - 1)
            ReDim tPlot.afScaleMinValue(nNumRec - 1)
            Array.Copy(afValues, afScaleMin, nNumRec)
            bModifiedScale = True
         Else
            afScaleMin = tPlot.afScaleMinValue
         End If
         If tPlot.afScaleMaxvalue Is Nothing Then
            ReDim afScaleMax(nNumRec - 1)
            ReDim tPlot.afScaleMaxvalue(nNumRec - 1)
            Array.Copy(afValues, afScaleMax, nNumRec)
         Else
            afScaleMax = tPlot.afScaleMaxvalue
         End If

         ' Flat-line widening applies when the arrays were just built or the min and max arrays
         ' agree on nStart..nEnd, and all values in that range are equal; it uses bar 0's value.
         ' Example: a constant 50 gives bounds 49.5 and 50.5 at every bar; a constant 0 gives -1
         ' and 1.
         If nEnd <= nNumRec Then
            If bModifiedScale OrElse IsTwoArraySame(afScaleMin, afScaleMax, nStart, nEnd) Then
               If IsFlatLine(afScaleMin, nStart, nEnd) Then
                  'Find a scale for a flat line
                  If afScaleMin(0) = 0 Then 'Special case for EOD line
                     InitSingleArray(afScaleMin, -1)
                     InitSingleArray(afScaleMax, 1)
                  Else
                     InitSingleArray(afScaleMin, afScaleMin(0) - Math.Abs(afScaleMin(0)) * 0.01F)
                     InitSingleArray(afScaleMax, afScaleMax(0) + Math.Abs(afScaleMax(0)) * 0.01F)
                  End If
               End If
            End If


            ' Only newly built arrays are copied back into the entry over nStart..nEnd; otherwise,
            ' when the scale is not yet marked real, GetRealMinAndMaxArray runs without its copy
            ' step, which sets bRealMinMax.
            If bModifiedScale Then
               tPlot.bRealMinMax = True
               Array.Copy(afScaleMin, nStart, tPlot.afScaleMinValue, nStart, nEnd - nStart + 1)
               Array.Copy(afScaleMax, nStart, tPlot.afScaleMaxvalue, nStart, nEnd - nStart + 1)
            Else
               If tPlot.bRealMinMax = False Then
                  GetRealMinAndMaxArray(tPlot, afScaleMin, afScaleMax, True, nStart, nEnd, False)
               End If
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' True when every bar from nStart to nEnd equals its predecessor; a range of one bar counts as
   ''' flat.
   ''' </summary>
   Private Function IsFlatLine(ByVal afValues() As Single, ByVal nStart As Integer, ByVal nEnd As Integer) As Boolean
      For nIndex As Integer = nStart + 1 To nEnd
         If afValues(nIndex) <> afValues(nIndex - 1) Then Return False
      Next

      Return True
   End Function

   'This sub is for the purpuse of creating a complete indicator which will have all
   Private Sub GetMinAndMaxForWholePlot(ByVal atPlots() As PlotStruct, ByVal nNumRec As Integer, _
   ByRef bScaleSet As Boolean, ByRef afMin() As Single, ByRef afMax() As Single)

      ' Builds the combined bounds of one group into afMin and afMax. Each entry with values first
      ' has its scale arrays prepared; histogram levels are then forced inside the bounds, and
      ' each entry's bounds are folded in from its nStartRec to the last bar. bScaleSet becomes
      ' True so later groups fold into the same arrays.
      Dim nStart, nEnd As Integer
      If Not atPlots Is Nothing AndAlso atPlots.Length Then
         For nCount As Integer = 0 To atPlots.Length - 1  'get the max and the min of the full indicator
            If Not atPlots(nCount).afValues Is Nothing AndAlso atPlots(nCount).afValues.Length Then
               GetMinMax(nNumRec, atPlots(nCount), atPlots(nCount).nStartRec, _
                  atPlots(nCount).nEndRec)
               ' An entry whose scale is still not marked real gets bounds computed and copied
               ' over its valid range, clipped to the last bar.
               If Not (atPlots(nCount).bRealMinMax) Then 'If there were not real min and max 
                  nStart = atPlots(nCount).nStartRec
                  nEnd = Math.Min(atPlots(nCount).nEndRec, nNumRec - 1)
                  GetRealMinAndMaxArray(atPlots(nCount), atPlots(nCount).afScaleMinValue, atPlots(nCount).afScaleMaxvalue, True, nStart, nEnd, True)
               End If
            End If
         Next

         ' The first non-empty group takes the first entry's scale arrays as the starting bounds;
         ' these are the same array objects, so the histogram adjustments below also reach that
         ' entry's stored scale.
         If Not bScaleSet Then
            afMin = atPlots(0).afScaleMinValue
            afMax = atPlots(0).afScaleMaxvalue
         End If

         'Check the levels of all the histograms
         For nCount As Integer = 0 To atPlots.Length - 1
            ' Per bar, a histogram's base level lowers afMin or raises afMax when it lies outside
            ' them. Example: level 0 with bounds 3..9 becomes 0..9 at every bar.
            If atPlots(nCount).nType = enuPlotType.PlotHist Then
               For nArrayIndex As Integer = 0 To nNumRec - 1
                  If atPlots(nCount).fLevel < afMin(nArrayIndex) Then afMin(nArrayIndex) = atPlots(nCount).fLevel
                  If atPlots(nCount).fLevel > afMax(nArrayIndex) Then afMax(nArrayIndex) = atPlots(nCount).fLevel
               Next
            End If
         Next

         ' The loop start is chosen by TIIf from bScaleSet: when this group seeded the bounds from
         ' entry 0, folding begins at entry 1.
         For nCount As Integer = TIIf(bScaleSet, 0, 1) To atPlots.Length - 1
            'find the min and max of the full arrays
            afMin = _IndicatorLibBase.indMinArray(atPlots(nCount).nStartRec, nNumRec - atPlots(nCount).nStartRec, afMin, atPlots(nCount).afScaleMinValue)
            afMax = _IndicatorLibBase.indMaxArray(atPlots(nCount).nStartRec, nNumRec - atPlots(nCount).nStartRec, afMax, atPlots(nCount).afScaleMaxvalue)
         Next
         bScaleSet = True
      End If
   End Sub

   ''' <summary>
   ''' Sets every element to fFixedValue; afValues must not be Nothing.
   ''' </summary>
   Private Sub InitSingleArray(ByRef afValues As Single(), ByVal fFixedValue As Single)
      For Index As Integer = 0 To afValues.Length - 1 'Init the array
         afValues(Index) = fFixedValue
      Next
   End Sub

   'check if the two array have the same values
   Private Function IsTwoArraySame(ByVal afMin As Single(), ByVal afMax As Single(), _
   ByVal nStart As Integer, ByVal nEnd As Integer) As Boolean
      ' Compares element by element over nStart..nEnd inclusive; both arrays must reach nEnd.
      For ncount As Integer = nStart To nEnd
         If Not (afMin(ncount) = afMax(ncount)) Then Return False
      Next ncount
      Return True
   End Function

   'Get the next valid Index for a structure in the array
   Private Function GetNextIndexInStructArray(ByVal atLocalStruct() As PlotStruct) As Integer
      ' Index a new element receives once the array is grown by one: 0 for Nothing, otherwise the
      ' current length.
      If atLocalStruct Is Nothing Then
         Return 0
      Else
         Return atLocalStruct.Length
      End If
   End Function

   'This sub reset all the properties of line to the given property
   Private Sub ResetInstanceOfPlotStruct(ByVal nParam As CPlottableBase.GivenProperty, _
   ByVal oPlottable As CPlottableBase, ByRef tPlotStruct As PlotStruct, ByVal bResetAll As Boolean)
      ' Overload for single-colour entries: -1 as the bar tells the main routine to use lLineColor
      ' instead of the per-bar array.
      ResetInstanceOfPlotStruct(-1, nParam, oPlottable, tPlotStruct, bResetAll)
   End Sub
   ''' <summary>
   ''' Reconciles the entry with its line on the CPlottableBase object according to which properties
   ''' the caller gave. With bResetAll, used for new entries, the line's property mode is set and
   ''' the line's own colour, width or style fill whatever was not given; otherwise only given
   ''' values are pushed to the line.
   ''' </summary>
   Private Sub ResetInstanceOfPlotStruct(ByVal nBar As Integer, ByVal nParam As CPlottableBase.GivenProperty, _
   ByRef oPlottable As CPlottableBase, ByRef tPlotStruct As PlotStruct, ByVal bResetAll As Boolean)
      Dim Win32Color As Integer

      If bResetAll Then
         Win32Color = ColorTranslator.ToWin32(oPlottable.LineColor(tPlotStruct.nLineIndex))
         oPlottable.LineProperty(tPlotStruct.nLineIndex) = nParam
      End If
      Select Case nParam
         ' Nothing given: a new entry takes colour, width and style from the line; an existing
         ' entry pushes nothing.
         Case CPlottableBase.GivenProperty.None
            If bResetAll Then
               tPlotStruct.nLineWidth = oPlottable.LineWidth(tPlotStruct.nLineIndex)
               If nBar = -1 Then
                  tPlotStruct.lLineColor = Win32Color
               Else
                  tPlotStruct.alLineColor(nBar) = Win32Color
               End If
               tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
            End If
         ' Colour given: a new entry takes width and style from the line, and the entry's colour,
         ' single or the bar's, is pushed to LineColorChanged.
         Case CPlottableBase.GivenProperty.Color
            If bResetAll Then
               tPlotStruct.nLineWidth = oPlottable.LineWidth(tPlotStruct.nLineIndex)
               tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
            End If
            If nBar = -1 Then
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
            Else
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
            End If
         ' Colour and width given: a new entry takes only the style from the line; colour and
         ' width are pushed.
         Case CPlottableBase.GivenProperty.ColorWidth
            If bResetAll Then
               tPlotStruct.nLineStyle = oPlottable.LineStyle(tPlotStruct.nLineIndex)
            End If

            If nBar = -1 Then
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
            Else
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
            End If
            ' Widths above 10 are stored and pushed as 10; for example 12 becomes 10.
            If tPlotStruct.nLineWidth > 10 Then tPlotStruct.nLineWidth = 10
            oPlottable.LineWidthChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineWidth
         ' All given: colour, capped width and style are all pushed and nothing is read from the
         ' line.
         Case CPlottableBase.GivenProperty.All
            If nBar = -1 Then
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.lLineColor
            Else
               oPlottable.LineColorChanged(tPlotStruct.nLineIndex) = tPlotStruct.alLineColor(nBar)
            End If
            If tPlotStruct.nLineWidth > 10 Then tPlotStruct.nLineWidth = 10
            oPlottable.LineWidthChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineWidth
            oPlottable.LineStyleChanged(tPlotStruct.nLineIndex) = tPlotStruct.nLineStyle
      End Select

   End Sub
#End Region
#Region "Handle All kinds of plot functions"

   ''' <summary>
   ''' Trend overload without a fixed scale: passes bWithScale False with zero bounds.
   ''' </summary>
   Private Sub HandleTrend(ByVal sName As String, ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal colorName As Color, _
   ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal nPlotType As enuPlotType, ByVal nType As CPlottableBase.GivenProperty)
      HandleTrend(sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, False, 0, 0)

   End Sub

   ''' <summary>
   ''' Routes a trend line to its group array by kind, lets InitPlotTrendStruct add or update it,
   ''' then writes the three group arrays into a freshly popped record so counter and flag updates
   ''' made meanwhile are kept. Series kinds fall through and only rewrite the same arrays.
   ''' </summary>
   Private Sub HandleTrend(ByVal sName As String, ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal colorName As Color, _
   ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal nPlotType As enuPlotType, ByVal nType As CPlottableBase.GivenProperty, _
   ByVal bWithScale As Boolean, ByVal fMin As Single, ByVal fMax As Single)
      ' Plotted is set before the line-owner check, so it becomes True even when nothing is
      ' stored.
      _Plotted = True

      Dim tPlotData As TypePlotData = PeekPlotData()
      If tPlotData.oPlottable Is Nothing Then Exit Sub
      Dim atTrendLine As PlotStruct() = tPlotData.atPlotTrend
      Dim atPriceTrendLine As PlotStruct() = tPlotData.atPlotPriceTrend
      Dim atVolTrendLine As PlotStruct() = tPlotData.atPlotVolTrend


      Select Case nPlotType
         Case enuPlotType.PlotTrend
            InitPlotTrendStruct(tPlotData.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atTrendLine)
         Case enuPlotType.PlotPriceTrend
            InitPlotTrendStruct(tPlotData.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atPriceTrendLine)
         Case enuPlotType.PlotVolTrend
            InitPlotTrendStruct(tPlotData.oPlottable, sName, afX1, afY1, afX2, afY2, colorName, nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atVolTrendLine)
         Case enuPlotType.Plot
         Case enuPlotType.PlotPrice
         Case enuPlotType.PlotVol
         Case enuPlotType.PlotHist
      End Select
      moDataLock.AcquireWriterLock(TIMEOUT)

      Try
         tPlotData = mcolPlotData(Thread.CurrentThread.ManagedThreadId).Pop()
         tPlotData.atPlotTrend = atTrendLine
         tPlotData.atPlotPriceTrend = atPriceTrendLine
         tPlotData.atPlotVolTrend = atVolTrendLine
         mcolPlotData(Thread.CurrentThread.ManagedThreadId).Push(tPlotData)

      Finally
         moDataLock.ReleaseWriterLock()
      End Try
   End Sub

   'handles the creation of plot trend objects and fix the input data
   Private Sub InitPlotTrendStruct(ByVal oPlottable As CPlottableBase, _
   ByVal sName As String, ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, _
   ByVal afY2 As Single, ByVal colorName As Color, ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal nPlotType As enuPlotType, ByVal nType As CPlottableBase.GivenProperty, _
   ByVal bWithScale As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByRef atPlot As PlotStruct())
      Dim nIndex, nLineColor As Integer
      Dim nNumRec As Integer = SymbolData.NumRec

      nLineColor = ColorTranslator.ToWin32(colorName)
      ' OrElse keeps atPlot(nIndex) from being read when the name is unknown. The comparison is
      ' with the first entry of that name, so a known name with different coordinates is appended
      ' as a further entry rather than replacing it.
      If IsInPlotStructsCollection(sName, atPlot, nIndex) = False OrElse _
         IsTheSameTrendLine(sName, afX1, afY1, afX2, afY2, atPlot(nIndex)) = False Then
         'this is a new line or changes have been made into it
         'keep data in our data structure
         If (CreateNewTrendStruct(oPlottable, sName, afX1, afY1, afX2, afY2, nLineColor, _
            nWidth, nStyle, nPlotType, nType, bWithScale, fMin, fMax, atPlot) = False) Then
            Exit Sub
         End If
      Else
         ' Same name and same points: only colour, width, style and, with a scale, the bounds are
         ' refreshed, and given properties are pushed to the line without resetting it; an X
         ' outside 0..NumRec-1 leaves the entry unchanged.
         If nIndex > -1 Then
            If afX1 < nNumRec AndAlso afX1 >= 0 AndAlso afX2 >= 0 AndAlso afX2 < nNumRec Then

                  'Save the old values for the necessary calculaions
                  atPlot(nIndex)._x1 = afX1
                  atPlot(nIndex)._x2 = afX2
                  atPlot(nIndex)._y1 = afY1
                  atPlot(nIndex)._y2 = afY2
                  atPlot(nIndex).lLineColor = nLineColor
                  atPlot(nIndex).nLineWidth = nWidth
                  atPlot(nIndex).nLineStyle = nStyle

                  If bWithScale Then
                     InitMinAndMaxInStruct(fMin, fMax, nNumRec, True, atPlot(nIndex))
                  End If
                  ResetInstanceOfPlotStruct(nType, oPlottable, atPlot(nIndex), False)

            End If
         End If
      End If
   End Sub

   'gets the next valid index of the structure array and copies the new values into our collection
   Private Function CreateNewTrendStruct(ByVal oPlottableBase As CPlottableBase, ByVal sName As String, _
   ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal nLIneColor As Integer, _
   ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal nPlotType As enuPlotType, ByVal nType As CPlottableBase.GivenProperty, _
   ByVal bWithScale As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByRef atPlot As PlotStruct()) As Boolean
      ' Appends a new trend entry and binds it to a line of the same name or a new one. It fails
      ' without any change when either X is outside 0..NumRec-1; with NumRec 100, for example, X2
      ' = 100 is refused.
      Dim nNumRec As Integer = SymbolData.NumRec
      If afX1 >= nNumRec OrElse afX2 >= nNumRec OrElse afX1 < 0 OrElse afX2 < 0 Then Return False

      Dim nIndex As Integer = GetNextIndexInStructArray(atPlot)
      If nIndex = -1 Then Return False
      'resize the structure array to the necessary size
      If nIndex > 0 Then
         ReDim Preserve atPlot(nIndex)
      Else
         ReDim atPlot(nIndex)
      End If
      atPlot(nIndex) = New PlotStruct(sName, nPlotType, afX1, afY1, afX2, afY2, nLIneColor, enuLineStyle.enuLineStyleSolid, nWidth)
      ' The close series is assigned as the entry's values; FixInputData and the scale code use it
      ' for the valid range and bounds of the general trend group.
      atPlot(nIndex).afValues = SymbolData.ArrClose
      ' Reuses the named line when there is one; otherwise CreateNewLine takes the next counter
      ' value from the record on the stack.
      Dim nLineIndex As Integer = FindIndexOfThisLineByName(oPlottableBase, sName)
      If nLineIndex = -1 Then
         nLineIndex = CreateNewLine()
      End If
      atPlot(nIndex).nLineIndex = nLineIndex
      If bWithScale Then
         InitMinAndMaxInStruct(fMin, fMax, nNumRec, True, atPlot(nIndex))
      End If

      ResetInstanceOfPlotStruct(nType, oPlottableBase, atPlot(nIndex), True)
      Return True
   End Function

   'returns whether there are any changes made in the trend line
   Private Function IsTheSameTrendLine(ByVal sName As String, ByVal afX1 As Single, ByVal afY1 As Single, ByVal afX2 As Single, ByVal afY2 As Single, ByVal tPlot As PlotStruct) As Boolean
      ' True only when all four coordinates are exactly equal and the trimmed names match ignoring
      ' case.
      If tPlot._x1 = afX1 AndAlso tPlot._x2 = afX2 AndAlso _
            tPlot._y1 = afY1 AndAlso tPlot._y2 = afY2 AndAlso _
            StrComp(sName.Trim, tPlot.sName.Trim, CompareMethod.Text) = 0 Then
         Return True
      Else
         Return False
      End If
   End Function

   'This function Initialize the Data Structures when even the user is interested only a plot specified
   'by the name. In this case we do not have any flag in our hand, so all the Connected lines must
   'be noted according to the latest commands.
   Private Sub HandlePlotInstanceNoBar(ByVal oPlottable As CPlottableBase, ByVal sName As String, ByVal afData() As Single, _
   ByVal asText() As String, ByVal fLevel As Single, ByVal ColorName As Color, ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal nProperty As CPlottableBase.GivenProperty, _
   ByVal bScale As Boolean, ByVal nType As enuPlotType, ByVal fMin As Single, ByVal fMax As Single, ByRef atLocal As PlotStruct())

      ' Adds or updates a whole series. A new name gets an entry over bars 0..length-1 holding a
      ' copy of the data, bound to a named or new line reset to the given properties. A known name
      ' gets the data copied over the stored array, per-bar colours cleared and the given
      ' properties pushed. Nothing or empty data, or no line owner, changes nothing.
      Dim nIndex As Integer = -1
      Dim nLineIndex As Integer
      Dim nLineColor As Integer = ColorTranslator.ToWin32(ColorName)

      ' afData.Length is used as a Boolean, so a zero length fails the test.
      If Not afData Is Nothing AndAlso _
         afData.Length AndAlso Not oPlottable Is Nothing Then
         _Plotted = True 'change the property Plotted to True

         If IsInPlotStructsCollection(sName, atLocal, nIndex) = False Then
            'this is a new plot
            nIndex = GetNextIndexInStructArray(atLocal)
            If nIndex = -1 Then Exit Sub

            'resize the structure array to the necessary size
            If nIndex > 0 Then
               ReDim Preserve atLocal(nIndex)
            Else
               ReDim atLocal(nIndex)
            End If

            atLocal(nIndex) = New PlotStruct(sName, nType, 0, afData.Length - 1, _
                                              afData, asText, nLineColor, nStyle, nWidth)

            nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
            If nLineIndex = -1 Then
               nLineIndex = CreateNewLine()
            End If
            atLocal(nIndex).nLineIndex = nLineIndex

            ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nIndex), True)
            If nType = enuPlotType.PlotHist Then atLocal(nIndex).fLevel = fLevel
         Else
            If nIndex > -1 Then
               ' Only afData.Length bars are overwritten, so bars past a shorter new series keep
               ' their old values; a series longer than the stored array makes Array.Copy throw.
               Array.Copy(afData, atLocal(nIndex).afValues, afData.Length)
               If nType = enuPlotType.PlotText Then
                  Array.Copy(asText, atLocal(nIndex).asText, afData.Length)
               End If
               atLocal(nIndex).lLineColor = nLineColor
               ' Clearing per-bar colours makes the drawing code fall back to the single
               ' lLineColor.
               atLocal(nIndex).alLineColor = Nothing
               atLocal(nIndex).nLineWidth = nWidth
               atLocal(nIndex).nLineStyle = nStyle

               ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nIndex), False)
               If nType = enuPlotType.PlotHist Then atLocal(nIndex).fLevel = fLevel
            End If
         End If

      End If
   End Sub

   'this can be used when a plot is unnamed and it has only a name and does not have level.
   'In this case it is going to take the current level
   Private Sub HandlePlotInstanceWithbar(ByVal oPlottable As CPlottableBase, ByVal nBar As Integer, ByVal sName As String, _
   ByVal fData As Single, ByVal sText As String, ByVal fLevel As Single, ByVal ColorName As Color, ByVal nWidth As Short, ByVal nStyle As enuLineStyle, ByVal bColorArray As Boolean, _
   ByVal nProperty As CPlottableBase.GivenProperty, ByVal bScale As Boolean, ByVal nType As enuPlotType, _
   ByVal fMin As Single, ByVal fMax As Single, ByRef atLocal As PlotStruct())

      ' Adds or updates one bar of a named series. A new name is created through
      ' CreatePlotInstanceWithBar; for a known name the value, and the text for the text kind, of
      ' bar nBar is replaced when the bar is in range, and with bColorArray the bar's colour is
      ' recorded and pushed to the line. Out-of-range bars are ignored.
      Dim nIndex As Integer
      Dim nLineColor As Integer = ColorTranslator.ToWin32(ColorName)

      If Not (oPlottable Is Nothing) Then
         _Plotted = True
         If IsInPlotStructsCollection(sName, atLocal, nIndex) = False Then
            'this is a new plot, create the element

            If CreatePlotInstanceWithBar(oPlottable, nBar, sName, fData, sText, nLineColor, nWidth, nStyle, bColorArray, _
               nProperty, nType, nIndex, atLocal) = True Then
               If nType = enuPlotType.PlotHist Then atLocal(nIndex).fLevel = fLevel
            End If
         Else
            If nIndex > -1 Then
               ' Bars are checked against NumRec, not against the stored array's length.
               If nBar >= 0 AndAlso nBar < SymbolData.NumRec Then 'The index must be in the range of the array
                  atLocal(nIndex).afValues(nBar) = fData
                  If nType = enuPlotType.PlotText Then
                     atLocal(nIndex).asText(nBar) = sText
                  End If
                  ' The per-bar colour array is created on demand with one entry per bar, zero for
                  ' bars never coloured.
                  If bColorArray Then
                     If atLocal(nIndex).alLineColor Is Nothing Then ReDim atLocal(nIndex).alLineColor(SymbolData.NumRec - 1)
                     atLocal(nIndex).alLineColor(nBar) = nLineColor
                     ResetInstanceOfPlotStruct(nBar, nProperty, oPlottable, atLocal(nIndex), False)
                  End If
               End If
            End If
         End If
      End If
   End Sub

   Private Function CreatePlotInstanceWithBar(ByVal oPlottable As CPlottableBase, ByVal nBar As Integer, ByVal sName As String, ByVal fData As Single, ByVal sText As String, ByVal nLineColor As Integer, ByVal nWidth As Short, _
   ByVal nStyle As enuLineStyle, ByVal bColorArray As Boolean, ByVal nProperty As CPlottableBase.GivenProperty, ByVal nType As enuPlotType, ByRef nLastIndex As Integer, _
   ByRef atLocal As PlotStruct()) As Boolean

      ' Builds a NumRec-bar entry with every bar FLRVALUE, sets bar nBar to fData and binds the
      ' entry to a named or new line. It is refused when nBar is outside 0..NumRec-1; nLastIndex
      ' returns the new entry's position.
      Dim nNumRec As Integer = SymbolData.NumRec

      If nBar > nNumRec - 1 OrElse nBar < 0 Then Return False

      Dim afValues(nNumRec - 1) As Single
      Dim asText(nNumRec - 1) As String
      nLastIndex = GetNextIndexInStructArray(atLocal)

      If nLastIndex = -1 Then Return False
      If nLastIndex > 0 Then
         ReDim Preserve atLocal(nLastIndex)
      Else
         ReDim atLocal(nLastIndex)
      End If
      ' Bars not yet set stay missing, so FixInputData later trims the ends and bridges gaps
      ' between set bars.
      InitSingleArray(afValues, FLRVALUE) 'Init the array with COT_NA

      Dim nLineIndex As Integer
      ' With colours, the per-bar constructor allocates alLineColor and the reset uses this bar's
      ' colour; otherwise a single colour and a text array of NumRec Nothing slots are stored.
      If bColorArray Then
         atLocal(nLastIndex) = New PlotStruct(sName, nType, 0, afValues.Length - 1, _
         afValues, nStyle, nWidth)
         atLocal(nLastIndex).alLineColor(nBar) = nLineColor

         nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
         If nLineIndex = -1 Then
            nLineIndex = CreateNewLine()
         End If
         atLocal(nLastIndex).nLineIndex = nLineIndex

         ResetInstanceOfPlotStruct(nBar, nProperty, oPlottable, atLocal(nLastIndex), True)
      Else
         atLocal(nLastIndex) = New PlotStruct(sName, nType, 0, afValues.Length - 1, _
                                              afValues, asText, nLineColor, nStyle, nWidth)

         nLineIndex = FindIndexOfThisLineByName(oPlottable, sName)
         If nLineIndex = -1 Then
            nLineIndex = CreateNewLine()
         End If
         atLocal(nLastIndex).nLineIndex = nLineIndex

         ResetInstanceOfPlotStruct(nProperty, oPlottable, atLocal(nLastIndex), True)
      End If
      ' The value is written after construction because the constructors copy afValues, so writing
      ' into the local array would not reach the entry.
      atLocal(nLastIndex).afValues(nBar) = fData
      If nType = enuPlotType.PlotText Then
         atLocal(nLastIndex).asText(nBar) = sText
      End If

      Return True
   End Function

#End Region
#End Region
End Module
