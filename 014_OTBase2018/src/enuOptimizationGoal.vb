''' <summary>
''' Qualitative goals for the indexer of the "optimization cell" for use by the optimizing strategy class
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("FBA5F39F-0F8F-41F0-AF7D-D517686B5D4D")> _
Public Enum enuOptimizationGoal

    ''' <summary>
    ''' maximize absolute equity growth resulting by trading an instrument or a portfolio over time
    ''' </summary>
    enuEndingEquity

    ''' <summary>
    ''' maximize average annual (or any other timeframe) returns and minimize average annual maximal
    ''' drawdown on equity for the instrument(portfolio) being traded
    ''' </summary>
    enuMaxAvgAnnualROI_AvgAnnualMDD

    ''' <summary>
    ''' maximize total net profit over time and minimize maximal drawdown on equity for the instrument(portfolio)
    ''' being traded
    ''' </summary>
    enuMaxTotalReturn_MDD
End Enum
