Imports System.Text
Imports System.Runtime.InteropServices

Namespace PathInterop
    Friend NotInheritable Class NativePathMethods

        <DllImport("kernel32", EntryPoint:="GetLongPathName")>
        Private Shared Function GetLongPathName(ByVal lpszShortPath As String, ByVal lpszLongPath As System.Text.StringBuilder, ByVal cchBuffer As UInt32) As UInt32
        End Function

        ''' <summary>
        ''' shortName must not be Nothing; any failed lookup returns it unchanged.
        ''' </summary>
        Public Shared Function GetLongPath(ByVal shortName As String) As String
            ' Room for 512 chars or the input length plus the null, whichever is larger: 600 chars
            ' gives 601.
            Dim curr As Integer = 512

            ' Find out how much we really need capacity wise
            Dim len As Integer = shortName.Length + 1

            ' If already greater than current, use current as the min value
            curr = Math.Max(curr, len)

            Dim longName As StringBuilder = New StringBuilder(curr)

            Dim cap As UInt32 = CUInt(longName.Capacity)

            'get long path 
            Dim res As UInt32 = GetLongPathName(shortName, longName, cap)

            If res <= 0 Then
                Return shortName
            End If

            ' A result above the buffer size is the size needed, null included, so grow once and
            ' retry.
            If res > cap Then
                Dim newCapacity As Integer = longName.EnsureCapacity(CInt(res))
                cap = CUInt(newCapacity)

                'get long path 
                res = GetLongPathName(shortName, longName, cap)

                If res <= 0 OrElse res > cap Then
                    Return shortName
                End If
            End If

            'return long path 
            Return longName.ToString()
        End Function

    End Class
End Namespace
