Option Strict Off
Option Explicit On

'明細データ取得（モニター）: 条件からテーブルを読み gdtbOutTableM へ。表示中に取得し、終われば閉じます
Public Class Frmモニター明細
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One entry per condition number. blnWhereFlag turns the filter on; the Long pair is the
    ''' inclusive range, except that condition 31 uses the String pair. intOrderBy gives sort
    ''' priority 1–50.
    ''' </summary>
    Public Structure udtPara基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
        Public strFrom As String
        Public strTo As String
        Public intOrderBy As Integer
    End Structure

    ''' <summary>
    ''' One entry per fetch number; blnGetFlag adds that entry's columns to the SELECT list.
    ''' </summary>
    Public Structure udtPara取得M
        Public blnGetFlag As Boolean
    End Structure

    Public gPara基本(50) As udtPara基本
    Public gPara取得M(50) As udtPara取得M

    '//自由選択
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean
    ''' <summary>
    ''' These Integer arrays are bound as array parameters for "= ANY".
    ''' </summary>
    Public mudtTENPO_SET(), mudtBUMON_SET(), mudtSIIRE_SET(), mudtMAKER_SET(), mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer

    Public gintTABLE As Integer
    Public gintBaraType As Integer
    Public gblnGet合計 As Boolean
    Public gblnGeT明細 As Boolean
    Public gblnSort As Boolean
    Public gblnSIIRE_ERR As Boolean
    Public gblnIDO_ERR As Boolean
    Public gblnFrmDisp As Boolean
    Public gcnnMate As NpgsqlConnection
    Public gdtbOutTableM As DataTable

    '条件番号ごとの列（38: 移動テーブル IDO）
    Private mstr条件列() As String = {"", "S_DATE", "", "TENPO", "DAIBUN", "BUNRUI", "BUMON", "SIIRE", "MAKER", "CLASS", "JAN", "TANTO", "KYAKU", "", "", "", "", "", "TORIKU", "", "DENP", "", "", "ATEN", "", "", "", "", "", "KISETU", "KISETU", "HINBAN", "COLONO", "SIZENO"}
    '取得番号ごとの列
    Private mstr取得列() As String = {"", "", "SIIRE", "JAN, HINBAN", "BUMON", "", "", "", "TENPO, ATEN", "MAKER", "", "", "KISETU", "", "SIZENO, SSIZE", "COLONO, COLOR", "", "S_DATE", "", "", "DENP", "TANTO", "", "KOSU", "", "UKIN, UKEI", "", "DKIN, DKEI"}

    Private mlblMsg As New Label With {.Text = "データ取得中", .Location = New Point(20, 20), .AutoSize = True}
    Private mpbrBar As New ProgressBar With {.Location = New Point(20, 50), .Size = New Size(340, 20)}

    Public Sub New()
        MyBase.New()
        Text = "データ取得"
        ClientSize = New Size(380, 90)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' No control box, so the user cannot close the form while the query runs.
        ControlBox = False
        Controls.Add(mlblMsg)
        Controls.Add(mpbrBar)
    End Sub

    '条件・取得項目をすべて初期化します
    Public Sub subPara_new()
        ' ReDim without Preserve resets every flag, range and priority to its default.
        ReDim gPara基本(50)
        ReDim gPara取得M(50)
        mblnTenpoFree = False
        mblnBumonFree = False
        mblnSiireFree = False
        mblnMakerFree = False
        mblnKisetuFree = False
        ' ReDim to −1 gives empty arrays rather than Nothing; they are used only when their flag
        ' is set.
        ReDim mudtTENPO_SET(-1), mudtBUMON_SET(-1), mudtSIIRE_SET(-1), mudtMAKER_SET(-1), mudtKISETU_SET(-1)
        mintTENPO_Free_MAX = 0
        mintBUMON_Free_MAX = 0
        mintSIIRE_Free_MAX = 0
        mintMAKER_Free_MAX = 0
        mintKISETU_Free_MAX = 0
    End Sub

    '表示のたびに（Shown は最初の表示だけのため）取得して閉じます。Mono は別のモーダル画面が
    'アクティブな間の Close を無視するため、DialogResult でモーダル表示を終えます
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' VisibleChanged also fires on hiding, so the fetch runs only when the form becomes
        ' visible. BeginInvoke defers it until the show has been processed, so the form paints
        ' before the blocking query starts.
        If Visible Then
            BeginInvoke(New MethodInvoker(Sub()
                                              subデータ取得()
                                              DialogResult = DialogResult.OK
                                          End Sub))
        End If
    End Sub

    Private Sub subデータ取得()
        ' SEQ is always the first column and the last sort key, so rows with equal sort columns
        ' come back in a fixed order.
        Dim strSQL As String = "SELECT SEQ"
        Dim strWhere As String = ""
        Dim strOrder As String = ""
        Dim i, j As Integer
        Dim intSET() As Integer
        Dim cmd As New NpgsqlCommand
        Dim dtbWork As New DataTable

        ' Columns are appended in fetch-number order. Flags 3 and 25 give "SELECT SEQ, JAN,
        ' HINBAN, UKIN, UKEI".
        For i = 1 To mstr取得列.GetUpperBound(0)
            If gPara取得M(i).blnGetFlag And mstr取得列(i) <> "" Then
                strSQL &= ", " & mstr取得列(i)
            End If
        Next

        For i = 1 To mstr条件列.GetUpperBound(0)
            With gPara基本(i)
                ' Column names come only from the fixed table; all values are passed as parameters
                ' named F/T plus the condition number.
                If .blnWhereFlag And mstr条件列(i) <> "" Then
                    strWhere &= " AND " & mstr条件列(i)
                    intSET = fnc自由選択(i)
                    ' A free-selection array becomes "= ANY". In PostgreSQL an empty array there
                    ' matches no rows. Otherwise an inclusive BETWEEN is used.
                    If intSET IsNot Nothing Then
                        strWhere &= " = ANY(@F" & i & ")"
                        cmd.Parameters.AddWithValue("F" & i, intSET)
                    Else
                        '31 品番は文字の範囲
                        strWhere &= " BETWEEN @F" & i & " AND @T" & i
                        cmd.Parameters.AddWithValue("F" & i, IIf(i = 31, .strFrom, .lngFrom))
                        cmd.Parameters.AddWithValue("T" & i, IIf(i = 31, .strTo, .lngTo))
                    End If
                End If
            End With
        Next

        '並び順: intOrderBy の小さい条件から
        For j = 1 To 50
            For i = 1 To mstr条件列.GetUpperBound(0)
                If gPara基本(i).intOrderBy = j And mstr条件列(i) <> "" Then
                    strOrder &= mstr条件列(i) & ", "
                End If
            Next
        Next

        ' Table number 38 reads from IDO.
        Select Case gintTABLE
            Case 38
                strSQL &= " FROM IDO"
        End Select
        ' "WHERE 1 = 1" lets every condition start with " AND ", and the trailing SEQ closes the
        ' comma-terminated order list.
        cmd.CommandText = strSQL & " WHERE 1 = 1" & strWhere & " ORDER BY " & strOrder & "SEQ"
        cmd.Connection = gcnnMate

        mlblMsg.Text = "データ取得中"
        mpbrBar.Value = 0
        Refresh()
        ' The read runs on the UI thread, so the bar jumps from 0 straight to full with nothing in
        ' between.
        Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
            dtbWork.Load(rdr)
        End Using
        ' A new table replaces any previous result, so callers must read it after each fetch.
        gdtbOutTableM = dtbWork

        mlblMsg.Text = "取得件数 " & Format(dtbWork.Rows.Count, "#,##0")
        mpbrBar.Value = mpbrBar.Maximum
        Refresh()
    End Sub

    '自由選択の条件のとき選んだコードの配列（何も選ばなければ空）
    Private Function fnc自由選択(ByVal i As Integer) As Integer()
        ' Select Case True takes the first true case. Only numbers 3, 6, 7, 8 and 29 can return an
        ' array, and any other number falls back to a range.
        Select Case True
            Case i = 3 And mblnTenpoFree
                Return mudtTENPO_SET
            Case i = 6 And mblnBumonFree
                Return mudtBUMON_SET
            Case i = 7 And mblnSiireFree
                Return mudtSIIRE_SET
            Case i = 8 And mblnMakerFree
                Return mudtMAKER_SET
            Case i = 29 And mblnKisetuFree
                Return mudtKISETU_SET
        End Select
        Return Nothing
    End Function

End Class
