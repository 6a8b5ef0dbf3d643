' CStopBase is the base class for stop rules, which are profit-take or stop-loss exits used when a
' trading system is run. One of three InitializeStop overloads fills a set of protected flags, and
' the INSStops properties hand those flags back to callers. The calculation hooks are
' CalculateExit, CalculateParam, CalculateThreshold, Plot and GetPlotInfo. In the base class they
' do nothing or return 0, so a derived stop supplies the real logic by overriding them. The
' overloads that take aoPositions, and the private INSStops implementations, forward to these
' overridable members, so an override is reached through every entry point. Each body runs inside
' the same native-exception filter and logging block.
Option Explicit On

Public MustInherit Class CStopBase
    Inherits CPlottableBase
    Implements INSStops

    ''' <summary>
    ''' Every InitializeStop overload sets this price unit, and the Unit property can replace it at
    ''' any time.
    ''' </summary>
    Protected mnUnit As enuPriceUnit
    ''' <summary>
    ''' Every InitializeStop overload stores this option, and the EntryCalcOption property can
    ''' change it. The ...Used flags below say whether each option applies to the stop at all.
    ''' </summary>
    Protected mnEntryCalcOption As INSStops.enuEntryCalcOptions
    Protected mbStopLossType As Boolean 'false:ProfitTake true:StopLoss
    Protected mbPriceBased As Boolean
    Protected mbUseClosePrice As Boolean 'true:Close based false:High Low based
    ''' <summary>
    ''' No InitializeStop overload writes this flag. Only the UseEntryPrice setter does, so it stays
    ''' False on a new object until that setter is called.
    ''' </summary>
    Protected mbUseEntryPrice As Boolean

    Protected mnTerm As enuTerm
    ''' <summary>
    ''' This is True only after the overload that takes nTerm. The other two overloads set it to
    ''' False. The Term setter changes mnTerm but never touches this flag.
    ''' </summary>
    Protected mbTermUsed As Boolean
    Protected mbUseCalcOption As Boolean
    Protected mbUseActiveOption As Boolean
    ''' <summary>
    ''' Only the Active property writes this flag. Re-initialising the stop with any InitializeStop
    ''' overload leaves it as it was.
    ''' </summary>
    Protected mbActive As Boolean
    Protected mbHasThreshold As Boolean
    ''' <summary>
    ''' Only the ten-argument InitializeStop writes these two flags. The other overloads leave them
    ''' unchanged, which means False on a fresh object.
    ''' </summary>
    Protected mbAlwaysBelow As Boolean
    Protected mbAlwaysAbove As Boolean

    ''' <summary>
    ''' This is the only overload that accepts a term. It stores nTerm and marks the term as used.
    ''' The other overloads reset the term to medium.
    ''' </summary>
    Public Sub InitializeStop(bUseClosePrice As Boolean, bStopLossType As Boolean, nUnit As enuPriceUnit, nTerm As enuTerm, _
                            bUseCalcOption As Boolean, bPriceBased As Boolean, bUseActiveOption As Boolean, nEntryCalcOption As INSStops.enuEntryCalcOptions, _
                            bHasThreshold As Boolean)
        ' cMessage starts empty. It goes to FilterNativeException when an exception is filtered
        ' and is then appended to the logged stack text. Every member below follows this pattern.
        Dim cMessage As String = String.Empty
        Try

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

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            ' The Catch runs only if FilterNativeException returns True for the exception.
            ' Otherwise the exception keeps propagating to the caller. Because the filter runs
            ' before unwinding, GetExceptionPointers still describes the failing frame.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' This overload is for stops without a term. mbTermUsed becomes False, and mnTerm is fixed to
    ''' a known value so that Term never reads back whatever was stored before.
    ''' </summary>
    Public Sub InitializeStop(bUseClosePrice As Boolean, bStopLossType As Boolean, nUnit As enuPriceUnit, _
                            bUseCalcOption As Boolean, bPriceBased As Boolean, bUseActiveOption As Boolean, nEntryCalcOption As INSStops.enuEntryCalcOptions, _
                            bHasThreshold As Boolean)
        Dim cMessage As String = String.Empty
        Try
            mbUseClosePrice = bUseClosePrice
            mbStopLossType = bStopLossType
            mbPriceBased = bPriceBased
            mnUnit = nUnit
            mbTermUsed = False
            ' This is a fixed default only. Because mbTermUsed is False, TermUsed tells callers
            ' that this value is not a chosen setting.
            mnTerm = enuTerm.enuTermMedium
            mbUseCalcOption = bUseCalcOption
            mbUseActiveOption = bUseActiveOption
            mnEntryCalcOption = nEntryCalcOption
            mbHasThreshold = bHasThreshold

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' This overload is the same as the previous one, plus the AlwaysBelow and AlwaysAbove flags.
    ''' Both flags are stored exactly as given.
    ''' </summary>
    Public Sub InitializeStop(bUseClosePrice As Boolean, bStopLossType As Boolean, nUnit As enuPriceUnit, _
                            bUseCalcOption As Boolean, bPriceBased As Boolean, bUseActiveOption As Boolean, nEntryCalcOption As INSStops.enuEntryCalcOptions, _
                            bHasThreshold As Boolean, bAlwaysBelow As Boolean, bAlwaysAbove As Boolean)
        Dim cMessage As String = String.Empty
        Try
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
            mbAlwaysBelow = bAlwaysBelow
            mbAlwaysAbove = bAlwaysAbove

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the exit hook for a single position. In the base class the Try block is empty, so
    ''' tExitInfo returns to the caller exactly as it was passed in. A derived stop overrides this
    ''' to fill it. Note that the lEntryRec argument comes before fEntryValue.
    ''' </summary>
    Public Overridable Sub CalculateExit(ByVal bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
            ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        '***********************************************************************************************
        '* Purpose: This function returns information about the exit from a long or short trade. If the
        '*          position is long, the function first checks to see if the stop level was breached
        '*          during the current bar. If it was, the function will then calculate at what level
        '*          the stop is exited. If the position is short, the function first checks to see if the
        '*          stop level was penetrated. Depending on whether the level is gaped this function will
        '*          determine when the trade is exited and the exit price.
        '* Inputs:  fEntryValue = Price of position
        '*          bLong = True for long positions, False for short positions
        '*          oDP = Reference to the data points object.
        '*          lEntryRec = Entry record/data point number
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        ' The Try block is empty: nothing is computed, and the ByRef tExitInfo is not written.
        Try
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' This overload ignores aoPositions and passes the remaining arguments on. A derived stop that
    ''' needs the other open positions overrides this version itself.
    ''' </summary>
    Public Overridable Sub CalculateExit(ByVal bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, aoPositions() As CPositionInfo, ByRef tExitInfo As INSStops.TypeExitInfo)
        '***********************************************************************************************
        '* Purpose:       see main calculate function
        '* Inputs:  see main calculate function
        '*          aoPositions = Open positions for option which allows to take into account the active positions excepting the one which is checked for exit.
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        Try
            ' The call is virtual, so an override of the nine-argument CalculateExit in a derived
            ' class runs here too. A stop that overrides only the basic version is therefore
            ' reached through both signatures.
            CalculateExit(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the pre-run plotting hook. The base version draws nothing and leaves oPlot
    ''' untouched. The INSStops.Plot implementation, Plot1, routes interface calls here.
    ''' </summary>
    Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        '***********************************************************************************************
        '* Purpose: This function gets the curves which need to be displayed on the data plot before the
        '*          system is actually run. This is useful for tweaking the signals. This function should
        '*          be overrided if a certain stop wants to have its own curves plotted, prior to running
        '*          the system.
        '* Inputs:  oSignals = Reference to the signals object. This object allows access to the price
        '*          data.
        '*          oPlot = The plot object which contains all the curves.
        '* Output:  oPlot = Used to plot the stop levels
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        ' The Try block is empty, so the base class adds no curves.
        Try
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' This returns the number of curves it produced. The base class reports 0 and leaves all four
    ''' ByRef arrays exactly as the caller passed them, so callers must treat 0 as "no data in the
    ''' arrays".
    ''' </summary>
    Public Overridable Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, _
                ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        '***********************************************************************************************
        '* Purpose: This function should be overrided if the system wants to get indicator values (or any
        '*          curves) before any signals are run. Post run plotting is done using the function above
        '* Inputs:  Refer to the function above for inputs and outputs.
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        Try
            ' If a filtered exception is caught instead, the function ends without a Return, and
            ' VB then also yields 0.
            Return 0
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Function
    ''' <summary>
    ''' This hook fills the ByRef fStopLevel for the bars lEntryRec through lEndRec. The base
    ''' version writes nothing, so the caller's fStopLevel comes back unchanged.
    ''' </summary>
    Public Overridable Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        '***********************************************************************************************
        '* Purpose: This function calculates the stop level, without checking if the stop was hit, based
        '*          on user supplied parameter values and an entry bar from a certain data point in the
        '*          analysis.
        '* Inputs:  fEntryValue = Price of position
        '*          oDP = Reference to the data points object. This object allows access to price data
        '*          and support/resistance levels.
        '*          oIndicators = Reference to the indicator library object for stop calculations.
        '*          lEntryRec = Entry record number
        '*          lEndRec = End record number for calculation of the stop level
        '*          bLong = True for long positions, False for short positions
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        ' The Try block is empty, so fStopLevel keeps whatever value the caller passed in.
        Try
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' aoPositions is not used here. The call is forwarded so that a derived override of the basic
    ''' CalculateParam still handles this signature.
    ''' </summary>
    Public Overridable Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, aoPositions() As CPositionInfo)
        '***********************************************************************************************
        '* Purpose:       see main calculate function
        '* Inputs:  see main calculate function
        '*          aoPositions = Open positions for option which allows to take into account the active positions excepting the one which is checked for exit.
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        Try
            ' This dispatch is virtual, so it reaches the most-derived CalculateParam that has
            ' seven arguments.
            CalculateParam(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    ''' <summary>
    ''' This is the threshold counterpart of CalculateParam and takes the same arguments. In the
    ''' base class it leaves fStopLevel unchanged.
    ''' </summary>
    Public Overridable Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        '***********************************************************************************************
        '* Purpose:       This function calculates the thresholds thresholds as FIRST plotted on the prize chart.
        '* Inputs:  same as main function
        '* Returns: same as main function
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        ' The Try block is empty, so no threshold is written to fStopLevel.
        Try
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub
    Public Overridable Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, aoPositions() As CPositionInfo)
        '***********************************************************************************************
        '* Purpose:       see main calculate function
        '* Inputs:  see main calculate function
        '*          aoPositions = Open positions for option which allows to take into account the active positions excepting the one which is checked for exit.
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        Try
            ' aoPositions is dropped here, and the seven-argument CalculateThreshold is called
            ' virtually.
            CalculateThreshold(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' In this getter and the others like it, the catch path ends with no Return. The property then
    ''' yields its type's default value: False, 0, or the zero enum value.
    ''' </summary>
    Public ReadOnly Property StopLossType() As Boolean Implements INSStops.StopLossType
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbStopLossType
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property PriceBased() As Boolean Implements INSStops.PriceBased
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbPriceBased
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property AlwaysBelow() As Boolean Implements INSStops.AlwaysBelow
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbAlwaysBelow
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property AlwaysAbove() As Boolean Implements INSStops.AlwaysAbove
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbAlwaysAbove
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The setter has no Try block, so an exception raised while assigning is not logged here.
    ''' </summary>
    Public Property UseClosePrice() As Boolean Implements INSStops.UseClosePrice
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbUseClosePrice
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As Boolean)
            mbUseClosePrice = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only way to set mbUseEntryPrice. It is not part of INSStops, so it can be
    ''' reached only through a CStopBase reference.
    ''' </summary>
    Public Property UseEntryPrice() As Boolean
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbUseEntryPrice
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As Boolean)
            mbUseEntryPrice = value
        End Set
    End Property
    ''' <summary>
    ''' The base class returns False. A derived stop overrides this to True when it can make use of
    ''' UseEntryPrice.
    ''' </summary>
    Public Overridable ReadOnly Property UseEntryPriceEnabled() As Boolean
        Get
            Dim cMessage As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The base class returns False. A derived stop that overrides this returns True instead.
    ''' </summary>
    Public Overridable ReadOnly Property PositionBased() As Boolean
        Get
            Dim cMessage As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' A new unit assigned here replaces the one passed to InitializeStop and is kept until the
    ''' next InitializeStop call.
    ''' </summary>
    Public Property Unit() As enuPriceUnit Implements INSStops.Unit
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mnUnit
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As enuPriceUnit)
            mnUnit = value
        End Set
    End Property
    Public Property EntryCalcOption() As INSStops.enuEntryCalcOptions Implements INSStops.EntryCalcOption
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mnEntryCalcOption
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As INSStops.enuEntryCalcOptions)
            mnEntryCalcOption = value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores any term but leaves mbTermUsed alone. A stop set up without a term
    ''' therefore still reports TermUsed = False after this setter is called.
    ''' </summary>
    Public Property Term() As enuTerm Implements INSStops.Term
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mnTerm
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As enuTerm)
            mnTerm = value
        End Set
    End Property

    ''' <summary>
    ''' This reports True only when the term-taking InitializeStop overload was the last one called.
    ''' </summary>
    Public ReadOnly Property TermUsed() As Boolean Implements INSStops.TermUsed
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbTermUsed
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This reports the bUseCalcOption value from the last InitializeStop call. No setter exists,
    ''' so only re-initialising the stop can change it.
    ''' </summary>
    Public ReadOnly Property CalcOptionUsed() As Boolean Implements INSStops.CalcOptionUsed
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbUseCalcOption
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This reports the bUseActiveOption value from the last InitializeStop call. Like
    ''' CalcOptionUsed, it has no setter.
    ''' </summary>
    Public ReadOnly Property ActiveOptionUsed() As Boolean Implements INSStops.ActiveOptionUsed
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbUseActiveOption
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The value read and written here is the mbActive flag. No InitializeStop overload changes it,
    ''' so it keeps its value when the stop is re-initialised.
    ''' </summary>
    Public Property Active() As Boolean Implements INSStops.Active
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbActive
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
        Set(value As Boolean)
            mbActive = value
        End Set
    End Property
    ''' <summary>
    ''' This is overridable, so a derived stop can report a threshold whatever bHasThreshold was
    ''' passed to InitializeStop.
    ''' </summary>
    Public Overridable ReadOnly Property HasThreshold() As Boolean
        Get
            Dim cMessage As String = String.Empty
            Try
                Return mbHasThreshold
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so stop(i) reads it. The base class answers False for every
    ''' index, negative or out of range included. A derived stop overrides it to mark which
    ''' parameters are adjustable.
    ''' </summary>
    Default Public Overridable ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Dim cMessage As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This file has Option Strict off, so the interface-typed oDP and oIndicators are converted to
    ''' CNSDPBase and CIndicatorLibBase at run time when the overridable CalculateExit is called.
    ''' </summary>
    Private Sub INSStops_CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
            ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo) Implements INSStops.CalculateExit
        ' The call is virtual, so interface callers reach the derived override. The ByRef advisor
        ' arrays go to ByVal parameters, so the callee cannot replace the caller's array
        ' references.
        CalculateExit(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub

    ''' <summary>
    ''' This implements INSStops.Plot by calling the overridable Plot, converting the
    ''' interface-typed arguments at run time. Because Plot takes the advisor arrays ByVal, element
    ''' changes reach the caller but a new array assigned inside Plot does not.
    ''' </summary>
    Public Sub Plot1(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short) Implements INSStops.Plot
        Dim cMessage As String = String.Empty
        Try
            Me.Plot(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' This has no Try wrapper of its own. The overridable CalculateParam it calls is wrapped in
    ''' the base class, but an override might not be.
    ''' </summary>
    Private Sub INSStops_CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean) Implements INSStops.CalculateParam
        Me.CalculateParam(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub

    ''' <summary>
    ''' NotOverridable fixes the plot type for every class derived from CStopBase, so no stop can
    ''' report a different type.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Dim cMessage As String = String.Empty
            Try
                Return enuPlotType.enuPlotTypeStops
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This snaps a level to the nearest whole multiple of the tick size. The division is done in
    ''' Double. The product is returned as Single through an implicit narrowing conversion, which
    ''' Option Strict off allows.
    ''' </summary>
    Public Shared Function RoundLevel(ByVal fLevel As Single, ByVal dTickSize As Double) As Single
        '***********************************************************************************************
        '* Purpose: Rounds the level to the tick size level.
        '* Inputs:  fLevel = The result of calculation that needs to be rounded
        '*          dTickSize = The smallest value the value can fluctuate
        '* Outputs: Returns the rounded value
        '***********************************************************************************************
        Dim cMessage As String = String.Empty
        Try
            ' A zero or negative tick size gives no grid to round to. Returning the level
            ' unchanged also avoids dividing by zero.
            If dTickSize <= 0 Then
                Return fLevel
            End If
            ' CInt would overflow for a quotient outside the Int32 range, so such large levels are
            ' returned unrounded.
            If ((fLevel / dTickSize >= 2147483647) Or (fLevel / dTickSize <= -2147483648)) Then
                Return fLevel
            End If
            ' CInt rounds halves to even. For example, 101.37 with tick 0.25 gives 405.48, which
            ' rounds to 405, so the result is 101.25. But 100.125 gives exactly 400.5, which
            ' rounds to 400, so the result is 100.0, not 100.25.
            Return CInt(fLevel / dTickSize) * dTickSize
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), cMessage)
            ' When this catch path runs, the function ends without a Return and yields 0, not the
            ' input level.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & cMessage, False)
        End Try
    End Function
End Class
