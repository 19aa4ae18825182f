' Builds a target file name from a source name and a wildcard mask by matching mask positions to
' the same indexes in the whole source name, without splitting off extensions first. Every "*" is
' resolved first, then every "?", and each pass goes through Replace_Add. Replace_Add repeatedly
' takes the first remaining wildcard, gets its text from GetAsteriskReplacement or
' GetQuestionMarkReplacement and splices it in. The "?" helper can also rewrite the mask itself
' through its ByRef argument.
Namespace VisualCronService
    Public Class NewRenameMethod

        Public Shared Function GetRenameFileString(ByVal strFileName As String, ByVal strMask As String) As String
            Dim strNewFileName As String

            ' Both "*" and "*.*" keep the source name unchanged.
            If strMask = "*" Then
                Return strFileName
            End If
            If strMask = "*.*" Then
                Return strFileName
            End If

            strNewFileName = strMask

            'Replace asterisks with parts of the source file name
            If strNewFileName.IndexOf("*") >= 0 Then
                strNewFileName = Replace_Add(strFileName, strNewFileName, "*"c)
            End If

            'Replace question marks with single characters of the source file name
            If strNewFileName.IndexOf("?") >= 0 Then
                strNewFileName = Replace_Add(strFileName, strNewFileName, "?"c)
            End If

            Return strNewFileName
        End Function

        Private Shared Function Replace_Add(ByVal strFileName As String, ByVal strMask As String, ByVal sChar As Char) As String
            Dim strRenameTo As String
            Dim iPosition As Integer
            Dim strBefore, strInsert, strAfter As String
            Dim iDot, iAfter As Integer

            strRenameTo = strMask
            iPosition = strRenameTo.IndexOf(sChar)
            Do While iPosition >= 0
                strBefore = strRenameTo.Substring(0, iPosition)
                strInsert = ""

                If sChar = "*"c Then
                    strInsert = GetAsteriskReplacement(strFileName, strRenameTo, iPosition, strInsert)
                ElseIf sChar = "?"c Then
                    strInsert = GetQuestionMarkReplacement(strFileName, strRenameTo, iPosition, strInsert)
                End If

                ' Only the "?" helper changes strRenameTo. Once it has removed every "?", the tail
                ' is read from the rewritten mask past the insert's length; otherwise the tail
                ' starts right after the wildcard.
                If strRenameTo.IndexOf(sChar) < 0 Then
                    strAfter = strRenameTo.Substring(iPosition + strInsert.Length)
                Else
                    strAfter = strRenameTo.Substring(iPosition + 1)
                End If
                ' When mask text follows the wildcard, a trailing extension in the insert is cut
                ' so it is not doubled: "*_old" on "report.txt" inserts "report.txt", which is cut
                ' to "report". If another dot appears past index 0 before the last one, the insert
                ' is instead cut at the last occurrence of the following text.
                If strAfter <> "" Then
                    'Remove the extension of the inserted part when the mask continues
                    iDot = strInsert.LastIndexOf("."c)
                    If iDot > 0 Then
                        Dim strInsertStart As String = strInsert.Substring(0, iDot - 1)
                        If strInsertStart.LastIndexOf("."c) <= 0 Then
                            strInsert = strInsert.Substring(0, iDot)
                        Else
                            iAfter = strInsert.LastIndexOf(strAfter)
                            If iAfter > 0 Then
                                strInsert = strInsert.Substring(0, strInsert.LastIndexOf(strAfter))
                            End If
                        End If
                    End If
                End If

                strRenameTo = strBefore & strInsert & strAfter
                iPosition = strRenameTo.IndexOf(sChar)
            Loop

            Return strRenameTo
        End Function

        Private Shared Function GetAsteriskReplacement(ByVal strFileName As String, ByVal strRenameTo As String, ByVal iPosition As Integer, ByVal strInsert As String) As String
            Dim iLastPosition As Integer
            Dim strNextChar As String
            Dim iDot As Integer

            iLastPosition = -1
            ' The insert runs from the asterisk's index to the last occurrence in the source of
            ' the mask character after the asterisk: "*.bak" on "report.txt" gives "report.bak".
            If iPosition + 2 <= strRenameTo.Length Then
                'Find the character that follows the asterisk in the source file name
                strNextChar = strRenameTo.Substring(iPosition + 1, 1)
                iLastPosition = strFileName.LastIndexOf(strNextChar)
            End If

            If iLastPosition >= 0 Then
                If iLastPosition >= iPosition Then
                    strInsert = strFileName.Substring(iPosition, iLastPosition - iPosition)
                Else
                    strInsert = If(strFileName.Length > iPosition, strFileName.Substring(iPosition), "")
                End If
            Else
                ' With no usable following character, a mask with a dot takes the source's extension.
                iDot = strRenameTo.LastIndexOf(".")
                ' "backup.*" on "report.txt" inserts "txt", and a source without a dot yields its
                ' whole name. With no dot in the mask, the source from the asterisk's index onward
                ' is taken when it is long enough.
                If iDot > 0 AndAlso strFileName.Length > iDot - 1 Then
                    strInsert = strFileName.Substring(strFileName.LastIndexOf(".") + 1)
                ElseIf iDot = 0 Then
                    strInsert = strFileName.Substring(iDot + 2)
                ElseIf strFileName.Length >= iPosition Then
                    strInsert = strFileName.Substring(iPosition)
                ElseIf iDot > 0 Then
                    strInsert = strFileName.Substring(strFileName.LastIndexOf(".") + 1)
                End If
            End If

            Return strInsert
        End Function

        Private Shared Function GetQuestionMarkReplacement(ByVal strFileName As String, ByRef strRenameTo As String, ByVal iPosition As Integer, ByVal strInsert As String) As String
            Dim iFileDot As Integer
            Dim strBefore, strRemoved, strAfter As String
            Dim iNextDot As Integer

            iFileDot = strFileName.LastIndexOf("."c)

            ' A "?" right after a mask dot first takes the first character of the source
            ' extension. That value is kept only when the mask position lies past the end of the
            ' source.
            If iPosition - 1 > 0 AndAlso strRenameTo.Substring(iPosition - 1, 1) = "." Then
                strInsert = strFileName.Substring(iFileDot + 1, 1)
            End If

            If iPosition + 1 > strFileName.Length Then
                Return strInsert
            End If

            ' Otherwise the "?" copies the source character at its own index: "rep??t.bak" on
            ' "report.txt" gives "report.bak".
            strInsert = strFileName.Substring(iPosition, 1)
            If strInsert <> "." Then
                Return strInsert
            End If

            If strFileName.Length < iPosition + 1 Then
                Return strInsert
            End If

            'The source file has a dot here: remove the question marks up to the next dot in the mask
            strBefore = strRenameTo.Substring(0, iPosition)
            strAfter = strRenameTo.Substring(iPosition)
            iNextDot = strAfter.IndexOf(".")
            strAfter = strRenameTo.Substring(iPosition + Math.Max(iNextDot, 0))
            If iNextDot < 0 Then
                iNextDot = 0
                strAfter = strAfter.Replace("?", "")
            End If

            ' On "a.txt" with mask "???.x", the second "?" meets the source dot. The "?" up to the
            ' mask dot are dropped, so strRenameTo becomes "a.x", and the empty strRemoved is
            ' returned, leaving "a.x".
            strRemoved = strRenameTo.Substring(iPosition, iNextDot)
            strRemoved = strRemoved.Replace("?", "")
            strRenameTo = strBefore & strRemoved & strAfter
            strInsert &= strFileName.Substring(iPosition + 1, 1)

            ' While any "?" remain, the caller gets the dot plus the next source character;
            ' otherwise it gets strRemoved.
            If strRenameTo.IndexOf("?"c) >= 0 Then
                Return strInsert
            End If

            strInsert = strRemoved
            Return strInsert
        End Function

    End Class
End Namespace
