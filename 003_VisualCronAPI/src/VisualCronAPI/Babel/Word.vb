' Pairs a lookup tag with its translated text for XML storage. Tag is written as an attribute of
' the element and Content as a child element.
Imports System.Xml.Serialization

Namespace VisualCronAPI.Babel
<Serializable()> Public Class Word
    '--------------------------------------------------------------------------------------------------
    'Private
    Private _tag As String
    Private _word As String

    '--------------------------------------------------------------------------------------------------
    'Properties
    <XmlAttribute()> _
    Public Property Tag() As String
        Get
            Tag = Me._tag
        End Get
        Set(ByVal Value As String)
            Me._tag = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the _word field, so the XML element is named Content, not Word.
    ''' </summary>
    Public Property Content() As String
        Get
            Content = Me._word
        End Get
        Set(ByVal Value As String)
            Me._word = Value
        End Set
    End Property

End Class
End Namespace
