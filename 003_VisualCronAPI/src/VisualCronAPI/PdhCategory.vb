Namespace VisualCronAPI
Public Class PdhCategory
    ''' <summary>
    ''' Private, so instances come only from GetCategories, which fills the lists before handing
    ''' them out.
    ''' </summary>
    Private Sub New(ByVal machineName As String, ByVal categoryName As String)
        Me._machineName = machineName
        Me._categoryName = categoryName
    End Sub

    Public ReadOnly Property CategoryName() As String
        Get
            Return Me._categoryName
        End Get
    End Property

    Public ReadOnly Property Counters() As ICollection(Of String)
        Get
            Return Me._counters
        End Get
    End Property

    Public ReadOnly Property Instances() As ICollection(Of String)
        Get
            Return Me._instances
        End Get
    End Property

    Public Shared Function GetCategories() As ICollection(Of PdhCategory)
        Return GetCategories(".")
    End Function

    Public Shared Function GetCategories(ByVal machineName As String) As ICollection(Of PdhCategory)
        ' "." means the local machine and is passed to PDH as Nothing; any other name gets the
        ' decoded prefix. Categories keep this converted value.
        machineName = CStr(IIf(machineName = ".", Nothing, StringDecoder.v("XABcAA==") & machineName))

        'Array Size
        Dim bufferSize As Integer = 0

        'Initialize buffer
        Dim buffer As Char() = Nothing

        'Get required size of buffer
        'Calling first will set the size of the the BufferSize 
        'variable to the minimum length needed (including space for the 
        'terminating nul character). 
        'http://msdn.microsoft.com/en-us/library/aa372592(VS.85).aspx
        Dim ret As Integer = Win32.PdhEnumObjectsW(Nothing, machineName, buffer, bufferSize, 400, 1)

        'Size the buffer accordingly
        buffer = New [Char](bufferSize) {}

        'Call the function again, this time, it uses the buffer
        'and size to iterate over each object, storing the results in Buffer.
        ' http://msdn.microsoft.com/en-us/library/aa372600(VS.85).aspx
        ret = Win32.PdhEnumObjectsW(Nothing, machineName, buffer, bufferSize, 400, 0)
        ' Only the second call is checked; the first only reports the needed size.
        If ret <> 0 Then
            Throw New System.ComponentModel.Win32Exception(ret)
        End If

        ' Now enumerate all the categories returned as a null-delimited list. 
        Dim list = New List(Of PdhCategory)()

        Dim j = 0
        Dim i = 0
        ' Stopping at bufferSize - 2 keeps the look-ahead at buffer(i + 1) in range. For
        ' "A\0B\0\0" it yields "A" at i=1 and "B" at i=3, then exits on the second null.
        While i <= bufferSize - 2

            ' Found the null terminator, pull out the substring for this object
            ' Usually this is just the "." root machine, but when a remote machine
            ' name is specified you get all the categories listed using the
            ' real machine name rather than "." so it is important to be accurate
            If buffer(i) = ControlChars.NullChar Then
                Dim category = New PdhCategory(machineName, New String(buffer, j, i - j))
                ' Categories whose counters or instances cannot be read are left out of the list
                ' rather than failing the whole call.
                If category.PopulateCategory() Then
                    list.Add(category)
                End If
                j = i + 1
                If (buffer(i + 1) = ControlChars.NullChar) Then
                    Exit While
                End If
            End If

            i += 1
        End While
        Return list
    End Function

    Private Function PopulateCategory() As Boolean
        'Array Sizes
        Dim counterBufferSize As Integer = 0
        Dim instanceBufferSize As Integer = 0

        'Initialize the buffers
        Dim counterBuffer As Char() = Nothing
        Dim instanceBuffer As Char() = Nothing

        'Again, calling it the first time will set the size of the buffers.
        Dim ret As Integer = Win32.PdhEnumObjectItemsW(Nothing, Me._machineName, Me._categoryName, counterBuffer, counterBufferSize, instanceBuffer, instanceBufferSize, 400, 0)

        'Size Counter and Instance buffers accordingly
        counterBuffer = New [Char](counterBufferSize) {}
        instanceBuffer = New [Char](instanceBufferSize) {}

        'Now that we've sized the buffers, run again and retrieve info.
        ret = Win32.PdhEnumObjectItemsW(Nothing, Me._machineName, Me._categoryName, counterBuffer, counterBufferSize, instanceBuffer, instanceBufferSize, 400, 0)
        ' Returning False makes GetCategories skip this category instead of throwing.
        If ret <> 0 Then
            Return False
        End If

        ' Enumerate the object's counters.
        Dim i = 0
        Dim j = 0

        While i <= counterBufferSize - 2
            ' Found the null terminator, pull out the substring for this object
            If counterBuffer(i) = ControlChars.NullChar Then
                Me._counters.Add(New String(counterBuffer, j, i - j))
                j = i + 1
                If counterBuffer(i + 1) = ControlChars.NullChar Then
                    Exit While
                End If
            End If
            i += 1
        End While


        ' Wash, rinse and repeat.
        If instanceBufferSize > 2 Then
            i = 0
            j = 0

            While i <= instanceBufferSize - 2
                ' Found the null terminator, pull out the substring for this object
                If instanceBuffer(i) = ControlChars.NullChar Then
                    Me._instances.Add(New String(instanceBuffer, j, i - j))
                    j = i + 1
                    If instanceBuffer(i + 1) = ControlChars.NullChar Then
                        Exit While
                    End If
                End If
                i += 1
            End While
        End If

        Return True
    End Function

#Region "Fields"

    Private ReadOnly _machineName As String

    Private ReadOnly _categoryName As String

    ''' <summary>
    ''' Counters and Instances return these lists directly, not copies.
    ''' </summary>
    Private ReadOnly _counters As New List(Of String)()

    Private ReadOnly _instances As New List(Of String)()

#End Region
End Class
End Namespace
