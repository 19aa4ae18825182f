' Builds MRAssembly descriptions of .NET assemblies through ReflectionAPI and lists the methods
' held in a TrainingInfo as DataTables. An assembly can come from a file path that may hold job
' variables or from an Assembly already loaded. The two shared LoadAssembly overloads stand alone,
' while the table methods read the TrainingInfo property, whose backing value is shared by every
' instance.
Imports System.Data
Imports VisualCron
Imports VisualCron.Messages
Namespace VisualCronService
Public Class MRMethodReflectorExecutor


#Region "Initialization"


    Public Shared Function LoadAssembly(ByVal agc As Messages.AssemblyInfoGetClass) As MRAssembly

        Dim asmPath As String = String.Empty
        Dim mra As MRAssembly = Nothing

        ' The path is expanded in the context of the job and task, so variables in agc.Path are
        ' resolved before the file check.
        Dim varReplace As New VariableReplacerClass(agc.JobId, ReportingAPI.GetReportPath(agc.JobId, agc.TaskId), String.Empty, Nothing, Nothing)
        asmPath = varReplace.SetVar(agc.Path, False, False)

        ' The existence check sits outside the Try, so a missing file raises its own message
        ' rather than the wrapped load error.
        If Not IO.File.Exists(asmPath) Then
            Throw New Exception("Assembly not found: " & asmPath)
        End If

        Try
            mra = New MRAssembly
            ReflectionAPI.LoadAssembly(mra, asmPath, agc.GetPublicTypes, agc.GetPublicMethods)
        Catch ex As Exception
            ' Any load failure is rethrown as a plain Exception that carries only the inner
            ' message, not the original exception.
            Throw New Exception("The MRAssembly could not be loaded." & Environment.NewLine & ex.Message)
        End Try

        Return mra
    End Function

    Public Shared Function LoadAssembly(ByVal assembly As Reflection.Assembly, ByVal isPublic As Boolean, ByVal showPublicMethods As Boolean) As MRAssembly
        Dim mra As MRAssembly = Nothing

        Try
            mra = New MRAssembly
            ReflectionAPI.LoadAssembly(mra, assembly, isPublic, showPublicMethods)
        Catch ex As Exception
            Throw New Exception("The MRAssembly could not be loaded.. " & Environment.NewLine & ex.Message)
        End Try

        Return mra
    End Function

#End Region


#Region "Properties"

    Private _MethodsConfigXMLFilePath As String
    Public Property MethodsConfigXMLFilePath() As String
        Get
            Return _MethodsConfigXMLFilePath
        End Get
        Set(ByVal Value As String)
            _MethodsConfigXMLFilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared field behind an instance property, so setting it on one executor changes what every
    ''' executor sees.
    ''' </summary>
    Private Shared _TrainingInfo As TrainingInfo
    Public Property TrainingInfo() As TrainingInfo
        Get
            ' Created on first read, so the getter never returns Nothing, and assigning Nothing
            ' only leads to a new TrainingInfo on the next read.
            If _TrainingInfo Is Nothing Then
                _TrainingInfo = New TrainingInfo
            End If

            Return _TrainingInfo
        End Get
        Set(ByVal Value As TrainingInfo)
            _TrainingInfo = Value
        End Set
    End Property

#End Region


#Region "Methods"

    Public Function GetTrainingDataTable() As DataTable
        Dim dt As DataTable

        dt = New DataTable
        dt.Columns.Add("Method", Type.GetType("System.String"))
        dt.Columns.Add("Returns", Type.GetType("System.String"))
        dt.Columns.Add("Assembly", Type.GetType("System.String"))

        Dim mra As MRMethod
        ' One row per entry in MethodInfo.Values, so an empty collection gives a table with
        ' columns but no rows.
        For Each mra In Me.TrainingInfo.MethodInfo.Values
            dt.Rows.Add(mra.MethodDisplayName, mra.ReturnType, mra.AssemblyPath)
        Next

        Return dt
    End Function

    Public Function GetExecutionDataTable() As DataTable
        Dim dt As DataTable

        dt = New DataTable
        dt.Columns.Add("Method", Type.GetType("System.String"))
        dt.Columns.Add("Returns", Type.GetType("System.String"))
        dt.Columns.Add("Parameter type", Type.GetType("System.String"))
        dt.Columns.Add("Parameter name", Type.GetType("System.String"))
        dt.Columns.Add("Parameter value", Type.GetType("System.String"))

        Dim mra As MRMethod
        For Each mra In Me.TrainingInfo.MethodInfo.Values
            ' The three parameter columns start as empty strings.
            dt.Rows.Add(mra.MethodDisplayName, mra.ReturnType, "", "", "")
        Next

        Return dt
    End Function

#End Region


End Class
End Namespace
