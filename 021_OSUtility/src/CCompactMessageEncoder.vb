' Wraps another message encoder so that buffered messages travel gzip-compressed. WriteMessage
' lets the inner encoder serialize into a pooled buffer at the requested offset, then
' CompressBuffer gzips that body into a new pooled buffer. ReadMessage runs the reverse:
' DecompressBuffer first, then the inner encoder. Both helpers copy the prefix before the offset
' unchanged and hand the incoming array back to the BufferManager, so callers must not touch the
' input buffer afterwards. The stream-based overloads only throw NotSupportedException.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.ServiceModel.Channels
Imports EldeLin.modOTError

Public Class CCompactMessageEncoder
   Inherits MessageEncoder

   ''' <summary>
   ''' Reported as the content type of every message, while MediaType and MessageVersion are taken
   ''' from the inner encoder.
   ''' </summary>
   Private Const CONTENT_TYPE As String = "application/x-gzip"

   Private ReadOnly moInnerEncoder As MessageEncoder

   ''' <summary>
   ''' Messages are written and read by oInnerEncoder and gzip-compressed around it.
   ''' </summary>
   Public Sub New(ByVal oInnerEncoder As MessageEncoder)
      moInnerEncoder = oInnerEncoder
   End Sub

   Public Overloads Overrides Function ReadMessage(ByVal oBuffer As System.ArraySegment(Of Byte), _
                 ByVal oBufferManager As System.ServiceModel.Channels.BufferManager, _
                 ByVal sContentType As String) As System.ServiceModel.Channels.Message

      Dim sNativeInfo As String = String.Empty

      Try

         Dim oUnCompressedBuffer As ArraySegment(Of Byte) = DecompressBuffer(oBuffer, oBufferManager)
         ' The incoming content type is not passed on; the inner encoder reads the decompressed
         ' segment through its two-argument overload.
         Dim oMessage As Message = moInnerEncoder.ReadMessage(oUnCompressedBuffer, oBufferManager)
         ' Points the message at this encoder rather than at the inner one that parsed it.
         oMessage.Properties.Encoder = Me
         Return oMessage

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Function WriteMessage( _
          ByVal oMessage As Message, ByVal nMaxMessageSize As Integer, _
          ByVal oBufferManager As System.ServiceModel.Channels.BufferManager, _
          ByVal nMessageOffset As Integer) As System.ArraySegment(Of Byte)

      Dim sNativeInfo As String = String.Empty

      Try

         ' The same nMessageOffset goes to the inner encoder and to CompressBuffer, which reads
         ' the body from that offset and copies the bytes before it unchanged.
         Return CompressBuffer(moInnerEncoder.WriteMessage(oMessage, nMaxMessageSize, oBufferManager, nMessageOffset), oBufferManager, nMessageOffset)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Function ReadMessage(ByVal oStream As Stream, _
                  ByVal nMaxSizeOfHeaders As Integer, _
                  ByVal sContentType As String) As Message

      Dim sNativeInfo As String = String.Empty

      Try

         ' Whether this exception reaches the caller depends on the filter below; if it is caught,
         ' the function returns Nothing.
         Throw New NotSupportedException("Compression Encoding is not yet supported for streamed communications")

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Function

   Public Overloads Overrides Sub WriteMessage( _
          ByVal oMessage As Message, ByVal oStream As Stream)

      Dim sNativeInfo As String = String.Empty

      Try

         Throw New NotSupportedException("Compression Encoding is not yet supported for streamed communications")

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

      End Try

   End Sub


   Public Overloads Overrides ReadOnly Property ContentType() As String

      Get

         Return CONTENT_TYPE

      End Get

   End Property


   Public Overloads Overrides ReadOnly Property MediaType() As String

      Get

         Return moInnerEncoder.MediaType

      End Get

   End Property

   Public Overrides ReadOnly Property MessageVersion() As MessageVersion

      Get

         Return moInnerEncoder.MessageVersion

      End Get

   End Property

   Private Shared Function CompressBuffer(ByVal oBuffer As ArraySegment(Of Byte), _
                  ByVal oBufferManager As BufferManager, ByVal nMessageOffset As Integer) As ArraySegment(Of Byte)

      ' Note: The gzip format actually can support re-writing into the buffer, but this is a very 
      ' minimal sample.
      ' For simplicity, this sample simply does not support re-writing the original stream.
      Dim oMemoryStream As New MemoryStream
      ' Copies the prefix, positions 0 to nMessageOffset - 1, uncompressed so that the compressed
      ' body starts at the same offset.
      oMemoryStream.Write(oBuffer.Array, 0, nMessageOffset)

      Dim oBufferedCompressedBytes As Byte()
      Dim oCompressedBuffer As Byte()

      ' leaveOpen True keeps oMemoryStream usable after the gzip stream is disposed. Disposal at
      ' End Using writes the final gzip block, so ToArray must come after it.
      Using oGZipStream As New GZipStream(oMemoryStream, CompressionMode.Compress, True)
         oGZipStream.Write(oBuffer.Array, nMessageOffset, oBuffer.Count)
      End Using

      oBufferedCompressedBytes = oMemoryStream.ToArray()

      ' TakeBuffer may hand back a larger array, so lengths come from the compressed bytes, not
      ' from the array.
      oCompressedBuffer = oBufferManager.TakeBuffer(oBufferedCompressedBytes.Length)
      Array.Copy(oBufferedCompressedBytes, 0, oCompressedBuffer, 0, oBufferedCompressedBytes.Length)

      ' The inner encoder's buffer goes back to the pool here; the result uses only the new array.
      oBufferManager.ReturnBuffer(oBuffer.Array)

      ' Example: offset 10 and 90 compressed bytes give a 100-byte stream and a segment starting
      ' at 10 with count 90.
      Return New ArraySegment(Of Byte)(oCompressedBuffer, _
                                       nMessageOffset, _
                                       oBufferedCompressedBytes.Length - nMessageOffset)

   End Function

   Private Shared Function DecompressBuffer(ByVal oBuffer As ArraySegment(Of Byte), _
                 ByVal oBufferManager As BufferManager) As ArraySegment(Of Byte)

      ' Note: The gzip format actually can support re-writing into the buffer, but this is a very 
      ' minimal sample.
      ' For simplicity, this sample simply does not support re-writing the original stream.
      Dim oMemoryStream As New MemoryStream(oBuffer.Array, oBuffer.Offset, oBuffer.Count)
      Dim oDecompressedStream As New MemoryStream
      Dim nTotalRead As Integer = 0
      Dim nBlockSize As Integer = 1024
      Dim nBytesRead As Integer
      ' Decompression reads through one pooled 1024-byte block. Read may return fewer bytes than
      ' asked, and 0 means the gzip data has ended.
      Dim oTempBuffer As Byte() = oBufferManager.TakeBuffer(nBlockSize)

      Dim oByteArray As Byte()
      Dim oUnCompressedBuffer As ArraySegment(Of Byte)

      Using oGZipStream As New GZipStream(oMemoryStream, _
                                          CompressionMode.Decompress)

         Do

            nBytesRead = oGZipStream.Read(oTempBuffer, 0, nBlockSize)

            If nBytesRead = 0 Then

               Exit Do

            End If

            oDecompressedStream.Write(oTempBuffer, 0, nBytesRead)
            nTotalRead += nBytesRead

         Loop

      End Using

      oBufferManager.ReturnBuffer(oTempBuffer)

      oByteArray = oDecompressedStream.ToArray()

      ' Room is made for the original prefix plus the body. Example: offset 4 and 2000
      ' decompressed bytes request 2004 bytes; the prefix fills 0 to 3 and the body starts at 4,
      ' giving a segment with offset 4 and count 2000.
      Dim oBufferManagerBuffer As Byte() = oBufferManager.TakeBuffer( _
         oByteArray.Length + oBuffer.Offset)

      Array.Copy(oBuffer.Array, 0, oBufferManagerBuffer, 0, oBuffer.Offset)
      Array.Copy(oByteArray, 0, oBufferManagerBuffer, oBuffer.Offset, oByteArray.Length)

      oUnCompressedBuffer = New ArraySegment(Of Byte)( _
         oBufferManagerBuffer, _
         oBuffer.Offset, _
         oByteArray.Length)

      ' The compressed input array is returned to the pool only after its prefix has been copied
      ' out.
      oBufferManager.ReturnBuffer(oBuffer.Array)

      Return oUnCompressedBuffer

   End Function

End Class
