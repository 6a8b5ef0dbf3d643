' Fills a TypeGALookup in one call by copying each of the constructor's 29 arguments into the
' field of the same name, with each filter passed as a Boolean switch followed by its threshold.
Option Strict On
Option Explicit On

Partial Public Class CGeneticAlgorithm

   Partial Public Structure TypeGALookup

      ''' <summary>
      ''' A lookup with each filter's switch and threshold, in the order the GA Signals block
      ''' reads and writes them, then the automatic adjustment, its metric and the desired number
      ''' of signals.
      ''' </summary>
      Public Sub New(ByVal bMinAPR As Boolean, ByVal fMinAPR As Single, ByVal bMinPPT As Boolean, ByVal fMinPPT As Single, _
                     ByVal bMinHitRate As Boolean, ByVal fMinHitRate As Single, ByVal bMinHits As Boolean, ByVal nMinHits As Integer, _
                     ByVal bMaxDeviation As Boolean, ByVal fMaxDeviation As Single, ByVal bMinSNR As Boolean, ByVal fMinSNR As Single, _
                     ByVal bMinWildersRisk As Boolean, ByVal fMinWildersRisk As Single, ByVal bMinExcursion As Boolean, ByVal fMinExcursion As Single, _
                     ByVal bMinBarsInTrade As Boolean, ByVal fMinBarsInTrade As Single, ByVal bMaxBarsInTrade As Boolean, ByVal fMaxBarsInTrade As Single, _
                     ByVal bMinNumActiveGenes As Boolean, ByVal nMinNumActiveGenes As Integer, ByVal bMaxNumActiveGenes As Boolean, ByVal nMaxNumActiveGenes As Integer, _
                     ByVal bMinUniqueness As Boolean, ByVal fMinUniqueness As Single, _
                     ByVal bAutomaticAdjustment As Boolean, ByVal nAutomaticMetric As CGeneticAlgorithm.enuGALookupType, ByVal fDesiredSignals As Single)
         ' Each parameter has its field's name, so the Me. qualifier is needed; without it the
         ' parameter would be assigned to itself and the field would keep its default.
         Me.bMinAPR = bMinAPR
         Me.fMinAPR = fMinAPR
         Me.bMinPPT = bMinPPT
         Me.fMinPPT = fMinPPT
         Me.bMinHitRate = bMinHitRate
         Me.fMinHitRate = fMinHitRate
         Me.bMinHits = bMinHits
         ' Hit counts and active-gene counts are whole numbers, so these thresholds are Integer,
         ' while the other thresholds are Single.
         Me.nMinHits = nMinHits
         Me.bMaxDeviation = bMaxDeviation
         Me.fMaxDeviation = fMaxDeviation
         Me.bMinSNR = bMinSNR
         Me.fMinSNR = fMinSNR
         Me.bMinWildersRisk = bMinWildersRisk
         Me.fMinWildersRisk = fMinWildersRisk
         Me.bMinExcursion = bMinExcursion
         Me.fMinExcursion = fMinExcursion
         Me.bMinBarsInTrade = bMinBarsInTrade
         Me.fMinBarsInTrade = fMinBarsInTrade
         ' Values are stored exactly as given, with no range checks, so a maximum below its
         ' minimum is kept unchanged.
         Me.bMaxBarsInTrade = bMaxBarsInTrade
         Me.fMaxBarsInTrade = fMaxBarsInTrade
         Me.bMinNumActiveGenes = bMinNumActiveGenes
         Me.nMinNumActiveGenes = nMinNumActiveGenes
         Me.bMaxNumActiveGenes = bMaxNumActiveGenes
         Me.nMaxNumActiveGenes = nMaxNumActiveGenes
         Me.bMinUniqueness = bMinUniqueness
         Me.fMinUniqueness = fMinUniqueness
         ' The last three fields set the automatic adjustment: its switch, the enuGALookupType
         ' metric it works on, and the desired number of signals.
         Me.bAutomaticAdjustment = bAutomaticAdjustment
         Me.nAutomaticMetric = nAutomaticMetric
         Me.fDesiredSignals = fDesiredSignals
      End Sub

   End Structure

End Class
