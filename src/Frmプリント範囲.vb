Option Strict Off
Option Explicit On

'プリント範囲指定画面（共通）: 画面定義から範囲入力を並べ、ファンクションキーを呼出し元へ通知します
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Events raised to the calling program. The Integer argument is the item number for text-box
    ''' events, the button index within its group for radio and check events, and the function key
    ''' number for Out.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    '//画面定義（呼出し元が設定）
    Public gudtCommandData() As udtCommandData
    ''' <summary>
    ''' Caller-filled definition arrays indexed from 1. OnLoad reads check groups 1–2, radio groups
    ''' 1–3 and items 1–28 (only where a text box exists), so they must be filled before the form
    ''' loads.
    ''' </summary>
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data
    Public mstr画面定義_File As String

    ''' <summary>
    ''' Header panel. This form writes slot 8 (operator code), and the settings form writes slot 11
    ''' (printer).
    ''' </summary>
    Public CntHP As New cntHP.cntHeadPanel
    Public WithEvents CntFP As New cntFp.cntFKeyPanel
    ''' <summary>
    ''' Index 1–24 follows subFkey_Go numbering (Shift+Fn = Fn + 12). A key does nothing unless its
    ''' flag is True; index 0 is never read.
    ''' </summary>
    Public Fkey(24) As Boolean
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Set and cleared by subInput_Check on every text change; True while any checked item fails
    ''' validation.
    ''' </summary>
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long
    Public gblnSNAME_Home_get As Boolean
    Public mcnnMate As NpgsqlConnection
    Public gobjCommDB As clsCommDB.clsCommDB

    '//自由選択
    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    '//範囲入力（項目番号 1～23, 27）
    Public lbl年月 As New Label
    Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To As New NnsTextBox.NnsTextBox
    Public txt大分類From, txt大分類To, txt分類From, txt分類To, txt部門From, txt部門To As New NnsTextBox.NnsTextBox
    Public txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo, txt商品From, txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo As New NnsTextBox.NnsTextBox
    Public txt品番From, txt品番To, txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo As New NnsTextBox.NnsTextBox
    Public txt季節From, txt季節To, txt年月日From, txt年月日To, txt年月日２From, txt年月日２To As New NnsTextBox.NnsTextBox
    Public txt年月日３From, txt年月日３To, txt年月日４From, txt年月日４To, txt店舗１From, txt店舗１To As New NnsTextBox.NnsTextBox

    ''' <summary>
    ''' Indexed by item number 0–28. Nothing entries mark numbers without a range input, and every
    ''' loop over them skips those slots.
    ''' </summary>
    Private mtxtFrom(28) As NnsTextBox.NnsTextBox
    Private mtxtTo(28) As NnsTextBox.NnsTextBox
    ''' <summary>
    ''' (i, 0) holds the From text and (i, 1) the To text, captured in OnShown and restored by F3.
    ''' </summary>
    Private mstr初期値(28, 1) As String

    Public Sub New()
        MyBase.New()

        Dim txtFrom() As NnsTextBox.NnsTextBox = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom, txtサイズFrom, txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From, Nothing, Nothing, Nothing, txt店舗１From, Nothing}
        Dim txtTo() As NnsTextBox.NnsTextBox = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo, txt品番To, txtカラーTo, txtサイズTo, txt季節To, txt年月日To, txt年月日２To, txt年月日３To, txt年月日４To, Nothing, Nothing, Nothing, txt店舗１To, Nothing}

        ' The declared arrays are replaced by these 29-element arrays, so item number and index
        ' always match.
        mtxtFrom = txtFrom
        mtxtTo = txtTo

        Me.ClientSize = New Size(1010, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim i As Integer

        glngIni担当者 = modSK0422.glngIni担当者
        ' Layout runs before MyBase.OnLoad, so the caller's Load handlers already see every
        ' control.
        For i = 1 To 28
            If mtxtFrom(i) IsNot Nothing Then
                sub項目_Layout(i)
            End If
        Next
        For i = 1 To 2
            ' Each group is laid out only if its mintFlag is 1; radio groups are laid out after
            ' the check groups.
            subボックス_Layout(gudtチェックボックス項目Data(i), i, False)
        Next
        For i = 1 To 3
            subボックス_Layout(gudtラジオボックス項目Data(i), i, True)
        Next
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        Dim i As Integer

        MyBase.OnShown(e)
        ' The caller's ShownGo handler runs first and may overwrite the initial values. The
        ' snapshot is taken after it, so F3 restores what the caller set rather than the
        ' definition defaults.
        RaiseEvent Frmプリント範囲_ShownGo()

        'F3 中止で戻す初期値
        For i = 1 To 28
            If mtxtFrom(i) IsNot Nothing Then
                mstr初期値(i, 0) = mtxtFrom(i).Text
                mstr初期値(i, 1) = mtxtTo(i).Text
            End If
        Next
    End Sub

    '項目名・From・～・To（自由選択は選択ボタン）を配置します
    Private Sub sub項目_Layout(ByVal i As Integer)
        ' Item 2 reuses the public lbl年月, so the caller can relabel it later; every other item
        ' gets a new label.
        Dim lblName As Label = IIf(i = 2, lbl年月, New Label)
        Dim btnFree As Button

        With gudt項目Data(i)
            lblName.Text = .mstrName.Trim
            lblName.AutoSize = True
            ' The label is right-aligned to end 5 px left of the From box. For example, PosX 120
            ' with PreferredWidth 40 puts the label at x = 75.
            lblName.Location = New Point(.mintPosX - 5 - lblName.PreferredWidth, .mintPosY + 4)
            ' The label shows for flags 1, 10 and 11, but only flag 1 shows the text boxes.
            lblName.Visible = (.mintFlag = 1 Or .mintFlag = 10 Or .mintFlag = 11)

            subTxt_Layout(mtxtFrom(i), i, .mintPosX, .mintFlag = 1)
            ' The From box must be laid out first, because the To box is placed 30 px right of its
            ' final width. The To box shows only when the item is visible and also has
            ' mintToTxtFlag 1.
            subTxt_Layout(mtxtTo(i), i, .mintPosX + mtxtFrom(i).Width + 30, .mintFlag = 1 And .mintToTxtFlag = 1)
            ' Item 16 is text and takes the string defaults. Every other item takes the Long
            ' defaults, which fnc項目_Chk also uses as the allowed range.
            If i = 16 Then
                mtxtFrom(i).Text = .mstrInitFrom.Trim
                mtxtTo(i).Text = .mstrInitTo
            Else
                mtxtFrom(i).Text = .mlngInitFrom
                mtxtTo(i).Text = .mlngInitTo
            End If
            ' The "～" sits 22 px left of the To box and is shown or hidden with it.
            subLabel_Add("～", mtxtTo(i).Left - 22, .mintPosY, mtxtTo(i).Visible)
            If .mintNoteFlag = 1 Then
                subLabel_Add(.mstrNoteContents.Trim, mtxtTo(i).Right + 10, .mintPosY, .mintFlag = 1)
            End If

            ' For free-selection flags, the button occupies the From box's position while the
            ' boxes stay hidden. Its Tag is the item number that btnFree_Click dispatches on.
            If .mintFlag = 10 Or .mintFlag = 11 Then
                btnFree = New Button With {.Text = "自由選択", .Tag = i, .Size = New Size(100, 24)}
                btnFree.Location = New Point(.mintPosX, .mintPosY)
                AddHandler btnFree.Click, AddressOf btnFree_Click
                Controls.Add(btnFree)
            End If
        End With
        Controls.Add(lblName)

        '処理店舗が決まっている端末は店舗を固定します
        If i = 1 And gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = gintIni処理店舗
            txt店舗To.Text = gintIni処理店舗
            txt店舗From.Enabled = False
            txt店舗To.Enabled = False
        End If
    End Sub

    Private Sub subLabel_Add(ByVal strText As String, ByVal intX As Integer, ByVal intY As Integer, ByVal blnVisible As Boolean)
        Controls.Add(New Label With {.Text = strText, .Visible = blnVisible, .AutoSize = True, .Location = New Point(intX, intY + 4)})
    End Sub

    Private Sub subTxt_Layout(ByVal txt As NnsTextBox.NnsTextBox, ByVal i As Integer, ByVal intX As Integer, ByVal blnVisible As Boolean)
        With gudt項目Data(i)
            txt.MaxByte = .mintNnsMaxByte
            ' The width is 16 px plus 9 px per byte, capped at 15 bytes. MaxByte 5 gives 61 px;
            ' MaxByte 20 gives 151 px.
            txt.SetBounds(intX, .mintPosY, 16 + 9 * Math.Min(.mintNnsMaxByte, 15), 22)
            ' From gets 2 × mintIndex and To gets 2 × mintIndex + 1, so Tab moves From then To
            ' within each item, in mintIndex order.
            txt.TabIndex = .mintIndex * 2 + IIf(txt Is mtxtTo(i), 1, 0)
            txt.Visible = blnVisible
            ' The Tag item number is what the text events pass to the caller.
            txt.Tag = i
        End With
        AddHandler txt.Enter, AddressOf txt_Enter
        AddHandler txt.Leave, AddressOf txt_Leave
        AddHandler txt.KeyPress, AddressOf txt_KeyPress
        AddHandler txt.TextChanged, AddressOf txt_TextChanged
        Controls.Add(txt)
    End Sub

    'チェックボックス・ラジオボタンのグループを配置します
    Private Sub subボックス_Layout(ByVal udt As udtボックス項目Data, ByVal intG As Integer, ByVal blnRadio As Boolean)
        Dim gbx As GroupBox
        Dim btn As ButtonBase
        Dim j As Integer
        Dim blnFirst As Boolean = True

        ' Groups whose flag is not 1 create nothing, including their radio default.
        If udt.mintFlag <> 1 Then
            Exit Sub
        End If
        gbx = New GroupBox With {.Text = udt.mstrGbxNm.Trim, .Bounds = New Rectangle(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)}
        ' Up to 8 buttons per group. A slot is skipped when its mblnchkNm{j}Flag field is False.
        For j = 1 To 8
            ' fncBox finds fields by name, so the structure must contain fields exactly matching
            ' these patterns.
            If fncBox(udt, "mblnchkNm{0}Flag", j) Then
                If blnRadio Then
                    btn = New RadioButton
                    AddHandler CType(btn, RadioButton).CheckedChanged, AddressOf rbn_CheckedChanged
                Else
                    ' Checked is set in the initializer before the handler is attached, so the
                    ' initial state raises no Chk event.
                    btn = New CheckBox With {.Checked = fncBox(udt, "mblnchkNm{0}_Chk", j)}
                    AddHandler CType(btn, CheckBox).CheckedChanged, AddressOf chk_CheckedChanged
                End If
                btn.Text = fncBox(udt, "mstrchkNm{0}", j)
                ' Tag holds Point(group, button index), which both CheckedChanged handlers read
                ' back.
                btn.Tag = New Point(intG, j)
                btn.Location = New Point(fncBox(udt, "mintchkNm{0}_X", j), fncBox(udt, "mintchkNm{0}_Y", j))
                btn.AutoSize = True
                gbx.Controls.Add(btn)
                '最初のラジオボタンを選択します
                If blnRadio And blnFirst Then
                    CType(btn, RadioButton).Checked = True
                End If
                blnFirst = False
            End If
        Next
        Controls.Add(gbx)
    End Sub

    Private Function fncBox(ByVal udt As udtボックス項目Data, ByVal strField As String, ByVal j As Integer) As Object
        ' Builds the field name from the pattern ("mintchkNm{0}_X" with j = 3 gives mintchkNm3_X)
        ' and reads it by reflection.
        Return GetType(udtボックス項目Data).GetField(String.Format(strField, j)).GetValue(udt)
    End Function

    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim pos As Point = sender.Tag
        ' Assigning the structure to Object boxes a copy. SetValue changes that boxed copy, and
        ' the next line writes it back; without the write-back the change would be lost.
        Dim obj As Object = gudtチェックボックス項目Data(pos.X)

        GetType(udtボックス項目Data).GetField("mblnchkNm" & pos.Y & "_Chk").SetValue(obj, sender.Checked)
        gudtチェックボックス項目Data(pos.X) = obj
        ' Group 1 raises Chk1Chg and any other group raises Chk2chg, passing the button index.
        If pos.X = 1 Then
            RaiseEvent Frmプリント範囲_Chk1Chg(pos.Y)
        Else
            RaiseEvent Frmプリント範囲_Chk2chg(pos.Y)
        End If
    End Sub

    Private Sub rbn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim pos As Point = sender.Tag

        ' CheckedChanged fires for both the button losing and the button gaining the check; only
        ' the gaining one records its index and raises the event.
        If Not sender.Checked Then
            Exit Sub
        End If
        Select Case pos.X
            Case 1
                gintRbn1_Type = pos.Y
                RaiseEvent Frmプリント範囲_Rbn1Chg(pos.Y)
            Case 2
                gintRbn2_Type = pos.Y
                RaiseEvent Frmプリント範囲_Rbn2Chg(pos.Y)
            Case 3
                gintRbn3_Type = pos.Y
                RaiseEvent Frmプリント範囲_Rbn3Chg(pos.Y)
        End Select
    End Sub

    Private Sub btnFree_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag is the item number. Only items 1, 6, 7, 8 and 19 open a dialog. The dialog objects
        ' are fields, so the same instance is shown each time.
        Select Case sender.Tag
            Case 1
                gFrm店舗選択.ShowDialog()
            Case 6
                gFrm部門選択.ShowDialog()
            Case 7
                gFrm仕入選択.ShowDialog()
            Case 8
                gFrmメーカー選択.ShowDialog()
            Case 19
                gFrm季節選択.ShowDialog()
        End Select
    End Sub

    Private Sub txt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        sender.SelectAll()
        RaiseEvent Frmプリント範囲_Got(sender.Tag)
    End Sub

    Private Sub txt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Lost(sender.Tag)
    End Sub

    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        RaiseEvent Frmプリント範囲_TxtIn(sender.Tag)
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Validation runs before the caller's handler, so the caller already sees the updated
        ' mblnERR_On.
        subInput_Check()
        RaiseEvent Frmプリント範囲_Txtchg(sender.Tag)
    End Sub

    '入力チェック: 誤りのある最初の項目のメッセージを表示し mblnERR_On を立てます
    Private Sub subInput_Check()
        Dim i As Integer
        ' The previous state is kept so the message area is cleared only when an error has just
        ' disappeared.
        Dim blnERR_Old As Boolean = mblnERR_On

        mblnERR_On = False
        For i = 1 To 28
            ' Only flag-1 items are checked. The first failing item in number order puts its
            ' mstrMemo1 in panel area 5 and stops the scan.
            If mtxtFrom(i) IsNot Nothing AndAlso gudt項目Data(i).mintFlag = 1 AndAlso Not fnc項目_Chk(i) Then
                mblnERR_On = True
                CntFP.mcntFPstrMsg = gudt項目Data(i).mstrMemo1.Trim
                CntFP.cntsubFP_Disp(5)
                Exit Sub
            End If
        Next
        ' Area 5 is cleared only on the change from error to valid, so other messages there are
        ' not wiped on every keystroke.
        If blnERR_Old Then
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    Private Function fnc項目_Chk(ByVal i As Integer) As Boolean
        Dim strFrom As String = mtxtFrom(i).Text
        ' Without a To box, From is compared with itself, so only its own format and bounds
        ' matter.
        Dim strTo As String = IIf(gudt項目Data(i).mintToTxtFlag = 1, mtxtTo(i).Text, strFrom)
        Dim dtmFrom, dtmTo As DateTime
        Dim lngFrom, lngTo As Long
        ' Item 2 is a year-month; other date items use a full date.
        Dim strFormat As String = IIf(i = 2, "yyyy/MM", "yyyy/MM/dd")

        With gudt項目Data(i)
            If i = 16 Then
                ' Ordinal string order applies, so "A10" sorts before "A9", and two empty boxes
                ' pass.
                Return String.CompareOrdinal(strFrom, strTo) <= 0
            ElseIf .mintNoteFlag = 2 Then
                ' Both texts must match the format exactly, so a single-digit month fails. The
                ' Nothing provider means current culture, whose date separator stands for "/".
                Return DateTime.TryParseExact(strFrom, strFormat, Nothing, Globalization.DateTimeStyles.None, dtmFrom) AndAlso _
                       DateTime.TryParseExact(strTo, strFormat, Nothing, Globalization.DateTimeStyles.None, dtmTo) AndAlso dtmFrom <= dtmTo
            Else
                ' Both texts must parse and lie within mlngInitFrom..mlngInitTo, with From ≤ To.
                ' With bounds 1..9999, From 10 and To 5 fail, and an empty box fails the parse.
                Return Long.TryParse(strFrom, lngFrom) AndAlso Long.TryParse(strTo, lngTo) AndAlso _
                       lngFrom >= .mlngInitFrom AndAlso lngTo <= .mlngInitTo AndAlso lngFrom <= lngTo
            End If
        End With
    End Function

    'F1～F12, Shift+F1～F12 = 13～24
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' F1–F12 key codes are consecutive, and KeyPreview lets the form see them before the
        ' focused box. For example, Shift+F2 gives 2 − 1 + 1 + 12 = 14.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            subFkey_Go(e.KeyCode - Keys.F1 + 1 + IIf(e.Shift, 12, 0))
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub CntFP_FKeyClick(ByVal intKey As Integer) Handles CntFP.FKeyClick
        ' Panel clicks use the same numbering and the same enabled check as the keyboard.
        subFkey_Go(intKey)
    End Sub

    Private Sub subFkey_Go(ByVal intKey As Integer)
        ' A disabled key is ignored whatever its source.
        If Not Fkey(intKey) Then
            Exit Sub
        End If
        ' F3 and number 13 are handled here; every other enabled key goes to the caller through
        ' Out.
        Select Case intKey
            Case 3
                sub中止()
            Case 13
                sub担当者変更()
            Case Else
                RaiseEvent Frmプリント範囲_Out(intKey)
        End Select
    End Sub

    'ファンクションキーの有効・無効をパネルへ反映します
    Public Sub subFkey_Function()
        Dim i As Integer

        ' Copies the flags to the panel and redraws area 1. Call this after changing Fkey; keys
        ' obey Fkey even when the panel has not been refreshed.
        For i = 1 To 24
            CntFP.mcntFPintF_FUNC(i) = Fkey(i)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    'F3 中止: 入力を初期値へ戻します
    Private Sub sub中止()
        Dim i As Integer

        For i = 1 To 28
            If mtxtFrom(i) IsNot Nothing Then
                ' Each assignment raises TextChanged, so validation and the caller's Txtchg run
                ' once per restored box before Disp_New_Go.
                mtxtFrom(i).Text = mstr初期値(i, 0)
                mtxtTo(i).Text = mstr初期値(i, 1)
            End If
        Next
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    'F13 担当者: 担当者マスターにある担当者へ切替えます
    Private Sub sub担当者変更()
        ' The default shows the current code padded to 5 digits, so 42 becomes "00042".
        Dim strCD As String = InputBox("担当者コードを入力してください。", Text, Format(glngIni担当者, "00000"))
        Dim lngCD As Long

        ' InputBox returns an empty string on Cancel, so nothing changes.
        If strCD = "" Then
            Exit Sub
        End If
        ' AndAlso skips the TANTO lookup when the text is not numeric. Only this form's glngIni担当者
        ' changes; the module value copied in OnLoad is left as it was.
        If Long.TryParse(strCD, lngCD) AndAlso gfncSQL_Table(mcnnMate, "SELECT CD FROM TANTO WHERE CD = @P0", lngCD).Rows.Count > 0 Then
            glngIni担当者 = lngCD
            CntHP.mcntHP_NAME(8) = Format(lngCD, "00000")
            CntHP.mcntHP_Disp()
        Else
            MsgBox("担当者コード " & strCD & " は担当者マスターにありません。")
        End If
    End Sub

End Class
