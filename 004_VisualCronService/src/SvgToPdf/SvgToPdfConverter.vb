' Converts one XML source file into a PDF page by building a tree of element objects and rendering
' it. ConvertToPdf opens a SourceReader on the file, and ReadSvgRoot walks to the first element,
' checks its name and creates the ContentWriter held in Output. All of this happens before the
' Finally closes the reader, so reading has to be done by then. ConvertElement is the shared child
' loop: it turns each recognised child of the current node into an element object and adds the
' visible ones to the caller's list. Rendering then draws Output onto a DrawTarget whose matrix
' flips the y axis.
Option Strict Off
Imports System.Drawing.Drawing2D
Imports System.Xml

Namespace SvgToPdf
Friend Class SvgToPdfConverter

#Region "Fields"

    Protected Parser As StringFormatter
    ''' <summary>
    ''' Collects document-wide input that is not drawn directly: processing instructions found
    ''' before the root element, and each matching style element met in ConvertElement.
    ''' </summary>
    Friend Document As PdfDocument = New PdfDocument
    ''' <summary>
    ''' ConvertToPdf sizes the MediaBox and builds Transform from this value, so it needs to be set
    ''' through SetPageSize before that call.
    ''' </summary>
    Protected PageSize As Bounds
    Protected _fileName As String = ""
    ''' <summary>
    ''' Stays Nothing until ConvertToPdf runs, so GetTransform returns Nothing before that.
    ''' </summary>
    Protected Transform As Matrix
    Protected Reader As SourceReader
    Protected State As ConversionContext = New ConversionContext
    Protected Output As ContentWriter
    Public NamespaceMap As Hashtable = New Hashtable

#End Region

#Region "Constructor"

    Public Sub New(ByVal fileName As String)
        Me.Parser = New StringFormatter(Me)
        Me._fileName = fileName
    End Sub

    ''' <summary>
    ''' Starts from a new Matrix, which is the identity, so with no match the result leaves points
    ''' unchanged.
    ''' </summary>
    Public Function ParseTransform() As Matrix
        Dim matrix As New Matrix
        Dim index As Integer = -1
        Dim transformValue As String
        Do
            Dim position As Integer = index
            ' Each search starts one past the last match position, so the loop moves forward
            ' through the input and ends when the parser returns Nothing.
            transformValue = Me.GetParser().HBnnV9NEh(TextDecoder.ep("dAByAGEAbgBzAGYAbwByAG0A"), index + 1, position)
            If transformValue IsNot Nothing Then
                index = position
                Dim xmlTransformation As New ElementLocator(transformValue)
                ' MatrixOrder.Append applies each later match after the ones already combined.
                matrix.Multiply(xmlTransformation.jqc10XC4V(), MatrixOrder.Append)
            End If
        Loop While transformValue IsNot Nothing
        Return matrix
    End Function

#End Region

    Protected Sub ReadSvgRoot()

        ' Move to the root element
        While Me.Reader.NodeType <> XmlNodeType.Element
            Me.Reader.Read()

            If Me.Reader.NodeType = XmlNodeType.ProcessingInstruction Then
                ' Only processing instructions with this name, and only those before the root
                ' element, are passed to Document along with the file path.
                If Me.Reader.Name = TextDecoder.ep("eABtAGwALQBzAHQAeQBsAGUAcwBoAGUAZQB0AA==") Then
                    Me.Document.alw(Me.Reader, Me._fileName)
                End If
            End If
        End While

        ' Check the tag
        If Me.Reader.LocalName <> TextDecoder.ep("cwB2AGcA") AndAlso Me.Reader.LocalName <> TextDecoder.ep("cwB2AGcAOgBzAHYAZwA=") Then
            ' The root is accepted only if its local name equals one of the two values checked
            ' above.
            Throw New Exception(TextDecoder.ep("SQBuAHYAYQBsAGkAZAAgAGYAaQBsAGUAIABmAG8AcgBtAGEAdAA="))
        End If

        ' Output is created only after the root passes the check.
        Me.Output = New ContentWriter(Me)

    End Sub

    Friend Sub ConvertElement(ByVal currentNode As String, ByVal owner As Object, ByVal parentElements As ArrayList)

        Dim element As DocumentReaders.ReaderElement

        ' If the reader is sitting on an attribute, this returns it to the element so that
        ' IsEmptyElement describes the element itself.
        Me.Reader.MoveToElement()
        If Me.Reader.IsEmptyElement Then
            ' An empty element has no children and no end tag, so the loop below would otherwise
            ' read past it.
            Return
        End If

        While Me.Reader.Read()

            ' Stop at the closing tag of the current node
            If Me.Reader.LocalName = currentNode AndAlso Me.Reader.NodeType = XmlNodeType.EndElement Then
                Return
            End If

            ' Reset on each pass so an element built earlier is not added again when the current
            ' node matches no case.
            element = Nothing

            If Me.Reader.NodeType = XmlNodeType.EndElement Then
                ' End tags of children are skipped. Unrecognised elements also produce nothing,
                ' but Read still goes into them, so their children are matched here.
                Continue While
            End If

            ' Construct the element
            Select Case Me.Reader.LocalName

                Case TextDecoder.ep("YQA=")
                    element = New ElementAdapter01(owner)
                Case TextDecoder.ep("YwBpAHIAYwBsAGUA")
                    element = New ElementAdapter02(owner)
                Case TextDecoder.ep("ZABlAGYAcwA=")
                    element = New ElementAdapter03(owner)
                Case TextDecoder.ep("ZQBsAGwAaQBwAHMAZQA=")
                    element = New ElementAdapter04(owner)
                Case TextDecoder.ep("ZwA=")
                    element = New ElementAdapter05(owner)
                Case TextDecoder.ep("aQBtAGEAZwBlAA==")
                    element = New ElementAdapter06(owner)
                Case TextDecoder.ep("bABpAG4AZQA=")
                    element = New ElementAdapter07(owner)
                Case TextDecoder.ep("bABpAG4AZQBhAHIARwByAGEAZABpAGUAbgB0AA==")
                    ' These gradient-style cases first build a LayoutElement from the reader and
                    ' this converter, then wrap it.
                    element = New ElementAdapter08(LayoutElement.rd(Me.Reader, Me), owner)
                Case TextDecoder.ep("cABhAHQAaAA=")
                    element = New Svg.PathData.PathDataReader(owner)
                Case TextDecoder.ep("cABhAHQAdABlAHIAbgA=")
                    element = New ElementAdapter10(owner)
                Case TextDecoder.ep("cABvAGwAeQBnAG8AbgA=")
                    element = New ElementAdapter11(owner)
                Case TextDecoder.ep("cABvAGwAeQBsAGkAbgBlAA==")
                    element = New ElementAdapter12(owner)
                Case TextDecoder.ep("cgBhAGQAaQBhAGwARwByAGEAZABpAGUAbgB0AA==")
                    element = New Geometry.Layout.ShapeNode(LayoutElement.rd(Me.Reader, Me), owner)
                Case TextDecoder.ep("cgBlAGMAdAA=")
                    element = New ElementAdapter14(owner)
                Case TextDecoder.ep("cwBvAGwAaQBkAEMAbwBsAG8AcgA=")
                    element = New ElementAdapter15(owner)
                Case TextDecoder.ep("cwB0AHkAbABlAA==")
                    ' Style content goes straight to Document and adds nothing to parentElements.
                    Me.Document.ykOcSmqfe(Me.Reader)
                Case TextDecoder.ep("cwB2AGcA")
                    element = New ContentWriter(owner)
                Case TextDecoder.ep("cwB3AGkAdABjAGgA")
                    element = New ElementAdapter16(owner)
                Case TextDecoder.ep("dABlAHgAdAA=")
                    element = New ElementAdapter17(owner)
                Case TextDecoder.ep("dABlAHgAdABBAHIAZQBhAA==")
                    element = New ElementAdapter18(owner)
                Case TextDecoder.ep("dQBzAGUA")
                    element = New ElementAdapter19(owner)
            End Select

            ' Elements that are built but not Visible are dropped from the list.
            If element IsNot Nothing AndAlso element.Visible Then
                parentElements.Add(element)
            End If
        End While
    End Sub

#Region "Make"

    Public Function ConvertToPdf(ByVal source As PdfPage) As PdfPage
        Try
            Me.Reader = SourceReader.sCFnOEWnx(Me._fileName, Me.GetState().jqc10XC4V())
            ' When this state flag is set, validation is turned off and external references are
            ' resolved through ResourceResolver.
            If Me.GetState().V66YNq5Mf() Then
                Me.Reader.ValidationType = ValidationType.None
                Me.Reader.XmlResolver = New ResourceResolver()
            End If

            Me.ReadSvgRoot()
        Finally
            If Me.Reader IsNot Nothing Then Me.Reader.Close()
        End Try

        If Me.Output Is Nothing Then Throw New Exception(TextDecoder.ep("RgBhAGkAbABlAGQAIAB0AG8AIABjAG8AbgB2AGUAcgB0ACAAdABvACAAUABEAEYALgAgAFMAVgBHACAAcgBvAG8AdAAgAGUAbABlAG0AZQBuAHQAIAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))

        ' A caller may pass Nothing to get a new page object.
        If source Is Nothing Then
            source = New PdfPage
        End If

        ' Apply size
        source.MediaBox.Width = Me.PageSize.Width
        source.MediaBox.Height = Me.PageSize.Height

        ' Add page
        source.Page = source.AddPage()

        ' Set the page rectangle
        source.Rect.String = TextDecoder.ep("LQAxADAAMAAwADAAMAAwADAAIAAxADAAMAAwADAAMAAwADAAIAAxADAAMAAwADAAMAAwADAAIAAtADEAMAAwADAAMAAwADAAMAA=")

        Dim target As New DrawTarget(source)

        ' Save transformation
        Me.Transform = New Matrix(1, 0, 0, -1, CSng(Me.PageSize.Left), CSng(Me.PageSize.Height))
        ' Set the transformation matrix
        target.EChjWofJn(Me.Transform)

        Dim builder As New PathBuilder
        ' The builder gets the same size as the conversion state.
        builder.LEJcNiNkI.Width = Me.GetState().LEJcNiNkI().Width
        builder.LEJcNiNkI.Height = Me.GetState().LEJcNiNkI().Height

        ' Render the content
        Me.Output.Render(target, builder)
        ' Called after rendering, on the same target.
        target.aat()

        Return source
    End Function
#End Region

    Public Function GetParser() As StringFormatter
        Return Me.Parser
    End Function

    Public Function GetPageSize() As Bounds
        Return Me.PageSize
    End Function

    Public Sub SetPageSize(ByVal value As Bounds)
        Me.PageSize = value
    End Sub

    Public Function GetFilePath() As String
        Return Me._fileName
    End Function

    Public Function GetTransform() As Matrix
        Return Me.Transform
    End Function

    Public Function GetState() As ConversionContext
        Return Me.State
    End Function

    Friend Function GetReader() As SourceReader
        Return Me.Reader
    End Function

End Class
End Namespace
