''' <summary>
''' Tests three function keys: F17 chooses the printer, F13 changes the operator and F3 resets the
''' range boxes. Each test checks the value on the dialog's key panel and, after the program ends,
''' what was written to the screen definition or to 初期設定.xml.
''' </summary>
Public Class KeyTests

    Private ReadOnly mstrDef As String = Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml")
    Private ReadOnly mstrIni As String = Path.Combine(AppPath, "INI", "初期設定.xml")

    Private Function ReadSJIS(ByVal strFile As String) As String
        Return File.ReadAllText(strFile, Encoding.GetEncoding("Shift_JIS"))
    End Function

    'F17: answers the settings dialog with a printer (Nothing: cancel).
    Private Sub F17(ByVal strPrinter As String)
        Key(17)
        Dim frm As Form = WaitForm(Function(f) TypeOf f Is FrmSK0422_設定)
        UI(Sub()
               Dim cmb As ComboBox = frm.Controls.OfType(Of ComboBox).Single()
               If strPrinter Is Nothing Then
                   ' Picks another entry before cancelling, so the next assertion shows that a
                   ' cancel discards the changed choice.
                   cmb.SelectedIndex = cmb.Items.Count - 1
                   frm.CancelButton.PerformClick()
               Else
                   cmb.SelectedItem = strPrinter
                   frm.AcceptButton.PerformClick()
               End If
           End Sub)
        ' Waits until the settings form has closed, so the next key reaches the dialog.
        WaitFor(Function() Not UI(Function() frm.Visible))
    End Sub

    <Fact>
    Public Sub F17_ChoosesThePrinterKeptInTheDefinition_UsedAfterTheNextStart()
        Seed(20261207)
        Start()
        Try
            F17(Nothing)
            Assert.Equal("", Dlg.CntHP.mcntHP_NAME(11))
            F17("PDF")
            Assert.Equal("PDF", Dlg.CntHP.mcntHP_NAME(11))
        Finally
            Finish()
        End Try
        Assert.Contains("<Xmlプリンター>PDF</Xmlプリンター>", ReadSJIS(mstrDef))

        ' The saved definition is passed back in, because Start would otherwise delete it.
        Start(ReadSJIS(mstrDef))
        Try
            Assert.Equal("PDF", Dlg.CntHP.mcntHP_NAME(11))
            Assert.Equal("PDF", gstrPrinterNm)
            SetText(Dlg.txt日付From, "2026/12/07")
            SetText(Dlg.txt日付To, "2026/12/07")
            Key(6)
            ' Waits for the text of message row 25 on the key panel after F6.
            WaitMsg(25)
        Finally
            Finish()
        End Try
    End Sub

    'F13: answers the operator box with strCode.
    Private Sub F13(ByVal strCode As String)
        Key(13)
        ' Matches a plain Form with a text box (the operator input box), not a subclass.
        Dim frm As Form = WaitForm(Function(f) f.GetType() Is GetType(Form) AndAlso f.Controls.OfType(Of TextBox).Any())
        UI(Sub()
               frm.Controls.OfType(Of TextBox).Single().Text = strCode
               frm.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
           End Sub)
    End Sub

    <Fact>
    Public Sub F13_ChangesTheOperatorSavedOnF1_AnUnknownOneChangesNothing()
        Seed(20261208)
        Start()
        Try
            F13("99")
            ' Operator 99 is not seeded, so a message naming it appears and the operator stays
            ' 00001.
            Assert.Contains("99", AnswerMsg())
            Assert.Equal("00001", Dlg.CntHP.mcntHP_NAME(8))

            F13("2")
            ' A known code shows no message, so the test polls until the panel holds the
            ' five-digit code 00002.
            WaitFor(Function() Dlg.CntHP.mcntHP_NAME(8) = "00002")
        Finally
            Finish()
        End Try
        Assert.Contains("<Xml担当者>00002</Xml担当者>", ReadSJIS(mstrIni))
    End Sub

    <Fact>
    Public Sub F3_PutsTheBoxesBackAndFocusesTheStore()
        Start()
        Try
            SetText(Dlg.txt店舗From, "5")
            SetText(Dlg.txtレポートTo, "7")
            SetText(Dlg.txt日付From, "2026/01/01")
            UI(Sub() Dlg.txtレポートFrom.Focus())
            Key(3)
            WaitFor(Function() UI(Function() Dlg.txt店舗From.Focused))
            ' F3 puts back 0, 9999999 and today's date, whatever had been typed in the boxes.
            Assert.Equal({"0", "9999999", Format(Now, "yyyy/MM/dd")}, UI(Function() {Dlg.txt店舗From.Text, Dlg.txtレポートTo.Text, Dlg.txt日付From.Text}))
        Finally
            Finish()
        End Try
    End Sub

End Class
