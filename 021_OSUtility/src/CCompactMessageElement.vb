' Turns the compact-message section of the configuration file into a binding element.
' CreateBindingElement makes a new CCompactMessageBindingElement and passes it to
' ApplyConfiguration. ApplyConfiguration requires exactly one of two nested child elements, text
' or binary message encoding. It creates the matching standard encoder binding element as the
' inner element and copies that child's settings onto it. Properties registers both child elements
' under the names that the typed accessors read back.
Imports System.Configuration
Imports System.Runtime.InteropServices
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Configuration
Imports EldeLin
Imports EldeLin.modOTError

Public Class CCompactMessageElement
   Inherits BindingElementExtensionElement

   ''' <summary>
   ''' Cache for the property collection. It is Nothing until Properties first runs, and every call
   ''' after that returns the same collection.
   ''' </summary>
   Protected mcolProperties As ConfigurationPropertyCollection

   Protected Overloads Overrides Function CreateBindingElement() As BindingElement

      Dim oBindingElement As New CCompactMessageBindingElement
      ApplyConfiguration(oBindingElement)
      Return oBindingElement

   End Function

   ' Runtime Binding Element properties
   Public Overloads Overrides Sub ApplyConfiguration(ByVal oBindingElement As BindingElement)

      Dim sNativeInfo As String = String.Empty

      Try

         ' CType throws InvalidCastException for any other BindingElement type, and that exception
         ' then goes through the same filter as the configuration errors.
         Dim oCCompactMessageBindingElement As CCompactMessageBindingElement = CType(oBindingElement, CCompactMessageBindingElement)

         ' set up Inner Encoder binding - default to TextMessageEncoding
         If TextMessageEncodingElement.ElementInformation.IsPresent AndAlso BinaryMessageEncodingElement.ElementInformation.IsPresent Then

            Throw New ConfigurationErrorsException("Only one inner message encoder can be specificied: 'TextMessageEncoding' or 'BinaryMessageEncoding' not both!!!")

         ElseIf Not TextMessageEncodingElement.ElementInformation.IsPresent AndAlso Not BinaryMessageEncodingElement.ElementInformation.IsPresent Then

            Throw New ConfigurationErrorsException("An inner message encoder must be specificied: 'TextMessageEncoding' or 'BinaryMessageEncoding'")

         ElseIf TextMessageEncodingElement.ElementInformation.IsPresent Then

            ' The inner element must be set before the child's ApplyConfiguration runs, because
            ' that call writes its settings into InnerBindingElement.
            oCCompactMessageBindingElement.SetInnerBindingElement(New TextMessageEncodingBindingElement)
            TextMessageEncodingElement.ApplyConfiguration(oCCompactMessageBindingElement.InnerBindingElement)

         ElseIf BinaryMessageEncodingElement.ElementInformation.IsPresent Then

            oCCompactMessageBindingElement.SetInnerBindingElement(New BinaryMessageEncodingBindingElement)
            BinaryMessageEncodingElement.ApplyConfiguration(oCCompactMessageBindingElement.InnerBindingElement)

         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Sub

   ''' <summary>
   ''' Tells the configuration system which binding element type this extension produces.
   ''' </summary>
   Public Overloads Overrides ReadOnly Property BindingElementType() As Type

      Get

         Return GetType(CCompactMessageBindingElement)

      End Get

   End Property

   Protected Overloads Overrides ReadOnly Property Properties() As ConfigurationPropertyCollection

      Get

         ' The base collection is not kept: on the first call it is replaced by a new collection
         ' holding only the two child elements, and the getter always returns mcolProperties.
         Properties = MyBase.Properties
         If mcolProperties Is Nothing Then

            Properties = New ConfigurationPropertyCollection()
            Properties.Add(New ConfigurationProperty("textMessageEncoding", _
                           GetType(TextMessageEncodingElement), Nothing, Nothing, Nothing, ConfigurationPropertyOptions.None))
            Properties.Add(New ConfigurationProperty("binaryMessageEncoding", _
                          GetType(BinaryMessageEncodingElement), Nothing, Nothing, Nothing, ConfigurationPropertyOptions.None))
            mcolProperties = Properties
         End If
         Return mcolProperties

      End Get

   End Property

   <ConfigurationProperty("textMessageEncoding")> _
   Public ReadOnly Property TextMessageEncodingElement() As TextMessageEncodingElement

      Get

         Return CType(Me("textMessageEncoding"), TextMessageEncodingElement)

      End Get

   End Property

   <ConfigurationProperty("binaryMessageEncoding")> _
   Public ReadOnly Property BinaryMessageEncodingElement() As BinaryMessageEncodingElement

      Get

         Return CType(Me("binaryMessageEncoding"), BinaryMessageEncodingElement)

      End Get

   End Property

End Class
