' Supplies a compressing encoder: the constructor wraps the inner factory's encoder once, Encoder
' always returns that one instance, and MessageVersion is taken from the inner factory.
Imports System.ServiceModel.Channels
Imports EldeLin.modOTError

Public Class CCompactMessageFactory
   Inherits MessageEncoderFactory

   Private moEncoder As CCompactMessageEncoder
   Private moInnerFactory As MessageEncoderFactory

   Public Sub New(ByVal oInnerFactory As MessageEncoderFactory)
      moInnerFactory = oInnerFactory
      ' oInnerFactory must not be Nothing, or this line throws.
      moEncoder = New CCompactMessageEncoder(oInnerFactory.Encoder)
   End Sub

   Public Overrides ReadOnly Property Encoder() As MessageEncoder

      Get

         Return moEncoder

      End Get

   End Property

   Public Overrides ReadOnly Property MessageVersion() As System.ServiceModel.Channels.MessageVersion

      Get

         Return moInnerFactory.MessageVersion

      End Get

   End Property

End Class
