''' <summary>
''' Produces a printed ActiveReports listing from the rows of the shared table gdtbMain, with a page
''' header that shows the search conditions entered on the print-range form gFrmプリント範囲. The
''' constructor loads the layout from an embedded .rpx resource and binds each section and control
''' by its position. The report engine then raises DataInitialize once and FetchData repeatedly.
''' DataInitialize declares the fields, fills the header through sub検索条件設定処理 and primes the form's
''' progress display. FetchData hands over one gdtbMain row per call, advancing mintI until it
''' passes the row count held in intMax. Detail_Format adds a bookmark to each detail row and shades
''' alternate rows.
''' </summary>
Public Class RptSK0422_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Index of the next gdtbMain row that FetchData will copy into the fields. It starts at 0 and
    ''' only grows, one step per delivered row, and nothing here resets it. A single instance
    ''' therefore walks the data once; running the same instance again would hit the end-of-data
    ''' test at once.
    ''' </summary>
    Dim mintI As Integer = 0
    ''' <summary>
    ''' Count of detail sections formatted so far. It starts at 1, so the first detail row counts as
    ''' odd and gets the White background. The count is never reset, so the shading alternates
    ''' across the whole report and does not restart per group or per page.
    ''' </summary>
    Dim mintDetail_Cnt As Integer = 1

    ''' <summary>
    ''' The row count is read when the instance is created, because field initializers run before
    ''' the constructor body. gdtbMain must already hold its data at that moment, and if it is
    ''' Nothing the .Rows access throws NullReferenceException. Rows added or removed after
    ''' construction are not seen by FetchData's end test.
    ''' </summary>
    Dim intMax As Integer = gdtbMain.Rows.Count()

    ''' <summary>
    ''' The section fields stay Nothing until InitializeReport looks them up in the loaded layout.
    ''' Because they are declared WithEvents, the Handles Detail.Format clause on Detail_Format
    ''' attaches once the Detail field is assigned.
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents GrpHSEQ As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents GrpFSEQ As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    ''' <summary>
    ''' The controls below are bound by index in InitializeReport. The lbl1 to lbl10 labels, each
    ''' with its Kara, From and To partners, make up the ten search-condition slots that Sub検索条件設定
    ''' fills. lbl11 to lbl13 show radio-group choices, and the lblH labels receive the column
    ''' headings.
    ''' </summary>
    Private TextBox As DataDynamics.ActiveReports.TextBox
    Private Label As DataDynamics.ActiveReports.Label
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private TextBox1 As DataDynamics.ActiveReports.TextBox
    Private TextBox2 As DataDynamics.ActiveReports.TextBox
    Private TextBox3 As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private lbl13 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private lblH01 As DataDynamics.ActiveReports.Label
    Private lblTENPOCD As DataDynamics.ActiveReports.Label
    Private lblTENPONM As DataDynamics.ActiveReports.Label
    Private lblH02 As DataDynamics.ActiveReports.Label
    Private lblOutTenpoCD As DataDynamics.ActiveReports.Label
    Private lblOutTenpoNM As DataDynamics.ActiveReports.Label
    Private lblDENP As DataDynamics.ActiveReports.Label
    Private lblH04 As DataDynamics.ActiveReports.Label
    Private lblSDATE As DataDynamics.ActiveReports.Label
    Private lblH03 As DataDynamics.ActiveReports.Label
    Private lblH05 As DataDynamics.ActiveReports.Label
    Private Label13 As DataDynamics.ActiveReports.Label
    Private Label14 As DataDynamics.ActiveReports.Label
    Private Line As DataDynamics.ActiveReports.Line
    Private Line2 As DataDynamics.ActiveReports.Line
    Private lblH11 As DataDynamics.ActiveReports.Label
    Private lblH21 As DataDynamics.ActiveReports.Label
    Private lblH20 As DataDynamics.ActiveReports.Label
    Private lblH19 As DataDynamics.ActiveReports.Label
    Private lblH18 As DataDynamics.ActiveReports.Label
    Private lblH17 As DataDynamics.ActiveReports.Label
    Private lblH16 As DataDynamics.ActiveReports.Label
    Private lblH15 As DataDynamics.ActiveReports.Label
    Private lblH12 As DataDynamics.ActiveReports.Label
    Private lblH13 As DataDynamics.ActiveReports.Label
    Private lblH14 As DataDynamics.ActiveReports.Label
    Private lblH22 As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label12 As DataDynamics.ActiveReports.Label
    Private Label15 As DataDynamics.ActiveReports.Label
    Private Label16 As DataDynamics.ActiveReports.Label
    Private Label17 As DataDynamics.ActiveReports.Label
    Private Label18 As DataDynamics.ActiveReports.Label
    Private Label19 As DataDynamics.ActiveReports.Label
    Private Label20 As DataDynamics.ActiveReports.Label
    Private Label21 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private Label2 As DataDynamics.ActiveReports.Label
    Private Line3 As DataDynamics.ActiveReports.Line
    Private TextBox4 As DataDynamics.ActiveReports.TextBox
    Private Label3 As DataDynamics.ActiveReports.Label

    ''' <summary>
    ''' Binding happens in the constructor, so every control field is set before the engine raises
    ''' DataInitialize, and that handler writes to many of them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

    ''' <summary>
    ''' The layout resource is loaded first, and then every section and control is fetched from it.
    ''' The control indexes must match the order in which the controls are stored in the .rpx. If
    ''' controls are added or reordered there, a CType can throw InvalidCastException, for example
    ''' when a Line sits where a Label is expected. It can also bind a field silently to a different
    ''' label of the same type.
    ''' </summary>
    Public Sub InitializeReport()
        ' LoadLayout reads the layout stored as a manifest resource under this name in the
        ' assembly of this report's type. The name must match the embedded resource exactly, or
        ' loading fails before any section exists.
        Me.LoadLayout(Me.GetType, "SK0422.RptSK0422_Out.rpx")
        ' Sections are looked up by the names given in the layout. A name that is absent there
        ' leaves the field unusable, and the control lookups below would then fail on that
        ' section.
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHSEQ = CType(Me.Sections("GrpHSEQ"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GrpFSEQ = CType(Me.Sections("GrpFSEQ"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        ' PageHeader controls 0 to 54 are the title and page-number controls followed by the
        ' condition slots. The slot labels are not in numeric order; for example, index 20 is
        ' lbl4Kara and index 21 is lbl3Kara.
        Me.TextBox = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label7 = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label8 = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.Label)
        Me.TextBox1 = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.TextBox2 = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.TextBox3 = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lbl1 = CType(Me.PageHeader.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lbl2 = CType(Me.PageHeader.Controls(13), DataDynamics.ActiveReports.Label)
        Me.lbl3 = CType(Me.PageHeader.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lbl4 = CType(Me.PageHeader.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lbl5 = CType(Me.PageHeader.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lbl6 = CType(Me.PageHeader.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lbl1Kara = CType(Me.PageHeader.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lbl2Kara = CType(Me.PageHeader.Controls(19), DataDynamics.ActiveReports.Label)
        Me.lbl4Kara = CType(Me.PageHeader.Controls(20), DataDynamics.ActiveReports.Label)
        Me.lbl3Kara = CType(Me.PageHeader.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lbl1From = CType(Me.PageHeader.Controls(22), DataDynamics.ActiveReports.Label)
        Me.lbl1To = CType(Me.PageHeader.Controls(23), DataDynamics.ActiveReports.Label)
        Me.lbl2From = CType(Me.PageHeader.Controls(24), DataDynamics.ActiveReports.Label)
        Me.lbl2To = CType(Me.PageHeader.Controls(25), DataDynamics.ActiveReports.Label)
        Me.lbl3From = CType(Me.PageHeader.Controls(26), DataDynamics.ActiveReports.Label)
        Me.lbl4From = CType(Me.PageHeader.Controls(27), DataDynamics.ActiveReports.Label)
        Me.lbl3To = CType(Me.PageHeader.Controls(28), DataDynamics.ActiveReports.Label)
        Me.lbl4To = CType(Me.PageHeader.Controls(29), DataDynamics.ActiveReports.Label)
        Me.lbl5Kara = CType(Me.PageHeader.Controls(30), DataDynamics.ActiveReports.Label)
        Me.lbl6Kara = CType(Me.PageHeader.Controls(31), DataDynamics.ActiveReports.Label)
        Me.lbl5From = CType(Me.PageHeader.Controls(32), DataDynamics.ActiveReports.Label)
        Me.lbl6From = CType(Me.PageHeader.Controls(33), DataDynamics.ActiveReports.Label)
        Me.lbl5To = CType(Me.PageHeader.Controls(34), DataDynamics.ActiveReports.Label)
        Me.lbl6To = CType(Me.PageHeader.Controls(35), DataDynamics.ActiveReports.Label)
        Me.lbl7 = CType(Me.PageHeader.Controls(36), DataDynamics.ActiveReports.Label)
        Me.lbl8 = CType(Me.PageHeader.Controls(37), DataDynamics.ActiveReports.Label)
        Me.lbl7Kara = CType(Me.PageHeader.Controls(38), DataDynamics.ActiveReports.Label)
        Me.lbl8Kara = CType(Me.PageHeader.Controls(39), DataDynamics.ActiveReports.Label)
        Me.lbl7From = CType(Me.PageHeader.Controls(40), DataDynamics.ActiveReports.Label)
        Me.lbl8From = CType(Me.PageHeader.Controls(41), DataDynamics.ActiveReports.Label)
        Me.lbl7To = CType(Me.PageHeader.Controls(42), DataDynamics.ActiveReports.Label)
        Me.lbl8To = CType(Me.PageHeader.Controls(43), DataDynamics.ActiveReports.Label)
        Me.lbl9 = CType(Me.PageHeader.Controls(44), DataDynamics.ActiveReports.Label)
        Me.lbl10 = CType(Me.PageHeader.Controls(45), DataDynamics.ActiveReports.Label)
        Me.lbl9Kara = CType(Me.PageHeader.Controls(46), DataDynamics.ActiveReports.Label)
        Me.lbl9From = CType(Me.PageHeader.Controls(47), DataDynamics.ActiveReports.Label)
        Me.lbl10From = CType(Me.PageHeader.Controls(48), DataDynamics.ActiveReports.Label)
        Me.lbl9To = CType(Me.PageHeader.Controls(49), DataDynamics.ActiveReports.Label)
        Me.lbl10To = CType(Me.PageHeader.Controls(50), DataDynamics.ActiveReports.Label)
        Me.lbl10Kara = CType(Me.PageHeader.Controls(51), DataDynamics.ActiveReports.Label)
        Me.lbl12 = CType(Me.PageHeader.Controls(52), DataDynamics.ActiveReports.Label)
        Me.lbl11 = CType(Me.PageHeader.Controls(53), DataDynamics.ActiveReports.Label)
        Me.lbl13 = CType(Me.PageHeader.Controls(54), DataDynamics.ActiveReports.Label)
        ' GrpHSEQ controls 0 to 27 hold the group heading lines, the in-store, out-store, date and
        ' slip labels that Detail_Format reads for bookmarks, and the heading labels lblH01 to
        ' lblH22.
        Me.Line1 = CType(Me.GrpHSEQ.Controls(0), DataDynamics.ActiveReports.Line)
        Me.lblH01 = CType(Me.GrpHSEQ.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblTENPOCD = CType(Me.GrpHSEQ.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblTENPONM = CType(Me.GrpHSEQ.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblH02 = CType(Me.GrpHSEQ.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblOutTenpoCD = CType(Me.GrpHSEQ.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblOutTenpoNM = CType(Me.GrpHSEQ.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblDENP = CType(Me.GrpHSEQ.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblH04 = CType(Me.GrpHSEQ.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lblSDATE = CType(Me.GrpHSEQ.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lblH03 = CType(Me.GrpHSEQ.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lblH05 = CType(Me.GrpHSEQ.Controls(11), DataDynamics.ActiveReports.Label)
        Me.Label13 = CType(Me.GrpHSEQ.Controls(12), DataDynamics.ActiveReports.Label)
        Me.Label14 = CType(Me.GrpHSEQ.Controls(13), DataDynamics.ActiveReports.Label)
        Me.Line = CType(Me.GrpHSEQ.Controls(14), DataDynamics.ActiveReports.Line)
        Me.Line2 = CType(Me.GrpHSEQ.Controls(15), DataDynamics.ActiveReports.Line)
        Me.lblH11 = CType(Me.GrpHSEQ.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lblH21 = CType(Me.GrpHSEQ.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHSEQ.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lblH19 = CType(Me.GrpHSEQ.Controls(19), DataDynamics.ActiveReports.Label)
        Me.lblH18 = CType(Me.GrpHSEQ.Controls(20), DataDynamics.ActiveReports.Label)
        Me.lblH17 = CType(Me.GrpHSEQ.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lblH16 = CType(Me.GrpHSEQ.Controls(22), DataDynamics.ActiveReports.Label)
        Me.lblH15 = CType(Me.GrpHSEQ.Controls(23), DataDynamics.ActiveReports.Label)
        Me.lblH12 = CType(Me.GrpHSEQ.Controls(24), DataDynamics.ActiveReports.Label)
        Me.lblH13 = CType(Me.GrpHSEQ.Controls(25), DataDynamics.ActiveReports.Label)
        Me.lblH14 = CType(Me.GrpHSEQ.Controls(26), DataDynamics.ActiveReports.Label)
        Me.lblH22 = CType(Me.GrpHSEQ.Controls(27), DataDynamics.ActiveReports.Label)
        ' The Detail section has eleven controls, indexes 0 to 10. Its BackColor is switched for
        ' each row in Detail_Format.
        Me.Label1 = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.Label12 = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label15 = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label16 = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)
        Me.Label17 = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.Label)
        Me.Label18 = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.Label)
        Me.Label19 = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.Label)
        Me.Label20 = CType(Me.Detail.Controls(7), DataDynamics.ActiveReports.Label)
        Me.Label21 = CType(Me.Detail.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.Detail.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label2 = CType(Me.Detail.Controls(10), DataDynamics.ActiveReports.Label)
        ' GrpFSEQ, the group footer, holds one line, one text box and one label.
        Me.Line3 = CType(Me.GrpFSEQ.Controls(0), DataDynamics.ActiveReports.Line)
        Me.TextBox4 = CType(Me.GrpFSEQ.Controls(1), DataDynamics.ActiveReports.TextBox)
        Me.Label3 = CType(Me.GrpFSEQ.Controls(2), DataDynamics.ActiveReports.Label)
    End Sub

    ''' <summary>
    ''' The engine raises DataInitialize once, before the first FetchData. The handler sets up the
    ''' page-number display, fills the condition header, registers the field names, sets the
    ''' report-wide values and resets the progress display, in that order.
    ''' </summary>
    Private Sub RptSK0422_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        ' When gintIniTotalPage is 1, the current-page number txtPage and its caption Label5 are
        ' hidden, and Label6 is moved to a left of 6.7 in report units. txtTotalPage's running
        ' summary is set to span the whole report instead of resetting per group or page.
        If gintIniTotalPage = 1 Then
            Label6.Left = 6.7
            txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If
        '検索条件の設定
        sub検索条件設定処理()
        ' Fields are registered by name here so that the assignments below and in FetchData can
        ' address them through Me.Fields("name"). They must exist before FetchData runs.
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("INTENPOCD")
        Me.Fields.Add("INTENPONM")
        Me.Fields.Add("OUTTENPOCD")
        Me.Fields.Add("OUTTENPONM")
        Me.Fields.Add("SDATE")
        Me.Fields.Add("DENP")
        Me.Fields.Add("TANTO")
        Me.Fields.Add("TANTONM")
        Me.Fields.Add("JAN")
        Me.Fields.Add("NM")
        Me.Fields.Add("BUMON")
        Me.Fields.Add("MAKER")
        Me.Fields.Add("HINBAN")
        Me.Fields.Add("COLOR")
        Me.Fields.Add("SIZE")
        Me.Fields.Add("KISETU")
        Me.Fields.Add("KOSU")
        Me.Fields.Add("DKIN")
        Me.Fields.Add("DKEI")
        Me.Fields.Add("UKIN")
        Me.Fields.Add("UKEI")

        ' TITLE, PGMID, VER and DATE are set once per report from global values, and FetchData
        ' does not change them. SEQ is set here too, but FetchData writes the row's own SEQ value
        ' into it on every fetched row.
        Me.Fields("TITLE").Value = gHeaderTitle
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' The format "#######0" prints the number with no grouping and at least one digit, so 42
        ' gives "42" and 0 gives "0".
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' Everything outside the date and time specifiers in this pattern is kept as text. The
        ' result is the caption followed by a four-digit year, two-digit month and day, and
        ' 24-hour time to the second.
        Me.Fields("DATE").Value = Format(Now(), "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' Slot 0 of the form's progress array receives the total row count and slot 1 the number
        ' done. FetchData later raises slot 1 after each row. Refresh makes the form redraw while
        ' the report is still being generated.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = intMax
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6) 'データ取得中のｺﾒﾝﾄ表示
        gFrmプリント範囲.CntFP.Refresh()
    End Sub
    ''' <summary>
    ''' The engine calls this handler until it sets EOF to True, and each call supplies one record.
    ''' With intMax = 3, the calls with mintI at 0, 1 and 2 deliver rows, and the fourth call (3
    ''' &gt; 2) ends the data. With an empty table, intMax is 0, so the first call (0 &gt; -1) ends
    ''' at once and no detail row prints.
    ''' </summary>
    Private Sub RptSK0422_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        '　件数チェック
        If mintI > intMax - 1 Then
            eArgs.EOF = True '次のレコードがない場合にTrueをセット
            Exit Sub
        End If

        ' Every column read below must hold a value. CType of DBNull.Value to Integer, Long or
        ' String throws InvalidCastException, which stops report generation partway through.
        With gdtbMain.Rows(mintI)
            ' The format "0" prints the integer with no padding or grouping, so 7 stays "7".
            Me.Fields("SEQ").Value = Format(CType(.Item("SEQ"), Integer), "0")
            ' Column TENPO feeds both the in-store code and its name, looked up through
            ' FncTenpo_Nm_Get. Column ATEN likewise feeds the out-store code and name below.
            Me.Fields("INTENPOCD").Value = Format(CType(.Item("TENPO"), Integer), "0")
            Me.Fields("INTENPONM").Value = FncTenpo_Nm_Get(CType(.Item("TENPO"), Integer))
            Me.Fields("OUTTENPOCD").Value = Format(CType(.Item("ATEN"), Integer), "0")
            Me.Fields("OUTTENPONM").Value = FncTenpo_Nm_Get(CType(.Item("ATEN"), Integer))
            ' The integer is laid into an eight-digit mask with literal slashes. 12345678 gives
            ' "1234/56/78", and shorter values are zero-padded from the left, so 5 gives
            ' "0000/00/05". A value with more than eight digits puts its extra digits before the
            ' first slash.
            Me.Fields("SDATE").Value = Format(CType(.Item("SDATE"), Integer), "0000/00/00")
            Me.Fields("DENP").Value = Format(CType(.Item("DENP"), Integer), "0")
            Me.Fields("TANTO").Value = Format(CType(.Item("TANTO"), Integer), "0")
            ' The same TANTO value is converted to Integer for the code and to Long for the name
            ' lookup. Both conversions must succeed for the row to be delivered.
            Me.Fields("TANTONM").Value = fncTANTO_Nm_Get(CType(.Item("TANTO"), Long))
            ' The field JAN is read from column SYOHN as a Long. Integer tops out at
            ' 2,147,483,647, so a 13-digit code would overflow it.
            Me.Fields("JAN").Value = Format(CType(.Item("SYOHN"), Long), "0")
            Me.Fields("NM").Value = CType(.Item("NM"), String)
            ' Only the department name is stored, obtained from fncBUMON_Nm_Get; no field carries
            ' the BUMON code itself.
            Me.Fields("BUMON").Value = fncBUMON_Nm_Get(CType(.Item("BUMON"), Integer))
            Me.Fields("MAKER").Value = Format(CType(.Item("MAKER"), Integer), "0")
            Me.Fields("HINBAN").Value = CType(.Item("HINBAN"), String)
            Me.Fields("COLOR").Value = CType(.Item("COLORNM"), String)
            Me.Fields("SIZE").Value = CType(.Item("SIZENM"), String)
            ' The name is obtained from gfncその他名取得 with 3 as its first argument and the KISETU
            ' code as its second.
            Me.Fields("KISETU").Value = gfncその他名取得(3, CType(.Item("KISETU"), Integer))
            ' The format "#,##0" groups thousands and always shows at least one digit, so 1234567
            ' gives "1,234,567", 0 gives "0" and -1500 gives "-1,500".
            Me.Fields("KOSU").Value = Format(CType(.Item("KOSU"), Integer), "#,##0")
            Me.Fields("UKIN").Value = Format(CType(.Item("UKIN"), Integer), "#,##0")
            Me.Fields("UKEI").Value = Format(CType(.Item("UKEI"), Integer), "#,##0")
        End With
        ' The index is advanced only after the row has been read, so the next call reads the next
        ' row. The progress value set just below is the count of rows delivered so far.
        mintI += 1

        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = mintI
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6) 'データ取得中のｺﾒﾝﾄ表示
        gFrmプリント範囲.CntFP.Refresh()

        ' Setting EOF to False tells the engine that a record was supplied in Fields and that it
        ' should call FetchData again.
        eArgs.EOF = False
    End Sub

    ''' <summary>
    ''' The handler runs each time a detail section is formatted. The bookmark text is taken from
    ''' the current Text of the group-header labels, so every detail row gets an entry for its
    ''' out-store, processing date and slip number. The backslashes split the text into nested
    ''' bookmark levels. For example, code 12, name X and slip 345 give "(出荷店舗：12)X", then the date
    ''' level, then "(伝票番号：345)".
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Me.Detail.AddBookmark("(出荷店舗：" & lblOutTenpoCD.Text & ")" & lblOutTenpoNM.Text & "\(処理日付：" & lblSDATE.Text & ")\(伝票番号：" & lblDENP.Text & ")")
        '奇数の項目は背景色をつける
        If mintDetail_Cnt Mod 2 = 0 Then
            ' Counts 1, 3, 5 and so on fall to the Else branch and get White, while counts 2, 4, 6
            ' get WhiteSmoke, so neighbouring rows alternate.
            Detail.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            Detail.BackColor = System.Drawing.Color.White
        End If
        ' The counter is raised after the colour is chosen, so the next detail row takes the other
        ' colour.
        mintDetail_Cnt += 1
    End Sub

    ''' <summary>
    ''' Builds the search-condition part of the page header. Conditions are gathered from the
    ''' print-range form into a small table, sorted by their POSY position and laid into the
    ''' numbered label slots. Then the radio-group choices are written to lbl11 to lbl13, and the
    ''' column-heading texts are copied from gudt帳票ヘッダー項目Data.
    ''' </summary>
    Private Sub sub検索条件設定処理()

        ' The sort expression sorts ascending on the POSY column. Rows with POSY 30, 10 and 20
        ' come out as 10, 20 and 30, so slot lbl1 takes the condition with the smallest POSY.
        Const cstrオーダー As String = " POSY "

        Dim dtbTitle As New DataTable
        Dim dtbNew As DataTable
        Dim dtwSub As DataView
        Dim drw As DataRowView
        Dim intWork As Integer

        ' The table must have its columns and defaults before Sub検索条件格納 adds rows, because NewRow
        ' takes its shape and initial values from them.
        Call subdtbTilet_New_Set(dtbTitle)

        ' The counter starts at -1 and is raised once per row added, so it ends at the last row
        ' index, which is the row count minus one. If no condition row is added, it stays -1 and
        ' the later loop 0 To -1 runs zero times.
        intWork = -1
        Call Sub検索条件格納(dtbTitle, intWork)

        ' Sorting a DataView changes only the view's order, not the order of the table's Rows.
        ' Sub検索条件設定 reads Rows(i) directly, so the rows are copied into a new table in sorted
        ' order. Without this copy, the slots would follow the order in which conditions were
        ' added, not their POSY.
        dtwSub = dtbTitle.DefaultView
        ' Clone copies the columns and their default values but no rows. ImportRow then copies
        ' each row's values in the view's sorted order.
        dtbNew = dtbTitle.Clone()
        dtwSub.Sort = cstrオーダー
        For Each drw In dtwSub
            dtbNew.ImportRow(drw.Row)
        Next drw

        ' The old rows are cleared, and the variable is pointed at the sorted copy. The row count
        ' is unchanged, so intWork remains the last valid index.
        dtbTitle.Clear()
        dtbTitle = dtbNew

        ' intWork is passed as the highest row index, so every sorted row is visited.
        Call Sub検索条件設定(dtbTitle, intWork)

        dtbTitle = Nothing

        ''ラジオボタン判定
        Dim i As Integer = 2
        ' Radio group 2 feeds lbl11. The label is shown only when that group's mintFlag is 1. Its
        ' text is the group name, two spaces, then the option name chosen by gintRbn2_Type; for
        ' type 3 that is mstrGbxNm & "  " & mstrchkNm3. A type outside 1 to 8 makes the label
        ' visible but leaves its layout text unchanged.
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl11.Visible = True
            Select Case gintRbn2_Type
                Case 1
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If
        i = 1
        ' Radio group 1 feeds lbl12 through gintRbn1_Type, so groups do not map to labels in
        ' numeric order: 1 goes to lbl12, 2 to lbl11 and 3 to lbl13. The same rules hold for the
        ' flag and for types outside 1 to 8.
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl12.Visible = True
            Select Case gintRbn1_Type
                Case 1
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8
                    Me.lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If


        i = 3
        ' Radio group 3 feeds lbl13 through gintRbn3_Type, with the same flag rule and the same
        ' two-space join of group name and option name.
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl13.Visible = True
            Select Case gintRbn3_Type
                Case 1
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8
                    Me.lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If

        'ヘッダー設定
        i = 1
        ' Heading set 1 supplies the five group-header captions lblH01 to lblH05. These are
        ' written once per report, so every group repeats the same captions.
        Me.lblH01.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
        Me.lblH02.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        Me.lblH03.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
        Me.lblH04.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
        Me.lblH05.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5


        i = 2
        ' Heading set 2 supplies twelve captions in order, Nm1 to lblH11 up to Nm12 to lblH22,
        ' regardless of the order in which those labels sit in the layout.
        Me.lblH11.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
        Me.lblH12.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        Me.lblH13.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
        Me.lblH14.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
        Me.lblH15.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5
        Me.lblH16.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm6
        Me.lblH17.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm7
        Me.lblH18.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm8
        Me.lblH19.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm9
        Me.lblH20.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm10
        Me.lblH21.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm11
        Me.lblH22.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm12

    End Sub
    ''' <summary>
    ''' Defines the five columns of the condition table and gives each a default. NewRow starts
    ''' every row with these defaults, so a row whose To side is never written still reads TO as ""
    ''' and TOFLAG as 0. Sub検索条件設定 then leaves that slot's To labels untouched. That reliance is why
    ''' the integer conversion of TOFLAG does not meet DBNull.
    ''' </summary>
    Private Sub subdtbTilet_New_Set(ByRef dtbtitle As DataTable)

        ' Clear removes rows only, not columns. The table must not already have these columns,
        ' because adding a column name that already exists throws DuplicateNameException.
        dtbtitle.Clear()

        dtbtitle.Columns.Add("NAME", GetType(String))
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        ' The column is named "To", while the other methods index rows with "TO". The
        ' DataColumnCollection name lookup falls back to a case-insensitive match when there is no
        ' exact one, so both spellings reach this column.
        dtbtitle.Columns.Add("To", GetType(String))
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))

        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Walks the condition entries 1 to 28 of gFrmプリント範囲.gudt項目Data and adds a row for each one
    ''' that applies. Each row carries its POSY, its display name with every "*" removed, and the
    ''' From and To text from the form. intJ is passed ByRef and raised once per row added, so the
    ''' caller learns the last row index. Indexes 24 to 26 and 28 have no Case and are passed over.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        Dim i As Integer
        Dim drwNew As DataRow

        ' Case numbers match the entry index i, so which form text boxes are read depends only on
        ' the position of the entry in gudt項目Data.
        For i = 1 To 28
            With gFrmプリント範囲
                Select Case i

                    ' The store row is added when the entry is flagged 1, or whenever gintIni処理店舗
                    ' is not 99999. Its To side is filled only when gintIni処理店舗 equals 99999. For
                    ' example, with gintIni処理店舗 = 5, the row gets FROM from txt店舗From, while TO
                    ' and TOFLAG keep their defaults of "" and 0, so only the From value prints.
                    Case 1 '（店舗　）
                        If .gudt項目Data(i).mintFlag = 1 Or _
                            gintIni処理店舗 <> 99999 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            ' Replace removes every asterisk, so "*店舗" becomes "店舗". A name made
                            ' only of asterisks becomes an empty caption.
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                drwNew("TO") = gFrmプリント範囲.txt店舗To.Text
                                drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drwNew)

                        End If
                        ' Flags 10 and 11 add a row whose From text is the fixed word 自由選択 and
                        ' which has no To side. For store entries, this can add a second row
                        ' beside the one above when gintIni処理店舗 is not 99999, giving two slots
                        ' with the same POSY.
                        If .gudt項目Data(i).mintFlag = 10 Or _
                           .gudt項目Data(i).mintFlag = 11 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = "自由選択"
                            drwNew("TO") = ""
                            drwNew("TOFLAG") = 0
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    ' The year-month row depends on whether lbl年月 is visible on the form, not on
                    ' the entry's mintFlag, and its To side is always filled.
                    Case 2
                        If gFrmプリント範囲.lbl年月.Visible = True Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt年月From.Text
                            drwNew("TO") = gFrmプリント範囲.txt年月To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)
                        End If
                    ' The date row always takes its From text. It fills TO and TOFLAG only while
                    ' txt日付To is visible on the form, otherwise the defaults "" and 0 keep the To
                    ' labels hidden.
                    Case 3 '（日付　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt日付From.Text
                            If (gFrmプリント範囲.txt日付To.Visible = True) Then
                                drwNew("TO") = gFrmプリント範囲.txt日付To.Text
                                drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    ' From here on, a flag of 1 adds a row with both From and To copied from the
                    ' matching pair of form text boxes. TOFLAG is taken from mintToTxtFlag, so
                    ' whether the To side prints is decided per entry.
                    Case 4
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt大分類From.Text
                            drwNew("TO") = gFrmプリント範囲.txt大分類To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    Case 5
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt分類From.Text
                            drwNew("TO") = gFrmプリント範囲.txt分類To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    ' Department entries support both forms: flag 1 gives a From/To range row, and
                    ' flags 10 or 11 give a 自由選択 row. The flag cannot equal 1 and 10 or 11 at
                    ' once, so at most one row comes from this entry.
                    Case 6 '（部門　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt部門From.Text
                            drwNew("TO") = gFrmプリント範囲.txt部門To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If

                        ' TOFLAG is set explicitly to 0 here, so Sub検索条件設定 shows only the name and
                        ' the 自由選択 text for this slot.
                        If .gudt項目Data(i).mintFlag = 10 Or _
                          .gudt項目Data(i).mintFlag = 11 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = "自由選択"
                            drwNew("TO") = ""
                            drwNew("TOFLAG") = 0
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    ' Supplier entries follow the same two-way rule as department: a range row for
                    ' flag 1, or a 自由選択 row for flags 10 and 11, never both.
                    Case 7 '（仕入先　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            drwNew("TO") = gFrmプリント範囲.txt仕入先To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)
                        End If
                        If .gudt項目Data(i).mintFlag = 10 Or _
                          .gudt項目Data(i).mintFlag = 11 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = "自由選択"
                            drwNew("TO") = ""
                            drwNew("TOFLAG") = 0
                            dtbTitle.Rows.Add(drwNew)

                        End If


                    ' Maker entries also accept either a range or 自由選択, reading txtメーカーFrom and
                    ' txtメーカーTo for the range.
                    Case 8
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                        If .gudt項目Data(i).mintFlag = 10 Or _
                                  .gudt項目Data(i).mintFlag = 11 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = "自由選択"
                            drwNew("TO") = ""
                            drwNew("TOFLAG") = 0
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    ' Product entries support only the range form. A flag of 10 or 11 here adds
                    ' nothing.
                    Case 9 '（SYOHIN　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt商品From.Text
                            drwNew("TO") = gFrmプリント範囲.txt商品To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 10 '（得意先　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt得意先From.Text
                            drwNew("TO") = gFrmプリント範囲.txt得意先To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 11 '（担当者）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt担当者From.Text
                            drwNew("TO") = gFrmプリント範囲.txt担当者To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 12 '（クラス　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtクラスTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 13
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt委託From.Text
                            drwNew("TO") = gFrmプリント範囲.txt委託To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 14 '（レポート　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtレポートTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 15 '（レジ　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtレジTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    ' Item-number range. The To value comes from the box named txt品番to, in lower
                    ' case, which VB resolves to the same member whatever the case.
                    Case 16 '（品番　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt品番From.Text
                            drwNew("TO") = gFrmプリント範囲.txt品番to.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 17 '（色　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtカラーTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 18 '（サイズ　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            drwNew("TO") = gFrmプリント範囲.txtサイズTo.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    ' Season is the last entry with a 自由選択 branch. Flag 1 gives a range from
                    ' txt季節From and txt季節To, and flags 10 or 11 give the fixed-text row.
                    Case 19 '（季節　）
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt季節From.Text
                            drwNew("TO") = gFrmプリント範囲.txt季節To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                        If .gudt項目Data(i).mintFlag = 10 Or _
                        .gudt項目Data(i).mintFlag = 11 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = "自由選択"
                            drwNew("TO") = ""
                            drwNew("TOFLAG") = 0
                            dtbTitle.Rows.Add(drwNew)

                        End If

                    ' Entries 20 to 23 each read their own pair of year-month-day boxes on the
                    ' form, numbered 1 to 4. Each adds a range row only when its flag is 1.
                    Case 20
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt年月日From.Text
                            drwNew("TO") = gFrmプリント範囲.txt年月日To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 21
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            drwNew("TO") = gFrmプリント範囲.txt年月日２To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 22
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            drwNew("TO") = gFrmプリント範囲.txt年月日３To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                    Case 23
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            drwNew("TO") = gFrmプリント範囲.txt年月日４To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)
                        End If
                    ' Entry 27 is the last index handled. It reads the second pair of store boxes,
                    ' txt店舗１From and txt店舗１To, and follows the plain range rule.
                    Case 27
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ += 1
                            drwNew = dtbTitle.NewRow
                            drwNew("POSY") = .gudt項目Data(i).mintPosY
                            drwNew("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drwNew("FROM") = gFrmプリント範囲.txt店舗１From.Text
                            drwNew("TO") = gFrmプリント範囲.txt店舗１To.Text
                            drwNew("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drwNew)

                        End If
                End Select
            End With
        Next

    End Sub
    ''' <summary>
    ''' Lays the sorted rows into the ten header slots: row i fills lbl(i+1), lbl(i+1)From and, when
    ''' flagged, lbl(i+1)Kara and lbl(i+1)To. Labels are only made visible here, never hidden, so
    ''' slots with no row keep their layout visibility. Rows with an index of 10 or more have no
    ''' Case and do not print. intmax must not exceed the last row index, or Rows(i) throws
    ''' IndexOutOfRangeException; the caller passes exactly that index.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)

        Dim i As Integer
        Dim drwSet As DataRow
        For i = 0 To intmax
            drwSet = dtbTitle.Rows(i)
            Select Case i
                Case 0
                    ' TOFLAG 1 shows the 〜 separator label and the To value, while any other value
                    ' leaves both as the layout has them. For example, a row with NAME 部門, FROM
                    ' 10, TO 20 and TOFLAG 1 gives lbl1 "部門", lbl1From "10", lbl1Kara visible and
                    ' lbl1To "20".
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl1Kara.Visible = True
                        lbl1To.Visible = True
                        lbl1To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl1.Visible = True
                    lbl1From.Visible = True
                    lbl1.Text = CType(drwSet("NAME"), String)
                    lbl1From.Text = CType(drwSet("FROM"), String)


                ' The second sorted row, the one with the next larger POSY, fills slot 2 by the
                ' same rules as slot 1.
                Case 1
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl2Kara.Visible = True
                        lbl2To.Visible = True
                        lbl2To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl2.Visible = True
                    lbl2From.Visible = True
                    lbl2.Text = CType(drwSet("NAME"), String)
                    lbl2From.Text = CType(drwSet("FROM"), String)


                Case 2
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl3Kara.Visible = True
                        lbl3To.Visible = True
                        lbl3To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl3.Visible = True
                    lbl3From.Visible = True
                    lbl3.Text = CType(drwSet("NAME"), String)
                    lbl3From.Text = CType(drwSet("FROM"), String)


                Case 3
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl4Kara.Visible = True
                        lbl4To.Visible = True
                        lbl4To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl4.Visible = True
                    lbl4From.Visible = True
                    lbl4.Text = CType(drwSet("NAME"), String)
                    lbl4From.Text = CType(drwSet("FROM"), String)


                Case 4
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl5Kara.Visible = True
                        lbl5To.Visible = True
                        lbl5To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl5.Visible = True
                    lbl5From.Visible = True
                    lbl5.Text = CType(drwSet("NAME"), String)
                    lbl5From.Text = CType(drwSet("FROM"), String)

                ' Slots 5 to 10 repeat the same pattern. Only the label set differs, chosen by the
                ' row's position after the POSY sort.
                Case 5
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl6Kara.Visible = True
                        lbl6To.Visible = True
                        lbl6To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl6.Visible = True
                    lbl6From.Visible = True
                    lbl6.Text = CType(drwSet("NAME"), String)
                    lbl6From.Text = CType(drwSet("FROM"), String)

                Case 6
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl7Kara.Visible = True
                        lbl7To.Visible = True
                        lbl7To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl7.Visible = True
                    lbl7From.Visible = True
                    lbl7.Text = CType(drwSet("NAME"), String)
                    lbl7From.Text = CType(drwSet("FROM"), String)
                Case 7
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl8Kara.Visible = True
                        lbl8To.Visible = True
                        lbl8To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl8.Visible = True
                    lbl8From.Visible = True
                    lbl8.Text = CType(drwSet("NAME"), String)
                    lbl8From.Text = CType(drwSet("FROM"), String)
                Case 8
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl9Kara.Visible = True
                        lbl9To.Visible = True
                        lbl9To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl9.Visible = True
                    lbl9From.Visible = True
                    lbl9.Text = CType(drwSet("NAME"), String)
                    lbl9From.Text = CType(drwSet("FROM"), String)
                ' Slot 10 is the last one. It receives the tenth row in POSY order, and any
                ' further condition rows are left off the printed header.
                Case 9
                    If CType(drwSet("TOFLAG"), Integer) = 1 Then
                        lbl10Kara.Visible = True
                        lbl10To.Visible = True
                        lbl10To.Text = CType(drwSet("TO"), String)
                    End If
                    lbl10.Visible = True
                    lbl10From.Visible = True
                    lbl10.Text = CType(drwSet("NAME"), String)
                    lbl10From.Text = CType(drwSet("FROM"), String)

            End Select
        Next

    End Sub

End Class
