' ActiveReports の代用品（スタブ）: 本物のレポートエンジンではありません。
' Stand-in for the ActiveReports report engine (the finished document: pages, bookmarks, printing).
Imports System.Drawing.Printing

Namespace DataDynamics.ActiveReports

    ''' <summary>
    ''' One thing drawn on a page, in inches from the page's top left.
    ''' Text: a label or text box (Text is never Nothing). Line: IsLine, from Bounds (X, Y) to (Right, Bottom).
    ''' Band fill: Text Nothing, not IsLine, filled with Fill.
    ''' </summary>
    Public Class PageItem
        Public Text As String
        Public Bounds As RectangleF
        Public IsLine As Boolean
        Public Fill As Color
        Public FontSize As Single
        Public Bold As Boolean
        Public Alignment As TextAlignment
    End Class

    ''' <summary>A page as a recorded list of drawing items, rendered on demand by Draw.</summary>
    Public Class Page
        Public Width As Single     ' inches
        Public Height As Single    ' inches
        Public Items As New List(Of PageItem)

        ''' <summary>
        ''' Draws the page (white background included) at the graphics origin.
        ''' scale = graphics units per inch (e.g. the bitmap DPI, or 100 for GraphicsUnit.Display).
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal scale As Single)
            g.FillRectangle(Brushes.White, 0, 0, Width * scale, Height * scale)
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            Using pen As New Pen(Color.Black, scale / 96), sf As New StringFormat(StringFormatFlags.NoWrap)
                For Each it In Items
                    Dim r As New RectangleF(it.Bounds.X * scale, it.Bounds.Y * scale, it.Bounds.Width * scale, it.Bounds.Height * scale)
                    If it.IsLine Then
                        g.DrawLine(pen, r.Left, r.Top, r.Right, r.Bottom)
                    ElseIf it.Text Is Nothing Then
                        Using br As New SolidBrush(it.Fill)
                            g.FillRectangle(br, r)
                        End Using
                    ElseIf it.Text <> "" Then
                        sf.Alignment = CType(it.Alignment, StringAlignment)
                        Using f As New Font("IPAGothic", it.FontSize * scale / 72, If(it.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.World)
                            g.DrawString(it.Text, f, Brushes.Black, r, sf)
                        End Using
                    End If
                Next
            End Using
        End Sub

        ''' <summary>The page drawn on a bitmap of dpi pixels per inch (printing and PDF use it).</summary>
        Public Function ToBitmap(ByVal dpi As Integer) As Bitmap
            Dim bmp As New Bitmap(CInt(Width * dpi), CInt(Height * dpi))
            bmp.SetResolution(dpi, dpi)
            Using g = Graphics.FromImage(bmp)
                Draw(g, dpi)
            End Using
            Return bmp
        End Function
    End Class

    Public Class Bookmark
        Public Text As String
        Public PageNumber As Integer   ' 1-based
    End Class

    Public Class Printer
        ''' <summary>Blank = the default printer.</summary>
        Public PrinterName As String = ""
    End Class

    Public Class Document
        Public Pages As New List(Of Page)
        Public Bookmarks As New List(Of Bookmark)
        Public Printer As New Printer

        ''' <summary>Prints all pages on Printer.PrinterName (or the default printer). The flags are accepted and ignored.</summary>
        Public Sub Print(ByVal showPrintDialog As Boolean, ByVal showProgressDialog As Boolean)
            If Pages.Count = 0 Then Return
            Dim i = 0
            Using pd As New PrintDocument
                If Not String.IsNullOrEmpty(Printer.PrinterName) Then pd.PrinterSettings.PrinterName = Printer.PrinterName
                For Each ps As PaperSize In pd.PrinterSettings.PaperSizes
                    If ps.Kind = PaperKind.A4 Then pd.DefaultPageSettings.PaperSize = ps
                Next
                AddHandler pd.PrintPage,
                    Sub(sender, e)
                        e.Graphics.PageUnit = GraphicsUnit.Display
                        Using bmp = Pages(i).ToBitmap(200)
                            e.Graphics.DrawImage(bmp, -e.PageSettings.HardMarginX, -e.PageSettings.HardMarginY, Pages(i).Width * 100, Pages(i).Height * 100)
                        End Using
                        i += 1
                        e.HasMorePages = i < Pages.Count
                    End Sub
                pd.Print()
            End Using
        End Sub
    End Class

End Namespace
