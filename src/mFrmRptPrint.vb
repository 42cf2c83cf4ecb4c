Option Strict Off
Option Explicit On

'帳票出力: 表示時にレポートを作成し、gintPrintType で 1 画面表示 2 印刷 3 PDF 出力します
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Private Viewer1 As New DataDynamics.ActiveReports.Viewer.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        MyBase.New()
        ' The caption is taken from module globals when the form is built, so gHeaderTitle must be
        ' set before New.
        Text = gstrPGMID & " " & gHeaderTitle
        ClientSize = New Size(900, 700)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(Viewer1)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        Dim rpt As New RptSK0422_Out

        MyBase.OnShown(e)
        ' The report runs every time the form is shown, before the mode is checked. A
        ' gintPrintType other than 1, 2 or 3 leaves the form open with an empty viewer.
        rpt.Run()
        Select Case gintPrintType
            Case 1
                Viewer1.Document = rpt.Document
            Case 2
                ' An empty gstrPrinterNm leaves the document's printer setting unchanged.
                If gstrPrinterNm <> "" Then
                    rpt.Document.Printer.PrinterName = gstrPrinterNm
                End If
                rpt.Document.Print(False, False)
                Close()
            Case 3
                Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                ' The output path comes from gobjCommDB.mstrCSV_Write_File_Name, which has to be
                ' set before the form is shown.
                pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Close()
        End Select
    End Sub

End Class
