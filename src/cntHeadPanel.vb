Option Strict Off
Option Explicit On

Namespace Global.cntHP

    'ヘッダーパネル: 0 タイトル 1 名称 2 バージョン 3～8 店舗・端末・担当者 11 プリンター
    Public Class cntHeadPanel
        Inherits UserControl

        Public mcntHP_NAME(11) As String
        Private mlblNAME(11) As Label
        ''' <summary>
        ''' Each entry is the X position of the label with the same index, 12 entries for labels 0
        ''' to 11.
        ''' </summary>
        Private mintX() As Integer = {330, 10, 860, 10, 90, 170, 250, 330, 400, 480, 560, 700}

        Public Sub New()
            Dim i As Integer

            Height = 95
            Dock = DockStyle.Top
            BackColor = Color.LightSteelBlue
            For i = 0 To 11
                mlblNAME(i) = New Label With {.AutoSize = True, .ForeColor = Color.Black}
                ' Labels 0 to 2 form the top row at y 12, and labels 3 to 11 sit at y 60.
                mlblNAME(i).Location = New Point(mintX(i), IIf(i < 3, 12, 60))
                Controls.Add(mlblNAME(i))
            Next
            ' Only the title label gets a 16-point bold font, built from the control's current
            ' font family.
            mlblNAME(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            Dim i As Integer

            For i = 0 To 11
                mcntHP_NAME(i) = ""
            Next
            mcntHP_Disp()
        End Sub

        ''' <summary>
        ''' Copies mcntHP_NAME onto the labels. Changing the array alone shows nothing until this
        ''' runs.
        ''' </summary>
        Public Sub mcntHP_Disp()
            Dim i As Integer

            For i = 0 To 11
                mlblNAME(i).Text = mcntHP_NAME(i)
            Next
        End Sub

    End Class

End Namespace
