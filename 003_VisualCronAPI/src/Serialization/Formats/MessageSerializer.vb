Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Serialization.Formats

    ''' <summary>Turns a message object into the bytes sent over the wire, and back.</summary>
    Friend NotInheritable Class MessageSerializer

        Friend Shared Function Serialize(ByVal obj As Object) As Byte()
            Using ms As New MemoryStream
                Dim bf As New BinaryFormatter
                bf.Serialize(ms, obj)
                Return ms.ToArray()
            End Using
        End Function

        Friend Shared Function Deserialize(ByVal bytes As Byte()) As Object
            Using ms As New MemoryStream(bytes)
                Dim bf As New BinaryFormatter
                Return bf.Deserialize(ms)
            End Using
        End Function
    End Class
End Namespace
