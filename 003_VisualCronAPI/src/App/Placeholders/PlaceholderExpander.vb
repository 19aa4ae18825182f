Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Text.RegularExpressions
Imports VisualCron

Namespace App.Placeholders
	Friend Partial Class PlaceholderExpander
		Private Const VariablePattern As String = ":\w{1,}:"
		Private Const FunctionCallPattern As String = "\{([^\{\}\[\]\(]+)\(([^\{\}\[\]\(]*)\)\}"
		Friend _server As VisualCronAPI.Server
		Public _job As JobClass = Nothing
		Public _task As TaskClass = Nothing
		Friend _taskRunId As String = String.Empty
		Private _variableRegex As Regex
		Private _functionCallRegex As Regex
		Public Sub New(ByVal s As VisualCronAPI.Server, ByVal j As JobClass, ByVal t As TaskClass, ByVal taskRunId As String)
			Me._server = s
			Me._job = j
			Me._task = t
			Me._taskRunId = taskRunId
			Me._variableRegex = New Regex(StringDecoder.v(""))
			Me._functionCallRegex = New Regex(StringDecoder.v(""))
		End Sub

		Public Sub New()
			Me._variableRegex = New Regex(StringDecoder.v(""))
			Me._functionCallRegex = New Regex(StringDecoder.v(""))
		End Sub

		Private _nestingLimit As Integer = 3
		''' <summary>
		''' Replaces each :TOKEN: in the text by its value. With nested set, the result is expanded
		''' again, up to the nesting limit, while values still hold tokens. {Func(args)} calls are
		''' left as they are: no copy of this class names a function to evaluate.
		''' </summary>
		Friend Function Expand(ByVal text As String, ByVal nested As Boolean) As String
			If text Is Nothing Then Return text
			' The pattern is a hidden string; where it is empty, VariablePattern is the one meant.
			Dim tokens As Regex = Me._variableRegex
			If tokens.ToString() = "" Then tokens = New Regex(VariablePattern)
			Dim result As String = tokens.Replace(text, AddressOf ExpandToken)
			Dim depth As Integer = 1
			While nested AndAlso depth < _nestingLimit AndAlso tokens.IsMatch(result)
				result = tokens.Replace(result, AddressOf ExpandToken)
				depth += 1
			End While
			Return result
		End Function

		Private Function ExtractVariableName(ByVal c As String) As String
			Dim start As Integer = c.IndexOf(StringDecoder.v("KAA="))
			Return c.Substring(start + 1, c.Length - start - 3)
		End Function

		Private Function SplitFunctionArguments(ByVal c As String) As String()
			Dim separator As String = StringDecoder.v("LAA=")

			If c.Contains(StringDecoder.v("fAA=")) Then
				separator = StringDecoder.v("fAA=")
			End If

			Dim arg As String = Me.ExtractVariableName(c)

			If arg = "" Then
				Return Nothing
			End If

			Return arg.Split(separator.ToCharArray())
		End Function

	End Class
End Namespace
