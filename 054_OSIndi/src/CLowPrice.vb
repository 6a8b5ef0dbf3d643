' Exposes each bar's low price as a price-based indicator with no parameters and one blue line
' named Low. The constructor registers the type, description, display slot and an empty parameter
' set with the base class, and the other members read those settings back through fields such as
' manLineColor. Plot draws the low array across all bars. GetEntryFilterData hands the low series
' back as both the long and the short filter. Each method catches only the exceptions that
' FilterNativeException accepts; any other exception passes to the caller.
Option Explicit On
Option Strict On

Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Headers for indicator functions
''' </summary>
Public NotInheritable Class CLowPrice
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Low Price", "LOW", "Low price of each bar")
        Call InitializeDisplaySettings(1, New String() {"Low"}, New Color() {Color.Blue})
        ' The count is zero and the arrays are empty, so there are no user parameters and no
        ' member here reads mafParamValue.
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub


#Region "Exposed Methods"

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROC As String = "CLowPrice.Plot()"

        Dim sNativeError As String = String.Empty

        Try

            With oDP
                ' Bars run from index 0 to NumRec - 1, and the line uses display slot 0, the only
                ' slot the constructor sets up.
                Call oPlot.PlotPriceIndicator(0, .NumRec - 1, oDP.ArrLow(), manLineColor(0), manLineStyle(0), manLineWidth(0))
            End With

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''	Allows user to verify user parameters
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROC As String = "CLowPrice.ValidParameters()"

        Dim sNativeError As String = String.Empty

        Try

            ' With no parameters there is nothing to check, so validation passes.
            Return True

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROC As String = "CLowPrice.GetEntryFilterData()"

        Dim bReturnCode As Boolean
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                ' Long and short both come from ArrLow and bSeperateArrays is False, so a caller
                ' gets one series for both sides. A caught exception leaves the Try without a
                ' Return, so the function then gives the Boolean default, False.
                afLongIndicator = oDP.ArrLow()
                afShortIndicator = oDP.ArrLow()

                bSeperateArrays = False

                bReturnCode = True
            End With

            Return bReturnCode

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function

#End Region

End Class
