' Round-trips strings through gzip: text becomes UTF-16 little-endian bytes, is compressed and
' then Base64-encoded, and the decode path undoes these steps in reverse. Compress and Decompress
' work on byte arrays in memory and are shared by both string paths, with no state kept between
' calls.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports VisualCronAPI

Namespace App.Compression

    ' This class contains tools to be used in other parts of
    '  the API.
    Friend Class StringCodec


        ''' <summary>
        ''' The result is Base64 of gzip data over UTF-16 bytes, which DecodeFromCompressedBase64
        ''' reverses.
        ''' </summary>
        Public Shared Function CompressToBase64(ByVal text As String) As String
            Return Convert.ToBase64String(CompressUnicode(text))
        End Function

        Public Shared Function CompressUnicode(ByVal text As String) As Byte()
            Return Compress(Encoding.Unicode.GetBytes(text))
        End Function

        Public Shared Function DecodeFromCompressedBase64(ByVal text As String) As String
            Dim result As String = String.Empty

            ' In Visual Basic, Nothing compares equal to String.Empty, so this check also catches
            ' a null text.
            If text = String.Empty Then
                ExceptionHandler.RaiseException(New ArgumentNullException(StringDecoder.v("cwB0AHIAaQBuAGcAVABvAEQAZQBjAG8AbQBwAHIAZQBzAHMA"), StringDecoder.v("WQBvAHUAIAB0AHIAaQBlAGQAIAB0AG8AIAB1AHMAZQAgAGEAbgAgAGUAbQBwAHQAeQAgAHMAdAByAGkAbgBnAA==")))
            End If

            Try
                result = Encoding.Unicode.GetString(Decompress(Convert.FromBase64String(text.Trim)))
            Catch ex As NullReferenceException
                Return ex.Message
            End Try

            Return result
        End Function

        Public Shared Function Compress(ByVal bytes As Byte()) As Byte()
            Dim memoryStream As New MemoryStream()
            Dim zipStream As Stream = New GZipStream(memoryStream, CompressionMode.Compress, True)
            zipStream.Write(bytes, 0, bytes.Length)
            ' Closing the gzip stream writes its final block and footer, and leaveOpen True keeps
            ' memoryStream usable for ToArray.
            zipStream.Close()
            Return memoryStream.ToArray()
        End Function

        Public Shared Function Decompress(ByVal bytes As Byte()) As Byte()
            Dim memoryStream As New MemoryStream()
            Dim zipStream As Stream = New GZipStream(New MemoryStream(bytes), CompressionMode.Decompress, True)
            ' An upper bound of 4096 gives a 4097-byte buffer, and Read returns 0 once the data is
            ' used up, which ends the loop.
            Dim buffer As Byte() = New Byte(4096) {}

            While True
                Dim count As Integer = zipStream.Read(buffer, 0, buffer.Length)
                If count <= 0 Then Exit While
                memoryStream.Write(buffer, 0, count)
            End While

            zipStream.Close()
            Return memoryStream.ToArray()
        End Function

    End Class


End Namespace
