Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Runs the program as it starts (its entry point, on a UI thread of its own) and drives its forms.
Public Module Prog

    Public Const CnnString As String = "Host=localhost;Database=sk0422;Username=sk0422;Password=sk0422"
    Public ReadOnly AppPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public Dlg As Frmプリント範囲
    'One UI thread runs every start in turn: Mono's WinForms posts the end of a message loop
    'to the thread that first used it.
    Private mRuns As New Concurrent.BlockingCollection(Of Action)
    Private mEnded As New ManualResetEventSlim(True)
    Private mShown As New ManualResetEventSlim(False)
    Private mUIThread As Thread
    'a control of the UI thread, to run code there while the program has no dialog yet
    Private mUI As Control
    'what the program's start threw, if anything
    Public Failure As Exception

    'SQL on a connection of the test's own (values @P0, @P1 ...). It leaves the program's module
    'alone: that must first be used on the UI thread.
    Public Function Db(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Object
        Using cnn As New NpgsqlConnection(CnnString), cmd As New NpgsqlCommand(strSQL, cnn)
            cnn.Open()
            For i As Integer = 0 To objPara.GetUpperBound(0)
                cmd.Parameters.AddWithValue("P" & i, objPara(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    'Masters and the transfer rows of the jobs: slips into store 1 (SEQ 1 with one product twice),
    'a trade-type-4 row, a row into store 2, and a row into store 3; all on intDate.
    Public Sub Seed(ByVal intDate As Integer)
        Db("DELETE FROM IDO; DELETE FROM TENPO; DELETE FROM TANTO; DELETE FROM BUMON; DELETE FROM SYOHN; DELETE FROM SNAME; DELETE FROM SYSTM")
        Db("INSERT INTO SYSTM VALUES (1, 'サンプル商事', '', '', '', 4, 31)")
        Db("INSERT INTO TENPO VALUES (1, 1, '本店', 0), (1, 2, '駅前店', 0), (1, 3, '港店', 0)")
        Db("INSERT INTO TANTO VALUES (1, '山田'), (2, '佐藤')")
        Db("INSERT INTO BUMON VALUES (10, '婦人服'), (20, '紳士服')")
        Db("INSERT INTO SYOHN VALUES (0, 4900000000011, 'ブラウス'), (0, 4900000000028, 'シャツ')")
        Db("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 3, 1, '春'), (1, 3, 2, '夏'), (1, 6, 1, 'Ｍ'), (1, 8, 1, '白')")
        Db("INSERT INTO IDO (SEQ, TENPO, ATEN, S_DATE, DENP, TANTO, TORIKU, JAN, BUMON, MAKER, HINBAN, COLONO, SIZENO, KISETU, UKIN, KOSU, UKEI) VALUES " &
           "(2, 1, 3, @P0, 102, 2, 2, 4900000000028, 20, 100, 'S-02', 1, 1, 2, 2900, 4, 11600)," &
           "(1, 1, 2, @P0, 101, 1, 2, 4900000000011, 10, 100, 'B-01', 1, 1, 1, 3900, 2, 7800)," &
           "(1, 1, 2, @P0, 101, 1, 2, 4900000000028, 20, 100, 'S-02', 1, 1, 2, 2900, 1, 2900)," &
           "(1, 1, 2, @P0, 101, 1, 2, 4900000000011, 10, 100, 'B-01', 1, 1, 1, 3900, 3, 11700)," &
           "(3, 1, 2, @P0, 103, 1, 4, 4900000000011, 10, 100, 'B-01', 1, 1, 1, 3900, 9, 35100)," &
           "(4, 2, 1, @P0, 104, 1, 2, 4900000000011, 10, 100, 'B-01', 1, 1, 1, 3900, 5, 19500)," &
           "(5, 3, 1, @P0, 105, 1, 2, 4900000000028, 20, 100, 'S-02', 1, 1, 2, 2900, 6, 17400)", intDate)
    End Sub

    'Starts the program with its shipped settings (strSetting: one element put in place of its
    'namesake) and the given screen definition (Nothing: none, the program writes it); blnShown:
    'waits for the dialog.
    Public Sub Start(Optional ByVal strDefinition As String = Nothing, Optional ByVal strSetting As String = Nothing, Optional ByVal blnShown As Boolean = True)
        Dim strIni As String = File.ReadAllText(Path.Combine(AppPath, "..", "..", "..", "..", "src", "INI", "初期設定.xml"), Encoding.GetEncoding("Shift_JIS"))

        If strSetting IsNot Nothing Then
            strIni = Text.RegularExpressions.Regex.Replace(strIni, "<" & strSetting.Substring(1, strSetting.IndexOf(">") - 1) & "( />|>.*?</.*?>)", strSetting)
        End If
        File.WriteAllText(Path.Combine(AppPath, "INI", "初期設定.xml"), strIni, Encoding.GetEncoding("Shift_JIS"))
        File.Delete(Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml"))
        If strDefinition IsNot Nothing Then
            File.WriteAllText(Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml"), strDefinition, Encoding.GetEncoding("Shift_JIS"))
        End If

        If mUIThread Is Nothing Then
            mUIThread = New Thread(Sub()
                                       mUI = New Control
                                       mUI.CreateControl()
                                       For Each run As Action In mRuns.GetConsumingEnumerable()
                                           run()
                                       Next
                                   End Sub)
            mUIThread.IsBackground = True
            mUIThread.SetApartmentState(ApartmentState.STA)
            mUIThread.Start()
        End If

        mShown.Reset()
        mEnded.Reset()
        Failure = Nothing
        mRuns.Add(Sub()
                      Try
                          'a fresh set of the program's globals, as at a new start
                          gobjCommDB = New clsCommDB.clsCommDB
                          gobjTenpo = New clsTenpo : gobjBumon = New clsBumon : gobjTanto = New clsTanto : gobjSystm = New clsSystm
                          gobjSyohn = New clsSyohn : gobjKyaku = New clsKyaku : gobjSNAME = New clsSNAME
                          gFrmプリント範囲 = New Frmプリント範囲 : gFrmモニター明細 = New Frmモニター明細 : gFrmMs_Get = New FrmMs_Get
                          gdtbMain = New DataTable : gdtbTenpo_gyoutai = New DataTable
                          mcnnMate = New NpgsqlConnection
                          gintRbn1_Type = 0 : gintRbn2_Type = 0 : gintRbn3_Type = 0
                          Dlg = gFrmプリント範囲
                          AddHandler Dlg.Shown, Sub() mShown.Set()
                          GetType(mFrmSK0422).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
                      Catch ex As Exception
                          Failure = ex
                      Finally
                          mEnded.Set()
                      End Try
                  End Sub)
        Assert.True(Not blnShown OrElse mShown.Wait(30000), "the dialog did not show")
    End Sub

    'Ends the program with F1 and waits for it.
    Public Sub Finish()
        Key(1)
        Ended("the program did not end on F1")
    End Sub

    'Waits for the program to end, without an exception.
    Public Sub Ended(ByVal strMsg As String)
        Assert.True(mEnded.Wait(20000), strMsg)
        Assert.Null(Failure)
    End Sub

    Public Sub UI(ByVal act As Action)
        UI(Function()
               act()
               Return True
           End Function)
    End Sub

    'Runs fnc on the program's UI thread; a program that does not answer fails the test.
    Public Function UI(Of T)(ByVal fnc As Func(Of T)) As T
        Dim ar As IAsyncResult = mUI.BeginInvoke(fnc)

        Assert.True(ar.AsyncWaitHandle.WaitOne(30000), "the program did not answer")
        Return mUI.EndInvoke(ar)
    End Function

    'A function key as the user presses it on the dialog (13-24: Shift + F1-F12); does not wait for it.
    Public Sub Key(ByVal intKey As Integer)
        Dim keyData As Keys = Keys.F1 + (intKey - 1) Mod 12 Or IIf(intKey > 12, Keys.Shift, Keys.None)

        Dlg.BeginInvoke(Sub() GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Dlg, New Object() {New KeyEventArgs(keyData)}))
    End Sub

    Public Sub WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal intMs As Integer = 30000)
        Dim dtmEnd As DateTime = Now.AddMilliseconds(intMs)

        Do Until cond()
            Assert.True(Now < dtmEnd, "timed out waiting")
            Thread.Sleep(100)
        Loop
    End Sub

    'The open form that fits, once it shows.
    Public Function WaitForm(ByVal pred As Func(Of Form, Boolean)) As Form
        Dim frm As Form = Nothing

        WaitFor(Function()
                    frm = UI(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso pred(f)))
                    Return frm IsNot Nothing
                End Function)
        Return frm
    End Function

    'Answers the next message box and returns its text.
    Public Function AnswerMsg() As String
        Dim frm As Form = WaitForm(Function(f) f.GetType().Name = "MessageBoxForm")
        Dim strText As String = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)

        UI(Sub() frm.Close())
        Return strText
    End Function

    'Answers the save dialog with a file name (Nothing: cancel).
    Public Sub AnswerSave(ByVal strFile As String)
        Dim frm As Form = WaitForm(Function(f) f.GetType().Name = "DialogForm")

        UI(Sub()
               If strFile Is Nothing Then
                   frm.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
               Else
                   frm.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                   frm.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
               End If
           End Sub)
    End Sub

    'The message on the key panel, once it is the one of message master row intCD.
    Public Sub WaitMsg(ByVal intCD As Integer)
        Dim strMsg As String = Db("SELECT MSG FROM MSG WHERE CD = @P0", intCD)

        WaitFor(Function() Dlg.CntFP.mcntFPstrMsg = strMsg)
    End Sub

    Public Sub SetText(ByVal txt As TextBox, ByVal strText As String)
        UI(Sub() txt.Text = strText)
    End Sub

End Module
