Option Strict Off
Option Explicit On

Namespace Global.cntFp

    'ファンクションキーパネル: F1～F12 のボタン・メッセージ行・プログレスバー
    Public Class cntFKeyPanel
        Inherits UserControl

        ''' <summary>
        ''' Each array is indexed by key number. Slots 0 to 24 are reset by mcntFP_Init, but
        ''' cntsubFP_Disp(1) shows only 1 to 12. Setting the arrays has no visible effect until that
        ''' call.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' Element 0 is the bar maximum and element 1 the current value. Only cntsubFP_Disp(6)
        ''' applies them.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        'ボタンが押されたキー番号
        Public Event FKeyClick(ByVal intKey As Integer)

        ''' <summary>
        ''' Element 0 stays Nothing, so a button's index equals its key number.
        ''' </summary>
        Private mbtnKey(12) As Button
        Private mlblMsg As New Label With {.Location = New Point(8, 6), .Size = New Size(690, 20), .ForeColor = Color.Red}
        Private mpbrBar As New ProgressBar With {.Location = New Point(710, 6), .Size = New Size(280, 18)}

        Public Sub New()
            Dim i As Integer

            Height = 80
            Dock = DockStyle.Bottom
            BackColor = Color.Gainsboro
            Controls.Add(mlblMsg)
            Controls.Add(mpbrBar)
            For i = 1 To 12
                mbtnKey(i) = New Button With {.Tag = i, .TabStop = False, .Size = New Size(76, 44)}
                ' Buttons step 80 pixels, and an extra 12-pixel gap follows each block of four.
                ' For example, F5 is at x = 8 + 4*80 + 1*12 = 340.
                mbtnKey(i).Location = New Point(8 + (i - 1) * 80 + ((i - 1) \ 4) * 12, 30)
                AddHandler mbtnKey(i).Click, AddressOf btnKey_Click
                Controls.Add(mbtnKey(i))
            Next
            mcntFP_Init()
        End Sub

        Private Sub btnKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Tag holds the key number set in New, so handlers get 1 to 12. Reading sender.Tag
            ' late-bound relies on Option Strict Off.
            RaiseEvent FKeyClick(sender.Tag)
        End Sub

        Public Sub mcntFP_Init()
            Dim i As Integer

            For i = 0 To 24
                mcntFPintF_FUNC(i) = False
                mcntFPstrL_NAME(i) = ""
                mcntFPstrB_NAME(i) = ""
                mcntFPcolBColor(i) = SystemColors.Control
                mcntFPcolFColor(i) = Color.Black
            Next
            mcntFPstrMsg = ""
            ' Only the keys and the message are refreshed. The progress bar keeps whatever it
            ' showed.
            cntsubFP_Disp(1)
            cntsubFP_Disp(5)
        End Sub

        '1: キー 5: メッセージ 6: プログレスバー
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim i As Integer

            Select Case intMode
                Case 1
                    For i = 1 To 12
                        ' The two name arrays become the first and second lines of the caption.
                        mbtnKey(i).Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                        mbtnKey(i).BackColor = mcntFPcolBColor(i)
                        mbtnKey(i).ForeColor = mcntFPcolFColor(i)
                        ' A key whose flag is False is disabled, so it can never raise FKeyClick.
                        mbtnKey(i).Enabled = mcntFPintF_FUNC(i)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' The maximum is held at 1 or more and the value is clamped into 0..Maximum,
                    ' so the ProgressBar never gets an out-of-range value. For example, (0, 5)
                    ' gives maximum 1 and value 1.
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 1)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
        End Sub

    End Class

End Namespace
