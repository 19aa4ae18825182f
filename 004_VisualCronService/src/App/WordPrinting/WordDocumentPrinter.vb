' Prints a Word file by automating Word. It starts a Word instance, opens the file read-only,
' applies the printer, orientation, paper size, page range and copy count from the settings
' object, then prints and closes the file. The settings are optional: with none, the whole
' document prints once to the printer Word already has selected. After a normal print the document
' is closed without saving and Word is quit. If an exception occurs after the document opened, the
' same cleanup runs before the exception is rethrown to the caller.
Imports VisualCron

Namespace App.WordPrinting
''' <summary>
''' Overrides the base printer's Print for Word files; everything happens in one blocking call per
''' file, and nothing is kept between calls.
''' </summary>
Friend Class WordDocumentPrinter
    Inherits VisualCronService.DocumentPrinterBase

#Region " Print "

    ''' <summary>
    ''' pset may be Nothing, in which case only defaults are used; file is handed to Documents.Open
    ''' as the path to print.
    ''' </summary>
    Overrides Sub Print(ByVal pset As PrinterSettingsClass, ByVal file As String)

        ' A fresh Word automation instance is created on every call, so each print job runs in its
        ' own Word process until Quit is called below.
        Dim wordapplication As Microsoft.Office.Interop.Word.Application = New Microsoft.Office.Interop.Word.ApplicationClass
        Dim oDoc As Microsoft.Office.Interop.Word.Document = Nothing
        ' Passed as the first argument of Document.Close and Application.Quit, where Word reads it
        ' as SaveChanges, so False throws away the page-setup changes made below instead of
        ' writing them back to the file.
        Dim oBackground As Object = False

        Try
            If wordapplication Is Nothing Then Exit Sub

            'Selected Printer
            If Not pset Is Nothing Then
                ' The printer is chosen on the application before the document is opened, and the
                ' later Application.PrintOut call uses whatever ActivePrinter holds.
                wordapplication.ActivePrinter = pset.SelectedPrinter
            End If

            ' Missing.Value tells COM to use Word's own default for each optional positional
            ' parameter it fills below.
            Dim oMissing As Object = System.Reflection.Missing.Value
            Dim oFileName As String = file
            Dim oReadOnly As Object = True
            ' Default is the whole document; it is replaced only when settings are supplied and
            ' ask for something other than all pages.
            Dim oPrintRange As Object = CType(Microsoft.Office.Interop.Word.WdPrintOutRange.wdPrintAllDocument, Microsoft.Office.Interop.Word.WdPrintOutRange)
            ' One copy unless the settings give a positive count.
            Dim oCopies As Object = 1
            ' The Pages argument stays Missing unless a range of pages is requested, because Word
            ' only reads it for wdPrintRangeOfPages.
            Dim oPageRange As Object = oMissing

            ' Arguments are positional. The third, ReadOnly, is True so the source file cannot be
            ' overwritten. The twelfth, Visible, is True. All others keep Word's defaults.
            oDoc = wordapplication.Documents.Open(oFileName, oMissing, oReadOnly, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, True, oMissing, oMissing, oMissing)

            ' If Word hands back no document, the instance is quit and the method returns without
            ' printing or raising an error.
            If oDoc Is Nothing Then
                wordapplication.Quit(oBackground)
                Exit Sub
            End If

            If Not pset Is Nothing Then

                'Page Settings
                If Not pset.PageSettings Is Nothing Then
                    ' Word has no reverse-portrait orientation here, so ReversePortrait and any
                    ' unrecognised value both fall back to portrait.
                    Select Case pset.PageSettings.PaperOrientation
                        Case PrinterSettingsClass.EnmOrientation.Landscape
                            oDoc.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientLandscape
                        Case PrinterSettingsClass.EnmOrientation.Portrait
                            oDoc.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait
                        Case PrinterSettingsClass.EnmOrientation.ReversePortrait
                            oDoc.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait
                        Case Else
                            oDoc.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait
                    End Select

                    ' Each paper kind maps to the Word paper size of the same name. For example,
                    ' Legal becomes wdPaperLegal, and any kind not listed falls back to A4 rather
                    ' than leaving the document's own size.
                    Select Case pset.PageSettings.PaperSize.PaperKind
                        Case PrinterSettingsClass.EnmPaperKind.Paper10x14
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaper10x14
                        Case PrinterSettingsClass.EnmPaperKind.Paper11x17
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaper11x17
                        Case PrinterSettingsClass.EnmPaperKind.A3
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA3
                        Case PrinterSettingsClass.EnmPaperKind.A4
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA4
                        Case PrinterSettingsClass.EnmPaperKind.A4Small
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA4Small
                        Case PrinterSettingsClass.EnmPaperKind.A5
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA5
                        Case PrinterSettingsClass.EnmPaperKind.B4
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperB4
                        Case PrinterSettingsClass.EnmPaperKind.B5
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperB5
                        Case PrinterSettingsClass.EnmPaperKind.CSheet
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperCSheet
                        Case PrinterSettingsClass.EnmPaperKind.Custom
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperCustom
                        Case PrinterSettingsClass.EnmPaperKind.DSheet
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperDSheet
                        Case PrinterSettingsClass.EnmPaperKind.Envelope10
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelope10
                        Case PrinterSettingsClass.EnmPaperKind.Envelope11
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelope11
                        Case PrinterSettingsClass.EnmPaperKind.Envelope12
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelope12
                        Case PrinterSettingsClass.EnmPaperKind.Envelope14
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelope14
                        Case PrinterSettingsClass.EnmPaperKind.Envelope9
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelope9
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeB4
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeB4
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeB5
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeB5
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeB6
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeB6
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeC3
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeC3
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeC4
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeC4
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeC5
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeC5
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeC6
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeC6
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeC65
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeC65
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeDL
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeDL
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeItaly
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeItaly
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopeMonarch
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopeMonarch
                        Case PrinterSettingsClass.EnmPaperKind.EnvelopePersonal
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperEnvelopePersonal
                        Case PrinterSettingsClass.EnmPaperKind.ESheet
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperESheet
                        Case PrinterSettingsClass.EnmPaperKind.Executive
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperExecutive
                        Case PrinterSettingsClass.EnmPaperKind.FanfoldLegalGerman
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperFanfoldLegalGerman
                        Case PrinterSettingsClass.EnmPaperKind.FanfoldStdGerman
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperFanfoldStdGerman
                        Case PrinterSettingsClass.EnmPaperKind.FanfoldUS
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperFanfoldUS
                        Case PrinterSettingsClass.EnmPaperKind.Folio
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperFolio
                        Case PrinterSettingsClass.EnmPaperKind.Ledger
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperLedger
                        Case PrinterSettingsClass.EnmPaperKind.Legal
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperLegal
                        Case PrinterSettingsClass.EnmPaperKind.Letter
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperLetter
                        Case PrinterSettingsClass.EnmPaperKind.LetterSmall
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperLetterSmall
                        Case PrinterSettingsClass.EnmPaperKind.Note
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperNote
                        Case PrinterSettingsClass.EnmPaperKind.Quarto
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperQuarto
                        Case PrinterSettingsClass.EnmPaperKind.Statement
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperStatement
                        Case PrinterSettingsClass.EnmPaperKind.Tabloid
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperTabloid
                        Case Else
                            oDoc.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA4
                    End Select
                End If

                ' Any value other than AllPages is treated as a page range. The SelectedPages text
                ' goes to Word's Pages argument in Word's range syntax, so a value such as "1-3,5"
                ' prints pages 1, 2, 3 and 5.
                If pset.PrintRange = PrinterSettingsClass.EnmPrintRange.AllPages Then
                    oPrintRange = CType(Microsoft.Office.Interop.Word.WdPrintOutRange.wdPrintAllDocument, Microsoft.Office.Interop.Word.WdPrintOutRange)
                Else
                    oPrintRange = CType(Microsoft.Office.Interop.Word.WdPrintOutRange.wdPrintRangeOfPages, Microsoft.Office.Interop.Word.WdPrintOutRange)
                    oPageRange = pset.SelectedPages
                End If

                ' Zero or negative counts are ignored. For example, NoOfCopies 0 keeps the default
                ' single copy, while 3 prints three copies.
                If pset.NoOfCopies > 0 Then
                    oCopies = pset.NoOfCopies
                End If

            End If

            ' Application.PrintOut prints the active document, which is the one just opened in
            ' this private instance. The positional slots filled are Range (third), Copies
            ' (eighth) and Pages (ninth). Background (first) is left at Word's default.
            wordapplication.PrintOut(oMissing, oMissing, oPrintRange, oMissing, oMissing, oMissing, oMissing, oCopies, oPageRange, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing, oMissing)
            ' The document is closed without saving before Word quits, so the page-setup edits
            ' never reach the file.
            oDoc.Close(oBackground)
            ' Quit is called with no arguments here, since the only document has already been
            ' closed.
            wordapplication.Quit()

        Catch ex As Exception
            'Close word Doc
            If Not oDoc Is Nothing Then
                ' On failure after the document opened, it is closed without saving and Word is
                ' quit, so the automation instance does not outlive the failed job.
                oDoc.Close(oBackground)
                wordapplication.Quit()
            End If
            ' A bare Throw rethrows the original exception with its stack trace intact, so the
            ' caller sees the real Word or settings error rather than a wrapped one.
            Throw

        End Try

    End Sub

#End Region

End Class

End Namespace
