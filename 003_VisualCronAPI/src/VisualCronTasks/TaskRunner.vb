' Defines regex patterns for colon-delimited tokens and brace-wrapped function calls, and keeps a
' server and trigger id for text expansion. Every text method returns an empty string and
' SplitArguments returns Nothing, so no expansion takes place.
Imports System.Text.RegularExpressions
Imports VisualCron
Namespace VisualCronTasks

Friend Class TaskRunner

    'Constants
    Private Const TokenPattern As String = ":\w{1,}:"
    ''' <summary>
    ''' Matches {name(args)}, where the name excludes braces, brackets and '(' and args may be
    ''' empty; "{Upper(abc)}" yields groups "Upper" and "abc".
    ''' </summary>
    Private Const FunctionPattern As String = "\{([^\{\}\[\]\(]+)\(([^\{\}\[\]\(]*)\)\}"

    ''' <summary>
    ''' Matches one or more word characters between colons, such as ":Name:"; an empty "::" does not
    ''' match.
    ''' </summary>
    Private tokenRegex As Regex = New Regex(TaskRunner.TokenPattern)
    Private functionRegex As Regex = New Regex(TaskRunner.FunctionPattern)
    Private counter As Integer

    Friend Server As VisualCronAPI.Server
    Friend TriggerId As String

    'Constructor
    Public Sub New(ByVal server As VisualCronAPI.Server, _
    ByVal job As JobClass, _
    ByVal task As TaskClass, ByVal triggerId As String)
        Me.Server = server
        Me.TriggerId = triggerId
    End Sub

    ''' <summary>
    ''' Leaves Server and TriggerId as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Function ExpandPlaceholders(ByVal text As String, Optional ByVal flag As Boolean = False) As String
        Return ""
    End Function
    Private Function ProcessText(ByVal text As String) As String
        Return ""
    End Function
    Private Function SplitArguments(ByVal text As String) As String()
        Return Nothing
    End Function
    Private Function ReplaceTokenMatch(ByVal match As Match) As String
        Return ""
    End Function
    Private Function ReplaceFunctionMatch(ByVal match As Match) As String
        Return ""
    End Function
    Private Function EvaluateTokenMatch(ByVal match As Match) As String
        Return ""
    End Function
    Private Function EvaluateFunctionMatch(ByVal match As Match) As String
        Return ""
    End Function
    Public Function ExpandTaskText(ByVal text As String) As String
        Return ""
    End Function
End Class
End Namespace
