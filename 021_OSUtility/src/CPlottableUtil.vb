' Moves a plottable's settings between the object and stored configuration. Line colours, styles
' and widths can come from display settings. Parameters, symbol, timeframe, heatmap or
' market-vision options and line styles are read from and written to an INI store. LoadPlottable
' and SavePlottable share key names and a section rule: a heatmap plot uses a section prefixed
' "Heatmap_" and a market-vision plot one prefixed "MarketVision_", with heatmap taking
' precedence. Colours are stored as Win32 colour integers and converted back with ColorTranslator,
' and every load falls back to a default when a key is absent.
Option Strict On
Option Explicit On

Public Class CPlottableUtil

    ''' <summary>
    ''' Applies per-line colour, style and width from display settings under the keys LineColor_n,
    ''' LineStyle_n and LineWidth_n for line index n. A missing entry keeps the plottable's default
    ''' colour and style, and the width falls back to 1.
    ''' </summary>
    Public Shared Sub LoadLineStyles(ByVal oPlottable As EldeLin.CPlottableBase, ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByVal sSection As String)
        Const cProc As String = "LoadLineStyles"
        Dim lLineIndex As Integer
        Dim sNativeExceptionMsg As String = String.Empty

        Try
            ' A Nothing plottable ends the call without error; with zero lines the loop does
            ' nothing.
            If oPlottable Is Nothing Then Exit Sub

            For lLineIndex = 0 To oPlottable.NumLines - 1
                ' The default colour is passed to the settings as a Win32 integer, and the integer
                ' that comes back is turned into a Color again, so colours are stored in that
                ' integer form.
                oPlottable.LineColor(lLineIndex) = System.Drawing.ColorTranslator.FromWin32(oDisplaySettings.LineColor(sSection, "LineColor_" & lLineIndex, System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColorDefault(lLineIndex))))
                oPlottable.LineStyle(lLineIndex) = oDisplaySettings.LineStyle(sSection, "LineStyle_" & lLineIndex, oPlottable.LineStyleDefault(lLineIndex))
                oPlottable.LineWidth(lLineIndex) = oDisplaySettings.LineWidth(sSection, "LineWidth_" & lLineIndex, CShort(1))
            Next
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads settings written by SavePlottable into the plottable. bSetParameters and
    ''' bSetLineStyles choose whether parameters and line styles are read, and bForChart chooses
    ''' where the heatmap and market-vision flags come from.
    ''' </summary>
    Public Shared Sub LoadPlottable(ByVal oPlottable As EldeLin.CPlottableBase, ByVal bSetParameters As Boolean, ByVal bSetLineStyles As Boolean, ByVal oIni As CIni, ByVal sSection As String, ByVal bForChart As Boolean)
        Const cProc As String = "LoadPlottable"
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As EldeLin.enuSymbolType
        Dim lParamIndex As Integer, lLineIndex As Integer
        Dim bIsHeatMap As Boolean, bIsMarketVision As Boolean
        Dim sNativeExceptionMsg As String = String.Empty

        Try
            If bForChart Then
                ' For a chart, a flag counts as set when either the plain section or its prefixed
                ' section says so. For example, with section "Chart1", HeatMap=True in
                ' "HeatMap_Chart1" is enough even if "Chart1" holds False.
                bIsHeatMap = oIni.LoadData(sSection, "HeatMap", False) OrElse oIni.LoadData("HeatMap_" & sSection, "HeatMap", False)
                bIsMarketVision = oIni.LoadData(sSection, "MarketVision", False) OrElse oIni.LoadData("MarketVision_" & sSection, "MarketVision", False)
            Else
                ' Otherwise the flags already on the plottable decide.
                bIsHeatMap = oPlottable.HeatMap
                bIsMarketVision = oPlottable.MarketVision
            End If
            ' Heatmap wins when both flags are set. From here on every key is read from the
            ' prefixed section, so "Chart1" becomes "Heatmap_Chart1".
            If bIsHeatMap Then
                sSection = "Heatmap_" & sSection
            ElseIf bIsMarketVision Then
                sSection = "MarketVision_" & sSection
            End If

            oPlottable.RightClickGraph = oIni.LoadData(sSection, "RightClickGraph", False)

            If bSetParameters Then
                For lParamIndex = 0 To oPlottable.NumParameters - 1
                    If oPlottable.ParameterType(lParamIndex) = EldeLin.enuParamType.enuParamTypeString Then
                        ' Each parameter's current value is the default, so a missing Param_n key
                        ' leaves that parameter unchanged. String parameters use the string
                        ' accessor; all others use the numeric one.
                        oPlottable.ParameterValueString(lParamIndex) = oIni.LoadData(sSection, "Param_" & lParamIndex, oPlottable.ParameterValueString(lParamIndex))
                    Else
                        oPlottable.ParameterValue(lParamIndex) = oIni.LoadData(sSection, "Param_" & lParamIndex, oPlottable.ParameterValue(lParamIndex))
                    End If
                Next

                sSymbol = oIni.LoadData(sSection, "ParamSymbol", "")
                sCountry = oIni.LoadData(sSection, "ParamCountry", "")
                sExchange = oIni.LoadData(sSection, "ParamExchange", "")
                ' The symbol type is stored as an integer and cast back, and becomes
                ' enuSymbolTypeNotSet when absent. The four symbol values are applied together
                ' through SetSymbol.
                nSymbolType = CType(oIni.LoadData(sSection, "ParamSymbolType", CInt(EldeLin.enuSymbolType.enuSymbolTypeNotSet)), EldeLin.enuSymbolType)
                oPlottable.SetSymbol(sSymbol, sCountry, sExchange, nSymbolType)
                ' A missing timeframe loads as 0, and a missing method loads as enuUsePreviousBar.
                oPlottable.SetTimeframe(oIni.LoadData(sSection, "ParamTimeframe", 0))
                oPlottable.SetTimeframeMethod(CType(oIni.LoadData(sSection, "ParamTimeframeMethod", CInt(EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar)), EldeLin.enuHigherTimeframesMethod))

            End If

            If bIsHeatMap = True Then
                ' MakeHeatmap runs before the heatmap properties are assigned. Missing values
                ' default to parameter index 0, a range of 0 to 100 in steps of 10, and red,
                ' yellow and green colours.
                oPlottable.MakeHeatmap()
                oPlottable.HeatmapParameterIndex = oIni.LoadData(sSection, "HeatmapIndex", 0)
                ' The bounds are read as Double and narrowed to Single.
                oPlottable.HeatmapParameterMinimum = CSng(oIni.LoadData(sSection, "HeatmapMin", CDbl(0)))
                oPlottable.HeatmapParameterMaximum = CSng(oIni.LoadData(sSection, "HeatmapMax", CDbl(100)))
                oPlottable.HeatmapParameterIncrement = CSng(oIni.LoadData(sSection, "HeatmapInc", CDbl(10)))
                oPlottable.HeatmapLowColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Red)))
                oPlottable.HeatmapMiddleColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Yellow)))
                oPlottable.HeatmapHighColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Green)))
            ElseIf bIsMarketVision = True Then
                ' Market vision defaults to equal-size bins over 0 to 100, 5 bins and custom edges
                ' "0, 20, 80, 100". It shares the heatmap colour properties, but its default
                ' middle colour is white instead of yellow.
                oPlottable.MakeMarketVision()
                oPlottable.MTVBinMethod = CType(oIni.LoadData(sSection, "MTVBinMethod", CInt(EldeLin.enuMTVisionBinMethod.enuEqualSize)), EldeLin.enuMTVisionBinMethod)
                oPlottable.MTVBinMinimum = CType(oIni.LoadData(sSection, "MTVBinLow", CDbl(0)), Single)
                oPlottable.MTVBinMaximum = CType(oIni.LoadData(sSection, "MTVBinHigh", CDbl(100)), Single)
                oPlottable.MTVBinNumbers = oIni.LoadData(sSection, "MTVBinNumbers", 5)
                oPlottable.MTVBinCustom = oIni.LoadData(sSection, "MTVBinCustom", "0, 20, 80, 100")
                oPlottable.HeatmapLowColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Red)))
                oPlottable.HeatmapMiddleColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.White)))
                oPlottable.HeatmapHighColor = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Green)))

            End If

            If bSetLineStyles Then
                For lLineIndex = 0 To oPlottable.NumLines - 1
                    oPlottable.LineColor(lLineIndex) = System.Drawing.ColorTranslator.FromWin32(oIni.LoadData(sSection, "LineColor_" & lLineIndex, System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColorDefault(lLineIndex))))
                    ' The line style is stored as an integer and cast back to enuLineStyle; the
                    ' width defaults to 1 when absent.
                    oPlottable.LineStyle(lLineIndex) = CType(oIni.LoadData(sSection, "LineStyle_" & lLineIndex, CInt(oPlottable.LineStyleDefault(lLineIndex))), EldeLin.enuLineStyle)
                    oPlottable.LineWidth(lLineIndex) = oIni.LoadData(sSection, "LineWidth_" & lLineIndex, CShort(1))
                Next
            End If
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the plottable's settings to the INI store in the layout LoadPlottable reads.
    ''' sBaseSection keeps the unprefixed name so the flags in the other prefixed sections can be
    ''' cleared.
    ''' </summary>
    Public Shared Sub SavePlottable(ByVal oPlottable As EldeLin.CPlottableBase, ByVal bSaveParameters As Boolean, ByVal bSaveLineStyles As Boolean, ByVal oIni As CIni, ByVal sSection As String)
        Const cProc As String = "SavePlottable"
        Dim lParamIndex As Integer, lLineIndex As Integer
        Dim sNativeExceptionMsg As String = String.Empty
        Dim sBaseSection As String = sSection

        Try
            ' Same section rule as loading: heatmap is checked first, then market vision. For
            ' example, "Chart1" becomes "MarketVision_Chart1" for a market-vision plot.
            If oPlottable.HeatMap Then
                sSection = "Heatmap_" & sSection
            ElseIf oPlottable.MarketVision Then
                sSection = "MarketVision_" & sSection
            End If

            ' RightClickGraph is written whatever the save flags are.
            oIni.SaveData(sSection, "RightClickGraph", oPlottable.RightClickGraph)
            If bSaveParameters Then
                For lParamIndex = 0 To oPlottable.NumParameters - 1
                    If oPlottable.ParameterType(lParamIndex) = EldeLin.enuParamType.enuParamTypeString Then
                        oIni.SaveData(sSection, "Param_" & lParamIndex, oPlottable.ParameterValueString(lParamIndex))
                    Else
                        oIni.SaveData(sSection, "Param_" & lParamIndex, oPlottable.ParameterValue(lParamIndex))
                    End If
                Next
                oIni.SaveData(sSection, "ParamSymbol", oPlottable.Symbol)
                oIni.SaveData(sSection, "ParamCountry", oPlottable.Country)
                oIni.SaveData(sSection, "ParamExchange", oPlottable.Exchange)
                oIni.SaveData(sSection, "ParamSymbolType", CInt(oPlottable.SymbolType))
                oIni.SaveData(sSection, "ParamTimeframe", oPlottable.Timeframe)
                oIni.SaveData(sSection, "ParamTimeframeMethod", CInt(oPlottable.TimeframeMethod))
            End If

            'the HeatMap attribute needs to be saved regardless of parameters being saved or not
            oIni.SaveData(sSection, "HeatMap", oPlottable.HeatMap)
            ' For a plot that is not a heatmap, False is also written to the Heatmap_ section of
            ' the base name, so a flag left there by an earlier heatmap save does not survive. For
            ' a plain plot of "Chart1", HeatMap becomes False in both "Chart1" and
            ' "Heatmap_Chart1".
            If oPlottable.HeatMap = False Then
                oIni.SaveData("Heatmap_" & sBaseSection, "HeatMap", False)
            End If

            ' The MarketVision flag follows the same pattern. For a heatmap plot of "Chart1", this
            ' writes MarketVision=False into both "Heatmap_Chart1" and "MarketVision_Chart1".
            oIni.SaveData(sSection, "MarketVision", oPlottable.MarketVision)
            If oPlottable.MarketVision = False Then
                oIni.SaveData("MarketVision_" & sBaseSection, "MarketVision", False)
            End If

            ' Only the active mode's options are written; the other mode's keys keep whatever
            ' values they already had.
            If oPlottable.HeatMap = True Then
                oIni.SaveData(sSection, "HeatmapIndex", oPlottable.HeatmapParameterIndex)
                oIni.SaveData(sSection, "HeatmapMin", oPlottable.HeatmapParameterMinimum)
                oIni.SaveData(sSection, "HeatmapMax", oPlottable.HeatmapParameterMaximum)
                oIni.SaveData(sSection, "HeatmapInc", oPlottable.HeatmapParameterIncrement)
                oIni.SaveData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapLowColor))
                oIni.SaveData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapMiddleColor))
                oIni.SaveData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapHighColor))
            ElseIf oPlottable.MarketVision = True Then
                oIni.SaveData(sSection, "MTVBinMethod", CInt(oPlottable.MTVBinMethod))
                oIni.SaveData(sSection, "MTVBinLow", oPlottable.MTVBinMinimum)
                oIni.SaveData(sSection, "MTVBinHigh", oPlottable.MTVBinMaximum)
                oIni.SaveData(sSection, "MTVBinNumbers", oPlottable.MTVBinNumbers)
                oIni.SaveData(sSection, "MTVBinCustom", oPlottable.MTVBinCustom)
                ' Market vision writes the same three colour keys as the heatmap, so both modes
                ' store HeatmapLowColor, HeatmapMiddleColor and HeatmapHighColor, each in its own
                ' section.
                oIni.SaveData(sSection, "HeatmapLowColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapLowColor))
                oIni.SaveData(sSection, "HeatmapMiddleColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapMiddleColor))
                oIni.SaveData(sSection, "HeatmapHighColor", System.Drawing.ColorTranslator.ToWin32(oPlottable.HeatmapHighColor))
            End If

            If bSaveLineStyles Then
                For lLineIndex = 0 To oPlottable.NumLines - 1
                    oIni.SaveData(sSection, "LineColor_" & lLineIndex, System.Drawing.ColorTranslator.ToWin32(oPlottable.LineColor(lLineIndex)))
                    oIni.SaveData(sSection, "LineStyle_" & lLineIndex, CInt(oPlottable.LineStyle(lLineIndex)))
                    ' The width is widened to Integer for storage, and LoadPlottable reads it back
                    ' with a Short default of 1.
                    oIni.SaveData(sSection, "LineWidth_" & lLineIndex, CInt(oPlottable.LineWidth(lLineIndex)))
                Next
            End If
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Sub

End Class
