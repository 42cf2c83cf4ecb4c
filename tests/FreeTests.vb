''' <summary>
''' Tests the free store pick. DefinitionWith edits the screen definition that the program writes on
''' a bare start. Start runs the program with the edited definition, and PickStores ticks stores
''' through the 自由選択 selection form. A CSV or report preview then shows that the pick was applied.
''' </summary>
Public Class FreeTests

    'The default definition that the program writes, with the given (old, new) text replaced.
    Private Function DefinitionWith(ByVal ParamArray strReplace() As String) As String
        Dim strDef As String

        ' Start deletes any existing definition, so this bare run makes the program write its
        ' default one.
        Start()
        Finish()
        strDef = File.ReadAllText(Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml"), Encoding.GetEncoding("Shift_JIS"))
        For i As Integer = 0 To strReplace.Length - 1 Step 2
            ' Fails the test if the expected text is missing, instead of leaving the definition
            ' unchanged without notice.
            Assert.Contains(strReplace(i), strDef)
            strDef = strDef.Replace(strReplace(i), strReplace(i + 1))
        Next
        Return strDef
    End Function

    'Clicks the store's 自由選択 button and ticks the stores at the given places of the list.
    Private Sub PickStores(ByVal ParamArray intIndex() As Integer)
        Dim btn As Button = UI(Function() Dlg.Controls.OfType(Of Button).Single(Function(b) b.Text = "自由選択"))

        ' A hidden store From box shows that the edited definition turned the store field into a
        ' free pick.
        Assert.False(UI(Function() Dlg.txt店舗From.Visible))
        ' BeginInvoke is used because the click opens a modal form, which would block UI until it
        ' timed out.
        Dlg.BeginInvoke(New Action(Sub() btn.PerformClick()))
        Dim frm As Form = WaitForm(Function(f) TypeOf f Is Frm店舗選択)
        UI(Sub()
               Dim lst As CheckedListBox = frm.Controls.OfType(Of CheckedListBox).Single()
               Assert.Equal({"1 本店", "2 駅前店", "3 港店"}, lst.Items.Cast(Of String))
               For Each i In intIndex
                   lst.SetItemChecked(i, True)
               Next
               frm.AcceptButton.PerformClick()
           End Sub)
    End Sub

    <Fact>
    Public Sub FreePick_OnlyTheTickedStoresReachTheCsv()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "sk0422free.csv")

        File.Delete(strFile)
        Seed(20261209)
        ' Changing the flag from 0001 to 0010 is what makes the store a free pick here.
        Start(DefinitionWith("移動先店舗*:   ,0001,", "移動先店舗*:   ,0010,"))
        Try
            ' Indexes 0 and 2 in the list are stores 1 and 3.
            PickStores(0, 2)
            SetText(Dlg.txt日付From, "2026/12/09")
            SetText(Dlg.txt日付To, "2026/12/09")
            Key(8)
            AnswerSave(strFile)
            WaitMsg(27)
        Finally
            Finish()
        End Try
        ' Store 1 gives three lines (two for slip 101, one for 102) and store 3 gives one; store
        ' 2's slip 104 is left out.
        Assert.Equal({"1", "1", "1", "3"}, File.ReadAllLines(strFile, Encoding.GetEncoding("Shift_JIS")).Skip(2).Select(Function(l) l.Split(","c)(0)))
    End Sub

    <Fact>
    Public Sub RadioChoiceAndFreePickOfFlag11_PrintInTheReportHeader()
        Seed(20261210)
        Start(DefinitionWith("移動先店舗*:   ,0001,", "移動先店舗*:   ,0011,", "　Dummy,0,期間指定", "　Dummy,1,期間指定"))
        Try
            PickStores(0)
            'the radio group of the definition, its first choice taken at the start
            Assert.Equal(1, gintRbn2_Type)
            UI(Sub() Dlg.Controls.OfType(Of GroupBox).Single().Controls.OfType(Of RadioButton).Single(Function(r) r.Text = "月　次").Checked = True)
            Assert.Equal(3, gintRbn2_Type)
            SetText(Dlg.txt日付From, "2026/12/10")
            SetText(Dlg.txt日付To, "2026/12/10")
            Key(5)
            Dim frm As Form = WaitForm(Function(f) TypeOf f Is mFrmRptPrint)
            ' Collects the texts of the preview's first page; band fills and lines carry a Nothing
            ' text.
            Dim texts = UI(Function() CType(frm.Controls(0), DataDynamics.ActiveReports.Viewer.Viewer).Document.Pages(0).Items.Select(Function(i) i.Text).ToList())
            UI(Sub() frm.Close())

            Assert.Contains("自由選択", texts)
            ' The null check is needed because of the band fills with Nothing text.
            Assert.Contains(texts, Function(t) t IsNot Nothing AndAlso t.StartsWith("期間指定") AndAlso t.EndsWith("  月　次"))
        Finally
            Finish()
        End Try
    End Sub

End Class
