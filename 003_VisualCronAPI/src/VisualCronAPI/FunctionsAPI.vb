Namespace VisualCronAPI
''' <summary>
''' A helpful collection of functions
''' </summary>
''' <remarks></remarks>
Public Class FunctionsAPI  
  ''' <summary>
  ''' Any of these characters makes Match use wildcard matching instead of a plain comparison.
  ''' </summary>
  Private Shared WildcardChars() As Char = New Char() {"*"c, "?"c}

  ''' <summary>
  ''' Checks if a string contains the characters * or ?
  ''' </summary>
  ''' <param name="s">The string that will be checked</param>
  ''' <returns>Boolean (True/False)</returns>
  ''' <remarks></remarks>
  Public Shared Function ContainsWildcard(ByVal s As String) As Boolean
    ' Or evaluates both checks every time; a Nothing argument throws.
    Return s.Contains(StringDecoder.v("KgA=")) Or s.Contains(StringDecoder.v("PwA="))
  End Function

  ''' <summary>
  ''' Checks if the string matches the filename pattern
  ''' </summary>
  ''' <param name="pattern">The filename pattern</param>
  ''' <param name="s">The string that is being checked</param>
  ''' <returns>Boolean (True/False)</returns>
  ''' <remarks></remarks>
  Public Shared Function [Match](
        ByVal pattern As String, ByVal s As String
        ) As Boolean
    Return [Match](pattern, s, False)
  End Function

  ''' <summary>
  ''' Checks if the string matches the filename pattern
  ''' </summary>
  ''' <param name="pattern">The filename pattern</param>
  ''' <param name="s">The string that is being checked</param>
  ''' <param name="caseSensitive">If the matching should be case sensitive</param>
  ''' <returns>Boolean (True/False)</returns>
  ''' <remarks></remarks>
  Public Shared Function [Match](
        ByVal pattern As String, ByVal s As String, ByVal caseSensitive As Boolean
        ) As Boolean
    ' ToLower uses the current culture, so case-insensitive results can depend on it.
    If Not caseSensitive Then
      pattern = pattern.ToLower()
      s = s.ToLower()
    End If

    ' if there are no wildcards in the pattern then
    ' we can just compare the strings
    If pattern.IndexOfAny(WildcardChars) = -1 Then
      Return s = pattern
    End If

    Dim i As Integer = 0
    Dim j As Integer = 0
    ' Compares the part of the pattern before the first '*' one character at a time; '?' matches
    ' any single character.
    While i < s.Length AndAlso j < pattern.Length AndAlso pattern.Chars(j) <> "*"c
      If pattern.Chars(j) <> s.Chars(i) AndAlso pattern.Chars(j) <> "?"c Then
        Return False
      End If
      i += 1
      j += 1
    End While

    ' Reached only when the pattern has no '*', so a match also needs s to be used up.
    If j = pattern.Length Then
      Return s.Length = pattern.Length
    End If

    Dim cp As Integer = 0
    Dim mp As Integer = 0

    While i < s.Length
      If j < pattern.Length AndAlso pattern.Chars(j) = "*"c Then
        If System.Math.Min(System.Threading.Interlocked.Increment(j), j - 1) >= pattern.Length Then
          Return True
        End If
        mp = j

        ' Remembers where to retry if the text after this '*' later fails to match.
        cp = i + 1
      ElseIf j < pattern.Length AndAlso (pattern.Chars(j) = s.Chars(i) OrElse pattern.Chars(j) = "?"c) Then
        j += 1
        i += 1
      Else
        ' Backtracking: the last '*' takes one more character of s, and matching restarts just
        ' after it. For "a*c" and "abbc", the '*' takes "b", then "bb", then 'c' matches.
        j = mp
        i = Math.Min(System.Threading.Interlocked.Increment(cp), cp - 1)
      End If
    End While

    ' Trailing '*'s can match nothing, so they are skipped once s is used up.
    While j < pattern.Length AndAlso pattern.Chars(j) = "*"c
      j += 1
    End While

    Return j >= pattern.Length
  End Function

End Class
End Namespace
