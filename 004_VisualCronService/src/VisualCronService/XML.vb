' Persists jobs and time exceptions as XML arrays in the application directory, using
' XmlSerializer over UTF-8. Saving copies the shared JobAPI or TimeExceptionsAPI table into an
' array. Loading deserializes such an array and feeds each item back into its table. Serialization
' errors are logged rather than thrown, and the reader or writer is closed afterwards in either
' case. SerializationHelper offers the same round trip to and from strings in memory.
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Text
Imports System.IO
Namespace VisualCronService
Module XML
    Private xmlEncoding As Encoding = Encoding.UTF8

    Public Sub SaveJobs()
        LogAPI.Log(LogAPI.EventType.Debug, "Trying to save jobs", Nothing)
        Dim i As Integer
        ' The array starts at the full job count and each test job shrinks it by one, so its final
        ' length equals the number of saved jobs. With 5 jobs of which 2 are tests, 3 slots
        ' remain, filled in table order.
        Dim jobs(JobAPI.Jobs.Count - 1) As Job
        i = 0
        For Each de As DictionaryEntry In JobAPI.Jobs
            Dim j As Job = CType(de.Value, Job)
            If Not j.Test Then
                jobs(i) = j
                i = i + 1
            Else
                ReDim Preserve jobs(jobs.Length - 2)
            End If
        Next
        ' Opening the writer replaces any existing jobs file.
        Dim w As New XmlTextWriter(System.AppDomain.CurrentDomain.BaseDirectory & "\jobs.xml", xmlEncoding)
        Dim s As New XmlSerializer(jobs.GetType)
        Try
            s.Serialize(w, jobs)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error saving jobfile: " & ex.ToString, Nothing)
        End Try
        w.Close()
    End Sub 'SaveJobs

    Public Sub LoadJobs()
        LogAPI.Log(LogAPI.EventType.Debug, "Trying to load jobs", Nothing)
        ' The reader is opened outside the Try, so an absent file raises FileNotFoundException to
        ' the caller; Startup catches that case separately.
        Dim r As New StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\jobs.xml", xmlEncoding)
        ' The one-element array only supplies the Job() type to the serializer; Deserialize
        ' replaces it.
        Dim joblist(0) As Job
        Dim s As New XmlSerializer(joblist.GetType)
        Dim i As Integer
        Try
            joblist = CType(s.Deserialize(r), Job())
            For i = 0 To joblist.GetUpperBound(0)
                JobAPI.AddJobs(joblist(i))
            Next
            ' The count logged is of the whole JobAPI.Jobs table, not only of the jobs read from
            ' this file.
            LogAPI.Log(LogAPI.EventType.Info, JobAPI.Jobs.Count & " job(s) were loaded", Nothing)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error loading jobfile: " & ex.ToString, Nothing)
        End Try

        r.Close()
    End Sub 'LoadJobs

    Public Sub LoadTimeExceptions()
        LogAPI.Log(LogAPI.EventType.Debug, "Trying to load Time Exceptions", Nothing)
        Dim r As New StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "\settings\timeexceptions.xml", xmlEncoding)
        Dim teclass(0) As TimeExceptionCollectionClass
        Dim s As New XmlSerializer(teclass.GetType)
        Try
            teclass = CType(s.Deserialize(r), TimeExceptionCollectionClass())
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error loading time exceptions: " & ex.ToString, Nothing)
            ' An unreadable file falls back to an empty array, so nothing is added but the count
            ' is still logged.
            teclass = New TimeExceptionCollectionClass() {}
        End Try
        r.Close()
        For Each t As TimeExceptionCollectionClass In teclass
            TimeExceptionsAPI.TimeExceptionSet.Add(t.Id, t)
        Next
        LogAPI.Log(LogAPI.EventType.Info, "Loaded: " & TimeExceptionsAPI.TimeExceptionSet.Count.ToString & " time exception(s)", Nothing)
    End Sub

    Public Sub SaveTimeExceptions()
        LogAPI.Log(LogAPI.EventType.Debug, "Trying to save Time Exceptions", Nothing)
        Dim i As Integer
        ' Sized exactly to the set, so an empty set writes an empty array.
        Dim TimeExceptionCollection(TimeExceptionsAPI.TimeExceptionSet.Count - 1) As TimeExceptionCollectionClass
        i = 0
        For Each de As DictionaryEntry In TimeExceptionsAPI.TimeExceptionSet
            TimeExceptionCollection(i) = CType(de.Value, TimeExceptionCollectionClass)
            i = i + 1
        Next
        Dim w As New XmlTextWriter(System.AppDomain.CurrentDomain.BaseDirectory & "\settings\timeexceptions.xml", xmlEncoding)
        Dim s As New XmlSerializer(TimeExceptionCollection.GetType)
        Try
            s.Serialize(w, TimeExceptionCollection)
        Catch ex As Exception
            LogAPI.Log(LogAPI.EventType.Err, "Error saving time exceptions: " & ex.ToString, Nothing)
        End Try
        w.Close()
    End Sub

    Public Class SerializationHelper
        Public Shared Function XmlSerialize(ByVal serializableObject As Object) As String
            Dim serializer As New XmlSerializer(serializableObject.GetType)
            Dim stream As New MemoryStream
            ' With no encoding given the writer emits UTF-8, which the UTF8 decoding on the return
            ' line relies on.
            Dim writer As New XmlTextWriter(stream, Nothing)
            serializer.Serialize(writer, serializableObject)
            Return System.Text.Encoding.UTF8.GetString(stream.ToArray)
        End Function

        ''' <summary>
        ''' The passed object is used only for its type; the overload below takes the type directly.
        ''' </summary>
        Public Shared Function XmlDeSerialize(ByVal xmlString As String, ByVal serializableObject As Object) As Object
            Dim serializer As New XmlSerializer(serializableObject.GetType)
            Dim stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlString))
            Return serializer.Deserialize(stream)
        End Function

        Public Shared Function XmlDeSerialize(ByVal xmlString As String, ByVal objectType As Type) As Object
            Dim serializer As New XmlSerializer(objectType)
            Dim stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlString))
            Return serializer.Deserialize(stream)
        End Function
    End Class
End Module
End Namespace
