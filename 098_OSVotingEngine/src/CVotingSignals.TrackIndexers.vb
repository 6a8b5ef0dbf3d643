Option Strict Off
Option Explicit On


Partial Public Class CVotingSignals
  Inherits CVotingSignalsBase

  Partial Friend Structure TypeTrack

    ''' <summary>
    ''' The side of the track's signal on record nRec, as the block probes read it: long, short,
    ''' or none when the track has no signal there.
    ''' </summary>
    Public ReadOnly Property Item(ByVal nRec As Integer) As OSUtility.modSignals.enuSigSign
      Get
        Dim n As Integer

        For n = 0 To nNumSignals - 1
          If anRec(n) = nRec Then Return OSUtility.modSignals.SigSign(anSig(n))
        Next n

        Return OSUtility.modSignals.enuSigSign.enuNone
      End Get
    End Property

    ''' <summary>
    ''' The same side of the signal on record nRec.
    ''' </summary>
    Public ReadOnly Property nSigs(ByVal nRec As Integer) As OSUtility.modSignals.enuSigSign
      Get
        Return Item(nRec)
      End Get
    End Property

  End Structure

End Class
