' Builds a target file name from a source name and a wildcard mask such as "*.bak". Both strings
' are split at their last dot, and the name and extension parts are resolved separately. A part
' without wildcards is copied literally, "*" becomes the whole matching source part, and each "?"
' takes the next source character. Any "?" still left over is stripped at the end.
Namespace VisualCronService
    Public Class AlternativeRenameMethod

        Public Shared Function GetRenameFileString(ByVal strFileName As String, ByVal strMask As String) As String
            Dim iPosition, iCounter As Integer
            Dim strFileExt, strFileBase, strMaskExt, strMaskBase, strNewFileName, strNewExt As String

            ' A lone "*" keeps the whole source name, extension included.
            If strMask = "*" Then
                Return strFileName
            End If

            strMaskExt = ""
            strFileExt = ""
            strNewExt = ""

            'Split the source file name into name and extension
            iPosition = InStrRev(strFileName, ".")
            ' "report.txt" splits into "report" and "txt"; without a dot the whole name is the
            ' base and the extension stays empty.
            If iPosition > 0 Then
                strFileBase = Left(strFileName, iPosition - 1)
                strFileExt = Mid(strFileName, iPosition + 1)
            Else
                strFileBase = strFileName
            End If

            'Split the mask into name and extension
            iPosition = InStrRev(strMask, ".")
            If iPosition > 0 Then
                strMaskBase = Left(strMask, iPosition - 1)
                strMaskExt = Mid(strMask, iPosition + 1)
            Else
                strMaskBase = strMask
            End If

            ' A mask with no dot, or one ending in a dot, has no extension part, so this branch
            ' alone decides whether the source extension is kept.
            If strMaskExt = "" Then
                iPosition = InStr(1, strMaskBase, "*")
                If InStr(1, strMaskBase, "*") <= 0 And InStr(1, strMaskBase, "?") <= 0 Then
                    strNewFileName = strMaskBase
                ElseIf iPosition > 0 Then
                    iCounter = Len(strMaskBase)
                    strNewFileName = Replace(strMaskBase, "*", strFileBase)
                    ' The source extension is appended only when the first asterisk ends the mask:
                    ' "new_*" on "a.txt" gives "new_a.txt", but "*_x" gives "a_x".
                    If iPosition = iCounter AndAlso strFileExt <> "" Then
                        strNewFileName = strNewFileName & "." & strFileExt
                    End If
                Else
                    iCounter = 1
                    ' Filling starts at the first source character whatever the position of the
                    ' "?"; past the end of the base Mid returns an empty string, so that "?"
                    ' vanishes. "R??" on "report.txt" gives "Rre".
                    Do
                        iPosition = InStr(1, strMaskBase, "?")
                        If iPosition <= 0 Then Exit Do
                        strMaskBase = Left(strMaskBase, iPosition - 1) & Mid(strFileBase, iCounter, 1) & Mid(strMaskBase, iPosition + 1)
                        iCounter += 1
                    Loop
                    strNewFileName = strMaskBase
                End If
            Else
                'Name part
                iPosition = InStr(1, strMaskBase, "*")
                If InStr(1, strMaskBase, "*") <= 0 And InStr(1, strMaskBase, "?") <= 0 Then
                    strNewFileName = strMaskBase
                ElseIf iPosition > 0 Then
                    iCounter = Len(strMaskBase)
                    strNewFileName = Replace(strMaskBase, "*", strFileBase)
                Else
                    iCounter = 1
                    Do
                        iPosition = InStr(1, strMaskBase, "?")
                        If iPosition <= 0 Then Exit Do
                        strMaskBase = Left(strMaskBase, iPosition - 1) & Mid(strFileBase, iCounter, 1) & Mid(strMaskBase, iPosition + 1)
                        iCounter += 1
                    Loop
                    strNewFileName = strMaskBase
                End If

                'Extension part
                iPosition = InStr(1, strMaskExt, "*")
                If InStr(1, strMaskExt, "*") <= 0 And InStr(1, strMaskExt, "?") <= 0 Then
                    strNewExt = strMaskExt
                ElseIf iPosition > 0 Then
                    strNewExt = Replace(strMaskExt, "*", strFileExt)
                Else
                    iCounter = 1
                    Do
                        iPosition = InStr(1, strMaskExt, "?")
                        If iPosition <= 0 Then Exit Do
                        strMaskExt = Left(strMaskExt, iPosition - 1) & Mid(strFileExt, iCounter, 1) & Mid(strMaskExt, iPosition + 1)
                        iCounter += 1
                    Loop
                    strNewExt = strMaskExt
                End If
            End If

            If strNewExt <> "" Then
                strNewFileName = strNewFileName & "." & strNewExt
            End If

            ' Leftover "?" come from masks that mix "*" and "?", which the asterisk branches do
            ' not fill: "*_?.log" on "data.txt" gives "data_.log".
            strNewFileName = Replace(strNewFileName, "?", "")
            Return strNewFileName
        End Function

    End Class
End Namespace
