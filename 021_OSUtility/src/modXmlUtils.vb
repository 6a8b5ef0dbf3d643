' Small XML helpers. XMLNewLine writes a newline plus indentation to an XmlTextWriter. The
' GetXMLValue pair returns the value of the first node an XPath selects, or a default. XMLFixup
' escapes the five XML special characters in a string. Each catches exceptions only when
' FilterNativeException returns True and logs them; the functions then return Nothing.
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

Public Module modXmlUtils

   Public Sub XMLNewLine(ByVal xmlFile As System.Xml.XmlTextWriter, ByVal nIndent As Integer)

      Dim sNativeInfo As String = String.Empty

      Try

         ' Three spaces per level: nIndent 2 writes a newline and 6 spaces, and zero or negative
         ' writes the newline alone.
         If nIndent > 0 Then

            xmlFile.WriteWhitespace(vbNewLine & New String(" "c, 3 * nIndent))

         Else

            xmlFile.WriteWhitespace(vbNewLine)

         End If

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Sub

   ' Return the value of the xml subnode specified in the requested path
   ' Return an empty string if the path doesn't pickup a node
   Public Function GetXMLValue(ByVal nodXmlNode As System.Xml.XmlNode, _
                               ByVal sXPath As String) As String

      Dim sNativeInfo As String = String.Empty

      Try

         ' Passing String.Empty as the default means callers of this overload cannot tell a
         ' missing node from an empty value.
         Return GetXMLValue(nodXmlNode, sXPath, String.Empty)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   ' Pass in missing values string
   ' Helps distinguish from actual existing values and no values at all
   Public Function GetXMLValue(ByVal nodXmlNode As System.Xml.XmlNode, _
                               ByVal sXPath As String, _
                               ByVal sDefault As String) As String

      Dim sNativeInfo As String = String.Empty

      Try

         Dim xmlNodeList As System.Xml.XmlNodeList
         ' Only the first match is used. XmlNode.Value is Nothing for element nodes, so the path
         ' should select an attribute or text node.
         xmlNodeList = nodXmlNode.SelectNodes(sXPath)
         If xmlNodeList.Count = 0 Then

            Return sDefault

         End If

         Return xmlNodeList(0).Value

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Function XMLFixup(ByVal sValue As String) As String

      Dim sNativeInfo As String = String.Empty

      Try

         If sValue Is Nothing Then Return ""
         ' & is replaced first so that the ampersands in the entities added below are not escaped
         ' again. Example: a<b&c becomes a&lt;b&amp;c.
         sValue = sValue.Replace("&", "&amp;")
         sValue = sValue.Replace("""", "&quot;")
         sValue = sValue.Replace("'", "&apos;")
         sValue = sValue.Replace("<", "&lt;")
         sValue = sValue.Replace(">", "&gt;")
         Return sValue

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

End Module
