' Runs one scheduled database task: it writes a start entry to the log, resolves variables in the
' configured SQL text, and can impersonate a stored network credential. It then looks up a stored
' connection, decrypts its connection string and hands both strings to one executor per data
' provider (ODBC, OLE DB, SqlClient, MySQL or Oracle). Each executor opens its own connection,
' builds a command and binds parameters for stored procedures only, runs ExecuteNonQuery, and logs
' failures instead of throwing. Execute undoes any impersonation at the end, after every executor
' has returned.
Imports MySql.Data.MySqlClient
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace Tasks
''' <summary>
''' TaskItem supplies the SQL settings and credential id. CurrentJob and CurrentTask supply the ids
''' written with each log entry, and CurrentTask can be Nothing.
''' </summary>
Friend Class DATABASEClass
    Inherits TaskBase
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose(Boolean). Nothing in this class reads it.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' Entry point with no return value: callers learn of failures only through the log and
    ''' ErrorLog. Its order is impersonate first, then look up and decrypt the connection, then
    ''' dispatch, and finally undo the impersonation, so the executor opens its connection under the
    ''' impersonated identity.
    ''' </summary>
    Public Sub Execute()
        Dim Cnst As VisualCron.ConnectionClass
        Dim NCred As VisualCron.NetworkCredentialClass
        Dim NetworkCredentialId As String = Nothing

        ' The start entry has its own Try so that an error while writing it is logged and the task
        ' still runs.
        Try
            ' With no CurrentTask, the entry is written with Nothing as the task id.
            If CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Information, TranslateText(167276) & TaskItem.Description & TranslateText(2752), CurrentJob.Id, Nothing)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Information, TranslateText(167276) & TaskItem.Description & TranslateText(2752), CurrentJob.Id, CurrentTask.Id)
            End If
        Catch ex As Exception
            Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167334) & ex.Message, CurrentJob.Id, Nothing)
        End Try

        Try
            ' Variables are resolved once here. The result serves as the SQL text for Text
            ' commands and as the procedure name for stored procedures.
            Dim SQLConnMil As String = VarClass.SetVar(TaskItem.SQL.Command, False, False)

            ' An empty id skips impersonation. In VB a Nothing string also compares equal to "",
            ' so a missing id skips it too.
            NetworkCredentialId = TaskItem.NetworkCredential
            If NetworkCredentialId <> "" Then
                NCred = NetworkCredentials.GetItem(NetworkCredentialId)

                ' An unknown credential raises an internal event and a log entry, but execution
                ' continues without impersonation.
                If NCred Is Nothing Then
                    VisualCronService.InternalEventsAPI.NetworkCredentialDoesNotExist(NetworkCredentialId, TaskItem)
                    Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167486), CurrentJob.Id, Nothing)
                Else
                    'Impersonate
                    Impersonation = New VisualCronAPI.ImpersonationClass
                    ' The stored user name, password and domain are decrypted only at this call.
                    ' LOGON32_LOGON_NEW_CREDENTIALS keeps the local identity and uses these
                    ' credentials only for outbound network access, such as reaching a remote
                    ' database server.
                    Dim ImpersonationResult As VisualCron.ImpersonationResultClass = Impersonation.Impersonate(Crypto.Decrypt(NCred.UserName), Crypto.Decrypt(NCred.PassWord), Crypto.Decrypt(NCred.Domain), True, False, False, False, False, False, VisualCron.NetworkCredentialClass.LOGON_TYPE.LOGON32_LOGON_NEW_CREDENTIALS, VisualCron.NetworkCredentialClass.LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT)
                    ' A failed logon is only logged, so the SQL still runs under the current
                    ' identity.
                    If Not ImpersonationResult.LoggedOn Then
                        Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167404), CurrentJob.Id, Nothing)
                    End If
                End If
            End If

            'Get connection
            Cnst = Connections.GetItem(TaskItem.SQL.ConnectionId)

            ' An unknown connection id raises an event and logs an error. No SQL runs, but control
            ' still reaches the impersonation undo below.
            If Cnst Is Nothing Then
                VisualCronService.InternalEventsAPI.ConnectionDoesNotExist(TaskItem.SQL.ConnectionId, TaskItem)
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167578), CurrentJob.Id, Nothing)
            Else
                ' Connection strings are stored encrypted and are decrypted just before they are
                ' passed to the provider.
                Dim ConnectionString As String = Crypto.Decrypt(Cnst.SQLConnection.ConnectionString)

                'Execute
                Select Case Cnst.SQLConnection.DataProvider
                    ' A provider value that no Case matches runs nothing and writes no log entry.
                    Case VisualCron.SQLConnectionClass.DataProviderT.ODBC
                        ExecuteODBC(ConnectionString, SQLConnMil)

                    Case VisualCron.SQLConnectionClass.DataProviderT.OleDb
                        ExecuteOLEDB(ConnectionString, SQLConnMil)

                    Case VisualCron.SQLConnectionClass.DataProviderT.SqlClient
                        ExecuteSqlClient(ConnectionString, SQLConnMil)

                    Case VisualCron.SQLConnectionClass.DataProviderT.MySQL
                        ExecuteMySQL(ConnectionString, SQLConnMil)

                    Case VisualCron.SQLConnectionClass.DataProviderT.Oracle
                        ExecuteOracle(ConnectionString, SQLConnMil)

                End Select
            End If
        Catch ex As Exception
            ' The executors catch their own errors, so exceptions reaching this point come mostly
            ' from variable resolution, credential or connection lookup, or decryption.
            ErrorLog.LogException(TranslateText(167670), ex)
        End Try

        ' This sits outside both Try blocks so that the identity is reverted even after an error
        ' above.
        If Not Impersonation Is Nothing Then
            Impersonation.UndoImpersonation(True, True)
        End If
    End Sub

    ''' <summary>
    ''' ODBC binds parameters by position, not by name. GetSQLText wraps a stored procedure name in
    ''' the ODBC call escape with one "?" per parameter, so the configured parameter order must
    ''' match the procedure's signature.
    ''' </summary>
    Private Sub ExecuteODBC(ByVal ConnectionString As String, ByVal SQLConnMil As String)
        Dim SQLCommand As OdbcCommand = Nothing
        Dim SQLConnection As OdbcConnection = Nothing
        Dim Param As OdbcParameter

        Try
            'Open connection
            SQLConnection = New System.Data.Odbc.OdbcConnection(ConnectionString)
            ' Opening the connection inside the Try means a bad connection string or an
            ' unreachable server is logged by the handlers below.
            SQLConnection.Open()

            'Get command ready
            Select Case TaskItem.SQL.CommandType
                Case CommandType.StoredProcedure
                    SQLCommand = New OdbcCommand(GetSQLText(SQLConnMil), SQLConnection)
                Case CommandType.Text
                    SQLCommand = New OdbcCommand(SQLConnMil, SQLConnection)
            End Select
            SQLCommand.CommandType = TaskItem.SQL.CommandType
            ' CommandTimeout is in seconds, and ADO.NET treats 0 as no limit.
            SQLCommand.CommandTimeout = TaskItem.SQL.CommandTimeout

            'Execute procedure
            If TaskItem.SQL.CommandType = CommandType.StoredProcedure Then
                ' Configured parameters are bound only for stored procedures. A Text command
                ' ignores them.
                For Each SQLparam As VisualCron.SQLParameterClass In TaskItem.SQL.Parameters
                    Param = New OdbcParameter
                    Param.ParameterName = SQLparam.Name

                    ' Each value is resolved and passed as a string whatever the procedure's
                    ' declared type, and the provider converts it.
                    Dim Value As String = VarClass.SetVar(SQLparam.Value, False, False)
                    Param.Value = Value
                    ' Direction has to be set before the size test below, because that test reads
                    ' Param.Direction.
                    Param.Direction = SQLparam.Direction
                    ' Size is the length of the resolved text, so "12345" gives 5; Output and
                    ' InputOutput get room for at least 4000 characters.
                    If Param.Direction = ParameterDirection.Input Then
                        Param.Size = Param.Value.ToString.Length
                    Else
                        Param.Size = Math.Max(Param.Value.ToString.Length, 4000)
                    End If
                    ' Values that the procedure writes to Output parameters are not read back
                    ' after execution.
                    SQLCommand.Parameters.Add(Param)
                Next
            End If

            'Execute
            SQLCommand.ExecuteNonQuery()
            ' This disposes and closes on success. The Finally block closes again, and closing an
            ' already closed ADO.NET connection is allowed.
            SQLCommand.Dispose()
            SQLConnection.Close()
        Catch ex As OdbcException
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If
        Catch ex As Exception
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If
        Finally
            'Close connection
            If Not SQLConnection Is Nothing Then
                ' Runs on both success and failure, so no path leaves the connection open.
                SQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the ODBC path, the resolved text is passed as is and CommandType tells the provider
    ''' whether it is a procedure name. OLE DB also binds parameters by position, in the order they
    ''' are added.
    ''' </summary>
    Private Sub ExecuteOLEDB(ByVal ConnectionString As String, ByVal SQLConnMil As String)
        Dim SQLCommand As OleDbCommand = Nothing
        Dim SQLConnection As OleDbConnection = Nothing
        Dim Param As OleDbParameter
        Dim SQLparam As VisualCron.SQLParameterClass = Nothing
        Dim Value As String = Nothing

        Try
            'Open connection
            SQLConnection = New System.Data.OleDb.OleDbConnection(ConnectionString)
            SQLConnection.Open()

            'Get command ready
            SQLCommand = New OleDbCommand(SQLConnMil, SQLConnection)
            SQLCommand.CommandType = TaskItem.SQL.CommandType
            SQLCommand.CommandTimeout = TaskItem.SQL.CommandTimeout

            'Execute procedure
            If TaskItem.SQL.CommandType = CommandType.StoredProcedure Then
                For Each SQLparam In TaskItem.SQL.Parameters
                    Param = New OleDbParameter With {.ParameterName = SQLparam.Name}
                    Value = VarClass.SetVar(SQLparam.Value, False, False)

                    Param.Value = Value
                    ' This test reads SQLparam.Direction because Param.Direction is assigned only
                    ' afterwards. For example, an Output value "abc" gets Size 4000 and a
                    ' 5000-character value gets 5000, while an Input value "abc" gets 3.
                    If SQLparam.Direction = ParameterDirection.Input Then
                        Param.Size = Param.Value.ToString.Length
                    Else
                        Param.Size = Math.Max(Param.Value.ToString.Length, 4000)
                    End If
                    Param.Direction = SQLparam.Direction
                    SQLCommand.Parameters.Add(Param)
                Next
            End If

            'Execute
            SQLCommand.ExecuteNonQuery()
            SQLCommand.Dispose()
            SQLConnection.Close()
        Catch ex As OleDbException
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, Nothing)
            End If
        Catch ex As Exception
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, Nothing)
            End If
        Finally
            'Close connection
            If Not SQLConnection Is Nothing Then
                SQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Both Case branches build the same command, so a stored procedure and plain text differ only
    ''' in the CommandType set below.
    ''' </summary>
    Private Sub ExecuteMySQL(ByVal ConnectionString As String, ByVal SQLConnMil As String)
        Dim SQLCommand As MySqlCommand = Nothing
        Dim SQLConnection As MySqlConnection = Nothing
        Dim Param As MySqlParameter
        Dim SQLparam As VisualCron.SQLParameterClass = Nothing
        Dim Value As String = Nothing

        Try
            'Open connection
            SQLConnection = New MySqlConnection(ConnectionString)
            SQLConnection.Open()

            'Get command ready
            Select Case TaskItem.SQL.CommandType
                Case CommandType.StoredProcedure
                    SQLCommand = New MySqlCommand(SQLConnMil, SQLConnection)
                Case CommandType.Text
                    SQLCommand = New MySqlCommand(SQLConnMil, SQLConnection)
            End Select
            SQLCommand.CommandType = TaskItem.SQL.CommandType
            SQLCommand.CommandTimeout = TaskItem.SQL.CommandTimeout

            'Execute procedure
            If TaskItem.SQL.CommandType = CommandType.StoredProcedure Then
                For Each SQLparam In TaskItem.SQL.Parameters
                    Param = New MySqlParameter With {.ParameterName = SQLparam.Name}
                    Value = VarClass.SetVar(SQLparam.Value, False, False)

                    Param.Value = Value
                    Param.Direction = SQLparam.Direction
                    ' Every direction gets the length of the resolved text here, so an empty
                    ' Output value gets Size 0.
                    Param.Size = Param.Value.ToString.Length
                    SQLCommand.Parameters.Add(Param)
                Next
            End If

            'Execute
            SQLCommand.ExecuteNonQuery()
            SQLCommand.Dispose()
            SQLConnection.Close()
        Catch ex As MySqlException
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If

        Catch ex As Exception
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If

        Finally
            'Close connection
            If Not SQLConnection Is Nothing Then
                SQLConnection.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Uses System.Data.OracleClient and follows the same steps as ExecuteOLEDB, including passing
    ''' the resolved text directly as the command text.
    ''' </summary>
    Private Sub ExecuteOracle(ByVal ConnectionString As String, ByVal SQLConnMil As String)
        Dim SQLCommand As OracleCommand = Nothing
        Dim SQLConnection As OracleConnection = Nothing
        Dim Param As OracleParameter
        Dim SQLparam As VisualCron.SQLParameterClass = Nothing
        Dim Value As String = Nothing

        Try
            'Open connection
            SQLConnection = New OracleConnection(ConnectionString)
            SQLConnection.Open()

            'Get command ready
            SQLCommand = New OracleCommand(SQLConnMil, SQLConnection)
            SQLCommand.CommandType = TaskItem.SQL.CommandType
            SQLCommand.CommandTimeout = TaskItem.SQL.CommandTimeout

            'Execute procedure
            If TaskItem.SQL.CommandType = CommandType.StoredProcedure Then
                For Each SQLparam In TaskItem.SQL.Parameters
                    Param = New OracleParameter With {.ParameterName = SQLparam.Name}
                    Value = VarClass.SetVar(SQLparam.Value, False, False)

                    Param.Value = Value
                    ' Same size rule as OLE DB: Input gets the value's length, and Output or
                    ' InputOutput gets at least 4000.
                    If SQLparam.Direction = ParameterDirection.Input Then
                        Param.Size = Param.Value.ToString.Length
                    Else
                        Param.Size = Math.Max(Param.Value.ToString.Length, 4000)
                    End If
                    Param.Direction = SQLparam.Direction
                    SQLCommand.Parameters.Add(Param)
                Next
            End If

            'Execute
            SQLCommand.ExecuteNonQuery()
            SQLCommand.Dispose()
            SQLConnection.Close()
        Catch ex As OracleException
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, Nothing)
            End If
        Catch ex As Exception
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167790) & ex.Message, CurrentJob.Id, Nothing)
            End If
        Finally
            'Close connection
            If Not SQLConnection Is Nothing Then
                SQLConnection.Close()
            End If
        End Try
    End Sub

    Private Sub ExecuteSqlClient(ByVal ConnectionString As String, ByVal SQLConnMil As String)
        Dim SQLCommand As SqlCommand = Nothing
        Dim SQLConnection As SqlConnection = Nothing
        Dim Param As SqlParameter
        Dim SQLparam As VisualCron.SQLParameterClass = Nothing
        Dim Value As String = Nothing

        Try
            'Open connection
            SQLConnection = New SqlConnection(ConnectionString)
            SQLConnection.Open()

            'Get command ready
            Select Case TaskItem.SQL.CommandType
                Case CommandType.StoredProcedure
                    SQLCommand = New SqlCommand(SQLConnMil, SQLConnection)
                Case CommandType.Text
                    SQLCommand = New SqlCommand(SQLConnMil, SQLConnection)
            End Select
            SQLCommand.CommandType = TaskItem.SQL.CommandType
            SQLCommand.CommandTimeout = TaskItem.SQL.CommandTimeout

            'Execute procedure
            If TaskItem.SQL.CommandType = CommandType.StoredProcedure Then
                For Each SQLparam In TaskItem.SQL.Parameters
                    Param = New SqlParameter
                    Param.ParameterName = SQLparam.Name
                    Value = VarClass.SetVar(SQLparam.Value, False, False)

                    Param.Value = Value
                    Param.Direction = SQLparam.Direction
                    ' Input gets the length of the resolved text, for example "abc" gives 3.
                    If Param.Direction = ParameterDirection.Input Then
                        Param.Size = Param.Value.ToString.Length
                    Else
                        ' In SqlClient a Size of -1 stands for the MAX length of variable-length
                        ' types such as nvarchar(max), so output values are not cut to the input's
                        ' length.
                        Param.Size = -1
                    End If
                    SQLCommand.Parameters.Add(Param)
                Next
            End If

            'Execute
            SQLCommand.ExecuteNonQuery()
            SQLCommand.Dispose()
            SQLConnection.Close()
        Catch ex As SqlException
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If
        Catch ex As Exception
            If Not CurrentTask Is Nothing Then
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, CurrentTask.Id)
            Else
                Log.CreateLogEntry(False, VisualCron.LogClass.EventT.Error, TranslateText(167722) & ex.ToString, CurrentJob.Id, Nothing)
            End If
        Finally
            'Close connection
            If Not SQLConnection Is Nothing Then
                SQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ODBC call escape used only by ExecuteODBC. It puts one "?" placeholder for each
    ''' configured parameter, whatever that parameter's direction.
    ''' </summary>
    Private Function GetSQLText(ByVal CommandText As String) As String
        Dim Text As String
        Dim Procedure As String = ""
        Dim Count As Integer
        Dim Split() As String

        ' The count check keeps the no-parameter case out of this branch: there the Remove below
        ' would get index -1 on an empty string and throw, and the call would gain empty
        ' parentheses.
        If TaskItem.SQL.Parameters.Count > 0 Then
            Procedure = String.Empty
            For Count = 0 To TaskItem.SQL.Parameters.Count - 1
                Procedure &= "?,"
            Next

            'Remove last comma
            Procedure = Procedure.Remove(Procedure.Length - 1, 1)
            ' With two parameters and CommandText "MyProc" this builds "{ call MyProc(?,?) }"; with no
            ' parameters the Else branch gives "{ call MyProc }". Only the ODBC path calls this.
            ReDim Split(4)
            'Build
            Split(0) = "{ call "
            Split(1) = CommandText
            Split(2) = "("
            Split(3) = Procedure
            Split(4) = ") }"

            'Result
            Text = String.Concat(Split)
        Else
            'Result
            Text = "{ call " & CommandText & " }"
        End If

        Return Text
    End Function

#Region " IDisposable Support "
    ''' <summary>
    ''' Only records that disposal happened. The class keeps no connection or command in fields,
    ''' because each executor closes its own.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object. The class declares none
        ' itself.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
