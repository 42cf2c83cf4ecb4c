Option Strict Off
Option Explicit On

'プログラム設定: この帳票のプリンター（空白は通常使うプリンター）を画面定義ファイルへ保存します
Public Class FrmSK0422_設定
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DropDownList style means Text can only be one of the added items, so the saved printer name
    ''' is always a blank or an installed printer name.
    ''' </summary>
    Private cmbプリンター As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(20, 40), .Width = 360}
    ''' <summary>
    ''' The path is built when the form is constructed, so gFrmプリント範囲.mstr画面定義_File must already be
    ''' set before New is called.
    ''' </summary>
    Private mstrFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
    ''' <summary>
    ''' Reading and rewriting use the same serializer and the same Shift_JIS encoding, so the
    ''' definition file round-trips without changing its format.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(mFrmSK0422.XmlData))
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    Public Sub New()
        MyBase.New()

        Dim btnOK As New Button With {.Text = "OK", .Location = New Point(200, 90), .DialogResult = DialogResult.OK}
        Dim btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(290, 90), .DialogResult = DialogResult.Cancel}

        Text = gstrPGMID & " 設定"
        ClientSize = New Size(400, 130)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        Controls.Add(New Label With {.Text = "プリンター", .Location = New Point(20, 15), .AutoSize = True})
        Controls.Add(cmbプリンター)
        Controls.Add(btnOK)
        Controls.Add(btnCancel)
        AcceptButton = btnOK
        CancelButton = btnCancel

        ' The blank first entry stores an empty printer name.
        cmbプリンター.Items.Add("")
        For Each strPrinter As String In Printing.PrinterSettings.InstalledPrinters
            cmbプリンター.Items.Add(strPrinter)
        Next
        ' If gstrPrinterNm matches no installed printer, no item is selected and the combo starts
        ' empty.
        cmbプリンター.SelectedItem = gstrPrinterNm
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Dim xmlData As mFrmSK0422.XmlData

        ' Only OK writes anything; Cancel or the window's close button leaves the file and the
        ' globals untouched.
        If DialogResult = DialogResult.OK Then
            ' Read-modify-write: the whole definition is loaded first, so only the printer field
            ' changes and every other setting in the file is kept.
            Using srReader As New StreamReader(mstrFile, Shift_JIS)
                xmlData = serializer.Deserialize(srReader)
            End Using
            xmlData.Xmlプリンター = cmbプリンター.Text
            Using srWriter As New StreamWriter(mstrFile, False, Shift_JIS)
                serializer.Serialize(srWriter, xmlData)
            End Using

            ' The global and header panel slot 11 are updated after the file is saved, so the new
            ' printer shows on the range screen at once.
            gstrPrinterNm = xmlData.Xmlプリンター
            gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
            gFrmプリント範囲.CntHP.mcntHP_Disp()
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
