Imports System.Configuration
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

Imports EldeLin.modOTError

''' <summary>
''' Holds only shared members and is hidden from COM, so only .NET callers see it.
''' </summary>
<ComVisible(False)> _
Public Class CAppConfig

   ''' <summary>
   ''' Returns the raw text stored for sItem. An empty value in the file comes back as an empty
   ''' string, not as sDefValue.
   ''' </summary>
   Public Shared Function GetString( _
         ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal sDefValue As String) _
         As String
      ' Declared outside the Try so that both the filter expression and the handler can reach it.
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String

         ' CType yields Nothing for an undeclared section, which leads to the default. A section
         ' whose handler returns another type, such as a Hashtable, makes the cast throw and reach
         ' the exception filter.
         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return sDefValue
         End If

         sValue = oConfig(sItem)
         If sValue Is Nothing Then
            Return sDefValue
         End If

         Return sValue

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         ' This handler runs only when FilterNativeException returns True. Filters are evaluated
         ' before the stack unwinds, so Marshal.GetExceptionPointers still describes the current
         ' exception. The log entry joins the managed stack trace with the native details left in
         ' sNativeError.
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns sItem as an Integer. It returns nDefValue when the section or key is missing, or when
   ''' conversion fails and the filter accepts the exception.
   ''' </summary>
   Public Shared Function GetInt( _
         ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal nDefValue As Integer) _
         As Integer
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return nDefValue
         End If

         sValue = oConfig(sItem)
         If sValue Is Nothing Then
            Return nDefValue
         End If

         ' CInt applies Visual Basic string conversion under the current culture. "42" gives 42
         ' and "12.5" rounds to even, giving 12, while "13.5" gives 14. Non-numeric text throws
         ' InvalidCastException.
         Return CInt(sValue)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
         ' A malformed setting yields the default instead of stopping the caller, provided the
         ' filter let the exception be caught.
         Return nDefValue
      End Try
   End Function

   Public Shared Function GetSingle( _
         ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal fDefValue As Single) _
         As Single
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return fDefValue
         End If

         sValue = oConfig(sItem)
         If sValue Is Nothing Then
            Return fDefValue
         End If

         ' Single.Parse follows the current culture. "1.5" reads as 1.5 where the decimal
         ' separator is a dot, but may fail or be read differently elsewhere.
         Return Single.Parse(sValue)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
         Return fDefValue
      End Try
   End Function

   Public Shared Function GetBoolean( _
         ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal bDefValue As Boolean) _
         As Boolean
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return bDefValue
         End If

         sValue = oConfig(sItem)
         If sValue Is Nothing Then
            Return bDefValue
         End If

         ' CBool accepts "True" and "False" in any letter case, and also numeric text. "0" gives
         ' False and any other number, such as "1", gives True. Other text throws
         ' InvalidCastException.
         Return CBool(sValue)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
         Return bDefValue
      End Try
   End Function

   ''' <summary>
   ''' Collects the values of sItemMask &amp; "1", sItemMask &amp; "2" and so on in order, and stops
   ''' at the first missing number. With Host1, Host2 and Host4 present, only two values come back.
   ''' An absent section gives Nothing, and an absent Host1 gives an empty array.
   ''' </summary>
   Public Shared Function GetStringArray( _
         ByVal sSection As String, _
         ByVal sItemMask As String) _
         As String()
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String
         Dim i As Integer
         ' An upper bound of 8 gives nine slots, indices 0 through 8.
         Dim asArray As String() = New String(8) {}

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return Nothing
         End If

         i = 0
         Do
            sValue = oConfig(sItemMask & (i + 1).ToString())
            If sValue Is Nothing Then
               Exit Do
            End If

            ' Once i reaches the current length, the buffer grows to upper bound i + 8. At i = 9
            ' it becomes indices 0 to 17 and keeps the nine values already read.
            If i >= asArray.Length Then
               ReDim Preserve asArray(i + 8)
            End If

            asArray(i) = sValue

            i = i + 1
         Loop

         ' Trims the buffer to the i values actually read. With i = 3 the upper bound becomes 2,
         ' and with i = 0 the bound of -1 yields an empty array.
         ReDim Preserve asArray(i - 1)

         Return asArray

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Uses the same numbered-key scan as GetStringArray but converts each value with CInt. One
   ''' value that cannot be converted abandons the whole list rather than skipping that entry.
   ''' </summary>
   Public Shared Function GetIntArray( _
         ByVal sSection As String, _
         ByVal sItemMask As String) _
         As Integer()
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String
         Dim i As Integer
         Dim anArray As Integer() = New Integer(8) {}

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return Nothing
         End If

         i = 0
         Do
            sValue = oConfig(sItemMask & (i + 1).ToString())
            If sValue Is Nothing Then
               Exit Do
            End If

            If i >= anArray.Length Then
               ReDim Preserve anArray(i + 8)
            End If

            anArray(i) = CInt(sValue)

            i = i + 1
         Loop

         ReDim Preserve anArray(i - 1)

         Return anArray

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Narrows GetIntArray's result to bytes. An absent section and an empty list both come back as
   ''' Nothing, because abyArray is only allocated when at least one value exists.
   ''' </summary>
   Public Shared Function GetByteArray( _
         ByVal sSection As String, _
         ByVal sItemMask As String) _
         As Byte()
      Dim sNativeError As String = String.Empty

      Try
         Dim anArray As Integer()
         Dim abyArray As Byte() = Nothing
         Dim i As Integer

         anArray = GetIntArray(sSection, sItemMask)

         If anArray IsNot Nothing AndAlso anArray.Length > 0 Then
            ReDim abyArray(anArray.Length - 1)
            For i = 0 To anArray.Length - 1
               ' CByte throws OverflowException for values outside 0 to 255, for example 256 or
               ' -1, which ends the whole conversion.
               abyArray(i) = CByte(anArray(i))
            Next
         End If

         Return abyArray

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Narrows GetIntArray's result to Short in the same way as GetByteArray. Empty and missing
   ''' lists both give Nothing.
   ''' </summary>
   Public Shared Function GetShortArray( _
         ByVal sSection As String, _
         ByVal sItemMask As String) _
         As Short()
      Dim sNativeError As String = String.Empty

      Try
         Dim anArray As Integer()
         Dim anShortArray As Short() = Nothing
         Dim i As Integer

         anArray = GetIntArray(sSection, sItemMask)

         If anArray IsNot Nothing AndAlso anArray.Length > 0 Then
            ReDim anShortArray(anArray.Length - 1)
            For i = 0 To anArray.Length - 1
               ' CShort accepts -32768 to 32767. A value such as 40000 throws OverflowException.
               anShortArray(i) = CShort(anArray(i))
            Next
         End If

         Return anShortArray

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Uses the numbered-key scan with Single.Parse on each entry, so the culture rules of GetSingle
   ''' apply to every element.
   ''' </summary>
   Public Shared Function GetSingleArray( _
         ByVal sSection As String, _
         ByVal sItemMask As String) _
         As Single()
      Dim sNativeError As String = String.Empty

      Try
         Dim oConfig As NameValueCollection
         Dim sValue As String
         Dim i As Integer
         Dim afArray As Single() = New Single(8) {}

         oConfig = CType(ConfigurationManager.GetSection(sSection), NameValueCollection)
         If oConfig Is Nothing Then
            Return Nothing
         End If

         i = 0
         Do
            sValue = oConfig(sItemMask & (i + 1).ToString())
            If sValue Is Nothing Then
               Exit Do
            End If

            If i >= afArray.Length Then
               ReDim Preserve afArray(i + 8)
            End If

            afArray(i) = Single.Parse(sValue)

            i = i + 1
         Loop

         ReDim Preserve afArray(i - 1)

         Return afArray

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the section object itself, but only when its handler produced a NameValueCollection.
   ''' A missing section or one of another type gives Nothing here rather than an exception.
   ''' </summary>
   Public Shared Function GetCollection(ByVal sSection As String) As NameValueCollection
      Dim sNativeError As String = String.Empty

      Try
         Dim oCollection As NameValueCollection

         ' TypeOf ... Is evaluates to False for Nothing, so an undeclared section also takes this
         ' branch.
         If Not (TypeOf ConfigurationManager.GetSection(sSection) Is NameValueCollection) Then
            Return Nothing
         End If

         oCollection = DirectCast(ConfigurationManager.GetSection(sSection), NameValueCollection)
         Return oCollection

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Copies a section into a SortedList that the default comparer orders by key, so entries come
   ''' out in key order regardless of their order in the file. A NameValueCollection section takes
   ''' precedence. A Hashtable section is used only when there is none, and with neither the result
   ''' is Nothing.
   ''' </summary>
   Public Shared Function GetSortedList(ByVal sSection As String) As SortedList
      Dim sNativeError As String = String.Empty

      Try
         Dim nIndex As Integer
         Dim sKey As String
         Dim oCollection As NameValueCollection
         Dim oHashtable As Hashtable
         Dim oSortedList As SortedList

         oSortedList = Nothing
         oCollection = GetCollection(sSection)
         oHashtable = GetHashtable(sSection)

         If oCollection IsNot Nothing Then
            oSortedList = New SortedList(oCollection.Count)
            For nIndex = 0 To oCollection.Count - 1
               ' GetKey and the integer indexer address the same position, so each key is paired
               ' with its own value.
               oSortedList.Add(oCollection.GetKey(nIndex), oCollection(nIndex))
            Next
         ElseIf oHashtable IsNot Nothing Then
            oSortedList = New SortedList(oHashtable.Count)
            ' Each key is read as a String. The Hashtable's enumeration order does not matter,
            ' because SortedList places each key on Add.
            For Each sKey In oHashtable.Keys
               oSortedList.Add(sKey, oHashtable(sKey))
            Next
         End If

         oCollection = Nothing
         oHashtable = Nothing

         Return oSortedList

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

   ''' <summary>
   ''' Counterpart of GetCollection for sections whose handler returns a Hashtable, such as one
   ''' declared with DictionarySectionHandler. Any other type, or a missing section, gives Nothing.
   ''' </summary>
   Public Shared Function GetHashtable(ByVal sSection As String) As Hashtable
      Dim sNativeError As String = String.Empty

      Try
         Dim oHashtable As Hashtable

         If Not (TypeOf ConfigurationManager.GetSection(sSection) Is Hashtable) Then
            Return Nothing
         End If

         oHashtable = DirectCast(ConfigurationManager.GetSection(sSection), Hashtable)
         Return oHashtable

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Function

End Class
