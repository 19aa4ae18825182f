' Loads an XML project file listing the available languages, then loads one primary language file
' and one default (backup) language file from a subfolder of the base path and indexes their words
' by tag. Call order matters: LoadProject fills CurrentProject, LoadLanguages reads both language
' files and builds the two hash tables, and only then does GetWord return translated text. GetWord
' looks in the primary table first, then in the backup table, and finally returns the tag itself.
' Reload later swaps only the primary language. Lang describes one entry in the project's language
' list, and Language adds the metadata and word list read from a language file.
Namespace VisualCronAPI.Babel

	Public Class Functions

		Private _CurrentProject As VisualCronAPI.Babel.Project = New VisualCronAPI.Babel.Project
		Private _LanguageSystem As VisualCronAPI.Babel.Language = New VisualCronAPI.Babel.Language
		Private _LanguageTemp As VisualCronAPI.Babel.Language = New VisualCronAPI.Babel.Language
		''' <summary>
		''' Primary lookup table from tag to Word, filled from LanguageSystem by CreateHashTables
		''' and rebuilt by Reload.
		''' </summary>
		Private Words_TagToWord As Hashtable = New Hashtable()
		''' <summary>
		''' Fallback table from tag to Word, filled from the default language, so a tag missing from
		''' the primary language still resolves.
		''' </summary>
		Private BackupWords_TagToWord As Hashtable = New Hashtable()
		Private encBabel As System.Text.Encoding
		Private encDefault As System.Text.Encoding = System.Text.Encoding.Unicode
		Private _LeftToRight As Boolean
		Private _StartupPath As String

		''' <summary>
		''' The folder the language files are read from. When it is not set, the files are read
		''' from the application's base folder.
		''' </summary>
		Public Property StartupPath() As String
			Get
				Return _StartupPath
			End Get
			Set(ByVal Value As String)
				_StartupPath = Value
			End Set
		End Property

		''' <summary>
		''' A set StartupPath is used exactly as given, because callers join it to the folder
		''' segment and file name by plain concatenation.
		''' </summary>
		Private Function GetBasePath() As String
			If _StartupPath Is Nothing Then Return System.AppDomain.CurrentDomain.BaseDirectory()
			Return _StartupPath
		End Function

		Private Property CurrentProject() As VisualCronAPI.Babel.Project
			Get
				Return _CurrentProject
			End Get
			Set(ByVal Value As VisualCronAPI.Babel.Project)
				_CurrentProject = Value
			End Set
		End Property

		Private Property LanguageSystem() As VisualCronAPI.Babel.Language
			Get
				Return _LanguageSystem
			End Get
			Set(ByVal Value As VisualCronAPI.Babel.Language)
				_LanguageSystem = Value
			End Set
		End Property

		Private Property LanguageTemp() As VisualCronAPI.Babel.Language
			Get
				Return _LanguageTemp
			End Get
			Set(ByVal Value As VisualCronAPI.Babel.Language)
				_LanguageTemp = Value
			End Set
		End Property

		Public Property IsLeftToRight() As Boolean
			Get
				Return _LeftToRight
			End Get
			Set(ByVal Value As Boolean)
				_LeftToRight = Value
			End Set
		End Property

		''' <summary>
		''' The StreamReader is created before the Try, so a missing file throws at once. A
		''' deserialization failure reaches the caller with the reader closed, and CurrentProject
		''' keeps its previous value.
		''' </summary>
		Public Function LoadProject(ByVal strFileName As String) As VisualCronAPI.Babel.Project

			Dim strPath As String = GetBasePath()

			Dim sr As System.IO.StreamReader = New System.IO.StreamReader((strPath & StringDecoder.v("XABsAGEAbgBnAFwA") & strFileName))

			Dim s As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(VisualCronAPI.Babel.Project))

			Try
				Me.CurrentProject = DirectCast(s.Deserialize(sr), VisualCronAPI.Babel.Project)
			Finally
				sr.Close()
			End Try

			Return CurrentProject

		End Function

		''' <summary>
		''' LoadProject must run first so that AvailLang holds the deserialized language list. If
		''' the primary id equals the project's DefaultLanguageId, the same file is read twice, once
		''' for each table.
		''' </summary>
		Public Sub LoadLanguages(ByVal intPrimaryLanguageId As Integer)

			'Read xml configuration file

			Dim objLanguage As Babel.Lang

			For i As Integer = 0 To CurrentProject.AvailLang.Count - 1
				objLanguage = CType(CurrentProject.AvailLang(i), Babel.Lang)

				If objLanguage.Id = intPrimaryLanguageId Then
					LoadSingleLanguage(objLanguage)
				End If

				If objLanguage.Id = CurrentProject.DefaultLanguageId Then
					LoadSingleLanguageBackup(objLanguage)
				End If
			Next

			' Runs once, after both files are read. If no entry matched an id, the matching
			' Language object keeps whatever words it already held.
			CreateHashTables()

		End Sub

		''' <summary>
		''' Clears the word list of the object currently held, before the new file replaces it. If
		''' deserialization fails, the error is shown in a message box and LanguageSystem stays that
		''' same object, now with no words.
		''' </summary>
		Private Sub LoadSingleLanguage(ByVal objLang As Babel.Lang)
			LanguageSystem.Words.Clear()

			Dim strPath As String = GetBasePath()

			Dim sr As System.IO.StreamReader = New System.IO.StreamReader((strPath & StringDecoder.v("XABsAGEAbgBnAFwA") & objLang.FileName))

			Dim s As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(VisualCronAPI.Babel.Language))

			Try
				Me.LanguageSystem = DirectCast(s.Deserialize(sr), VisualCronAPI.Babel.Language)
				Me.IsLeftToRight = Me.LanguageSystem.LeftToRight
			Catch xmle As System.Xml.XmlException
				MsgBox(xmle.ToString)
			Catch ioe As System.InvalidOperationException
				MsgBox(ioe.InnerException.ToString)
				MsgBox(ioe.InnerException.StackTrace.ToString)
			Catch ex As Exception
				MsgBox(ex.ToString)
			End Try

			' Closed outside any Finally, so an exception raised in a Catch block (for example a
			' Nothing InnerException) would leave the reader open.
			sr.Close()
		End Sub

		''' <summary>
		''' Unlike LoadSingleLanguage, errors here are not caught. They reach the caller after the
		''' reader is closed.
		''' </summary>
		Private Sub LoadSingleLanguageBackup(ByVal objLang As Babel.Lang)
			'**
			'** Read xml configuration file
			'**
			LanguageTemp.Words.Clear()
			Dim strPath As String = GetBasePath()

			Dim sr As System.IO.StreamReader = New System.IO.StreamReader((strPath & StringDecoder.v("XABsAGEAbgBnAFwA") & objLang.FileName))

			Dim s As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(VisualCronAPI.Babel.Language))

			Try
				Me.LanguageTemp = DirectCast(s.Deserialize(sr), VisualCronAPI.Babel.Language)
			Finally
				sr.Close()
			End Try
		End Sub

		''' <summary>
		''' The id must be in the project's list, because GetLang returns Nothing otherwise. Only
		''' the primary table is rebuilt, and BackupWords_TagToWord keeps the default language.
		''' Hashtable.Add throws on a repeated tag.
		''' </summary>
		Public Sub Reload(ByVal intDefaultLanguageId As Integer)
			Dim objLang As Lang = Me.GetLang(intDefaultLanguageId)
			LoadSingleLanguage(objLang)

			Words_TagToWord.Clear()
			For i As Integer = 0 To LanguageSystem.Words.Count - 1
				Dim w As Babel.Word = CType(LanguageSystem.Words(i), Babel.Word)
				Words_TagToWord.Add(w.Tag, w)
			Next
		End Sub

		''' <summary>
		''' Linear search of AvailLang. The first entry with a matching Id wins.
		''' </summary>
		Public Function GetLang(ByVal intLangId As Integer) As VisualCronAPI.Babel.Lang
			For Each objLang As Lang In Me.CurrentProject.AvailLang

				If objLang.Id = intLangId Then
					Return objLang
				End If

			Next

			Return Nothing

		End Function

		''' <summary>
		''' Neither table is cleared here, so a tag already present makes Add throw. The Catch below
		''' shows the error, and the remaining words of that loop, including the whole backup loop
		''' if the primary loop fails, are skipped.
		''' </summary>
		Private Sub CreateHashTables()
			Dim w As VisualCronAPI.Babel.Word
			Try
				'**
				'** Add to key system language
				'**
				For i As Integer = 0 To LanguageSystem.Words.Count - 1
					w = CType(LanguageSystem.Words(i), VisualCronAPI.Babel.Word)
					Words_TagToWord.Add(w.Tag, w)
				Next

				' The word lists are emptied once copied, so afterwards the hash tables are the
				' only holders of the loaded words.
				LanguageSystem.Words.Clear()

				'**
				'** Add to key temp language (backup)
				'**
				For i As Integer = 0 To LanguageTemp.Words.Count - 1
					w = CType(LanguageTemp.Words(i), VisualCronAPI.Babel.Word)
					BackupWords_TagToWord.Add(w.Tag, w)
				Next

				LanguageTemp.Words.Clear()
			Catch ex As Exception
				MsgBox(ex.ToString)
			End Try
		End Sub

		''' <summary>
		''' The value 65535 means no cropping. A negative length is rejected by Substring once
		''' cropping applies, and Tag must not be Nothing because Hashtable lookups reject a null
		''' key.
		''' </summary>
		Public Function GetWord(ByVal Tag As String, Optional ByVal length As Integer = 65535) As String
			Dim bolTags As Boolean = True
			Dim word As VisualCronAPI.Babel.Word

			word = CType(Words_TagToWord.Item(Tag), VisualCronAPI.Babel.Word)

			' Hashtable.Item returns Nothing for a missing key, which triggers the fallback.
			' bolTags records which table answered, although both branches below produce the same
			' result.
			If word Is Nothing Then
				word = CType(BackupWords_TagToWord.Item(Tag), VisualCronAPI.Babel.Word)
				bolTags = False
			End If

			' A tag found in neither table is returned unchanged.
			If word Is Nothing Then
				Return Tag
			End If

			'**
			'** Return the cropping to the wanted length if specified
			'**
			If (length <> 65535) And (word.Content.Length > length) Then
				' Cropping keeps exactly length characters plus a fixed marker string. For
				' example, "Scheduler" with length 5 gives "Sched" plus the marker for
				' left-to-right text, or the marker plus "duler" otherwise.
				If word.Content.Length > length Then
					'**
					'** If the word is longer than the length, return length of characters, from left of right depending on left to right or right to left
					'**
					If bolTags Then
						' Direction always comes from the primary language, even for a word taken
						' from the backup table.
						If Me.LanguageSystem.LeftToRight = True Then
							Return word.Content.Substring(0, length) & StringDecoder.v("LgAuAA==")
						Else
							Return StringDecoder.v("LgAuAA==") & word.Content.Substring(word.Content.Length - length, length)
						End If
					Else
						If Me.LanguageSystem.LeftToRight = True Then
							Return word.Content.Substring(0, length) & StringDecoder.v("LgAuAA==")
						Else
							Return StringDecoder.v("LgAuAA==") & word.Content.Substring(word.Content.Length - length, length)
						End If
					End If
				Else
					If bolTags Then
						Return word.Content
					Else
						Return word.Content
					End If
				End If
			Else
				If bolTags Then
					Return word.Content
				Else
					Return word.Content
				End If
			End If
		End Function

		''' <summary>
		''' Matches LongName exactly. When nothing matches, the loop ends without a Return and the
		''' function yields Integer's default of 0.
		''' </summary>
		Public Function GetLangId(ByVal strLongname As String) As Integer
			For i As Integer = 0 To Me.CurrentProject.AvailLang.Count - 1
				Dim l As Lang = CType(Me.CurrentProject.AvailLang(i), Lang)
				If l.LongName = strLongname Then
					Return l.Id
				End If
			Next
		End Function
	End Class


	''' <summary>
	''' One entry of the project's language list. Id, LongName, CodePage and LeftToRight are XML
	''' attributes.
	''' </summary>
	<System.SerializableAttribute()> _
	Public Class Lang
		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property Id() As Integer
			Get
				Return _ID
			End Get
			Set(ByVal Value As Integer)
				_ID = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property LongName() As String
			Get
				Return _LongName
			End Get
			Set(ByVal Value As String)
				_LongName = Value
			End Set
		End Property

		''' <summary>
		''' Without an attribute marker, the XmlSerializer writes FileName as a child element
		''' instead of an attribute. The value is a file name relative to the language subfolder.
		''' </summary>
		Public Property FileName() As String
			Get
				Return _FileName
			End Get
			Set(ByVal Value As String)
				_FileName = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property CodePage() As Integer
			Get
				Return _CodePage
			End Get
			Set(ByVal Value As Integer)
				_CodePage = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property LeftToRight() As Boolean
			Get
				Return _LeftToRight
			End Get
			Set(ByVal Value As Boolean)
				_LeftToRight = Value
			End Set
		End Property

		Private _ID As Integer
		Private _FileName As String
		Private _CodePage As Integer
		Private _LeftToRight As Boolean
		Private _LongName As String
	End Class


	''' <summary>
	''' The root of a language file. It inherits the list-entry fields, including LeftToRight, which
	''' LoadSingleLanguage copies into IsLeftToRight.
	''' </summary>
	<Serializable()> _
	Public Class Language
		Inherits Lang


		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property Company() As String
			Get
				Return _Company
			End Get
			Set(ByVal Value As String)
				_Company = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property Author() As String
			Get
				Return _Author
			End Get
			Set(ByVal Value As String)
				_Author = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property DateCreated() As System.DateTime
			Get
				Return _DateCreated
			End Get
			Set(ByVal Value As System.DateTime)
				_DateCreated = Value
			End Set
		End Property

		<System.Xml.Serialization.XmlAttributeAttribute()> _
		Public Property WordCount() As Integer
			Get
				Return _WordCount
			End Get
			Set(ByVal Value As Integer)
				_WordCount = Value
			End Set
		End Property

		Private _Company As String
		Private _Author As String
		Private _DateCreated As System.DateTime
		Private _WordCount As Integer

		''' <summary>
		''' Each Word is serialized inline as its own element, with no wrapping element.
		''' CreateHashTables empties this list after indexing it.
		''' </summary>
		<System.Xml.Serialization.XmlElementAttribute(GetType(VisualCronAPI.Babel.Word))> _
		Public Words As ArrayList = New ArrayList
	End Class

End Namespace
