' ActiveReports の代用品（スタブ）: 本物のレポートエンジンではありません。
' Stand-in for the ActiveReports report engine (layout, sections, controls and the Run loop).
Imports System.Globalization
Imports System.Linq
Imports System.Xml

Namespace DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ''' <summary>Text alignment in the layout; the values match StringAlignment Near/Center/Far.</summary>
    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    ''' <summary>A control of a section. Positions and sizes are in inches from the section's top left.</summary>
    Public Class ARControl
        Public Name As String
        Public DataField As String = ""
        Public Text As String = ""
        Public Left As Single
        Public Top As Single
        Public Width As Single
        Public Height As Single
        Public Visible As Boolean = True
        Public FontSize As Single = 9
        Public Bold As Boolean
        Public Alignment As TextAlignment
    End Class
    Public Class Label
        Inherits ARControl
    End Class
    Public Class TextBox
        Inherits ARControl
        ''' <summary>"PageCount" makes the box show a page number (see SummaryRunning).</summary>
        Public SummaryType As String = ""
        Public SummaryRunning As SummaryRunning
    End Class
    ''' <summary>A line from (Left, Top) to (Left + Width, Top + Height).</summary>
    Public Class Line
        Inherits ARControl
    End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public Controls As New List(Of ARControl)
        ''' <summary>Fill of the whole band; Transparent draws no fill.</summary>
        Public BackColor As Color = Color.Transparent
        Public Event Format As EventHandler
        Friend PendingBookmarks As New List(Of String)

        ''' <summary>Adds a bookmark pointing at the page the band ends up on.</summary>
        Public Sub AddBookmark(ByVal strText As String)
            PendingBookmarks.Add(strText)
        End Sub
        Friend Sub RaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
        ''' <summary>A new group starts when this field's value changes.</summary>
        Public DataField As String = ""
        ''' <summary>"Before": each group after the first starts on a new page.</summary>
        Public NewPage As String = ""
    End Class
    Public Class Detail
        Inherits Section
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class
    Public Class FieldCollection
        Private mcol As New Dictionary(Of String, Field)
        ''' <summary>Adds a field; adding an existing name does nothing.</summary>
        Public Sub Add(ByVal strName As String)
            If Not mcol.ContainsKey(strName) Then mcol(strName) = New Field With {.Name = strName}
        End Sub
        Default Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                Return mcol(strName)
            End Get
        End Property
        ''' <summary>The field's value as text; "" for a missing field or a null value.</summary>
        Friend Function TextOf(ByVal strName As String) As String
            Dim f As Field = Nothing
            If Not mcol.TryGetValue(strName, f) OrElse f.Value Is Nothing OrElse IsDBNull(f.Value) Then Return ""
            Return f.Value.ToString()
        End Function
    End Class

    Public Class SectionCollection
        Inherits List(Of Section)
        Default Public Overloads ReadOnly Property Item(ByVal strName As String) As Section
            Get
                Return Find(Function(s) s.Name = strName)
            End Get
        End Property
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class
        Public Delegate Sub FetchEventHandler(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Private Const PageWidth As Single = 8.27F, PageHeight As Single = 11.69F  ' A4 portrait, inches

        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Fields As New FieldCollection
        Public Event DataInitialize As EventHandler
        Public Event FetchData As FetchEventHandler

        Private mDoc As New Document
        Private mMarginL, mMarginR, mMarginT, mMarginB As Single
        Private mPage As Page        ' page being filled; Nothing between pages
        Private mY As Single         ' next band's top on mPage
        Private mBottom As Single    ' where the page footer starts
        Private mEmpty As Boolean    ' nothing but the page header on mPage yet
        Private mPageNo, mGroupPageNo As Integer

        ''' <summary>The pages made by Run.</summary>
        Public ReadOnly Property Document As Document
            Get
                Return mDoc
            End Get
        End Property

        ''' <summary>
        ''' Reads the layout XML embedded in typ's assembly: root Report (margin attributes), one child
        ''' element per section named after its class, one grandchild per control named after its class.
        ''' Every other attribute sets the public field of the same name.
        ''' </summary>
        Public Sub LoadLayout(ByVal typ As Type, ByVal strResource As String)
            Dim xml As New XmlDocument
            Using st = typ.Assembly.GetManifestResourceStream(strResource)
                If st Is Nothing Then Throw New ArgumentException("Layout resource not found: " & strResource)
                xml.Load(st)
            End Using
            Dim root = xml.DocumentElement
            mMarginL = XmlConvert.ToSingle(root.GetAttribute("LeftMargin"))
            mMarginR = XmlConvert.ToSingle(root.GetAttribute("RightMargin"))
            mMarginT = XmlConvert.ToSingle(root.GetAttribute("TopMargin"))
            mMarginB = XmlConvert.ToSingle(root.GetAttribute("BottomMargin"))
            Sections.Clear()
            For Each elSec In root.ChildNodes.OfType(Of XmlElement)()
                Dim sec = CType(Build(elSec), Section)
                For Each elCtl In elSec.ChildNodes.OfType(Of XmlElement)()
                    sec.Controls.Add(CType(Build(elCtl), ARControl))
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function Build(ByVal el As XmlElement) As Object
            Dim typ = GetType(Section).Assembly.GetType("DataDynamics.ActiveReports." & el.Name)
            If typ Is Nothing Then Throw New FormatException("Unknown layout element: " & el.Name)
            Dim obj = Activator.CreateInstance(typ)
            For Each a As XmlAttribute In el.Attributes
                Dim f = typ.GetField(a.Name)
                If f Is Nothing Then Throw New FormatException("Unknown attribute " & a.Name & " on " & el.Name)
                If f.FieldType.IsEnum Then
                    f.SetValue(obj, [Enum].Parse(f.FieldType, a.Value))
                Else
                    f.SetValue(obj, Convert.ChangeType(a.Value, f.FieldType, CultureInfo.InvariantCulture))
                End If
            Next
            Return obj
        End Function

        Private Function Find(Of T As Section)() As T
            Return CType(Sections.Find(Function(s) TypeOf s Is T), T)
        End Function

        ''' <summary>Raises DataInitialize, then FetchData until EOF, and lays the bands out into Document.</summary>
        Public Sub Run()
            Dim grpH = Find(Of GroupHeader)(), grpF = Find(Of GroupFooter)()
            mDoc = New Document
            mPage = Nothing
            mPageNo = 0
            mGroupPageNo = 0
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Dim blnFirst = True, strKey As String = Nothing
            Do
                Dim e As New FetchEventArgs
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                If grpH IsNot Nothing Then
                    Dim strNew = Fields.TextOf(grpH.DataField)
                    If blnFirst OrElse strNew <> strKey Then
                        If Not blnFirst Then PrintBand(grpF)
                        PrintBand(grpH, True)
                        strKey = strNew
                    End If
                End If
                blnFirst = False
                PrintBand(Find(Of Detail)())
            Loop
            If Not blnFirst Then PrintBand(grpF)
            If mPage Is Nothing Then NewPage()
            EndPage()
        End Sub

        ''' <summary>Binds, formats and places one band, starting a new page when needed.</summary>
        Private Sub PrintBand(ByVal sec As Section, Optional ByVal blnGroupStart As Boolean = False)
            If sec Is Nothing Then Return
            Bind(sec)
            sec.RaiseFormat()
            Dim blnBreak = mPage IsNot Nothing AndAlso mY + sec.Height > mBottom
            If blnGroupStart AndAlso mPage IsNot Nothing AndAlso Not mEmpty AndAlso
               CType(sec, GroupHeader).NewPage = "Before" Then blnBreak = True
            If blnBreak Then EndPage()
            If mPage Is Nothing Then
                If blnGroupStart Then mGroupPageNo = 0
                NewPage()
            End If
            DrawBand(sec, mY)
            mY += sec.Height
            mEmpty = False
        End Sub

        Private Sub NewPage()
            mPageNo += 1
            mGroupPageNo += 1
            mPage = New Page With {.Width = PageWidth, .Height = PageHeight}
            mDoc.Pages.Add(mPage)
            Dim ftr = Find(Of PageFooter)()
            mBottom = PageHeight - mMarginB - If(ftr Is Nothing, 0, ftr.Height)
            mY = mMarginT
            Dim hdr = Find(Of PageHeader)()
            If hdr IsNot Nothing Then
                Bind(hdr)
                hdr.RaiseFormat()
                DrawBand(hdr, mY)
                mY += hdr.Height
            End If
            mEmpty = True
        End Sub

        Private Sub EndPage()
            Dim ftr = Find(Of PageFooter)()
            If ftr IsNot Nothing Then
                Bind(ftr)
                ftr.RaiseFormat()
                DrawBand(ftr, mBottom)
            End If
            mPage = Nothing
        End Sub

        Private Sub Bind(ByVal sec As Section)
            For Each c In sec.Controls
                If c.DataField <> "" Then c.Text = Fields.TextOf(c.DataField)
            Next
        End Sub

        ''' <summary>Records the band's fill and visible controls on the current page at top y.</summary>
        Private Sub DrawBand(ByVal sec As Section, ByVal y As Single)
            If sec.BackColor.A > 0 Then
                mPage.Items.Add(New PageItem With {.Fill = sec.BackColor,
                    .Bounds = New RectangleF(mMarginL, y, PageWidth - mMarginL - mMarginR, sec.Height)})
            End If
            For Each c In sec.Controls
                If Not c.Visible Then Continue For
                Dim txt = TryCast(c, TextBox)
                If txt IsNot Nothing AndAlso txt.SummaryType = "PageCount" Then
                    txt.Text = CStr(If(txt.SummaryRunning = SummaryRunning.Group, mGroupPageNo, mPageNo))
                End If
                mPage.Items.Add(New PageItem With {.Text = If(TypeOf c Is Line, Nothing, If(c.Text, "")),
                    .IsLine = TypeOf c Is Line, .FontSize = c.FontSize, .Bold = c.Bold, .Alignment = c.Alignment,
                    .Bounds = New RectangleF(mMarginL + c.Left, y + c.Top, c.Width, c.Height)})
            Next
            For Each s In sec.PendingBookmarks
                mDoc.Bookmarks.Add(New Bookmark With {.Text = s, .PageNumber = mPageNo})
            Next
            sec.PendingBookmarks.Clear()
        End Sub
    End Class

End Namespace
