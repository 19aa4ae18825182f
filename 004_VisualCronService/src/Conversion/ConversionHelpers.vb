' Declares four shared conversion entry points on a class nested in a friend module. Each takes
' bytes or text plus either a target object or a Type, and each returns Nothing for any input.
Namespace Conversion

    Friend Module ConversionHelpers

        Friend Class Deserializer

            Public Shared Function FromBytes(ByVal data As Byte(), ByVal target As Object) As Object
                Return Nothing
            End Function

            ''' <summary>
            ''' Takes a Type where FromBytes takes a target object; the string pair below follows
            ''' the same split.
            ''' </summary>
            Public Shared Function FromBytesAs(ByVal data As Byte(), ByVal targetType As Type) As Object
                Return Nothing
            End Function

            Public Shared Function FromString(ByVal text As String, ByVal target As Object) As Object
                Return Nothing
            End Function

            Public Shared Function FromStringAs(ByVal text As String, ByVal targetType As Type) As Object
                Return Nothing
            End Function

        End Class

    End Module

End Namespace
