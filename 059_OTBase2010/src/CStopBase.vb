' Holds the shared configuration of a stop rule and routes every INSStops call into overridable
' methods that subclasses fill in. Each interface member casts its interface arguments to the
' concrete base classes and forwards to an overridable method. The settings come from the
' constructor defaults or from one of the InitializeStop overloads, and the read-only interface
' properties report them back. The base bodies of CalculateExit, Plot, CalculateParam and
' CalculateThreshold do nothing, and the overloads that take positions drop them and forward to
' the plain ones. RoundLevel is a standalone helper that snaps a price to a tick grid.
Partial Public MustInherit Class CStopBase

    Inherits OTBase2010.CPlottableBase
    Implements INSStops

    Protected mnUnit As enuPriceUnit
    Protected mnEntryCalcOption As INSStops.enuEntryCalcOptions
    Protected mbStopLossType As Boolean

    Protected mbPriceBased As Boolean
    Protected mbUseClosePrice As Boolean
    ''' <summary>
    ''' Neither the constructor nor either InitializeStop overload sets this, so it stays False
    ''' unless the UseEntryPrice setter is called.
    ''' </summary>
    Protected mbUseEntryPrice As Boolean
    Protected mnTerm As OTBase2010.enuTerm

    ''' <summary>
    ''' Becomes True only in the InitializeStop overload that takes a term. The other overload and
    ''' the constructor leave it False, which tells callers through TermUsed that mnTerm holds just
    ''' the medium default.
    ''' </summary>
    Protected mbTermUsed As Boolean
    Protected mbUseCalcOption As Boolean
    Protected mbUseActiveOption As Boolean
    Protected mbActive As Boolean

    Protected mbHasThreshold As Boolean

    ''' <summary>
    ''' The defaults describe a price-based stop-loss on the entry calculation, with no unit, no
    ''' threshold, and a medium term marked as unused.
    ''' </summary>
    Sub New()
        mnTerm = enuTerm.enuTermMedium
        mbTermUsed = False
        mbStopLossType = True
        mbPriceBased = True
        mnUnit = enuPriceUnit.enuPriceUnitNone
        mnEntryCalcOption = INSStops.enuEntryCalcOptions.enuEntry
        mbUseClosePrice = False
        mbSignalsBased = True
        mbUseCalcOption = False
        mbHasThreshold = False
    End Sub
#Region " Base Class Overrides Here "
#End Region

    ''' <summary>
    ''' Full configuration including a term, which is marked as used. Every flag is overwritten
    ''' except mbUseEntryPrice and mbActive, which keep their current values.
    ''' </summary>
    Public Sub InitializeStop(ByVal bUseClosePrice As Boolean, _
     ByVal bStopLossType As Boolean, _
     ByVal nUnit As enuPriceUnit, _
     ByVal nTerm As OTBase2010.enuTerm, _
     ByVal bUseCalcOption As Boolean, _
     ByVal bPriceBased As Boolean, _
     ByVal bUseActiveOption As Boolean, _
     ByVal nEntryCalcOption As INSStops.enuEntryCalcOptions, _
     ByVal bHasThreshold As Boolean)

        mbUseClosePrice = bUseClosePrice
        mbStopLossType = bStopLossType
        mbPriceBased = bPriceBased
        mnUnit = nUnit
        mbTermUsed = True
        mnTerm = nTerm
        mbUseCalcOption = bUseCalcOption
        mbUseActiveOption = bUseActiveOption
        mnEntryCalcOption = nEntryCalcOption
        mbHasThreshold = bHasThreshold
    End Sub

    ''' <summary>
    ''' Resets the term to medium and clears mbTermUsed, so calling this after the term overload
    ''' discards the term set there.
    ''' </summary>
    Public Sub InitializeStop(ByVal bUseClosePrice As Boolean, _
     ByVal bStopLossType As Boolean, _
     ByVal nUnit As enuPriceUnit, _
     ByVal bUseCalcOption As Boolean, _
     ByVal bPriceBased As Boolean, _
     ByVal bUseActiveOption As Boolean, _
     ByVal nEntryCalcOption As INSStops.enuEntryCalcOptions, _
     ByVal bHasThreshold As Boolean)

        mbUseClosePrice = bUseClosePrice
        mbStopLossType = bStopLossType
        mbPriceBased = bPriceBased
        mnUnit = nUnit
        mbTermUsed = False
        mnTerm = enuTerm.enuTermMedium
        mbUseCalcOption = bUseCalcOption
        mbUseActiveOption = bUseActiveOption
        mnEntryCalcOption = nEntryCalcOption
        mbHasThreshold = bHasThreshold
    End Sub

    ''' <summary>
    ''' The base body is empty, so tExitInfo comes back exactly as the caller passed it unless a
    ''' subclass overrides this.
    ''' </summary>
    Public Overridable Sub CalculateExit( _
      ByVal bLong As Boolean, _
      ByVal oDP As CNSDPBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal lEntryRec As Integer, _
      ByVal fEntryValue As Single, _
      ByVal bCloseThruStop As Boolean, _
      ByVal anLongAdvisor() As Short, _
      ByVal anShortAdvisor() As Short, _
      ByRef tExitInfo As INSStops.TypeExitInfo)
    End Sub

    ''' <summary>
    ''' Ignores aoPositions and forwards to the overload without it, so a stop that overrides only
    ''' that overload still answers here. A subclass that needs the positions must override this
    ''' overload itself.
    ''' </summary>
    Public Overridable Sub CalculateExit( _
      ByVal bLong As Boolean, _
      ByVal oDP As CNSDPBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal lEntryRec As Integer, _
      ByVal fEntryValue As Single, _
      ByVal bCloseThruStop As Boolean, _
      ByVal anLongAdvisor() As Short, _
      ByVal anShortAdvisor() As Short, _
      ByVal aoPositions() As CPositionInfo, _
      ByRef tExitInfo As INSStops.TypeExitInfo)

        CalculateExit(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub

    Public Overridable Sub Plot( _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase, _
      ByVal anLongAdvisor() As Short, _
      ByVal anShortAdvisor() As Short)

    End Sub

    ''' <summary>
    ''' Empty in the base, so fStopLevel is left unchanged unless a subclass overrides it.
    ''' </summary>
    Public Overridable Sub CalculateParam( _
      ByVal fEntryValue As Single, _
      ByRef fStopLevel As Single, _
      ByVal oDP As CNSDPBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal lEntryRec As Integer, _
      ByVal lEndRec As Integer, _
      ByVal bLong As Boolean)

    End Sub

    ''' <summary>
    ''' Drops aoPositions and delegates to the seven-argument overload, in the same way as the
    ''' CalculateExit pair and the CalculateThreshold pair below.
    ''' </summary>
    Public Overridable Sub CalculateParam( _
      ByVal fEntryValue As Single, _
      ByRef fStopLevel As Single, _
      ByVal oDP As CNSDPBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal lEntryRec As Integer, _
      ByVal lEndRec As Integer, _
      ByVal bLong As Boolean, _
      ByVal aoPositions() As CPositionInfo)

        CalculateParam(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub

    Public Overridable Sub CalculateThreshold( _
  ByVal fEntryValue As Single, _
  ByRef fStopLevel As Single, _
  ByVal oDP As CNSDPBase, _
  ByVal oIndicators As CIndicatorLibBase, _
  ByVal lEntryRec As Integer, _
  ByVal lEndRec As Integer, _
  ByVal bLong As Boolean)

    End Sub

    Public Overridable Sub CalculateThreshold( _
  ByVal fEntryValue As Single, _
  ByRef fStopLevel As Single, _
  ByVal oDP As CNSDPBase, _
  ByVal oIndicators As CIndicatorLibBase, _
  ByVal lEntryRec As Integer, _
  ByVal lEndRec As Integer, _
  ByVal bLong As Boolean, _
  ByVal aoPositions() As CPositionInfo)

        CalculateThreshold(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub


    ReadOnly Property StopLossType() As Boolean Implements INSStops.StopLossType
        Get
            Return mbStopLossType
        End Get
    End Property

    ReadOnly Property PriceBased() As Boolean Implements INSStops.PriceBased
        Get
            Return mbPriceBased
        End Get
    End Property

    Public Property UseClosePrice() As Boolean Implements INSStops.UseClosePrice
        Get
            Return mbUseClosePrice
        End Get
        Set(ByVal bNewValue As Boolean)
            mbUseClosePrice = bNewValue
        End Set
    End Property

    Public Property UseEntryPrice() As Boolean
        Get
            Return mbUseEntryPrice
        End Get
        Set(ByVal bNewValue As Boolean)
            mbUseEntryPrice = bNewValue
        End Set
    End Property
    Public Overridable ReadOnly Property UseEntryPriceEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' False in the base, where the positions passed to the overloads above are discarded.
    ''' </summary>
    Public Overridable ReadOnly Property PositionBased() As Boolean
        Get
            Return False
        End Get
    End Property

    Property Unit() As enuPriceUnit Implements INSStops.Unit
        Get
            Return mnUnit
        End Get
        Set(ByVal nNewValue As OTBase2010.enuPriceUnit)
            mnUnit = nNewValue
        End Set
    End Property

    Property EntryCalcOption() As INSStops.enuEntryCalcOptions Implements INSStops.EntryCalcOption
        Get
            Return mnEntryCalcOption
        End Get
        Set(ByVal nNewValue As INSStops.enuEntryCalcOptions)
            mnEntryCalcOption = nNewValue
        End Set
    End Property

    Property Term() As OTBase2010.enuTerm Implements INSStops.Term
        Get
            Return mnTerm
        End Get
        Set(ByVal nNewTerm As OTBase2010.enuTerm)
            mnTerm = nNewTerm
        End Set
    End Property

    ReadOnly Property TermUsed() As Boolean Implements INSStops.TermUsed
        Get
            TermUsed = mbTermUsed
        End Get
    End Property

    ReadOnly Property CalcOptionUsed() As Boolean Implements INSStops.CalcOptionUsed
        Get
            CalcOptionUsed = mbUseCalcOption
        End Get
    End Property

    ReadOnly Property ActiveOptionUsed() As Boolean Implements INSStops.ActiveOptionUsed
        Get
            ActiveOptionUsed = mbUseActiveOption
        End Get
    End Property

    Property Active() As Boolean Implements INSStops.Active
        Get
            Active = mbActive
        End Get
        Set(ByVal bNewValue As Boolean)
            mbActive = bNewValue
        End Set
    End Property

    Overridable ReadOnly Property HasThreshold() As Boolean
        Get
            Return mbHasThreshold
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property. The base reports every index, including out-of-range ones, as not
    ''' adjustable.
    ''' </summary>
    Default Overridable ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ParamAdjustable = False
        End Get
    End Property


    ''' <summary>
    ''' Calls the overload without positions, so an override of only the positions overload is never
    ''' reached from here. CType throws InvalidCastException for an interface object that does not
    ''' derive from the base class. The advisor arrays arrive ByRef but are passed on ByVal, so
    ''' element edits reach the caller while replacing a whole array does not.
    ''' </summary>
    Private Sub INSStops_CalculateExit( _
     ByVal bLong As Boolean, _
     ByVal oDP As OTBase2010.INSDP, _
     ByVal oIndicators As OTBase2010.INSIndicatorLib, _
     ByVal lEntryRec As Integer, _
     ByVal fEntryValue As Single, _
     ByVal bCloseThruStop As Boolean, _
     ByRef anLongAdvisor() As Short, _
     ByRef anShortAdvisor() As Short, _
     ByRef tExitInfo As OTBase2010.INSStops.TypeExitInfo) _
     Implements OTBase2010.INSStops.CalculateExit

        Call CalculateExit(bLong, CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub


    ''' <summary>
    ''' Implements INSStops.Plot under a different name and forwards to the overridable Plot after
    ''' the same casts.
    ''' </summary>
    Public Sub Plot1( _
 ByVal oDP As OTBase2010.INSDP, _
 ByVal oSignals As OTBase2010.IOTSignals, _
 ByVal oIndicators As OTBase2010.INSIndicatorLib, _
 ByVal oPlot As OTBase2010.IOTSystemPlot, _
 ByRef anLongAdvisor() As Short, _
 ByRef anShortAdvisor() As Short) _
Implements INSStops.Plot

        Call Plot(CType(oDP, CNSDPBase), CType(oSignals, CSignalsBase), CType(oIndicators, CIndicatorLibBase), CType(oPlot, CSystemPlotBase), anLongAdvisor, anShortAdvisor)
    End Sub

    ''' <summary>
    ''' fStopLevel stays ByRef along the whole chain, so the level an override writes reaches the
    ''' interface caller.
    ''' </summary>
    Private Sub INSStops_CalculateParam( _
     ByVal fEntryValue As Single, _
     ByRef fStopLevel As Single, _
     ByVal oDP As OTBase2010.INSDP, _
     ByVal oIndicators As OTBase2010.INSIndicatorLib, _
     ByVal lEntryRec As Integer, _
     ByVal lEndRec As Integer, _
     ByVal bLong As Boolean) _
     Implements OTBase2010.INSStops.CalculateParam

        Call CalculateParam(fEntryValue, fStopLevel, CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), lEntryRec, lEndRec, bLong)
    End Sub

    Public NotOverridable Overrides ReadOnly Property PlotType() As OTBase2010.enuPlotType
        Get
            Return OTBase2010.enuPlotType.enuPlotTypeStops
        End Get
    End Property

    ''' <summary>
    ''' Snaps a level to the nearest multiple of the tick size. For example, 101.37 with a tick of
    ''' 0.25 gives 405.48 ticks, CInt makes 405, and 405 × 0.25 = 101.25. CInt rounds halves to
    ''' even, so 101.125 (404.5 ticks) becomes 101.0.
    ''' </summary>
    Public Shared Function RoundLevel(ByVal fLevel As Single, ByVal dTickSize As Double) As Single

        ' A zero or negative tick size gives no grid, so the level is returned unrounded.
        If dTickSize <= 0 Then
            RoundLevel = fLevel
            Exit Function
        End If

        ' Keeps the tick count inside the Integer range that CInt can convert. As a VB literal,
        ' &H80000000 is the Integer minimum, and levels outside the range are returned unrounded.
        If fLevel / dTickSize >= &H7FFFFFFF Or _
         fLevel / dTickSize <= &H80000000 Then
            RoundLevel = fLevel
            Exit Function
        End If

        ' The quotient and product are computed in Double and then narrowed to the nearest Single.
        RoundLevel = CSng(CInt(fLevel / dTickSize) * dTickSize)

    End Function


End Class
