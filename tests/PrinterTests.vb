Imports System.Drawing.Printing

''' <summary>
''' Prints a capture through a PrintController that draws each page into a bitmap, then measures
''' where the image fell on the page. DrawnBounds finds the drawn area from pixel alpha.
''' </summary>
Public Class PrinterTests
    ''' <summary>
    ''' A printer that renders each page into a bitmap, one pixel per hundredth of an inch, turned when the
    ''' page is landscape. Mono's PreviewPrintController draws every page upright, so it can't show this.
    ''' </summary>
    Private Class PagePrinter
        Inherits PrintController
        ''' <summary>
        ''' Holds the last page started; it stays Nothing when nothing was printed.
        ''' </summary>
        Public Page As Bitmap

        Public Overrides Function OnStartPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs) As Graphics
            Dim paper = e.PageSettings.PaperSize
            ' Paper sizes are in hundredths of an inch; A4 is 827 by 1169, so a landscape page
            ' becomes a 1169 by 827 bitmap.
            Page = If(e.PageSettings.Landscape, New Bitmap(paper.Height, paper.Width), New Bitmap(paper.Width, paper.Height))
            Return Graphics.FromImage(Page)
        End Function
    End Class

    ''' <summary>The bounds of what was drawn on a page.</summary>
    Private Shared Function DrawnBounds(ByVal page As Bitmap) As Rectangle
        ' Left and top start at the far edges and right and bottom at 0, so each drawn pixel
        ' narrows the box. A new bitmap is fully transparent, so any nonzero alpha was drawn, and
        ' right and bottom end one past the last drawn pixel.
        Dim left = page.Width, top = page.Height, right = 0, bottom = 0
        For y = 0 To page.Height - 1
            For x = 0 To page.Width - 1
                If page.GetPixel(x, y).A <> 0 Then
                    left = Math.Min(left, x) : right = Math.Max(right, x + 1)
                    top = Math.Min(top, y) : bottom = Math.Max(bottom, y + 1)
                End If
            Next
        Next
        Return Rectangle.FromLTRB(left, top, right, bottom)
    End Function

    <Fact>
    Public Sub WideCaptureIsPrintedLandscapeFittedAndCentredInsideMargins()
        Using p As New RunningProgram()
            Dim printer As New PagePrinter()
            CaptureTests.ShowCover(p, Screen.PrimaryScreen.Bounds)
            p.Run(Sub()
                      ' With chkSelect cleared, the output goes to the printer without the dialog
                      ' that the cancel test answers.
                      p.Main.chkSelect.Checked = False
                      p.Main.prtMain.PrintController = printer
                      p.Main.btnOutput.PerformClick()
                  End Sub)
            Assert.Equal(New Size(1169, 827), printer.Page.Size)
            Dim drawn = DrawnBounds(printer.Page)
            ' This is 15 mm in hundredths of an inch: 150 / 2.54 = 59.06, rounded to 59.
            Dim margin = CInt(15 * 10 / 2.54)
            Dim gapRight = printer.Page.Width - drawn.Right, gapBottom = printer.Page.Height - drawn.Bottom
            ' Centred, and fitted: the nearest sides lie on the margins.
            Assert.InRange(drawn.Left - gapRight, -1, 1)
            Assert.InRange(drawn.Top - gapBottom, -2, 2)
            Assert.InRange(Math.Min(Math.Min(drawn.Left, gapRight), Math.Min(drawn.Top, gapBottom)), margin - 1, margin + 1)
            ' Landscape was set for the page only; the document's default settings stay portrait.
            Assert.False(p.Run(Function() p.Main.prtMain.DefaultPageSettings.Landscape))
            Assert.Equal(1, p.Run(Function() p.Reg.iExecCount))
        End Using
    End Sub

    <Fact>
    Public Sub CancelInPrinterDialogPrintsAndCountsNothing()
        Using p As New RunningProgram()
            Dim printer As New PagePrinter()
            CaptureTests.ShowCover(p, Screen.PrimaryScreen.Bounds)
            p.Answers.Enqueue(DialogResult.Cancel)
            p.Run(Sub()
                      p.Main.prtMain.PrintController = printer
                      p.Main.btnOutput.PerformClick()
                  End Sub)
            Assert.Single(p.Messages)
            Assert.Null(printer.Page)
            Assert.Equal(0, p.Run(Function() p.Reg.iExecCount))
        End Using
    End Sub
End Class
