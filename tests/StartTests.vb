''' <summary>
''' These tests check program start-up: the settings and master data reach the globals and an open
''' connection, the report definition is written as Shift_JIS XML, and the dialog shows its header,
''' function keys and default condition boxes. A broken definition instead shows message 90 from the
''' MSG table and ends the program. The input check is driven by SetText: a bad value sets
''' Dlg.mblnERR_On and a footer message, and F5 stays blocked with message 17 until the value is
''' corrected. Except for the broken-definition test, Start is paired with Finish in a Finally.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ReadsSettingsOpensDatabaseWritesDefinitionAndShowsItsDialog()
        Seed(20261201)
        Start()
        Try
            Assert.Equal(ConnectionState.Open, gobjCommDB.mcnnMate.State)
            Assert.Equal(1, gintIni店舗)
            Assert.Equal(99999, gintIni処理店舗)
            Assert.Equal("サンプル商事", gstrSysNM)
            Assert.Equal("SK0422移動入荷リスト", UI(Function() Dlg.Text))

            Dim strDef As String = File.ReadAllText(Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml"), Encoding.GetEncoding("Shift_JIS"))
            Assert.Contains("encoding=""shift_jis""", strDef)
            Assert.Contains("移動先店舗*:", strDef)

            UI(Sub()
                   With Dlg.CntHP
                       Assert.Equal({"移動入荷リスト", "本店", "Ver 1.0.0.0", "店舗番号:", "1", "端末番号:", "1", "担当者:", "00001"}, .mcntHP_NAME.Take(9))
                   End With
                   With Dlg.CntFP
                       ' Slots 5, 6 and 7 are the F5, F6 and F7 keys that the report tests press;
                       ' the other slots must stay disabled.
                       Assert.Equal({"終了", "中止", "表示", "即印字", "ＰＤＦ", "ＣＳＶ"}, {1, 3, 5, 6, 7, 8}.Select(Function(i) .mcntFPstrB_NAME(i)))
                       Assert.All({1, 3, 5, 6, 7, 8}, Sub(i) Assert.True(.mcntFPintF_FUNC(i)))
                       Assert.All({2, 4, 9, 10, 11, 12}, Sub(i) Assert.False(.mcntFPintF_FUNC(i)))
                   End With
                   'the boxes of the default definition, with their first values
                   Assert.Equal({"0", "99999", Format(Now, "yyyy/MM/dd"), Format(Now, "yyyy/MM/dd"), "0", "99999", "0", "9999999999999", "0", "9999999"},
                                {Dlg.txt店舗From, Dlg.txt店舗To, Dlg.txt日付From, Dlg.txt日付To, Dlg.txt店舗１From, Dlg.txt店舗１To, Dlg.txt担当者From, Dlg.txt担当者To, Dlg.txtレポートFrom, Dlg.txtレポートTo}.
                                Select(Function(t) If(t.Visible, t.Text, "hidden")))
                   Assert.False(Dlg.txt部門From.Visible)
                   Assert.False(Dlg.lbl年月.Visible)
                   Assert.True(Dlg.txt店舗From.Focused)
               End Sub)
        Finally
            Finish()
        End Try
    End Sub

    <Fact>
    Public Sub BrokenDefinition_ShowsMessage90AndEnds()
        ' blnShown:=False because the dialog never appears; the message text is compared with the
        ' MSG row whose CD is 90.
        Start("<XmlData><broken", blnShown:=False)
        Assert.Equal(Db("SELECT MSG FROM MSG WHERE CD = 90"), AnswerMsg())
        Ended("the program did not end after message 90")
    End Sub

    <Fact>
    Public Sub InputCheck_FlagsABadBoxUntilCorrected_F5ShowsMessage17AndFetchesNothing()
        Start()
        Try
            ' Each pair is a box and a bad value. The flag must rise on the bad value and clear
            ' once the old text is put back; for example, "100000" is above the store box's
            ' default upper value of 99999.
            For Each bad In {({Dlg.txtレポートFrom, "ABC"}), ({Dlg.txt店舗To, "100000"}), ({Dlg.txt日付From, "2026/13/01"}), ({Dlg.txt日付From, "2099/12/31"})}
                Dim txt As TextBox = bad(0)
                Dim strOld As String = UI(Function() txt.Text)
                SetText(txt, bad(1))
                Assert.True(Dlg.mblnERR_On, bad(1))
                SetText(txt, strOld)
                Assert.False(Dlg.mblnERR_On, strOld)
            Next

            SetText(Dlg.txtレポートFrom, "ABC")
            ' While the bad value stays, the footer shows the allowed range, and F5 answers with
            ' message 17.
            Assert.Equal("対象伝票番号を設定してください。　０－９９９９９９９９", Dlg.CntFP.mcntFPstrMsg)
            Key(5)
            WaitMsg(17)
            ' gdtbOutTableM staying Nothing shows that nothing was fetched.
            Assert.Null(gFrmモニター明細.gdtbOutTableM)
            ' Correcting the value to "0" clears the footer message.
            SetText(Dlg.txtレポートFrom, "0")
            Assert.Equal("", Dlg.CntFP.mcntFPstrMsg)
        Finally
            Finish()
        End Try
    End Sub

End Class
