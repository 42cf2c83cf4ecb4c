' ActiveReports の代用品（スタブ）: 本物のレポートエンジンではありません。
' Stand-in for the ActiveReports report engine (preview control: all pages one under another, scrollable).
Imports System.Windows.Forms

Namespace DataDynamics.ActiveReports.Viewer

    Public Class Viewer
        Inherits ScrollableControl

        Private Const Gap As Integer = 10   ' pixels around pages
        ''' <summary>
        ''' Pages are always drawn at 96 pixels per inch, one under another; this stub has no zoom,
        ''' toolbar or page navigation, unlike the ActiveReports viewer, which provides them.
        ''' </summary>
        Private Const Dpi As Single = 96    ' pixels per inch on screen
        Private mDoc As Document

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
            BackColor = Color.Gray
        End Sub

        Public Property Document As Document
            Get
                Return mDoc
            End Get
            Set(ByVal value As Document)
                mDoc = value
                Dim w = 0, h = Gap
                If mDoc IsNot Nothing Then
                    For Each p In mDoc.Pages
                        w = Math.Max(w, CInt(p.Width * Dpi) + 2 * Gap)
                        h += CInt(p.Height * Dpi) + Gap
                    Next
                End If
                AutoScrollMinSize = New Size(w, h)
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mDoc Is Nothing Then Return
            Dim y As Single = Gap + AutoScrollPosition.Y
            For Each p In mDoc.Pages
                Dim h = p.Height * Dpi
                If y + h >= e.ClipRectangle.Top AndAlso y <= e.ClipRectangle.Bottom Then
                    e.Graphics.ResetTransform()
                    e.Graphics.TranslateTransform(Gap + AutoScrollPosition.X, y)
                    p.Draw(e.Graphics, Dpi)
                End If
                y += h + Gap
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()   ' so that the mouse wheel scrolls the pages
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Invalidate()
        End Sub
    End Class

End Namespace
