Imports System.Collections.Concurrent
Imports System.Threading

''' <summary>
''' Types shared by the strategy-block indicators (GA Value, GA Rules, CB Score, NN Score).
''' </summary>
Friend Module modTypes

    ''' <summary>
    ''' The GA Signals block's statistics as GA Value names them. The values are the block's statistic
    ''' numbers, the positions in GA Value's "Statistic" list. The block scales fitness, profit per trade,
    ''' APR, hit rate, profit vs. excursion and bars in trade by 100 (the first six members here), the
    ''' standard deviation by 1000 and the two risk ratios by 100000.
    ''' </summary>
    Friend Enum enuGASignalsStatistic
        Average = 0
        ProfitPerTrade = 1
        APR = 2
        Median = 3
        SignalNoise = 4
        SignalVsWildersRisk = 5
        MinimumInTrade = 6
        MaximumInTrade = 7
        StandardDeviation = 10
    End Enum

    ''' <summary>
    ''' One lock per strategy file (by full path), shared by every indicator that loads a block from it,
    ''' so two indicators never load the same file at once.
    ''' </summary>
    Friend gcolLocks As New ConcurrentDictionary(Of String, ReaderWriterLockSlim)

End Module
