Imports System
Imports System.IO
Imports System.Data
Imports System.Security.Cryptography
Imports Microsoft.Win32
Namespace VisualCronAPI
''' <summary>
''' Gets information related to the VisualCron exit codes. Each exit code
''' has a description that is read from the local exit code definition collection.
''' </summary>
''' <remarks></remarks>
Public Class ExitCodes
  ''' <summary>
  ''' Shared and empty until Load reads into it; GetDescription before a successful Load returns a
  ''' not-found message.
  ''' </summary>
  Private Shared exitCodeData As DataSet = New DataSet

  Shared Sub New()
  End Sub

  ''' <summary>
  ''' Gets exit codes from the local exit code definition collection.<br></br>
  ''' </summary>
  ''' <remarks>You must first call the Load method before you get a collection of exit codes.
  ''' </remarks>
  Public Shared Sub Load()

    Dim path As String = AppDomain.CurrentDomain.BaseDirectory + StringDecoder.v("ZABhAHQAYQBcAEUAeABpAHQAQwBvAGQAZQBzAC4AeABtAGwA")
    ' A missing file is ignored and leaves the data unchanged.
    If System.IO.File.Exists(path) Then
      ' Only FormatException is swallowed; other read errors reach the caller.
      Try
        exitCodeData.ReadXml(path)
      Catch ex As FormatException

      End Try
    End If

  End Sub


  ''' <summary>
  ''' Gets the description for a specific exit code
  ''' </summary>
  ''' <param name="intExitCode">The exit code</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDescription(ByVal intExitCode As Integer) As String
    With exitCodeData.Tables
      ' Only the first table in the data set is searched; with no table, settings stays Nothing.
      Dim settings As DataRow() = Nothing
      If .Count > 0 Then
        Dim dtExitCodes As DataTable = .Item(0)
        settings = dtExitCodes.[Select](StringDecoder.v("QwBvAGQAZQAgAD0AIAA=") + intExitCode.ToString())
      End If
      If Not settings Is Nothing Then
        Dim objRow As DataRow
        If settings.Length > 0 Then
          objRow = settings(0)
          ' If several rows share a code, the first one wins; a null description gives empty text.
          Return Convert.ToString(objRow(StringDecoder.v("RABlAHMAYwByAGkAcAB0AGkAbwBuAA==")))
        Else
          Return StringDecoder.v("RQByAHIAbwByACAAZABlAHMAYwByAGkAcAB0AGkAbwBuACAAdwBhAHMAIABuAG8AdAAgAGYAbwB1AG4AZAAgACgA") + intExitCode.ToString() + StringDecoder.v("KQA=")
        End If
      Else
        Return StringDecoder.v("RABlAHMAYwByAGkAcAB0AGkAbwBuACAAbgBvAHQAIABmAG8AdQBuAGQAIABmAG8AcgAgAGUAeABpAHQAIABjAG8AZABlADoAIAA=") + intExitCode.ToString()
      End If
    End With
  End Function

End Class
End Namespace
