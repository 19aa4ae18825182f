Namespace VisualCron

<Serializable()>
Public Class FileFilterClass

    Public Enum SizeT
        Bytes
        Kb
        Mb
        Gb
        Tb
    End Enum

    Dim strSourceFolder As String
    Dim strIncludeFileMask As String
    Dim strExcludeFileMask As String
    Dim strContent As String
    Dim bolIncludeSubFolders As Boolean
    Dim bolIncludeFileMaskIsRegEx As Boolean
    Dim bolCaseSensitive As Boolean
    Dim bolExcludeFiles As Boolean
    Dim bolExcludeFileMaskIsRegEx As Boolean
    Dim bolUseNewerThan As Boolean
    Dim bolUseNewerThanExpression As Boolean
    Dim bolUseOlderThan As Boolean
    Dim bolUseOlderThanExpression As Boolean
    Dim bolUseLargerThanSize As Boolean
    Dim bolUseSmallerThanSize As Boolean
    Dim lngLargerThanSize As Long
    Dim lngSmallerThanSize As Long
    Dim bolCheckContent As Boolean
    Dim bolContentIsRegEx As Boolean
    Dim bolIncludeAllAttributes As Boolean
    Dim datNewerThanDate As Date
    Dim datOlderThanDate As Date
    Dim objLargerThanSizeType As FileFilterClass.SizeT
    Dim objSmallerThanSizeType As FileFilterClass.SizeT
    Dim lstIncludeFileAttributes As New List(Of System.IO.FileAttributes)
    Dim lstExcludeFileAttributes As New List(Of System.IO.FileAttributes)

    Public Property SourceFolder() As String
        Get
            Return Me.strSourceFolder
        End Get
        Set(ByVal Value As String)
            Me.strSourceFolder = Value
        End Set
    End Property
    Public Property IncludeFileMask() As String
        Get
            Return Me.strIncludeFileMask
        End Get
        Set(ByVal Value As String)
            Me.strIncludeFileMask = Value
        End Set
    End Property
    Public Property ExcludeFileMask() As String
        Get
            Return Me.strExcludeFileMask
        End Get
        Set(ByVal Value As String)
            Me.strExcludeFileMask = Value
        End Set
    End Property
    Public Property Content() As String
        Get
            Return Me.strContent
        End Get
        Set(ByVal Value As String)
            Me.strContent = Value
        End Set
    End Property
    Public Property IncludeSubFolders() As Boolean
        Get
            Return Me.bolIncludeSubFolders
        End Get
        Set(ByVal Value As Boolean)
            Me.bolIncludeSubFolders = Value
        End Set
    End Property
    Public Property IncludeFileMaskIsRegEx() As Boolean
        Get
            Return Me.bolIncludeFileMaskIsRegEx
        End Get
        Set(ByVal Value As Boolean)
            Me.bolIncludeFileMaskIsRegEx = Value
        End Set
    End Property
    Public Property CaseSensitive() As Boolean
        Get
            Return Me.bolCaseSensitive
        End Get
        Set(ByVal Value As Boolean)
            Me.bolCaseSensitive = Value
        End Set
    End Property
    Public Property ExcludeFiles() As Boolean
        Get
            Return Me.bolExcludeFiles
        End Get
        Set(ByVal Value As Boolean)
            Me.bolExcludeFiles = Value
        End Set
    End Property
    Public Property ExcludeFileMaskIsRegEx() As Boolean
        Get
            Return Me.bolExcludeFileMaskIsRegEx
        End Get
        Set(ByVal Value As Boolean)
            Me.bolExcludeFileMaskIsRegEx = Value
        End Set
    End Property
    Public Property UseNewerThan() As Boolean
        Get
            Return Me.bolUseNewerThan
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseNewerThan = Value
        End Set
    End Property
    Public Property UseNewerThanExpression() As Boolean
        Get
            Return Me.bolUseNewerThanExpression
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseNewerThanExpression = Value
        End Set
    End Property
    Public Property UseOlderThan() As Boolean
        Get
            Return Me.bolUseOlderThan
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseOlderThan = Value
        End Set
    End Property
    Public Property UseOlderThanExpression() As Boolean
        Get
            Return Me.bolUseOlderThanExpression
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseOlderThanExpression = Value
        End Set
    End Property
    Public Property UseLargerThanSize() As Boolean
        Get
            Return Me.bolUseLargerThanSize
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseLargerThanSize = Value
        End Set
    End Property
    Public Property UseSmallerThanSize() As Boolean
        Get
            Return Me.bolUseSmallerThanSize
        End Get
        Set(ByVal Value As Boolean)
            Me.bolUseSmallerThanSize = Value
        End Set
    End Property
    Public Property LargerThanSize() As Long
        Get
            Return Me.lngLargerThanSize
        End Get
        Set(ByVal Value As Long)
            Me.lngLargerThanSize = Value
        End Set
    End Property
    Public Property SmallerThanSize() As Long
        Get
            Return Me.lngSmallerThanSize
        End Get
        Set(ByVal Value As Long)
            Me.lngSmallerThanSize = Value
        End Set
    End Property
    Public Property CheckContent() As Boolean
        Get
            Return Me.bolCheckContent
        End Get
        Set(ByVal Value As Boolean)
            Me.bolCheckContent = Value
        End Set
    End Property
    Public Property ContentIsRegEx() As Boolean
        Get
            Return Me.bolContentIsRegEx
        End Get
        Set(ByVal Value As Boolean)
            Me.bolContentIsRegEx = Value
        End Set
    End Property
    Public Property IncludeAllAttributes() As Boolean
        Get
            Return Me.bolIncludeAllAttributes
        End Get
        Set(ByVal Value As Boolean)
            Me.bolIncludeAllAttributes = Value
        End Set
    End Property
    Public Property NewerThanDate() As Date
        Get
            Return Me.datNewerThanDate
        End Get
        Set(ByVal Value As Date)
            Me.datNewerThanDate = Value
        End Set
    End Property
    Public Property OlderThanDate() As Date
        Get
            Return Me.datOlderThanDate
        End Get
        Set(ByVal Value As Date)
            Me.datOlderThanDate = Value
        End Set
    End Property
    Public Property LargerThanSizeType() As FileFilterClass.SizeT
        Get
            Return Me.objLargerThanSizeType
        End Get
        Set(ByVal Value As FileFilterClass.SizeT)
            Me.objLargerThanSizeType = Value
        End Set
    End Property
    Public Property SmallerThanSizeType() As FileFilterClass.SizeT
        Get
            Return Me.objSmallerThanSizeType
        End Get
        Set(ByVal Value As FileFilterClass.SizeT)
            Me.objSmallerThanSizeType = Value
        End Set
    End Property
    Public Property IncludeFileAttributes() As List(Of System.IO.FileAttributes)
        Get
            Return Me.lstIncludeFileAttributes
        End Get
        Set(ByVal Value As List(Of System.IO.FileAttributes))
            Me.lstIncludeFileAttributes = Value
        End Set
    End Property
    Public Property ExcludeFileAttributes() As List(Of System.IO.FileAttributes)
        Get
            Return Me.lstExcludeFileAttributes
        End Get
        Set(ByVal Value As List(Of System.IO.FileAttributes))
            Me.lstExcludeFileAttributes = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
