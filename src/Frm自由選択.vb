Option Strict Off
Option Explicit On

'自由選択の共通画面: マスターのコードと名称をチェック付きで一覧し、OK で選択を渡します
Public Class Frm自由選択
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CheckOnClick lets a single click toggle an item.
    ''' </summary>
    Private mlstSEL As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private mstrSQL As String
    ''' <summary>
    ''' Kept in list order, so list index k and mintCd(k) always describe the same row.
    ''' </summary>
    Private mintCd() As Integer

    Public Sub New(ByVal strTitle As String, ByVal strSQL As String)
        Dim btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

        mstrSQL = strSQL
        Text = strTitle
        ClientSize = New Size(320, 400)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(mlstSEL)
        Controls.Add(btnOK)
        ' There is no Cancel button; closing with the window button leaves DialogResult at Cancel,
        ' so subSET is not called.
        AcceptButton = btnOK
    End Sub

    '初めて開くときにマスターを読込みます（会社 @P0）
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim dtb As DataTable
        Dim i As Integer

        ' The Nothing check runs the query only once per instance, so a later load neither
        ' re-queries nor duplicates items, and earlier check marks stay.
        If mintCd Is Nothing Then
            ' Company is passed as @P0 even when the query does not use it.
            dtb = gfncSQL_Table(gFrmプリント範囲.mcnnMate, mstrSQL, gintIni会社)
            ' Zero rows give an empty array: the list stays empty, nothing is re-queried, and OK
            ' passes nothing.
            ReDim mintCd(dtb.Rows.Count - 1)
            For i = 0 To dtb.Rows.Count - 1
                mintCd(i) = dtb.Rows(i)("CD")
                ' The item text is the code and name, for example "12 " followed by the name.
                mlstSEL.Items.Add(Format(mintCd(i), "0") & " " & dtb.Rows(i)("NM"))
            Next
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Dim i As Integer

        If DialogResult = DialogResult.OK Then
            ' Every item is passed in list order, checked or not, so derived arrays mirror the
            ' whole list.
            For i = 0 To mintCd.GetUpperBound(0)
                subSET(i, mintCd(i), mlstSEL.GetItemChecked(i))
            Next
        End If
        MyBase.OnFormClosed(e)
    End Sub

    '選択 intI 件目（件数 intI + 1）を派生画面の配列へ
    Protected Overridable Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
    End Sub

End Class

Public Class Frm店舗選択
    Inherits Frm自由選択

    Public Structure udtTENPO_SET
        Public intCd As Integer
        Public blnTSEL As Boolean
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtTENPO_SET

    Public Sub New()
        ' TENPO is filtered by company through @P0; the department, supplier and maker queries
        ' ignore it.
        MyBase.New("店舗選択", "SELECT CD, NM FROM TENPO WHERE KAISYA = @P0 ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mintTenpo_Max = intI + 1
        ' Called for 0..n−1 in order, so the array ends exactly n long, and a repeated OK with the
        ' same rows keeps its size.
        ReDim Preserve mudtTENPO_SET(intI)
        mudtTENPO_SET(intI).intCd = intCd
        mudtTENPO_SET(intI).blnTSEL = blnSEL
    End Sub

End Class

Public Class Frm部門選択
    Inherits Frm自由選択

    Public Structure udtBUMON_SET
        Public intCd As Integer
        Public blnBSEL As Boolean
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtBUMON_SET

    Public Sub New()
        MyBase.New("部門選択", "SELECT CD, NM FROM BUMON ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mintBumon_Max = intI + 1
        ReDim Preserve mudtBUMON_SET(intI)
        mudtBUMON_SET(intI).intCd = intCd
        mudtBUMON_SET(intI).blnBSEL = blnSEL
    End Sub

End Class

'仕入先・メーカー・季節の選択
Public Structure udtSEL_SET
    Public intCd As Integer
    Public blnSEL As Boolean
End Structure

Public Class Frm仕入選択
    Inherits Frm自由選択

    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As udtSEL_SET

    Public Sub New()
        MyBase.New("仕入先選択", "SELECT CD, NM FROM SIIRE ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mintSiire_Max = intI + 1
        ReDim Preserve mudtSiire_SET(intI)
        mudtSiire_SET(intI).intCd = intCd
        mudtSiire_SET(intI).blnSEL = blnSEL
    End Sub

End Class

Public Class Frmメーカー選択
    Inherits Frm自由選択

    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As udtSEL_SET

    Public Sub New()
        MyBase.New("メーカー選択", "SELECT CD, NM FROM MAKER ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mintmaker_Max = intI + 1
        ReDim Preserve mudtmaker_SET(intI)
        mudtmaker_SET(intI).intCd = intCd
        mudtmaker_SET(intI).blnSEL = blnSEL
    End Sub

End Class

Public Class Frm季節選択
    Inherits Frm自由選択

    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As udtSEL_SET

    Public Sub New()
        ' SUB is aliased to CD so the base form's CD read works; only rows with MAIN = 3 for the
        ' company are listed.
        MyBase.New("季節選択", "SELECT SUB AS CD, NM FROM SNAME WHERE KAISYA = @P0 AND MAIN = 3 ORDER BY SUB")
    End Sub

    Protected Overrides Sub subSET(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mintKisetu_Max = intI + 1
        ReDim Preserve mudtKISETU_SET(intI)
        mudtKISETU_SET(intI).intCd = intCd
        mudtKISETU_SET(intI).blnSEL = blnSEL
    End Sub

End Class
