' Converts strings to and from Triple DES ciphertext and computes SHA-256 hex digests. Each Triple
' DES routine turns the key and IV strings into ASCII bytes and the text into UTF-16 bytes, then
' streams them through a CryptoStream over a MemoryStream. The byte-array pair uses the module
' constants, while the string pair takes the key and IV as arguments and carries ciphertext as
' Base64, so each Encrypt overload is reversed only by the matching Decrypt overload with the same
' key and IV. Every routine catches only exceptions that FilterNativeException accepts, logs them
' through LogError and then returns Nothing.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports EldeLin.modOTError

Public Module modEncryptUtils
    ''' <summary>
    ''' ASCII gives one byte per character, so the key is exactly this string's bytes; the TripleDES
    ''' Key setter accepts only 16 or 24 bytes, so another length makes every call using it throw.
    ''' </summary>
    Const FENVELIO_3DESKEY = "REPLACE_WITH_24CHAR_KEY!"
    ''' <summary>
    ''' Its eight ASCII bytes match the 8-byte Triple DES block size that an IV must have.
    ''' </summary>
    Const FENVELIO_IV = "IV_8CHAR"

    ''' <summary>
    ''' The UTF-16 plaintext is padded up to a multiple of 8 bytes, so a 5-character string (10
    ''' bytes) yields 16 bytes of ciphertext.
    ''' </summary>
    Public Function EncryptTripleDES(sData As String) As Byte()

        ' Routine Name: EncryptTripleDES
        ' This routine uses a hard-coded key and IV
        Dim abData() As Byte
        Dim sNativeStack As String = String.Empty

        Try

            ' Initialize 3DES buffers
            Dim objTripleDES As New TripleDESCryptoServiceProvider
            Dim objMemoryStream As New MemoryStream
            Dim abKey() As Byte = Encoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
            Dim abIV() As Byte = Encoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)
            Dim abUnicodeData() As Byte = Encoding.Unicode.GetBytes(sData)

            ' Assign key to service provider
            objTripleDES.Key = abKey

            ' Encrypt input string
            Dim objStream As New CryptoStream(objMemoryStream, objTripleDES.CreateEncryptor(abKey, abIV), CryptoStreamMode.Write)
            objStream.Write(abUnicodeData, 0, abUnicodeData.Length)
            ' FlushFinalBlock writes the padded last block; without it ToArray would return the
            ' ciphertext without that block.
            objStream.FlushFinalBlock()

            ' Assign result
            abData = objMemoryStream.ToArray()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

        Return abData

    End Function

    ''' <summary>
    ''' The key and IV strings must give 16 or 24 and 8 ASCII bytes; the Base64 result is the form
    ''' the string overload of DecryptTripleDES expects.
    ''' </summary>
    Public Function EncryptTripleDES(sData As String, sKey As String, sIV As String) As String

        ' Routine Name: EncryptTripleDES
        Dim sResult As String
        Dim sNativeStack As String = String.Empty

        Try

            ' convert input
            Dim objTripleDES As New TripleDESCryptoServiceProvider
            Dim objMemoryStream As New MemoryStream
            Dim abKey() As Byte = Encoding.ASCII.GetBytes(sKey.ToCharArray)
            Dim abIV() As Byte = Encoding.ASCII.GetBytes(sIV.ToCharArray)
            Dim abUnicodeData() As Byte = Encoding.Unicode.GetBytes(sData)

            ' Assign key to service provider
            objTripleDES.Key = abKey

            ' Encrypt input string
            Dim objStream As New CryptoStream(objMemoryStream, objTripleDES.CreateEncryptor(abKey, abIV), CryptoStreamMode.Write)
            objStream.Write(abUnicodeData, 0, abUnicodeData.Length)
            objStream.FlushFinalBlock()

            ' Convert result from byte array to string format
            sResult = Convert.ToBase64String(objMemoryStream.ToArray())

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

        Return sResult

    End Function


    Public Function DecryptTripleDES(ByVal anData() As Byte) As String

        ' Routine Name: DecryptTripleDES
        ' This routine uses a hard-coded key and IV
        Dim sResult As String
        Dim sNativeStack As String = String.Empty

        Try

            ' Initialize 3DES buffers
            Dim objTripleDES As New TripleDESCryptoServiceProvider
            Dim sDecryptedText As New StringBuilder
            Dim abKey() As Byte = Encoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
            Dim abIV() As Byte = Encoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)
            Dim objMemoryStream As MemoryStream
            Dim abUnicodeData() As Byte
            Dim nStringIndex As Integer

            ' Check size of input and initialize working buffers
            ReDim abUnicodeData(anData.Length - 1)
            objMemoryStream = New MemoryStream(anData)

            ' Assign key to service provider
            objTripleDES.Key = abKey

            ' decrypt input string
            Dim objStream As New CryptoStream(objMemoryStream, objTripleDES.CreateDecryptor(abKey, abIV), CryptoStreamMode.Read)
            objStream.Read(abUnicodeData, 0, abUnicodeData.Length)

            ' Concat Bytes into String Type
            sResult = Encoding.Unicode.GetString(abUnicodeData)
            ' The zero tail decodes to Chr(0) characters, so the text is cut at the first one: for
            ' "Hi", 4 plaintext bytes sit in an 8-byte buffer, giving "Hi" plus two NULs, InStr
            ' returns 3 and Left keeps 2 characters. A plaintext that itself contains Chr(0) is
            ' also cut there.
            nStringIndex = InStr(sResult, Chr(0))

            ' Cleanup data
            If nStringIndex > 0 Then
                sResult = Left(sResult, (nStringIndex - 1))
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

        Return sResult

    End Function

    Public Function DecryptTripleDES(sData As String, sKey As String, sIV As String) As String

        ' Routine Name: DecryptTripleDES
        Dim sResult As String
        Dim sNativeStack As String = String.Empty

        Try

            ' Initialize 3DES buffers
            Dim objTripleDES As New TripleDESCryptoServiceProvider
            Dim sDecryptedText As New StringBuilder
            Dim abKey() As Byte = Encoding.ASCII.GetBytes(sKey.ToCharArray)
            Dim abIV() As Byte = Encoding.ASCII.GetBytes(sIV.ToCharArray)
            Dim abUnicodeData() As Byte
            ' Malformed Base64 makes FromBase64String throw before any decryption starts.
            Dim abData() As Byte = Convert.FromBase64String(sData)
            Dim objMemoryStream As New MemoryStream(abData)
            Dim nStringIndex As Integer

            ' check size of input
            ReDim abUnicodeData(abData.Length - 1)

            ' Assign key to service provider
            objTripleDES.Key = abKey

            ' decrypt input string
            Dim objStream As New CryptoStream(objMemoryStream, objTripleDES.CreateDecryptor(abKey, abIV), CryptoStreamMode.Read)
            objStream.Read(abUnicodeData, 0, abUnicodeData.Length)

            ' convert byte stream into unicode string
            sResult = Encoding.Unicode.GetString(abUnicodeData)

            ' Remove any trailing NUL characters
            nStringIndex = InStr(sResult, Chr(0))
            If nStringIndex > 0 Then sResult = Left(sResult, (nStringIndex - 1))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

        Return sResult

    End Function

    Public Function EncryptHashSha256(sData As String) As String

        ' Routine Name: EncryptHashSha256
        Dim sResult As String
        Dim abData() As Byte, abHash() As Byte
        Dim sNativeStack As String = String.Empty

        Try

            ' UTF-8 is used here, unlike the UTF-16 used for Triple DES, so the digest is of the
            ' text's UTF-8 bytes.
            abData = System.Text.Encoding.UTF8.GetBytes(sData)

            ' Compute hash and convert to string
            abHash = New SHA256Managed().ComputeHash(abData)
            Dim sHash As String = String.Empty
            ' SHA-256 gives 32 bytes and each becomes two lowercase hex digits, so a successful
            ' result is 64 characters; a byte of 10 becomes "0a".
            For Each b As Byte In abHash
                sHash &= String.Format("{0:x2}", b)
            Next
            sResult = sHash

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

        Return sResult

    End Function

End Module
