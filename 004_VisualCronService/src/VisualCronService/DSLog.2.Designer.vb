Option Strict Off
Option Explicit On

Namespace VisualCronService
Partial Public Class DSLog
    Inherits Global.System.Data.DataSet
    
    Partial Public Class TaskLogDataTable
        Inherits Global.System.Data.TypedTableBase(Of TaskLogRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ExitCodeResultColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExitCodeResult
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As TaskLogRow
            Get
                Return CType(Me.Rows(index),TaskLogRow)
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddTaskLogRow(ByVal row As TaskLogRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddTaskLogRow(ByVal TaskId As System.Guid, ByVal StartDate As Date, ByVal ExecutionTime As Double, ByVal ExitCode As Integer, ByVal ExecutionId As System.Guid, ByVal TaskPId As Long, ByVal StandardOutput As String, ByVal StandardError As String, ByVal ExitCodeResult As Byte) As TaskLogRow
            Dim rowTaskLogRow As TaskLogRow = CType(Me.NewRow,TaskLogRow)
            Dim columnValuesArray() As Object = New Object() {TaskId, StartDate, ExecutionTime, ExitCode, ExecutionId, TaskPId, StandardOutput, StandardError, ExitCodeResult}
            rowTaskLogRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowTaskLogRow)
            Return rowTaskLogRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As TaskLogDataTable = CType(MyBase.Clone,TaskLogDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New TaskLogDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnTaskId = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(158144))
            Me.columnStartDate = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(157598))
            Me.columnExecutionTime = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(157672))
            Me.columnExitCode = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(157620))
            Me.columnExecutionId = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(157702))
            Me.columnTaskPId = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(158126))
            Me.columnStandardOutput = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(79110))
            Me.columnStandardError = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(79080))
            Me.columnExitCodeResult = MyBase.Columns(Global.VisualCronService.StringTable.Resources.GetString(157640))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnTaskId = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(158144), GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTaskId)
            Me.columnStartDate = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(157598), GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartDate)
            Me.columnExecutionTime = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(157672), GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExecutionTime)
            Me.columnExitCode = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(157620), GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExitCode)
            Me.columnExecutionId = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(157702), GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExecutionId)
            Me.columnTaskPId = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(158126), GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTaskPId)
            Me.columnStandardOutput = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(79110), GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStandardOutput)
            Me.columnStandardError = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(79080), GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStandardError)
            Me.columnExitCodeResult = New Global.System.Data.DataColumn(Global.VisualCronService.StringTable.Resources.GetString(157640), GetType(Byte), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExitCodeResult)
            Me.columnStandardOutput.MaxLength = 536870911
            Me.columnStandardError.MaxLength = 536870911
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewTaskLogRow() As TaskLogRow
            Return CType(Me.NewRow,TaskLogRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New TaskLogRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(TaskLogRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent TaskLogRowChanged(Me, New TaskLogRowChangeEvent(CType(e.Row,TaskLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent TaskLogRowChanging(Me, New TaskLogRowChangeEvent(CType(e.Row,TaskLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent TaskLogRowDeleted(Me, New TaskLogRowChangeEvent(CType(e.Row,TaskLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent TaskLogRowDeleting(Me, New TaskLogRowChangeEvent(CType(e.Row,TaskLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemoveTaskLogRow(ByVal row As TaskLogRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
End Class
End Namespace
