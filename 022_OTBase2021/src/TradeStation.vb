''' <summary>
''' resParm is Nothing until it is assigned. The counters are Integers and the ratios are Singles.
''' </summary>
<System.Runtime.InteropServices.Guid("46D4AD06-6F68-47A2-8773-FAF68F1AD962")> _
Public Structure TypeSysStats
    Dim resParm() As Single         'Indivial Trade Values for Tradeviewers.
    Dim nl As Integer                   'Long number of Winning Trades.
    Dim pl As Integer                   'Cumulated Long profits.
    Dim lpp As Single                   'Long profit percent.
    Dim ns As Integer                   'Short number of Losing Trades.
    Dim ps As Integer                   'Cumulated Short profits.
    Dim spp As Single                   'Short profit percent.
    Dim fNet As Single                  'Net Profit Amount for system in PCD.
    Dim fAPR As Single                  'Compounded Annual Rate of Return
    Dim nDaysInMarket As Integer        'Bars in market for BT period (v4.88 & v4.2k 7/10/04)
    Dim fAvgPerTrade As Single          'Overall average profit per trade. (v4.85 + 7/19/04)
    ''' <summary>
    ''' Stored as a Short, so only whole percentages are held.
    ''' </summary>
    Dim nHitRate As Short               'Overall % successful trades.
    Dim nSigRate As Single              'Overall % successful signals. [v4.7 (3/26/02)]
    Dim dBTEndDate As Date              'BT run date for transition stats
End Structure

<System.Runtime.InteropServices.Guid("E2C21964-5164-4FEA-A8CD-3A1287D5DABF")> _
Public Structure TypeTradeCommissions
    ''' <summary>
    ''' Zero is enuCalculationMethodNet, so an unset structure uses the net method.
    ''' </summary>
    Dim nCalculationMethod As enuCalculationMethod 'enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure
