' Keeps network credentials in a shared in-memory dictionary keyed by Id, loads them from and
' saves them to an XML file holding a serialized credential array, and broadcasts every change to
' all connected handlers. LoadCredentials deserializes the file and passes each entry through
' SaveCredential, which stores it, logs it, sends a Sync message and, when its flag is set,
' rewrites the file. Deletion follows the same route with an NCDELETE command message. Only
' FindCredential and GetAllCredentials take the SyncRoot lock. An empty path argument always means
' the default settings file.
Imports System.IO

Namespace CredentialManagement

    Friend Class CredentialStore
        ''' <summary>
        ''' Shared state read and changed by every method here; adding an Id that already exists
        ''' replaces the earlier credential.
        ''' </summary>
        Public Shared Credentials As Dictionary(Of String, VisualCron.NetworkCredentialClass) = New Dictionary(Of String, VisualCron.NetworkCredentialClass)
        ''' <summary>
        ''' Lock object, taken only by FindCredential and GetAllCredentials; the add, delete and
        ''' save methods use the dictionary without it.
        ''' </summary>
        Public Shared SyncRoot As Object = New Object
        ''' <summary>
        ''' Default file location, built from the application's base directory.
        ''' </summary>
        Public Shared SettingsPath As String = AppDomain.CurrentDomain.BaseDirectory & "\settings\networkcredentials.xml"

        ''' <summary>
        ''' Merges the file into the dictionary: entries with a matching Id are replaced and other
        ''' entries are kept. OverwriteEnabledValues is handed to SaveCredential, so true rewrites
        ''' the file after each loaded entry. ExportOnError writes the dictionary back out only when
        ''' loading failed.
        ''' </summary>
        Public Shared Sub LoadCredentials(ByVal path As String, ByVal OverwriteEnabledValues As Boolean, ByVal ExportOnError As Boolean)
            Dim LoadFailed As Boolean = False
            Dim PathT As String = path
            ' An empty path falls back to SettingsPath.
            If PathT = String.Empty Then
                PathT = SettingsPath
            End If
            ' A missing file is only logged; LoadFailed stays False, so no export follows.
            If IO.File.Exists(PathT) Then
                'Log event
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Loading network credentials", Nothing)
                'Initialize
                Dim Reader As System.IO.StreamReader
                Dim e As VisualCron.NetworkCredentialClass
                Dim xmlSerializer As System.Xml.Serialization.XmlSerializer
                'Set reader and serializer
                Reader = New System.IO.StreamReader(PathT, New System.Text.UTF8Encoding())
                ' This one-element array only supplies the array type for the serializer and is
                ' replaced by the deserialized result.
                Dim loaded(0) As VisualCron.NetworkCredentialClass
                xmlSerializer = New System.Xml.Serialization.XmlSerializer(loaded.GetType)
                Try
                    'Deserialize
                    loaded = xmlSerializer.Deserialize(Reader)
                    ' The Finally block closes the reader again, which also covers the failure
                    ' path.
                    Reader.Close()
                    'Loop credentials
                    For Each e In loaded
                        'Add credential
                        SaveCredential(e, OverwriteEnabledValues, Nothing, String.Empty)
                    Next
                    'Log event
                    VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Loaded: " & Credentials.Count.ToString & " network credential(s)", Nothing)
                Catch ex As Exception
                    ' Set by a failure in deserializing or in SaveCredential for any entry;
                    ' entries added before the failure stay in the dictionary.
                    LoadFailed = True
                    'Log error
                    VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Err, "Error loading network credentials: " & ex.Message, Nothing)
                Finally
                    'Close reader
                    Reader.Close()
                End Try
            Else
                'File does not exists
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Network credentials file did not exist.", Nothing)
            End If
            'Should we save?
            If ExportOnError And LoadFailed Then
                ' The export writes whatever the dictionary now holds to SettingsPath, even when
                ' the load used another path.
                SaveCredentialsFile(String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the Id is unknown. The lock is released before that return.
        ''' </summary>
        Friend Shared Function FindCredential(ByVal id As String) As VisualCron.NetworkCredentialClass
            SyncLock CredentialStore.SyncRoot
                'Get credential
                If Credentials.ContainsKey(id) Then
                    'Return
                    Return Credentials(id)
                End If
            End SyncLock
            'Return
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the values under the lock, so callers can iterate the list while the dictionary
        ''' changes; the order follows the dictionary's values.
        ''' </summary>
        Friend Shared Function GetAllCredentials() As List(Of VisualCron.NetworkCredentialClass)
            SyncLock CredentialStore.SyncRoot
                'Initialize
                Dim credentialsL As New List(Of VisualCron.NetworkCredentialClass)
                'Loop credentials
                For Each credential As VisualCron.NetworkCredentialClass In Credentials.Values
                    'Add
                    credentialsL.Add(credential)
                Next
                'Return
                Return credentialsL
            End SyncLock
        End Function

        ''' <summary>
        ''' Works on a copied list because DeleteCredential removes entries, and removing from the
        ''' dictionary while enumerating it directly would throw. When DeleteAll is true, each
        ''' deletion rewrites the file.
        ''' </summary>
        Friend Shared Sub DeleteAllCredentials(ByVal DeleteAll As Boolean)
            'Loop credentials
            For Each Credential As VisualCron.NetworkCredentialClass In GetAllCredentials()
                'Delete
                DeleteCredential(Credential.Id, DeleteAll, Nothing, String.Empty)
            Next
        End Sub

        ''' <summary>
        ''' An unknown Id does nothing: nothing is logged, sent or saved.
        ''' </summary>
        Friend Shared Sub DeleteCredential(ByVal Id As String, ByVal DeleteAll As Boolean, Optional ByVal Message As VisualCron.MessageClass = Nothing, Optional ByVal Username As String = "")
            'Remove
            If Credentials.ContainsKey(Id) Then
                Credentials.Remove(Id)
                'Log event
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Deleted Credential: " & Id, Username)

                'Send updated task message
                CredentialStore.SendDeleteMessage(Id, Message)

                'Save credentials
                If DeleteAll Then
                    'Save
                    CredentialStore.SaveCredentialsFile(String.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds an XmlEncodedMessage whose command is NCDELETE and whose message text is the
        ''' credential Id.
        ''' </summary>
        Friend Shared Sub SendDeleteMessage(ByVal CredentialId As String, ByVal Message As VisualCron.MessageClass)
            'Initialize
            Dim messageE As New VisualCron.MessageClass
            messageE.MessageType = VisualCron.MessageClass.MType.XmlEncodedMessage
            messageE.XMLCommand = New VisualCron.XMLCommandClass
            messageE.XMLCommand.Command = "NCDELETE"
            messageE.XMLCommand.Message = CredentialId

            'Send updated task message
            If Message IsNot Nothing Then
                ' The Id of the originating message is copied when there is one; otherwise the new
                ' message keeps its own Id.
                If Message.Id IsNot Nothing Then
                    messageE.Id = Message.Id
                End If
            End If

            ' The serialized message goes to every handler through SendToAll.
            VisualCronService.Handlers.SendToAll(VisualCronService.MessageAPI.Serialize(messageE), 0)
        End Sub

        ''' <summary>
        ''' Adds or replaces by Id, logs the change as "Added" or "Updated", and broadcasts a Sync
        ''' message that carries the credential object. When OverwriteEnabledValues is true the file
        ''' is written afterwards; when it is false the change stays in memory only.
        ''' </summary>
        Friend Shared Sub SaveCredential(ByVal NetworkCredential As VisualCron.NetworkCredentialClass, ByVal OverwriteEnabledValues As Boolean, ByVal Message As VisualCron.MessageClass, ByVal Username As String)
            'Add or update
            If Credentials.ContainsKey(NetworkCredential.Id) Then
                Credentials(NetworkCredential.Id) = NetworkCredential
                'Log event
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Updated Credential (" & GetCredentialLabel(NetworkCredential) & ")", Username)
            Else
                'Add
                Credentials.Add(NetworkCredential.Id, NetworkCredential)
                'Log event
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Added Credential (" & GetCredentialLabel(NetworkCredential) & ")", Username)
            End If
            'Send message
            Dim MessageE As New VisualCron.MessageClass
            MessageE.MessageType = VisualCron.MessageClass.MType.Sync
            MessageE.Data = NetworkCredential
            'Send updated task message
            If Message IsNot Nothing Then
                If Message.Id IsNot Nothing Then
                    ' The originating message's Id is reused for the Sync message in the same way
                    ' as for deletions.
                    MessageE.Id = Message.Id
                End If
            End If
            VisualCronService.Handlers.SendToAll(VisualCronService.MessageAPI.Serialize(MessageE), 0)

            'Save credentials
            If OverwriteEnabledValues = True Then
                'Save
                SaveCredentialsFile(String.Empty)
            End If
            'Save credentials
            If OverwriteEnabledValues = True Then
                'Save
                SaveCredentialsFile(String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Serializes every dictionary value as one array. An empty path is replaced by
        ''' SettingsPath.
        ''' </summary>
        Public Shared Sub SaveCredentialsFile(ByVal path As String)
            'Test
            Dim PathT As String = path
            If PathT = String.Empty Then
                PathT = SettingsPath
            End If
            'Log event
            VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Info, "Saving Credentials", Nothing)
            'Initialize
            Dim stored((Credentials.Count - 1)) As VisualCron.NetworkCredentialClass
            ' The array is sized from Count and filled in the dictionary's order. With 3
            ' credentials it is stored(2), filled at 0, 1 and 2. With none, Count - 1 is -1,
            ' which gives an empty array.
            Dim i As Integer = 0
            ' The dictionary is read here without taking SyncRoot.
            For Each e As VisualCron.NetworkCredentialClass In Credentials.Values
                stored(i) = e
                i += 1
            Next

            Dim Writer As System.Xml.XmlTextWriter
            Dim xmlSerializer As System.Xml.Serialization.XmlSerializer

            'Set writer and serializer
            Writer = New System.Xml.XmlTextWriter(PathT, New System.Text.UTF8Encoding())
            xmlSerializer = New System.Xml.Serialization.XmlSerializer(stored.GetType)
            'Serialize 
            Try
                ' A serialization error is logged with its full exception text rather than
                ' rethrown, and the writer is still closed below.
                xmlSerializer.Serialize(Writer, stored)
            Catch ex As Exception
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Err, "Error saving network credentials: " & ex.ToString, Nothing)
            End Try
            Writer.Close()
        End Sub

        ''' <summary>
        ''' Returns one of three results: "No credential" for an empty id, the user@domain label for
        ''' a known id, and the not-found text for any other id.
        ''' </summary>
        Public Shared Function DescribeCredential(ByVal id As String) As String
            If id = String.Empty Then
                'No credential
                Return "No credential"
            ElseIf Credentials.ContainsKey(id) Then
                'Exists
                Return GetCredentialLabel(Credentials(id))
            Else
                'Nop
                Return "Could not find network credential"
            End If
        End Function

        ''' <summary>
        ''' Joins the user name and domain with "@", with each field converted through
        ''' ByteConverter.GetString.
        ''' </summary>
        Public Shared Function GetCredentialLabel(ByVal Credential As VisualCron.NetworkCredentialClass) As String
            'Return
            Return Global.Helpers.ByteConverter.GetString(Credential.UserName) & "@" & Global.Helpers.ByteConverter.GetString(Credential.Domain)
        End Function
    End Class
End Namespace
