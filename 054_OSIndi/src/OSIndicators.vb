''' <summary>
''' Defines a stochastic oscillator indicator for the EldeLin indicator framework, and a holder for
''' per-date upper and lower level data read from a database. The indicator's constructor registers
''' its two lines and three integer parameters with the base class. Plot, GetEntryFilterData and
''' GetCustomScale each call oIndicators.indStochastic on the data provider's high, low and close
''' arrays with the current parameter values. They then draw the lines, hand back %K, or return the
''' shared min/max scale arrays, and ValidParameters checks those parameter values. CSWLevelData is
''' built only through CreateSWLevelData, which confirms the symbol in the Symbols table before
''' LoadData reads that symbol's own table into parallel arrays read through indexed properties.
''' </summary>
Public NotInheritable Class CStochastics
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Stochastics", "STO", "Stochastic oscillator %K and %D")
		Call InitializeDisplaySettings(2, New String() {"%K", "%D"}, New Color() {Color.Blue, Color.Red})
		' Parameter order fixes the index used everywhere else: mafParamValue(0) is KPeriods, (1)
		' is KSPeriods and (2) is DPeriods. Their defaults of 14, 3 and 3 pass every check in
		' ValidParameters.
		Call InitializeParameters(3, New String() {"KPeriods", "KSPeriods", "DPeriods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 3, 3})
		' Display minimums of 2 match the lower limit that ValidParameters enforces; maximums are
		' 200 for KPeriods and 50 for the other two.
		Call InitializeParameterDisplaySettings(New Single() {2, 2, 2}, New Single() {200, 50, 50})
		' Optimization uses the same bounds as the display settings, with a step of 1 and all
		' three parameters enabled.
		Call InitializeOptimization(New Single() {2, 2, 2}, New Single() {200, 50, 50}, New Single() {1, 1, 1}, New Boolean() {True, True, True})
	End Sub

	''' <summary>
	''' Computes %K and %D, draws both against one shared vertical range, then overlays a fixed
	''' scale. If indStochastic returns False, nothing is drawn and no error is raised.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		Dim sNATStackTrace As String = String.Empty
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim afClose() As Single

		Dim afPercentK() As Single
		Dim afPercentD() As Single
		Dim afMinArray() As Single
		Dim afMaxArray() As Single

		Try
			' An upper bound of 3 in VB gives four elements (indexes 0 to 3), matching the count
			' of 4 passed to PlotFullScaleCustom.
			Dim afScaleValues(3) As Single
			Dim asScaleLabels(3) As String

			With oDP
				afHigh = .ArrHigh()
				afLow = .ArrLow()
				afClose = .ArrClose()

				' Parameters are stored as Single, so CInt rounds them, e.g. 14.6 becomes 15. %K
				' and %D are filled through the last two arguments.
				If oIndicators.indStochastic(0, .NumRec, afHigh, afLow, afClose, CInt(Me.mafParamValue(0)), CInt(Me.mafParamValue(1)), CInt(Me.mafParamValue(2)), afPercentK, afPercentD) Then

					' Min and max are taken across both series together, so the two lines are
					' plotted against the same range. The same pair also feeds the scale call
					' below.
					afMinArray = oIndicators.indMinArray(0, .NumRec, afPercentK, afPercentD)
					afMaxArray = oIndicators.indMaxArray(0, .NumRec, afPercentK, afPercentD)

					' Plots from bar 0 through the last bar, NumRec - 1. Line slot 0 belongs to %K
					' and slot 1 to %D, following the order given to InitializeDisplaySettings.
					oPlot.PlotFullIndicator(0, .NumRec - 1, afPercentK, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afMinArray, afMaxArray)
					oPlot.PlotFullIndicator(0, .NumRec - 1, afPercentD, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1), afMinArray, afMaxArray)

					' Fixed scale marks at 0, 20, 80 and 100, listed low to high, with each label
					' at the same index as its value.
					afScaleValues(3) = 100
					afScaleValues(2) = 80
					afScaleValues(1) = 20
					afScaleValues(0) = 0
					asScaleLabels(3) = "100"
					asScaleLabels(2) = "80"
					asScaleLabels(1) = "20"
					asScaleLabels(0) = "0"
					oPlot.PlotFullScaleCustom(4, afScaleValues, asScaleLabels, afMinArray, afMaxArray, False, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))
				End If
			End With

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
			'keep this until we turn off the NAT filters and migrate error handling to managed handling only
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
		End Try

	End Sub

	''' <summary>
	''' Checks run in order, and the first failure sets sErrorDescription and leaves through Exit
	''' Function, so the result stays at its default False. True is set only when every check
	''' passes. A caught exception also yields False, with the message left as the caller passed it.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNATStackTrace As String = String.Empty

		Try
			If Me.mafParamValue(0) < 2 Then
				sErrorDescription = "KPeriods cannot be less than two (2)."
				Exit Function
			End If

			If Me.mafParamValue(1) < 2 Then
				sErrorDescription = "KSPeriods cannot be less than two (2)."
				Exit Function
			End If

			If Me.mafParamValue(2) < 2 Then
				sErrorDescription = "DPeriods cannot be less than two (2)."
				Exit Function
			End If

			' Together with the next check, this requires KSPeriods to be strictly below KPeriods.
			' With KPeriods 14, a KSPeriods of 14 stops here, 20 fails on the next check, and 3
			' passes. DPeriods is not compared with either.
			If Me.mafParamValue(0) - Me.mafParamValue(1) = 0 Then
				sErrorDescription = "KPeriods and KSPeriods cannot equal each other."
				Exit Function
			End If

			If Me.mafParamValue(1) > Me.mafParamValue(0) Then
				sErrorDescription = "KSPeriods cannot be greater then KPeriods."
				Exit Function
			End If


			ValidParameters = True

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
			'keep this until we turn off the NAT filters and migrate error handling to managed handling only
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
		End Try

	End Function

	''' <summary>
	''' Hands the entry filter %K only: the same array is returned as both the long and the short
	''' indicator, and %D is discarded.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim sNATStackTrace As String = String.Empty
		Dim afPercentD() As Single
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim afClose() As Single

		Try
			With oDP
				afHigh = .ArrHigh()
				afLow = .ArrLow()
				afClose = .ArrClose()

				GetEntryFilterData = oIndicators.indStochastic(0, .NumRec, afHigh, afLow, afClose, CInt(Me.mafParamValue(0)), CInt(Me.mafParamValue(1)), CInt(Me.mafParamValue(2)), afLongIndicator, afPercentD)
				If GetEntryFilterData = True Then
					' Assigns the array reference, so both ByRef outputs refer to one array; a
					' change made through one is seen through the other.
					afShortIndicator = afLongIndicator
				End If

				' Set even when indStochastic fails, telling the caller that the two outputs are
				' not distinct series.
				bSeperateArrays = False
			End With

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
			'keep this until we turn off the NAT filters and migrate error handling to managed handling only
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
		End Try

	End Function

	''' <summary>
	''' Returns the same shared min/max arrays that Plot computes, for callers that need the scale
	''' without drawing.
	''' </summary>
	Public Overrides Function GetCustomScale(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afMin() As Single, ByRef afMax() As Single) As Boolean
		Dim afPercentK() As Single, afPercentD() As Single
		Dim sNATStackTrace As String = String.Empty
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim afClose() As Single

		Try
			With oDP
				afHigh = .ArrHigh()
				afLow = .ArrLow()
				afClose = .ArrClose()

				If oIndicators.indStochastic(0, .NumRec, afHigh, afLow, afClose, CInt(Me.mafParamValue(0)), CInt(Me.mafParamValue(1)), CInt(Me.mafParamValue(2)), afPercentK, afPercentD) = False Then
					GetCustomScale = False
					' Jumps past the min/max step to the label at the end, leaving afMin and afMax
					' untouched.
					GoTo CloseMeanAndExit
				End If

				afMin = oIndicators.indMinArray(0, .NumRec, afPercentK, afPercentD)
				afMax = oIndicators.indMaxArray(0, .NumRec, afPercentK, afPercentD)
			End With

			' Reached only when both arrays were built; an exception caught above leaves the
			' result False.
			GetCustomScale = True

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
			'keep this until we turn off the NAT filters and migrate error handling to managed handling only
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
		End Try

CloseMeanAndExit:

	End Function
End Class
''' <summary>
''' Holds, for one symbol, a date-ordered series of upper and lower levels, each with its own flag.
''' Instances come only from CreateSWLevelData because the constructor is private.
''' </summary>
Public Class CSWLevelData

    ''' <summary>
    ''' Symbol name as stored in the Symbols table. It also names the table LoadData reads, so it
    ''' must be set before LoadData runs.
    ''' </summary>
    Private msSymbol As String
    ''' <summary>
    ''' Count of rows loaded; after LoadData, each of the five arrays holds exactly this many
    ''' elements.
    ''' </summary>
    Private mnRecs As Integer
    ''' <summary>
    ''' madDate through mafLowerLvl are parallel arrays: index i of each describes the same row.
    ''' </summary>
    Private madDate() As Date
    Private mabUsesUpperLvl() As Boolean
    Private mafUpperLvl() As Single
    Private mabUsesLowerLvl() As Boolean
    Private mafLowerLvl() As Single

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing when no Symbols row matches or when an exception is caught; otherwise it
    ''' returns a loaded instance.
    ''' </summary>
    Public Shared Function CreateSWLevelData(ByVal oConn As OSUtility.CADOConnection, ByVal sSymbol As String) As CSWLevelData
        Dim sNATStackTrace As String = String.Empty

        Try
            Dim olrs As System.Data.OleDb.OleDbDataReader
            Dim ssql As String
            Dim osd As CSWLevelData = Nothing

            ' Double quotes inside the symbol are doubled so the value stays one quoted literal,
            ' e.g. A"B becomes "A""B".
            ssql = "SELECT [Symbols].[Symbol] FROM [Symbols] WHERE ((([Symbols].[Symbol])=""" + Replace(sSymbol, """", """""") + """));"
            olrs = oConn.GetDataReader(ssql)
            If olrs.Read = True Then
                osd = New CSWLevelData
                ' The name is taken from the row, not the argument, so later table lookups use the
                ' stored spelling.
                osd.msSymbol = olrs.GetString(olrs.GetOrdinal("Symbol"))
            End If
            ' The reader is closed before LoadData opens its own reader on the same connection.
            olrs.Close()
            If osd IsNot Nothing Then osd.LoadData(oConn)

            CreateSWLevelData = osd

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
            'keep this until we turn off the NAT filters and migrate error handling to managed handling only
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads rows in Date order into arrays that grow in blocks of 100 and are trimmed to the exact
    ''' count at the end. A second call restarts at index 0 and replaces the earlier data.
    ''' </summary>
    Public Sub LoadData(ByVal oConn As OSUtility.CADOConnection)
        Dim sNATStackTrace As String = String.Empty

        Try
            Dim olrs As System.Data.OleDb.OleDbDataReader
            Dim ssql As String
            Dim conGrowSize As Integer

            ' The table name is the symbol itself, wrapped in brackets so that names with spaces
            ' or punctuation still form one identifier.
            ssql = "SELECT [" + Symbol + "].* FROM [" + Symbol + "] ORDER BY [" + Symbol + "].[Date];"
            olrs = oConn.GetDataReader(ssql)

            conGrowSize = 100
            mnRecs = 0
            ' Preserve keeps any contents from an earlier load, but the row counter restarting at
            ' 0 overwrites them.
            ReDim Preserve Me.madDate(conGrowSize - 1)
            ReDim Preserve Me.mabUsesUpperLvl(conGrowSize - 1)
            ReDim Preserve Me.mafUpperLvl(conGrowSize - 1)
            ReDim Preserve Me.mabUsesLowerLvl(conGrowSize - 1)
            ReDim Preserve Me.mafLowerLvl(conGrowSize - 1)

            Try
                While olrs.Read
                    madDate(mnRecs) = olrs.GetDateTime(olrs.GetOrdinal("Date"))
                    mabUsesUpperLvl(mnRecs) = olrs.GetBoolean(olrs.GetOrdinal("UpLevelIsNumeric"))
                    ' Levels are read as 32-bit integers and widened to Single on assignment.
                    mafUpperLvl(mnRecs) = olrs.GetInt32(olrs.GetOrdinal("UpLevel"))
                    mabUsesLowerLvl(mnRecs) = olrs.GetBoolean(olrs.GetOrdinal("DownlevelIsNumeric"))
                    mafLowerLvl(mnRecs) = olrs.GetInt32(olrs.GetOrdinal("Downlevel"))
                    mnRecs += 1
                    ' Grows the arrays when they are full. With 250 rows they grow to 200 after
                    ' row 100 and to 300 after row 200, and the trim below then cuts them to 250.
                    If mnRecs = conGrowSize Then
                        conGrowSize += 100
                        ReDim Preserve Me.madDate(conGrowSize - 1)
                        ReDim Preserve Me.mabUsesUpperLvl(conGrowSize - 1)
                        ReDim Preserve Me.mafUpperLvl(conGrowSize - 1)
                        ReDim Preserve Me.mabUsesLowerLvl(conGrowSize - 1)
                        ReDim Preserve Me.mafLowerLvl(conGrowSize - 1)
                    End If
                End While

                ' Trims each array to mnRecs elements; with no rows the bound is -1, which gives
                ' empty arrays.
                ReDim Preserve Me.madDate(mnRecs - 1)
                ReDim Preserve Me.mabUsesUpperLvl(mnRecs - 1)
                ReDim Preserve Me.mafUpperLvl(mnRecs - 1)
                ReDim Preserve Me.mabUsesLowerLvl(mnRecs - 1)
                ReDim Preserve Me.mafLowerLvl(mnRecs - 1)

            Finally
                ' Runs even if a read throws, so the reader is closed before the exception leaves
                ' this block.
                olrs.Close()
            End Try

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
            'keep this until we turn off the NAT filters and migrate error handling to managed handling only
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
        End Try

    End Sub

    Public ReadOnly Property Symbol() As String
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                Symbol = msSymbol

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property NumRecs() As Integer
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                NumRecs = mnRecs

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Default property, so an instance can be indexed directly; e.g. oData(0) is the first and
    ''' earliest date, since rows load in Date order.
    ''' </summary>
    Default Public ReadOnly Property [Date](ByVal nIndex As Integer) As Date
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                [Date] = madDate(nIndex)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Flag read from the UpLevelIsNumeric column for the row at nIndex.
    ''' </summary>
    Public ReadOnly Property UsesUpperLvl(ByVal nIndex As Integer) As Boolean
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                UsesUpperLvl = mabUsesUpperLvl(nIndex)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Returns a copy, so callers can change the returned array without altering the stored levels;
    ''' ArrLowerLvl does the same.
    ''' </summary>
    Public ReadOnly Property ArrUpperLvl() As Single()
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                ArrUpperLvl = CType(mafUpperLvl.Clone, Single())

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' The index must lie in 0 to NumRecs - 1, and each value lines up with the Date at the same
    ''' index.
    ''' </summary>
    Public ReadOnly Property UpperLvl(ByVal nIndex As Integer) As Single
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                UpperLvl = mafUpperLvl(nIndex)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property ArrLowerLvl() As Single()
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                ArrLowerLvl = CType(mafLowerLvl.Clone, Single())

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property LowerLvl(ByVal nIndex As Integer) As Single
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                LowerLvl = mafLowerLvl(nIndex)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Flag read from the DownlevelIsNumeric column for the row at nIndex.
    ''' </summary>
    Public ReadOnly Property UsesLowerLvl(ByVal nIndex As Integer) As Boolean
        Get
            Dim sNATStackTrace As String = String.Empty

            Try
                UsesLowerLvl = mabUsesLowerLvl(nIndex)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATStackTrace)
                'keep this until we turn off the NAT filters and migrate error handling to managed handling only
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATStackTrace, False)
            End Try

        End Get

    End Property
End Class
