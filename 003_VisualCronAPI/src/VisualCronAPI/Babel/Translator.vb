' Links a translator's name to a language by numeric id and long name. Project.Translators stores
' these objects, and XmlSerializer writes each property as a child element. The class has no
' Serializable attribute, unlike Project and Word.
Imports System.Xml.Serialization

Namespace VisualCronAPI.Babel
Public Class Translator

	'--------------------------------------------------------------------------------------------------
	'Private
	Private _name As String
	Private _langid As Long
    Private _longname As String

	'--------------------------------------------------------------------------------------------------
	'Properties

	Public Property Name() As String
		Get
			Name = Me._name
		End Get
		Set(ByVal Value As String)
			Me._name = Value
		End Set
	End Property

	Public Property LangId() As Long
		Get
			LangId = Me._langid
		End Get
		Set(ByVal Value As Long)
			Me._langid = Value
		End Set
	End Property

    ''' <summary>
    ''' Holds the same kind of text that Project.GetLanguage takes as its argument.
    ''' </summary>
    Public Property LangLongName() As String
        Get
            LangLongName = Me._longname
        End Get
        Set(ByVal Value As String)
            Me._longname = Value
        End Set
    End Property

End Class
End Namespace
