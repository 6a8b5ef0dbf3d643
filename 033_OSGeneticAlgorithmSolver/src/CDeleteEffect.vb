''' <summary>
''' What removing one gene from a good rule did to it (GeneReduction): the drop in fitness, in
''' profit per trade, in hit rate and in the equity-curve measure.
''' </summary>
Public Class CDeleteEffect
    Public dFitness As Double
    Public dPPT As Double
    Public dHR As Double
    Public dEC As Double
End Class
