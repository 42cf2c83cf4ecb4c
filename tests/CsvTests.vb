''' <summary>
''' Tests the F8 CSV output and the program's fetch of the transfer table, driving the program
''' through the Prog module's helpers. Each test seeds the database for one date, starts the program
''' and acts inside Try, with Finish in Finally. Finish sends F1 and waits for the program to end,
''' so the CSV and settings files are only read after that. Every expected value follows from the
''' rows that Seed inserts on that date.
''' </summary>
Public Class CsvTests

    ''' <summary>
    ''' The first and last tests share this temporary folder; each test creates it and deletes its
    ''' own file first.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "sk0422csv")

    'Store 1 ～ 1 on the rows' date; F8 answers the save dialog with strFile (Nothing: cancel).
    Private Sub F8(ByVal intDate As Integer, ByVal strFile As String)
        SetText(Dlg.txt店舗From, "1")
        SetText(Dlg.txt店舗To, "1")
        ' The custom numeric format treats the slashes as literals, so 20261202 becomes
        ' "2026/12/02".
        SetText(Dlg.txt日付From, Format(intDate, "0000/00/00"))
        SetText(Dlg.txt日付To, Format(intDate, "0000/00/00"))
        ' Key returns at once; the caller must then answer the save dialog or message box that F8
        ' opens.
        Key(8)
    End Sub

    <Fact>
    Public Sub F8_WritesReceivedLinesSummedAndNamed()
        Dim strFile As String = Path.Combine(mstrDir, "out.csv")

        Directory.CreateDirectory(mstrDir)
        ' The file is deleted first so that the read below can only see what this run wrote.
        File.Delete(strFile)
        Seed(20261202)
        Start()
        Try
            F8(20261202, strFile)
            AnswerSave(strFile)
            ' Waits until the key panel shows the text of message row 27, which this test takes as
            ' the sign that the CSV is done.
            WaitMsg(27)
        Finally
            ' The CSV and the settings file are read only after Finish, once the program has ended
            ' on F1.
            Finish()
        End Try

        Dim strLines() As String = File.ReadAllText(strFile, Encoding.GetEncoding("Shift_JIS")).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' With stores 1 to 1, the rows into stores 2 and 3 drop out, and so does slip 103. Slip
        ' 101's two B-01 lines merge into one: 2 + 3 = 5 pieces and 7800 + 11700 = 19500.
        Assert.Equal({"移動入荷リスト(SK0422)",
                      "入荷店舗コード,入荷店舗名称,出荷店舗コード,出荷店舗名称,処理日付,伝票番号,担当者コード,担当者名称,商品,商品名称,アイテム,ブランド,品番,カラー,サイズ,季節,数量,売単価,売価合計,",
                      "1,本店,2,駅前店,20261202,101,1,山田,4900000000011,ブラウス,婦人服,100,B-01,白,Ｍ,春,5,3900,19500,",
                      "1,本店,2,駅前店,20261202,101,1,山田,4900000000028,シャツ,紳士服,100,S-02,白,Ｍ,夏,1,2900,2900,",
                      "1,本店,3,港店,20261202,102,2,佐藤,4900000000028,シャツ,紳士服,100,S-02,白,Ｍ,夏,4,2900,11600,"}, strLines)
        'F1 keeps the folder of the last CSV in the settings
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & mstrDir & "</XmlCSV_WRITE_PATHLast>", File.ReadAllText(Path.Combine(AppPath, "INI", "初期設定.xml"), Encoding.GetEncoding("Shift_JIS")))
    End Sub

    <Fact>
    Public Sub F8_NoRowsShowsMessage15_ACancelledSaveShowsMessage21AndWritesNothing()
        ' With no file answered, this is the default name in the current directory whose absence
        ' is checked.
        Dim strFile As String = Path.Combine(Environment.CurrentDirectory, "移動入荷リスト_SK0422.csv")

        Seed(20261211)
        Start()
        Try
            F8(20261231, Nothing)
            ' No rows match 20261231, so a message box with the text of message row 15 appears
            ' instead of the save dialog.
            Assert.Equal(Db("SELECT MSG FROM MSG WHERE CD = 15"), AnswerMsg())

            ' The file is deleted just before the cancelled save, so the check below can only mean
            ' that nothing was written.
            File.Delete(strFile)
            F8(20261211, Nothing)
            AnswerSave(Nothing)
            WaitMsg(21)
            Assert.False(File.Exists(strFile))
        Finally
            Finish()
        End Try
    End Sub

    'The fetch of the transfer table as the program sets it up: ranges, the trade type, free sets.
    <Fact>
    Public Sub Fetch_TakesTheRangesTradeTypeAndFreeSets()
        Seed(20261212)
        Start()
        Try
            ' Runs on the UI thread. It sets a fixed request (table 38, date range on 基本(1), order
            ' by 基本(3) then 基本(20)), lets setup change it, then runs the fetch dialog and returns
            ' "TENPO/DENP" for each fetched row.
            Dim fetch = Function(setup As Action(Of Frmモニター明細)) As String
                            Return UI(Function()
                                          With gFrmモニター明細
                                              .subPara_new()
                                              .gintTABLE = 38
                                              .gPara取得M(8).blnGetFlag = True
                                              .gPara取得M(20).blnGetFlag = True
                                              .gPara基本(1).blnWhereFlag = True
                                              .gPara基本(1).lngFrom = 20261212
                                              .gPara基本(1).lngTo = 20261212
                                              .gPara基本(3).intOrderBy = 1
                                              .gPara基本(20).intOrderBy = 2
                                              setup(gFrmモニター明細)
                                              .ShowDialog()
                                              Return String.Join(" ", .gdtbOutTableM.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & "/" & r("DENP")))
                                          End With
                                      End Function)
                        End Function

            ' The baseline keeps all seven seeded rows, including slip 103 of trade type 4 and the
            ' rows into stores 2 and 3.
            Assert.Equal("1/101 1/101 1/101 1/102 1/103 2/104 3/105", fetch(Sub(m) Return))
            ' 基本(18) from 2 to 2 drops only slip 103, the one seeded row whose TORIKU is 4.
            Assert.Equal("1/101 1/101 1/101 1/102 2/104 3/105", fetch(Sub(m) m.gPara基本(18) = New Frmモニター明細.udtPara基本 With {.blnWhereFlag = True, .lngFrom = 2, .lngTo = 2}))
            ' 基本(3) from 2 to 3 keeps only the rows whose TENPO is 2 or 3.
            Assert.Equal("2/104 3/105", fetch(Sub(m) m.gPara基本(3) = New Frmモニター明細.udtPara基本 With {.blnWhereFlag = True, .lngFrom = 2, .lngTo = 3, .intOrderBy = 1}))
            ' Only the S-02 rows remain: one line of 101, then 102 and 105.
            Assert.Equal("1/101 1/102 3/105", fetch(Sub(m) m.gPara基本(31) = New Frmモニター明細.udtPara基本 With {.blnWhereFlag = True, .strFrom = "S-02", .strTo = "S-02"}))
            ' The same rows as the S-02 filter, because every seeded S-02 row has BUMON 20.
            Assert.Equal("1/101 1/102 3/105", fetch(Sub(m)
                                                          m.gPara基本(6).blnWhereFlag = True
                                                          m.mblnBumonFree = True
                                                          m.mudtBUMON_SET = {20}
                                                      End Sub))
            'an empty pick matches nothing
            Assert.Equal("", fetch(Sub(m)
                                       m.gPara基本(6).blnWhereFlag = True
                                       m.mblnBumonFree = True
                                   End Sub))
        Finally
            Finish()
        End Try
    End Sub

    <Fact>
    Public Sub Settings_ProductNamesByStoreColourAndSizeFromTheRowsStoreTypes()
        Dim strFile As String = Path.Combine(mstrDir, "settings.csv")

        Directory.CreateDirectory(mstrDir)
        File.Delete(strFile)
        Seed(20261213)
        ' These SNAME rows and the SYOHN row for company 1 are the setup that the test name ties
        ' to store types.
        Db("INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (1, 999, 40, 1), (1, 999, 49, 1), (1, 999, 50, 1), (1, 999, 78, 1)")
        Db("INSERT INTO SYOHN VALUES (1, 4900000000011, '本店ブラウス')")
        Db("UPDATE IDO SET COLOR = 'ホワイト', SSIZE = 'ミディアム'")
        Start()
        Try
            ' One row for each of the three seeded stores.
            Assert.Equal(3, gdtbTenpo_gyoutai.Rows.Count)
            F8(20261213, strFile)
            AnswerSave(strFile)
            WaitMsg(27)
        Finally
            Finish()
        End Try
        ' Skips the title and header lines and takes fields 9 to 15 of the first two rows. B-01
        ' gets the company-1 product name, S-02 gets an empty name, and colour and size come from
        ' the updated IDO text.
        Assert.Equal({"4900000000011,本店ブラウス,婦人服,100,B-01,ホワイト,ミディアム", "4900000000028,,紳士服,100,S-02,ホワイト,ミディアム"},
                     File.ReadAllLines(strFile, Encoding.GetEncoding("Shift_JIS")).Skip(2).Take(2).Select(Function(l) String.Join(",", l.Split(","c).Skip(8).Take(7))))
    End Sub

End Class
