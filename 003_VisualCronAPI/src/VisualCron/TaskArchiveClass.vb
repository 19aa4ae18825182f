Namespace VisualCron

<Serializable()>
Public Class TaskArchiveClass

    Public Enum ArchiveActionT
        CompressFiles
        ExtractArchive
    End Enum

    Public Enum CompressionLevelT
        CompressionHigh
        CompressionLow
        CompressionNone
        CompressionNormal
    End Enum

    Public Enum ArchiveT
        Zip
        ZipGZip
        GZip
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
