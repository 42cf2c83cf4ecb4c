Option Strict Off
Option Explicit On

Namespace Global.clsCommDB

    '共通処理: 初期設定ファイル・DB接続・メッセージ・ファイル書出し
    Public Class clsCommDB

        '初期設定ファイル（\INI\ 配下、Shift_JIS）
        Public Structure XmlData
            Public Xml会社 As String
            Public Xml店舗 As String
            Public Xml名称 As String
            Public Xml端末 As String
            Public Xml端末名称 As String
            Public Xml担当者 As String
            Public Xml複数起動 As String
            Public Xmlオラクル As String
            Public XmlCSV_READ_PATH As String
            Public XmlCSV_READ_PATHLast As String
            Public XmlCSV_READ_Last As String
            Public XmlCSV_WRITE_PATH As String
            Public XmlCSV_WRITE_PATHLast As String
            Public XmlCSV_WRITE_Last As String
            Public XmlEXCEL_PATH As String
            Public XmlPDF_PATH As String
            Public XmlLOG_PATH As String
            Public XmlLOG As String
            Public Xml端末Level As String
            Public Xml担当Level As String
            Public XmlメンテMode As String
            Public Xml実行チェック As String
            Public XmlSuperPassWord As String
            Public XmlPrintNo As String
            Public Xml検索 As String
            Public Xml処理店舗 As String
            Public Xmlプリンター As String
            Public Xml週開始曜日 As String
            Public Xml下代表示 As String
            Public XmlTotalPage As String
        End Structure

        ''' <summary>
        ''' Filled by pfc共通開始 and written back whole by psb共通終了.
        ''' </summary>
        Public Xml初期設定 As XmlData
        ''' <summary>
        ''' Must be set before either file call; the file is mstrPATH followed by \INI\初期設定.xml.
        ''' </summary>
        Public mstrPATH As String
        Public mcnnMate As NpgsqlConnection

        ''' <summary>
        ''' Filled by pfcGetSysdate: the date as a yyyyMMdd integer and the time as an HHmmss
        ''' integer.
        ''' </summary>
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public mintPrintSEQ_999 As Integer

        '//ファイル保存ダイアログ
        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        ''' <summary>
        ''' Result of pfcCSV_Write_Main: 0 = chosen, 1 = cancelled, 2 = wrong extension.
        ''' </summary>
        Public mintCSV_Write_Status As Integer

        Private mstr初期設定_File As String = "\INI\初期設定.xml"
        Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))

        '初期設定を読込みます。読めないときは False
        Public Function pfc共通開始(ByVal objForm As Object) As Boolean
            ' Any failure, such as a missing file or bad XML, returns False and leaves Xml初期設定 as
            ' it was.
            Try
                Using srReader As New StreamReader(mstrPATH & mstr初期設定_File, Shift_JIS)
                    Xml初期設定 = CType(serializer.Deserialize(srReader), XmlData)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '初期設定を書き戻します
        Public Sub psb共通終了()
            ' Rewrites the whole file, so every field must have been loaded first.
            Using srWriter As New StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
                serializer.Serialize(srWriter, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from Xmlオラクル. On failure the result is False, and
                ' mcnnMate may hold an unopened connection.
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        'サーバー日時
        Public Sub pfcGetSysdate()
            ' Uses the database server's clock. LOCALTIMESTAMP(0) drops fractional seconds.
            Dim dtmNow As DateTime = gfncSQL_Table(mcnnMate, "SELECT LOCALTIMESTAMP(0)").Rows(0)(0)

            ' The formatted strings convert implicitly to Integer, so 09:05:07 becomes "090507"
            ' and then 90507.
            mintSYSDATE = Format(dtmNow, "yyyyMMdd")
            mintSYSDATE_Time = Format(dtmNow, "HHmmss")
        End Sub

        'メッセージマスター: intFrom～intTo の最初のメッセージを mstrMsg_1 へ
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' The range is inclusive and the lowest CD comes first; only that first row is used.
            Dim dtb As DataTable = gfncSQL_Table(mcnnMate, "SELECT MSG FROM MSG WHERE CD BETWEEN @P0 AND @P1 ORDER BY CD", intFrom, intTo)

            If dtb.Rows.Count = 0 Then
                Return False
            End If
            mstrMsg_1 = dtb.Rows(0)("MSG")
            Return True
        End Function

        '保存ダイアログ: 0 選択 1 取消 2 拡張子違い
        Public Sub pfcCSV_Write_Main()
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter

                ' The extension is compared upper-cased, so mstrCSV_Write_Filter_Chk must be upper
                ' case with its dot, such as ".CSV".
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                ElseIf Path.GetExtension(dlg.FileName).ToUpper <> mstrCSV_Write_Filter_Chk Then
                    mintCSV_Write_Status = 2
                Else
                    mstrCSV_Write_File_Name = dlg.FileName
                    ' The chosen folder becomes the next dialog's starting directory.
                    mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                    mintCSV_Write_Status = 0
                End If
            End Using
        End Sub

        '1行書出し（Shift_JIS）。blnAppend = False でファイルを作り直します
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' blnAppend False creates or truncates the file. The file is opened and closed for
                ' each call, and any I/O error returns False.
                Using srWriter As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                    ' CRLF is added only when missing, so callers may pass lines with or without
                    ' it.
                    If Not strData.EndsWith(vbCrLf) Then strData &= vbCrLf
                    srWriter.Write(strData)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
