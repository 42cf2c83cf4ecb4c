' ActiveReports の代用品（スタブ）: 本物のレポートエンジンではありません。
' Stand-in for the ActiveReports report engine (PDF export: each page as an image, via PDFsharp).
Imports System.Drawing.Imaging
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace DataDynamics.ActiveReports.Export.Pdf

    Public Class PdfExport
        Private Const Dpi As Integer = 200

        ''' <summary>Writes every page of doc to fileName, each drawn as a PNG image filling a page of the same size.</summary>
        Public Sub Export(ByVal doc As Document, ByVal fileName As String)
            Using pdf As New PdfDocument
                For Each p In doc.Pages
                    Dim pg = pdf.AddPage()
                    pg.Width = XUnit.FromInch(p.Width)
                    pg.Height = XUnit.FromInch(p.Height)
                    Using bmp = p.ToBitmap(Dpi), ms As New MemoryStream
                        bmp.Save(ms, ImageFormat.Png)
                        ms.Position = 0
                        Using img = XImage.FromStream(ms), gfx = XGraphics.FromPdfPage(pg)
                            gfx.DrawImage(img, 0, 0, pg.Width.Point, pg.Height.Point)
                        End Using
                    End Using
                Next
                pdf.Save(fileName)
            End Using
        End Sub
    End Class

End Namespace
