Namespace VisualCron

<Serializable()>
Public Class FTPCommandClass

    Public Enum FTPCommandT
        ChangeFolder
        CreateFolder
        Custom
        DeleteFile
        DeleteFolder
        Download
        RenameFile
        RenameFolder
        Upload
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
