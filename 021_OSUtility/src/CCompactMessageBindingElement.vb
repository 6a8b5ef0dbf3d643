Imports System.Runtime.InteropServices
Imports System.ServiceModel.Channels
Imports System.ServiceModel
Imports EldeLin.modOTError

Partial Public Class CCompactMessageBindingElement
   Inherits MessageEncodingBindingElement

   ' encoding Binding Element to clone, modify and then add to the list of binding elements in the customer binding element
   Private moBaseBindingElement As CCompactMessageBindingElement

   ' Inner Encoding Binding Element - used to return an IChannelFactory<TChannel> or an TChannelListener<TChannel> to complete this one
   Private moInnerBindingElement As MessageEncodingBindingElement

   ' parameterless constructor required since the config system requires MessageEncoderBindingElements
   ' to have one.
   Public Sub New()
   End Sub

   ''' <summary>
   ''' The copy Clone makes: the same inner element, and this one as its base.
   ''' </summary>
   Public Sub New(ByVal oBaseBindingElement As CCompactMessageBindingElement)
      moBaseBindingElement = oBaseBindingElement
      moInnerBindingElement = oBaseBindingElement.moInnerBindingElement
   End Sub

   Public Sub SetInnerBindingElement(ByVal oInnerBindingElement As MessageEncodingBindingElement)

      Dim sNativeInfo As String = String.Empty

      Try

         moInnerBindingElement = oInnerBindingElement

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Sub

   Public Overloads Overrides Function BuildChannelFactory(Of TChannel)( _
          ByVal oContext As BindingContext) As IChannelFactory(Of TChannel)

      Dim sNativeInfo As String = String.Empty

      Try

         ' add this object as a BindingParameter so that a (Copy *this*MessageEncodingBindingElement) can be
         ' made when CreateMessageEncoderFactory is called.
         oContext.BindingParameters.Add(Me)
         Return MyBase.BuildChannelFactory(Of TChannel)(oContext)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Function BuildChannelListener(Of TChannel As {Class, IChannel})( _
          ByVal oContext As BindingContext) As IChannelListener(Of TChannel)

      Dim sNativeInfo As String = String.Empty

      Try

         ' add this object as a BindingParameter so that a (Copy *this*MessageEncodingBindingElement) can be
         ' made when CreateMessageEncoderFactory is called.
         oContext.BindingParameters.Add(Me)
         Return MyBase.BuildChannelListener(Of TChannel)(oContext)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Function CreateMessageEncoderFactory() As MessageEncoderFactory

      Dim sNativeInfo As String = String.Empty

      Try

         Return New CCompactMessageFactory(moInnerBindingElement.CreateMessageEncoderFactory())

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   ' Make a Copy because modifying this Message Encoding Binding element would
   ' effect the element inside the enclosing CustomBinding, *not* what we want!
   Public Overloads Overrides Function Clone() As BindingElement

      Dim sNativeInfo As String = String.Empty

      Try

         Return New CCompactMessageBindingElement(Me)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Function GetProperty(Of T As Class)(ByVal oContext As BindingContext) As T

      Dim sNativeInfo As String = String.Empty

      Try

         Dim oProperty As T = moInnerBindingElement.GetProperty(Of T)(oContext)
         GetProperty = If(oProperty, oContext.GetInnerProperty(Of T)())

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Property BaseBindingElement() As CCompactMessageBindingElement
      Get

         Dim sNativeInfo As String = String.Empty

         Try

            BaseBindingElement = moBaseBindingElement

         Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

         End Try

      End Get
      Set(ByVal Value As CCompactMessageBindingElement)

         moBaseBindingElement = Value

      End Set
   End Property

   Public ReadOnly Property InnerBindingElement() As MessageEncodingBindingElement
      Get

         Return moInnerBindingElement

      End Get
   End Property

   ' interim measure to ensure Client does not reset MessageVersion to WSAddressVersion?
   Public Overloads Overrides Property MessageVersion() As MessageVersion
      Get

         Return moInnerBindingElement.MessageVersion

      End Get
      Set(ByVal value As MessageVersion)

         moInnerBindingElement.MessageVersion = value

      End Set
   End Property

End Class
