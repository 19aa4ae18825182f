' Holds a translation project's metadata and its language and translator lists in a form
' XmlSerializer can read and write. AvailLang and Translators are written to XML, but Languages is
' marked XmlIgnore, so it is empty after deserialization unless code fills it. GetLanguage
' searches only Languages, not AvailLang, for a name.
Imports System.Collections
Imports System.Xml.Serialization

Namespace VisualCronAPI.Babel
<Serializable()> Public Class Project

	'--------------------------------------------------------------------------------------------------
	'Public
	<XmlIgnore()> Public Languages As New ArrayList()
	''' <summary>
	''' XmlElement without a wrapper writes each item as its own AvailLang element; only Lang items
	''' can be serialized here.
	''' </summary>
	<XmlElement(GetType(Lang))> Public AvailLang As New ArrayList()
	''' <summary>
	''' Same flattened layout as AvailLang, so each item must be a Translator.
	''' </summary>
	<XmlElement(GetType(Translator))> Public Translators As New ArrayList()

	'--------------------------------------------------------------------------------------------------
	'Private
    Private _id As Long
    Private _name As String
    Private _author As String
    Private _company As String
    Private _datecreated As String
    Private _defaultlang As Long
    Private _defaultLangLocal As Lang
    Private _fileName As String


	'--------------------------------------------------------------------------------------------------
	'Properties

	<XmlIgnore()> _
	Public Property Id() As Long
		Get
			' Id is marked XmlIgnore, so it stays 0 after loading from XML unless set afterwards.
			Id = Me._id
		End Get
		Set(ByVal Value As Long)
			Me._id = Value
		End Set
	End Property

	Public Property Name() As String
		Get
			Name = Me._name
		End Get
		Set(ByVal Value As String)
			Me._name = Value
		End Set
	End Property

    Public Property FileName() As String
        Get
            FileName = Me._fileName
        End Get
        Set(ByVal Value As String)
            Me._fileName = Value
        End Set
    End Property

    Public Property DefaultLanguageId() As Long
        Get
            DefaultLanguageId = Me._defaultlang
        End Get
        Set(ByVal Value As Long)
            Me._defaultlang = Value
        End Set
    End Property

	Public Property Author() As String
		Get
			Author = Me._author
		End Get
		Set(ByVal Value As String)
			Me._author = Value
		End Set
	End Property

	Public Property Company() As String
		Get
			Company = Me._company
		End Get
		Set(ByVal Value As String)
			Me._company = Value
		End Set
	End Property

	''' <summary>
	''' Kept as plain text and never parsed, so any format round-trips unchanged.
	''' </summary>
	Public Property DateCreated() As String
		Get
			DateCreated = Me._datecreated
		End Get
		Set(ByVal Value As String)
			Me._datecreated = Value
		End Set
	End Property
	'--------------------------------------------------------------------------------------------------
	'Methods
	Public Function GetLanguage(ByVal strLongName As String) As Language

		Dim i As Integer
		Dim c As Integer

		' c is the last index; an empty list gives -1, the loop body never runs, and the function
		' returns Nothing.
		c = Me.Languages.Count - 1

		For i = 0 To c
			Dim objLanguage As Language
			' Every item must be a Language, or CType throws InvalidCastException before the name
			' is compared.
			objLanguage = CType(Me.Languages.Item(i), Language)

			If objLanguage.LongName = strLongName Then
				' The first match wins, so later items with the same LongName are never returned.
				Return objLanguage
			End If

		Next i

		' Reached only when no item matches, so callers must check for Nothing.
		Return Nothing

	End Function

End Class
End Namespace
