' Prints a PDF through the .NET printing pipeline by rendering pages of a PdfDocument into EMF
' metafiles and drawing them, scaled and centered, onto the printer Graphics. Public properties
' hold the job settings, and the file path and copy count are checked as they are set. Print event
' handlers drive a run: the begin handler resets the page and copy counters, and each page event
' picks the page for collated or uncollated copies and stamps an optional watermark once per page.
' The end handler restores the page and rectangle and disposes the document, while validateFrom
' separately turns range text into a comma list in _ZipFilter.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Namespace VisualCronService.PrintPDFLib
Public Class PrintPDF

    Private _PrinterName As String
    Public Property PrinterName As String
        Get
            Return _PrinterName
        End Get
        Set(ByVal value As String)
            _PrinterName = value
        End Set
    End Property

    Private _PageRange As String
    Private Property PageRange As String
        Get
            Return _PageRange
        End Get
        Set(ByVal value As String)
            _PageRange = value
        End Set
    End Property

    Public Property WaterMark As String
        Get
            Return _WaterMark
        End Get
        Set(ByVal value As String)
            _WaterMark = value
        End Set
    End Property

    Private _PDFFile As String
    Private _ZipFilter As String
    Public Property PDFFile As String
        Get
            Return _PDFFile
        End Get
        Set(ByVal value As String)
            ' The check ignores case and only tests the last three characters, so "report.pdf" and
            ' "report.PDF" both pass; a Nothing value fails on ToUpper before either check.
            If Not value.ToUpper.EndsWith("PDF") Then
                Throw New Exception("Invalid pdf file.")
            End If
            If Not IO.File.Exists(value) Then
                Throw New Exception("File not found.")
            End If
            _PDFFile = value
        End Set
    End Property

    Private _FromPage As Integer
    Public Property FromPage As Integer
        Get
            Return _FromPage
        End Get
        Set(ByVal value As Integer)
            _FromPage = value
        End Set
    End Property

    Private _ToPage As Integer
    Public Property ToPage As Integer
        Get
            Return _ToPage
        End Get
        Set(ByVal value As Integer)
            _ToPage = value
        End Set
    End Property

    Private _NoOfCopies As Int16 = 1
    Public Property NoOfCopies As Int16
        Get
            Return _NoOfCopies
        End Get
        Set(ByVal value As Int16)
            ' Zero or negative counts are clamped, e.g. setting 0 stores 1.
            If value < 1 Then
                _NoOfCopies = 1
            Else
                _NoOfCopies = value
            End If
        End Set
    End Property

    Private _LandScape As Boolean = False
    Public Property LandScape As Boolean
        Get
            Return _LandScape
        End Get
        Set(ByVal value As Boolean)
            _LandScape = value
        End Set
    End Property

    Private _AllPages As Boolean = True
    Public Property AllPages As Boolean
        Get
            Return _AllPages
        End Get
        Set(ByVal value As Boolean)
            _AllPages = value
        End Set
    End Property

    ''' <summary>
    ''' _WordApp is the document the print handlers render and finally dispose; _CurrentPage is the
    ''' next page to draw and _CurrentCopy the copy in progress, both reset in wordDoc_BeginPrint;
    ''' _OriginalPage keeps the page selected before printing so wordDoc_EndPrint can put it back.
    ''' </summary>
    Dim _WordApp As PdfDocument = Nothing
    Dim _WordDoc As PrintDocument = Nothing
    Dim _CurrentPage As Integer = 0
    Dim _CounterPerPage As Integer = 72
    Dim _OriginalPage As Integer = 0
    Dim _CurrentCopy As Integer
    Dim _WaterMark As String = ""
    ''' <summary>
    ''' Page numbers already stamped in this job, so further copies of a page don't get the
    ''' watermark drawn again.
    ''' </summary>
    Dim _WaterMarkedPages As New HashSet(Of Integer)

    ''' <summary>
    ''' Builds _ZipFilter from _PageRange and returns False only when the text has both a dash and a
    ''' comma; _PageRange must be set beforehand because it is trimmed with no null check.
    ''' </summary>
    Private Function validateFrom() As Boolean
        Dim result As Boolean = False
        _PageRange = _PageRange.Trim
        If _PageRange.Trim = "" Then
            _ZipFilter = ""
            result = True
        ElseIf _PageRange.IndexOf("-") > 0 AndAlso _PageRange.IndexOf(",") > 0 Then
            result = False
        ElseIf _PageRange.IndexOf("-") > 0 Then
            Dim _dashPos As Integer = _PageRange.IndexOf("-")
            Dim _rangeStart As Integer = 0
            Dim _rangeEnd As Integer = 0
            ' Ends that fail to parse stay 0. Example: "3-5" gives start 3, end 5 and _ZipFilter
            ' "3,4,5"; "5-3" runs no iterations and leaves _ZipFilter as it was.
            Int32.TryParse(_PageRange.Substring(0, _dashPos), _rangeStart)
            Int32.TryParse(_PageRange.Substring(_dashPos + 1), _rangeEnd)
            For _page As Integer = _rangeStart To _rangeEnd
                If _page = _rangeStart Then
                    _ZipFilter = _page.ToString
                Else
                    _ZipFilter = _ZipFilter & "," & _page.ToString
                End If
            Next
            result = True
        Else
            ' Entries that don't parse are skipped, e.g. "2, x, 7" yields "2,7"; a single number
            ' such as "4" also lands here and yields "4".
            Dim _splitData() As String = _PageRange.Split(","c)
            For i As Integer = 0 To _splitData.Length - 1
                Dim _page As Integer = 0
                If Int32.TryParse(_splitData(i).Trim, _page) Then
                    If i = 0 Then
                        _ZipFilter = _page.ToString
                    Else
                        _ZipFilter = _ZipFilter & "," & _page.ToString
                    End If
                End If
            Next
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' The transform is reset first, even when text is empty, so an earlier rotation doesn't carry
    ''' over; Pos and Rect are saved as strings and restored at the end so the caller's rendering
    ''' rectangle is unchanged.
    ''' </summary>
    Private Sub writeWaterMark(ByVal text As String)
        Dim _Y As Int16 = 50
        Dim _FilePath As String
        Dim _Position As String
        Dim _MoveVertictal As Double = 1
        _WordApp.Transform.Reset()
        If text = "" Then Return
        _FilePath = _WordApp.Pos.String
        _Position = _WordApp.Rect.String
        _WordApp.Pos.X = 159
        _WordApp.Rect.Left = _WordApp.Pos.X
        _WordApp.Pos.Y = 446
        _WordApp.Font = _WordApp.AddFont("Aria")
        _WordApp.FontSize = 100
        With _WordApp.Color
            .Color = Drawing.Color.Red
        End With
        With _WordApp.Color
            .Alpha = 128
        End With
        _WordApp.AddText(text)
        Dim _TextRect As New PdfTextBox()
        ' Rotates by _Y (50) about the centre of a fresh PdfTextBox, then magnifies by a factor of
        ' 1, which keeps the size.
        _WordApp.Transform.Rotate(_Y, (_TextRect.Left + _TextRect.Right) / 2, (_TextRect.Bottom + _TextRect.Top) / 2)
        _WordApp.Transform.Magnify(_MoveVertictal, _MoveVertictal, (_TextRect.Left + _TextRect.Right) / 2, (_TextRect.Bottom + _TextRect.Top) / 2)
        _WordApp.Pos.X = (_WordApp.CropBox.Width - _TextRect.Width) / 2
        _WordApp.Pos.Y = (_WordApp.CropBox.Height + _TextRect.Height) / 2

        _WordApp.Pos.String = _FilePath
        _WordApp.Rect.String = _Position
    End Sub

    Private Sub wordDoc_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        ' Runs once per job before the first page: drawing starts at PrinterSettings.FromPage with
        ' copy 1.
        _CurrentPage = _WordDoc.PrinterSettings.FromPage
        _OriginalPage = _WordApp.PageNumber
        _CurrentCopy = 1
        _WaterMarkedPages.Clear()
    End Sub

    Private Sub wordDoc_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        ' After this the document is disposed, so another print run needs a new PdfDocument in
        ' _WordApp.
        _WordApp.PageNumber = _OriginalPage
        _WordApp.Rect.String = _WordApp.CropBox.String
        _WordApp.Dispose()
    End Sub

    Private Sub wordDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' Uncollated printing repeats each page Copies times before moving on. With Copies 2 and
        ' FromPage 3, the first event draws page 3 and raises the counter to 2, the second draws
        ' page 3 again and raises it to 3, which exceeds 2, so page 4 follows with the counter
        ' back at 1.
        If Not _WordDoc.PrinterSettings.Collate Then
            _WordApp.PageNumber = _CurrentPage
            ' The copy counter is incremented before it is compared with Copies; when it passes
            ' Copies the next page is selected and the counter restarts at 1.
            If Math.Max(Threading.Interlocked.Increment(_CurrentCopy), _CurrentCopy - 1) > _WordDoc.PrinterSettings.Copies Then
                _CurrentPage = _CurrentPage + 1
                _CurrentCopy = 1
            End If
            e.HasMorePages = (_CurrentPage <= _WordDoc.PrinterSettings.ToPage)
        Else
            ' PageNumber gets the value before the increment, so _CurrentPage is the next page to
            ' draw when compared with ToPage.
            _WordApp.PageNumber = _CurrentPage
            _CurrentPage = _CurrentPage + 1
            e.HasMorePages = (_CurrentPage <= _WordDoc.PrinterSettings.ToPage)
            ' When the last page of a copy is drawn and copies remain, printing restarts at
            ' FromPage, so pages 1 to 3 with 2 copies come out 1,2,3,1,2,3.
            If Not e.HasMorePages AndAlso _CurrentCopy < _WordDoc.PrinterSettings.Copies Then
                _CurrentCopy = _CurrentCopy + 1
                _CurrentPage = _WordDoc.PrinterSettings.FromPage
                e.HasMorePages = (_CurrentPage <= _WordDoc.PrinterSettings.ToPage)
            End If
        End If
        With e.Graphics
            If _WordApp.PageCount = 0 OrElse _WordApp.Page = 0 Then Return

            ' HashSet.Add returns False for a page number already present, so the watermark is
            ' written only on the first visit to each page.
            If _WaterMark.Trim.Length > 0 AndAlso _WaterMarkedPages.Add(_WordApp.PageNumber) Then writeWaterMark(_WaterMark)
            ' CropBox is in points (72 per inch) and the print Graphics defaults to hundredths of
            ' an inch, so a 612-point wide page becomes 850 units.
            Dim width As Double = _WordApp.CropBox.Width / 72 * 100
            Dim height As Double = _WordApp.CropBox.Height / 72 * 100
            'smartScaling
            Dim bounds As Drawing.Rectangle = e.PageBounds
            Dim clientWidth As Double = bounds.Width - (e.PageSettings.HardMarginX * 2)
            Dim clientHeight As Double = bounds.Height - (e.PageSettings.HardMarginY * 2)
            ' Oversized pages are shrunk, never enlarged, and taking the smaller ratio keeps the
            ' aspect. Example: 850x1100 on an 800x1050 area gives ratios 0.941 and 0.955, so zoom
            ' 0.941.
            If (width > clientWidth) OrElse (height > clientHeight) Then
                Dim Xz1 As Double = clientWidth / width
                Dim Xz2 As Double = clientHeight / height
                Dim zoom As Double = Math.Min(Xz1, Xz2)
                width *= zoom
                height *= zoom
            End If
            'center on page
            Dim x As Double = (bounds.Width - width) / 2
            Dim y As Double = (bounds.Height - height) / 2
            ' On a real printer the Graphics origin sits at the hard margin, so subtracting it
            ' puts the image back at the page centre; preview output has no such shift.
            If Not _WordDoc.PrintController.IsPreview Then
                'add the page-margin printing specified
                x -= e.PageSettings.HardMarginX * 1.0F
                y -= e.PageSettings.HardMarginY * 1.0F
            End If
            Dim savedDpi As Double = _WordApp.Rendering.DotsPerInch
            _WordApp.Rendering.AutoRotate = False
            Dim rect As New Drawing.RectangleF(CSng(x), CSng(y), CSng(width), CSng(height))
            ' Colour pages render at a quarter of the printer's horizontal resolution, e.g. 600
            ' gives 150; a non-positive value, which PrinterResolution reports for preset quality
            ' levels, falls back to 72.
            Dim dpi As Integer = CInt(e.PageSettings.PrinterResolution.X / CInt(IIf(e.PageSettings.Color, 4, 1)))
            If dpi <= 0 Then
                dpi = 72
            End If
            ' The whole crop box is rendered to EMF and scaled into rect, with the clip keeping
            ' drawing inside it.
            _WordApp.Rect.String = _WordApp.CropBox.String
            .Clip = New Drawing.Region(rect)
            _WordApp.Rendering.DotsPerInch = dpi
            _WordApp.Rendering.ColorSpace = "RGB"
            _WordApp.Rendering.BitsPerChannel = 8
            Dim data() As Byte = _WordApp.Rendering.GetData(".emf")
            Dim stream As New IO.MemoryStream(data)
            Dim _metadata As New Metafile(stream)
            .DrawImage(_metadata, rect)
            _metadata.Dispose()
            ' The saved resolution and AutoRotate are restored so later rendering of the document
            ' uses its earlier settings.
            _WordApp.Rendering.DotsPerInch = savedDpi
            _WordApp.Rendering.AutoRotate = True
        End With
    End Sub
End Class
End Namespace
