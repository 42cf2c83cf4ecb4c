Option Strict Off
Option Explicit On

'SK0422 移動入荷リスト 共通変数・共通関数
Public Module modSK0422

    ''' <summary>
    ''' This value also appears in the caption of mFrmRptPrint.
    ''' </summary>
    Public gstrPGMID As String = "SK0422"
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String

    '//共通クラス・マスター
    Public gobjCommDB As New clsCommDB.clsCommDB
    ''' <summary>
    ''' Each master object starts with mcnnMate set to Nothing. The name lookups below use these
    ''' objects' own connections, so each must be assigned and opened first.
    ''' </summary>
    Public gobjTenpo As New clsTenpo
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsTanto
    Public gobjSystm As New clsSystm
    Public gobjSyohn As New clsSyohn
    Public gobjKyaku As New clsKyaku
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理

    '//画面
    Public gFrmプリント範囲 As New Frmプリント範囲
    Public gFrmモニター明細 As New Frmモニター明細
    Public gFrmMs_Get As New FrmMs_Get

    '//DB接続（未接続）
    Public mcnnMate As New NpgsqlConnection

    '//データテーブル
    Public gdtbMain As New DataTable
    Public gDBTableM As DataTable
    Public gdtbTenpo_gyoutai As New DataTable
    Public gdtbSyohn_H As New DataTable
    Public gdtbKyaku_H As New DataTable
    ''' <summary>
    ''' subGetSnameNM replaces this table wholesale. Until it runs, the table has no columns, and
    ''' gfncその他名取得's Select throws on the unknown column names.
    ''' </summary>
    Public gdtbSNAME_NM As New DataTable

    Public Structure udtItemData
        Public intSEQ As Integer
        Public lngSYOHN As Long
    End Structure
    Public gItemData As udtItemData

    '//印刷
    Public gintPrintType As Integer
    ''' <summary>
    ''' An empty string means mFrmRptPrint keeps the report's own printer.
    ''' </summary>
    Public gstrPrinterNm As String = ""
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    Public gint処理タイプ As Integer

    '//初期設定
    Public gintIni会社 As Integer
    ''' <summary>
    ''' This is the key used by FncTenpo_Nm_Get and subGetSnameNM, so it must be set before either
    ''' is called.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    '//システム・その他名設定
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gstrSysADDR As String
    Public gstrSysNM As String
    Public gstrSysTel As String
    Public gintIniCYOUAI As Integer
    Public gint数量少数桁 As Integer
    Public gintSyohnTenpoLock As Integer
    Public gintColor_Select As Integer
    Public gintSize_Select As Integer
    Public gintTenpo_Gyoutai As Integer
    Public gintTenpo_Gyoutai_2 As Integer
    Public gint原価端数計算 As Integer

    '//ファンクションキー色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    '//画面定義
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボックス 共通
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm7_Chk As Boolean
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
        Public mblnchkNm8_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm0 As String
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    ''' <summary>
    ''' VB bounds are upper limits, so (28) gives 29 elements indexed 0 to 28. The same applies to
    ''' the other arrays here.
    ''' </summary>
    Public gudt項目Data(28) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData

    ''' <summary>
    ''' SQLを実行し結果を返します。値はパラメータ @P0, @P1 … で渡します。
    ''' </summary>
    Public Function gfncSQL_Table(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
        ' The caller owns the connection: it must already be open, and this function neither opens
        ' nor closes it.
        Dim dtb As New DataTable
        Dim i As Integer

        ' Argument i is bound under the name "P" & i, so the placeholders @P0, @P1 and so on
        ' follow argument order. With no arguments, GetUpperBound returns -1 and no parameter is
        ' added. The command and reader are disposed after Load has read all rows.
        Using cmd As New NpgsqlCommand(strSQL, cnn)
            For i = 0 To objPara.GetUpperBound(0)
                cmd.Parameters.AddWithValue("P" & i, objPara(i))
            Next
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                dtb.Load(rdr)
            End Using
        End Using

        Return dtb
    End Function

    '最初の行の最初の列（なければ ""）
    Public Function gfncSQL_Name(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objPara() As Object) As String
        ' The array is passed straight on as the ParamArray, so parameter positions are kept.
        Dim dtb As DataTable = gfncSQL_Table(cnn, strSQL, objPara)

        ' No row gives "". A NULL in the first column makes CStr throw instead.
        If dtb.Rows.Count = 0 Then
            Return ""
        End If
        Return CStr(dtb.Rows(0)(0))
    End Function

    '//名称取得
    Public Function FncTenpo_Nm_Get(ByVal intCD As Integer) As String
        ' Only this lookup is filtered by gintIni会社. The TANTO and BUMON lookups below match on CD
        ' alone.
        Return gfncSQL_Name(gobjTenpo.mcnnMate, "SELECT NM FROM TENPO WHERE KAISYA = @P0 AND CD = @P1", gintIni会社, intCD)
    End Function

    Public Function fncTANTO_Nm_Get(ByVal lngCD As Long) As String
        ' An unknown code returns "" through gfncSQL_Name.
        Return gfncSQL_Name(gobjTanto.mcnnMate, "SELECT NM FROM TANTO WHERE CD = @P0", lngCD)
    End Function

    Public Function fncBUMON_Nm_Get(ByVal intCD As Integer) As String
        Return gfncSQL_Name(gobjBumon.mcnnMate, "SELECT NM FROM BUMON WHERE CD = @P0", intCD)
    End Function

    '店舗別の商品マスターは設定 40（gintSyohnTenpoLock）のとき。共通分は店舗 0
    Public Function gFnc商品名称取得(ByVal intTENPO As Integer, ByVal lngJAN As Long) As String
        ' The check reads gobjSyohn.mintSyohnTenpoLock, not the module's gintSyohnTenpoLock. For
        ' example, (12, jan) with the field at 0 queries TENPO = 0.
        If gobjSyohn.mintSyohnTenpoLock = 0 Then
            intTENPO = 0
        End If
        Return gfncSQL_Name(gobjSyohn.mcnnMate, "SELECT NM FROM SYOHN WHERE TENPO = @P0 AND JAN = @P1", intTENPO, lngJAN)
    End Function

    ''' <summary>
    ''' その他名称（3:季節 6:サイズ 8:カラー）を subGetSnameNM で読んだ表から返します。
    ''' </summary>
    Public Function gfncその他名取得(ByVal intMAIN As Integer, ByVal lngSUB As Long) As String
        ' The lookup runs against the cached gdtbSNAME_NM table and never touches the database.
        Dim drw() As DataRow

        ' Both numbers are put into the filter text as plain integers. After subGetSnameNM has
        ' run, a MAIN outside 3, 6 and 8, or a missing pair, returns "".
        drw = gdtbSNAME_NM.Select("MAIN = " & intMAIN & " AND SUB = " & lngSUB)
        If drw.Length = 0 Then
            Return ""
        End If
        Return CStr(drw(0)("NM"))
    End Function

    ''' <summary>
    ''' This call must come before any gfncその他名取得 call. Calling it again reloads the cache for the
    ''' current gintIni会社.
    ''' </summary>
    Public Sub subGetSnameNM()
        ' gobjSNAME.mcnnMate must be assigned and open. A new DataTable replaces the old one, so
        ' earlier references to the old table stop seeing updates.
        gdtbSNAME_NM = gfncSQL_Table(gobjSNAME.mcnnMate, "SELECT MAIN, SUB, NM FROM SNAME WHERE KAISYA = @P0 AND MAIN IN (3, 6, 8)", gintIni会社)
    End Sub

End Module
