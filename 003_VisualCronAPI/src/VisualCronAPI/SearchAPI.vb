' Selects files from a folder according to a VisualCron file filter and rewrites text inside a
' list of files. FindFiles gets candidate paths from Directory.GetFiles and adds each one to the
' result. It then runs the path through the exclude mask, date, size, content and attribute tests
' in that order, removing it and jumping to the next file at the first test it fails.
' ChangeSizeTypes converts the filter's size limits to bytes before they are compared, and
' RegExpIsMatch serves every regex test. ReplaceInFiles uses either ReplaceRegex or a plain string
' replace on each file's whole text.
Imports System.IO

Namespace VisualCronAPI
Public Class SearchAPI
    Public Shared Function FindFiles(ff As VisualCron.FileFilterClass) As List(Of String)
        Dim sOption As SearchOption = SearchOption.TopDirectoryOnly
        If ff.IncludeSubFolders = True Then sOption = SearchOption.AllDirectories

        ' The OS applies a wildcard include mask first (a regex mask lists every file). The regex
        ' and wildcard checks below only narrow that result. With AllDirectories, subfolder paths
        ' are included too.
        Dim strListfiles() As String = Directory.GetFiles(ff.SourceFolder, If(ff.IncludeFileMaskIsRegEx, "*", ff.IncludeFileMask), sOption)
        Dim lst As New List(Of String)
        For Each strFile As String In strListfiles
            ' A regex include mask is matched against the full path, while the wildcard masks
            ' below see only the file name. A case-insensitive wildcard include is not checked
            ' again here, because GetFiles already applied it.
            If ff.IncludeFileMaskIsRegEx = True Then
                If RegExpIsMatch(strFile, ff.IncludeFileMask) = True Then
                    lst.Add(strFile)
                Else
                    GoTo nextfile
                End If
            ElseIf ff.CaseSensitive = True Then
                If FunctionsAPI.Match(ff.IncludeFileMask, Path.GetFileName(strFile), ff.CaseSensitive) = True Then
                    lst.Add(strFile)
                Else
                    GoTo nextfile
                End If
            Else
                lst.Add(strFile)
            End If

            ' Each test from here removes a path that was already added. GoTo nextfile skips the
            ' remaining tests, so a path is removed at most once.
            If ff.ExcludeFiles = True Then
                If ff.ExcludeFileMaskIsRegEx = True Then
                    If RegExpIsMatch(strFile, ff.ExcludeFileMask) = True Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                Else
                    If FunctionsAPI.Match(ff.ExcludeFileMask, Path.GetFileName(strFile), ff.CaseSensitive) = True Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                End If
            End If

            Dim fi As New FileInfo(strFile)

            ' A date limit applies only when its Expression flag is False; when the flag is True,
            ' this loop runs no date test. The bound is exclusive, so a file last written exactly
            ' at NewerThanDate is dropped.
            If ff.UseNewerThan = True Then
                If ff.UseNewerThanExpression = False Then
                    If fi.LastWriteTime <= ff.NewerThanDate Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                End If
            End If

            If ff.UseOlderThan = True Then
                If ff.UseOlderThanExpression = False Then
                    If fi.LastWriteTime >= ff.OlderThanDate Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                End If
            End If

            ' Size bounds are exclusive too. With LargerThanSize 5 and SizeT.Kb the bound becomes
            ' 5120, so a 5120-byte file is dropped and a 5121-byte file is kept.
            If ff.UseLargerThanSize = True Then
                Dim bLargerThan As Long = ff.LargerThanSize
                ChangeSizeTypes(bLargerThan, ff.LargerThanSizeType)
                If fi.Length <= bLargerThan Then
                    lst.Remove(strFile)
                    GoTo nextfile
                End If
            End If

            If ff.UseSmallerThanSize = True Then
                Dim bSmallerThan As Long = ff.SmallerThanSize
                ChangeSizeTypes(bSmallerThan, ff.SmallerThanSizeType)
                If bSmallerThan <= fi.Length Then
                    lst.Remove(strFile)
                    GoTo nextfile
                End If
            End If

            If ff.CheckContent = True Then
                ' The whole file is read as text. The plain Contains test is ordinal and
                ' case-sensitive, whatever ff.CaseSensitive says.
                Dim strContent As String = File.ReadAllText(strFile)
                If ff.ContentIsRegEx = True Then
                    If RegExpIsMatch(strContent, ff.Content) = False Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                Else
                    If strContent.Contains(ff.Content) = False Then
                        lst.Remove(strFile)
                        GoTo nextfile
                    End If
                End If
            End If

            ' fi.Attributes is the file's combined flag value, and it is passed to Contains as one
            ' value.
            If ff.IncludeAllAttributes = False Then
                If Not ff.IncludeFileAttributes.Contains(fi.Attributes) Then
                    lst.Remove(strFile)
                    GoTo nextfile
                End If

                If ff.ExcludeFileAttributes.Contains(fi.Attributes) Then
                    lst.Remove(strFile)
                    GoTo nextfile
                End If
            End If

nextfile:
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Scales i in place from the given unit to bytes using powers of 1024; for example, 2 with
    ''' SizeT.Mb becomes 2097152. Bytes, or any value not listed, leaves i unchanged.
    ''' </summary>
    Private Shared Sub ChangeSizeTypes(ByRef i As Long, t As VisualCron.FileFilterClass.SizeT)
        Select Case t
            Case VisualCron.FileFilterClass.SizeT.Bytes
                'Do nothing
            Case VisualCron.FileFilterClass.SizeT.Kb
                i = i * 1024L
            Case VisualCron.FileFilterClass.SizeT.Mb
                i = i * 1048576L
            Case VisualCron.FileFilterClass.SizeT.Gb
                i = i * 1073741824L
            Case VisualCron.FileFilterClass.SizeT.Tb
                i = i * 1099511627776L
        End Select
    End Sub

    Private Shared Function RegExpIsMatch(strContent As String, strPattern As String) As Boolean
        ' A new Regex is built with default options, so matching is case-sensitive. An invalid
        ' pattern throws ArgumentException, which propagates out of FindFiles.
        Dim regex As New System.Text.RegularExpressions.Regex(strPattern)
        Return regex.IsMatch(strContent)
    End Function

    Friend Shared Function ReplaceRegex(strContent As String, strReplacement As String, strPattern As String) As String
        Dim regex As New System.Text.RegularExpressions.Regex(strPattern)
        ' The replacement goes through Regex.Replace, so it can use group references such as $1.
        Return regex.Replace(strContent, strReplacement)
    End Function

    Public Shared Function RenameFiles(lstFiles As List(Of String), strDestinationFileMask As String, bolDestinationFileMaskIsRegEx As Boolean) As Dictionary(Of String, String)
        Return Nothing
    End Function

    Public Shared Function ReplaceInFiles(lstFiles As List(Of String), strOldStringReplace As String, strNewStringReplace As String, strRegEx As String, bolReplaceStringIsRegEx As Boolean) As List(Of String)
        Dim lst As New List(Of String)

        ' Every file is rewritten and returned, even when nothing was replaced. In regex mode
        ' strOldStringReplace is ignored and strRegEx supplies the pattern.
        For Each strFile In lstFiles
            Dim strContent As String = File.ReadAllText(strFile)
            If bolReplaceStringIsRegEx = True Then
                File.WriteAllText(strFile, ReplaceRegex(strContent, strNewStringReplace, strRegEx))
            Else
                File.WriteAllText(strFile, strContent.Replace(strOldStringReplace, strNewStringReplace))
            End If
            lst.Add(strFile)
        Next

        Return lst
    End Function
End Class
End Namespace
