Imports DataDynamics.ActiveReports

Public Class ReportTests

    Private Sub Conditions(ByVal intDate As Integer)
        SetText(Dlg.txt店舗From, "1")
        SetText(Dlg.txt店舗To, "1")
        SetText(Dlg.txt日付From, Format(intDate, "0000/00/00"))
        SetText(Dlg.txt日付To, Format(intDate, "0000/00/00"))
    End Sub

    'The texts on each page of the preview that F5 opens (the preview is closed after).
    Private Function F5Pages() As List(Of List(Of String))
        Key(5)
        ' Key(5) presses F5, then the test waits for the print form to appear; the viewer is
        ' assumed to be that form's first control.
        Dim frm As Form = WaitForm(Function(f) TypeOf f Is mFrmRptPrint)
        ' The Document is read on the UI thread before Close, so the pages are already held when
        ' the form goes away.
        Dim doc As Document = UI(Function() CType(frm.Controls(0), Viewer.Viewer).Document)
        UI(Sub() frm.Close())
        ' Empty texts are dropped before trimming, so a whitespace-only item survives as an empty
        ' string; for example, " " becomes "".
        Return doc.Pages.Select(Function(p) p.Items.Where(Function(i) i.Text <> "").Select(Function(i) i.Text.Trim()).ToList()).ToList()
    End Function

    <Fact>
    Public Sub F5_PreviewsOnePagePerSlipWithHeaderConditionsAndLines()
        Seed(20261203)
        Start()
        Try
            Conditions(20261203)
            ' Slip numbers run 0 to 102 here, so the two pages expected below are two slips; slip
            ' 101 is on page 1.
            SetText(Dlg.txtレポートTo, "102")
            Dim pages = F5Pages()

            Assert.Equal(2, pages.Count)
            Dim page1 = pages(0)
            ' "0", "～" and "102" are the slip-number range from the dialog, echoed in the header
            ' next to the store and date conditions.
            For Each strText In {"移動入荷リスト", "SK0422", "Ver 1.0.0.0", "1", "頁",
                                 "移動先店舗:", "処理日:", "2026/12/03", "伝票番号 :", "0", "～", "102",
                                 "入荷店舗", "本店", "出荷店舗", "駅前店", "処理日付", "2026/12/03", "伝票番号", "101", "担当者", "山田",
                                 "商品", "商品名称", "アイテム", "ブランド", "品番", "カラー", "サイズ", "季節", "数量", "売単価", "売価合計", "チェック",
                                 "4900000000011", "ブラウス", "婦人服", "B-01", "白", "Ｍ", "春", "5", "3,900", "19,500"}
                Assert.Contains(strText, page1)
            Next
            Assert.Contains(page1, Function(t) t.StartsWith("印字日時 : "))
            'conditions in the order of their places on the dialog
            Assert.True(page1.IndexOf("移動先店舗:") < page1.IndexOf("処理日:") AndAlso page1.IndexOf("処理日:") < page1.IndexOf("担当者:"))
            ' The slip for 港店 appears only on the second page, so two slips never share a page.
            Assert.Contains("港店", pages(1))
            Assert.DoesNotContain("港店", page1)
        Finally
            Finish()
        End Try
    End Sub

    <Fact>
    Public Sub F6_PrintsToTheDefaultPrinter()
        Dim strPDF As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF")
        ' The files are counted first so that PDFs already in the folder cannot satisfy the wait;
        ' the count is 0 when the folder is missing.
        Dim intBefore As Integer = If(Directory.Exists(strPDF), Directory.GetFiles(strPDF).Length, 0)

        Seed(20261204)
        Start()
        Try
            Conditions(20261204)
            Key(6)
            WaitMsg(25)
        Finally
            Finish()
        End Try
        'the cups-pdf queue writes the job as a PDF into ~/PDF
        WaitFor(Function() Directory.Exists(strPDF) AndAlso Directory.GetFiles(strPDF).Length > intBefore, 60000)
    End Sub

    <Fact>
    Public Sub F7_SavesPdfAtTheNameChosen_CancelWritesNothing()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "sk0422.PDF")

        ' Deleting the file first keeps a file from an earlier run from passing the final check.
        File.Delete(strFile)
        Seed(20261205)
        Start()
        Try
            Conditions(20261205)
            Key(7)
            ' Nothing cancels the save dialog; message 22 follows, and no file may exist yet.
            AnswerSave(Nothing)
            WaitMsg(22)
            Assert.False(File.Exists(strFile))

            Key(7)
            AnswerSave(strFile)
            WaitMsg(29)
        Finally
            Finish()
        End Try
        ' The first four bytes of a PDF file are "%PDF".
        Assert.Equal("%PDF", Encoding.ASCII.GetString(File.ReadAllBytes(strFile), 0, 4))
    End Sub

    <Fact>
    Public Sub TotalPageSetting_PrintsOnlyTheWholeReportPageNumber()
        Seed(20261206)
        Start(strSetting:="<XmlTotalPage>1</XmlTotalPage>")
        Try
            Conditions(20261206)
            Dim pages = F5Pages()

            'one page number per page, counting over the whole report
            Assert.Equal({"1", "頁"}, pages(0).Where(Function(t) t = "1" Or t = "頁").Take(2))
            Assert.Single(pages(1), "頁")
            Assert.Contains("2", pages(1))
        Finally
            Finish()
        End Try
    End Sub

End Class
