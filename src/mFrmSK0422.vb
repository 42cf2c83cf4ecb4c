' Builds a list of received stock transfers, keyed by slip sequence and product, and hands all
' user interaction to the range-entry dialog gFrmプリント範囲, whose events come back to handlers in
' this class. Load starts the common helper, opens or borrows the connection, passes it to the
' lookup objects and dependent forms, and copies the initial settings and master values into
' g-prefixed globals that the rest of the class reads. Shown copies the parsed screen definitions
' and the function-key setup into the dialog, subscribes to its events and shows it modally; when
' the dialog returns, this form closes and FormClosed writes a few settings back and releases the
' shared objects. The Out handler dispatches each function key: output keys validate the input,
' then Fncデータ取得実行 loads detail rows through gFrmモニター明細, folds them into gdtbMain and sorts them
' before the report form or the CSV writer reads gdtbMain.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports NnsTextBox.NnsTextBox
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Export.Pdf
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Imports clsCommDB.clsCommDB
Imports cntFp.cntFKeyPanel
Imports cntHP.cntHeadPanel
Imports DataDynamics.ActiveReports.ActiveReport
Imports clsCommDB

Public Class mFrmSK0422
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only when Load opened the connection itself through pfcDBOpen. FormClosed closes the
    ''' connection only in that case, so a connection that was already open when Load ran is left
    ''' open for whoever opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean


    ''' <summary>
    ''' Relative path that is appended to gstrAPL_PATH in subXml_画面定義_Read. Shown also hands this
    ''' same value to the range dialog, so both work from one definition file.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\SK0422_移動入荷リスト.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The same encoding is used by the reader and by the writer of the definition file, so the
    ''' Japanese labels written by subXML_NoFile read back unchanged.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Holds one raw comma-separated row per screen item, check group, radio group and report
    ''' header, exactly as stored in the XML file. subXml_to_項目Data splits these rows into the
    ''' g-prefixed definition arrays that the dialog uses.
    ''' </summary>
    Public mXml画面定義 As XmlData

    ''' <summary>
    ''' Created once for the XmlData structure and used both to read an existing definition file and
    ''' to write the default one.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))

    Private mdecRec_Cnt As Decimal
    ''' <summary>
    ''' Receives the row count of gDBTableM after each fetch. A count of zero makes Fncデータ取得実行 show
    ''' the no-data message and return False.
    ''' </summary>
    Private mdecRec_Cnt_M As Decimal
    Private mdecRec_Cnt_T As Decimal

    Private mTxtBox As NnsTextBox.NnsTextBox

    Private mintTag As Integer
    ''' <summary>
    ''' The raw command-line string from Command(). It stays unsplit until subXml_to_項目Data splits
    ''' it on commas into gudtCommandData.
    ''' </summary>
    Private mstrCommand As String

    ''' <summary>
    ''' Last item index passed to the Got handler. Repeated focus events for the same index are
    ''' skipped by comparing against this value.
    ''' </summary>
    Private mintBakGot_e As Integer


    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False


    ''' <summary>
    ''' Runs once the range dialog returns from ShowDialog in Shown, and also after F1 closes the
    ''' dialog through the Out handler. The g-prefixed references are cleared last, after every call
    ''' that still needs them has finished.
    ''' </summary>
    Private Sub mFrmSK0422_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' The operator, level and last CSV path are copied back before the common shutdown and
        ' before gobjCommDB is released below. After that they cannot be reached.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' The operator number is written back zero-padded to five digits, so 42 is stored as
        ' "00042". The level is stored as a bare digit string.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        ' The common shutdown and the optional Close both go through gobjCommDB, so they must come
        ' before the reference is set to Nothing below.
        gobjCommDB.psb共通終了()
        ' A borrowed connection (mblnDBOpen False) is left open here.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If
        ' From this point every shared lookup object and dependent form reference is dropped, so
        ' no handler in this class can run safely after FormClosed.
        gobjCommDB = Nothing

        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjKyaku = Nothing
        gobjSNAME = Nothing
        gFrmMs_Get = Nothing
        gFrmモニター明細 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    ''' <summary>
    ''' The order of steps matters. The start path must be set before the common start and the
    ''' definition read, the connection must exist before the lookup objects get it, and the company
    ''' from the initial settings must be set before any master read. Both startup failures end the
    ''' process with End, so FormClosed does not run for them.
    ''' </summary>
    Private Sub mFrmSK0422_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '起動ディレクトリ
        gstrVER = "Ver " & Me.ProductVersion

        ' gstrAPL_PATH also forms the base of the definition file path, so it must be set before
        ' subXml_画面定義_Read runs.
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' There are two paths. If mcnnMate is closed, the helper opens a connection, it is copied
        ' back so that both refer to the same object, and this form takes ownership. Otherwise the
        ' open connection is pushed into the helper and ownership stays elsewhere.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() Then
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True

            Else
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If

        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False

        End If

        'DB接続をサブ・クラスに渡します
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKyaku.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmモニター明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKyaku.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB

        ' Of the dependent forms, only gFrmプリント範囲 receives the helper object. gobjSystm,
        ' gFrmMs_Get and gFrmモニター明細 get only the connection here.
        gFrmプリント範囲.gobjCommDB = gobjCommDB

        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time


        '初期項目設定
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord

        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo

        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage


        ' Command() returns the command-line arguments as one string. It is split later, after the
        ' definition file has been read.
        mstrCommand = Command()

        ' This must come after gstrAPL_PATH is set. If deserialising fails, it shows a message and
        ' calls Me.Close, but Load still runs to the end.
        subXml_画面定義_Read()


        '//システムマスター取得
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        With gobjSystm
            ' Each address part is trimmed before joining, so "AB " and " CD" give "ABCD".
            gstrSysADDR = .mudtSYSTM(0).mstrADDR1.Trim & .mudtSYSTM(0).mstrADDR2.Trim
            gstrSysNM = .mudtSYSTM(0).mstrNM
            gstrSysTel = .mudtSYSTM(0).mstrTEL
        End With

        '//その他名マスター取得
        gintIniCYOUAI = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 28
            If .fncその他名_get() Then
                gintIniCYOUAI = .mudtSNAME(0).mdecVALUE1
            Else

            End If

            .mudtSNAME(0).mlngSUB = 34
            If .fncその他名_get() Then
                ' Unlike the other settings, gint数量少数桁 is not given a default first. If this read
                ' fails, it keeps whatever value it already held.
                gint数量少数桁 = .mudtSNAME(0).mdecVALUE1
            Else

            End If

        End With

        '//その他名マスター取得
        gintSyohnTenpoLock = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get() Then
                gintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1
            Else
            End If
        End With

        ' The product object gets the lock flag through its own field, because it does not read
        ' the global.
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        'Sizeマスター取得
        gintColor_Select = 0
        gintSize_Select = 0

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            If .fncその他名_get() Then
                gintColor_Select = .mudtSNAME(0).mdecVALUE1
            Else
            End If
        End With

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            If .fncその他名_get() Then
                gintSize_Select = .mudtSNAME(0).mdecVALUE1
            Else
            End If
        End With


        '//その他名マスター取得

        gintTenpo_Gyoutai = 0
        gintTenpo_Gyoutai_2 = 0
        ' This is the only lookup that reads both values. VALUE2 goes into gintTenpo_Gyoutai_2,
        ' and both stay 0 on a failed read. A non-zero gintTenpo_Gyoutai makes Shown build
        ' gdtbTenpo_gyoutai.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 78
            If .fncその他名_get() Then
                gintTenpo_Gyoutai = .mudtSNAME(0).mdecVALUE1
                gintTenpo_Gyoutai_2 = .mudtSNAME(0).mdecVALUE2

            End If
        End With

        '//その他名マスター取得
        gint原価端数計算 = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 33
            If .fncその他名_get() Then
                gint原価端数計算 = .mudtSNAME(0).mdecVALUE1
            Else

            End If

        End With

        subGetSnameNM()

        ' The date manager takes the week-start day from the initial settings and the period start
        ' and closing day from the system master read above.
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' The start date and time read from the database by pfcGetSysdate are replaced here by the
        ' local clock.
        gintSTART_Date = Format(Now, "yyyyMMdd")
        gintSTART_Time = Format(Now, "HHmmss")

        ' The two history tables are emptied, and gdtbMain gets its columns and its two-column key
        ' as the last step of Load. Every later fetch depends on that key.
        gdtbSyohn_H.Clear()
        gdtbKyaku_H.Clear()

        'gMain DataTable Set 
        SubDataMain_Set()

    End Sub

    ''' <summary>
    ''' Runs once per form instance. It copies the definitions and settings that Load produced into
    ''' the range dialog and subscribes each dialog event to a handler here; there is no
    ''' RemoveHandler in this class. ShowDialog blocks until the dialog closes, and then this form
    ''' closes too.
    ''' </summary>
    Private Sub FrmSK0422_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim i As Integer

        With gFrmプリント範囲
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The dialog reads the same definition file name, so it can locate the XML that this
            ' form has just read or created.
            .mstr画面定義_File = mstr画面定義_File

            ' Each definition array is handed over after subXml_to_項目Data has filled it during
            ' Load, so the dialog lays out its items from the same parsed definition.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The title is Memo1 of item 0 with trailing spaces removed. The caption also strips
            ' every full-width and half-width space, so "移動入荷 リスト" becomes gstrPGMID followed by
            ' "移動入荷リスト".
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd()
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' Header slot 11 shows the printer name only when the definition names one; otherwise
            ' it keeps whatever mcntHP_Init set.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            ' Each function key has an enabled flag, a label, a caption and colours. The Out
            ' handler acts on keys 1, 5, 6, 7, 8 and 17, and 13 and 17 carry the labels "F1 " and
            ' "F5 " with a trailing space.
            .CntFP.mcntFP_Init()
            .CntFP.mcntFPintF_FUNC(0) = True

            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' The panel's enabled flags for keys 1 to 24 are copied into the dialog's Fkey array
            ' before the panel is drawn with mode 1.
            For i = 1 To 24
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next

            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ' The operator is redrawn zero-padded, so 42 now shows as "00042" instead of the "42"
            ' that the earlier "####0" format gave.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These flags override the ones copied from the panel above. F3, F13 and F17 end up
            ' enabled although the panel setup marked them off.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = False
            .Fkey(13) = True
            .Fkey(17) = True
            ' Called only after the final Fkey values are in place.
            .subFkey_Function()

            ' Reads gudtCommandData(1), which was filled from the command line during Load.
            subCommand_処理()

            If gintTenpo_Gyoutai <> 0 Then
                subTENPO_GYOUTAI_Set_Get()
            End If

            ' These are set just before ShowDialog: the first box of check group 1 starts ticked,
            ' and gblnSNAME_Home_get is raised.
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            .gblnSNAME_Home_get = True

            ' From here on, all work happens inside the dialog's event handlers until the dialog
            ' closes.
            .ShowDialog()
            Me.Close()
        End With

    End Sub

    ''' <summary>
    ''' An empty first command-line value gives processing type 0. Otherwise Val reads the leading
    ''' number, so "12abc" gives 12 and "abc" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()


        If gudtCommandData(1).mstrConnand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = Val(gudtCommandData(1).mstrConnand)

        End If

    End Sub

    ''' <summary>
    ''' Clear removes only rows, while the columns are added on every call. This must therefore run
    ''' once per table instance, because a second call would throw on the existing CD column.
    ''' </summary>
    Private Sub subTENPO_GYOUTAI_Set_Get()

        Dim udtKey(0) As DataColumn


        '/* データテーブルにキー項目設定 情報DB */
        gdtbTenpo_gyoutai.Clear()

        gdtbTenpo_gyoutai.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbTenpo_gyoutai.Columns("CD").DefaultValue = 0

        udtKey(0) = gdtbTenpo_gyoutai.Columns("CD")
        gdtbTenpo_gyoutai.PrimaryKey = udtKey


        gdtbTenpo_gyoutai.Columns.Add("GYOUTAICD", Type.GetType("System.Int32"))
        gdtbTenpo_gyoutai.Columns("GYOUTAICD").DefaultValue = 0

        ' Loads the business-type rows for the current company over the code range 0 to 99999,
        ' with CD as the primary key.
        With gobjTenpo
            .mintKAISYA = gintIni会社
            Call .FncGYOUTAI_DataTable_Get(gdtbTenpo_gyoutai, 0, 99999)
        End With

    End Sub



    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Walks every fetched row of gDBTableM in order and folds it into gdtbMain. Rows that share
    ''' the same SEQ and JAN become one row.
    ''' </summary>
    Private Sub sub印刷ﾃﾞｰﾀ編集処理()

        Dim int_i As Integer
        Dim rowData As DataRow


        For int_i = 0 To gDBTableM.Rows.Count - 1
            rowData = gDBTableM.Rows(int_i)

            Call subRowData_Syori(rowData)

        Next int_i

    End Sub
    ''' <summary>
    ''' The key values must be given in the same order as gdtbMain's primary key (SEQ, then SYOHN).
    ''' gItemData keeps the current key for subMain_Insert. For example, two fetched rows with SEQ
    ''' 1, the same JAN and KOSU 2 and 3 end up as one row with KOSU 5.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal dROW As DataRow)

        Dim aryFindKey(1) As Object
        Dim rowUPDATE As DataRow

        gItemData.intSEQ = dROW.Item("SEQ")
        gItemData.lngSYOHN = dROW.Item("JAN")

        aryFindKey(0) = gItemData.intSEQ
        aryFindKey(1) = gItemData.lngSYOHN

        rowUPDATE = gdtbMain.Rows.Find(aryFindKey)

        If rowUPDATE Is Nothing Then
            Call subMain_Insert(dROW)
        Else
            Call subMain_Update(dROW, rowUPDATE)

        End If

    End Sub
    ''' <summary>
    ''' The descriptive fields come only from the first fetched row of each key; later rows with the
    ''' same key add only to the totals. The product name is looked up with the receiving store and
    ''' the product number.
    ''' </summary>
    Private Sub subMain_Insert(ByVal dROW As DataRow)

        Dim rowINSERT As DataRow

        '//行追加
        rowINSERT = gdtbMain.NewRow

        rowINSERT.Item("SEQ") = gItemData.intSEQ
        rowINSERT.Item("SYOHN") = gItemData.lngSYOHN
        rowINSERT.Item("TENPO") = CInt(dROW.Item("TENPO"))
        rowINSERT.Item("ATEN") = CInt(dROW.Item("ATEN"))
        rowINSERT.Item("SDATE") = CInt(dROW.Item("S_DATE"))
        rowINSERT.Item("DENP") = CInt(dROW.Item("DENP"))
        rowINSERT.Item("TANTO") = CLng(dROW.Item("TANTO"))
        rowINSERT.Item("NM") = gFnc商品名称取得(dROW.Item("TENPO"), gItemData.lngSYOHN)

        rowINSERT.Item("BUMON") = CInt(dROW.Item("BUMON"))
        rowINSERT.Item("MAKER") = CInt(dROW.Item("MAKER"))
        rowINSERT.Item("HINBAN") = CStr(dROW.Item("HINBAN"))

        ' The same two flags set in Load choose the source: a name lookup by the COLONO or SIZENO
        ' number, or the COLOR or SSIZE text of the fetched row.
        If gintColor_Select = 0 Then
            rowINSERT.Item("COLORNM") = gfncその他名取得(8, dROW.Item("COLONO"))
        Else
            rowINSERT.Item("COLORNM") = CStr(dROW.Item("COLOR"))
        End If

        If gintSize_Select = 0 Then
            rowINSERT.Item("SIZENM") = gfncその他名取得(6, dROW.Item("SIZENO"))
        Else
            rowINSERT.Item("SIZENM") = CStr(dROW.Item("SSIZE"))
        End If


        rowINSERT.Item("KISETU") = CInt(dROW.Item("KISETU"))

        rowINSERT.Item("DKIN") = CDec(dROW.Item("DKIN"))
        rowINSERT.Item("UKIN") = CDec(dROW.Item("UKIN"))

        ' On a new row, KOSU, DKEI and UKEI still hold their column default of 0, so the first
        ' addition sets them to this row's values, for example 0 + 3 = 3.
        Call subMain_Update(dROW, rowINSERT)


        ' The row is added only after its totals are filled. Find in subRowData_Syori already
        ' showed that the SEQ and SYOHN pair is absent, so Add cannot break the primary key.
        gdtbMain.Rows.Add(rowINSERT)

    End Sub
    ''' <summary>
    ''' Adds the quantity and the two amount totals into the target row. The unit prices DKIN and
    ''' UKIN are not summed, so they keep the values from the first row of the key. A DBNull in
    ''' KOSU, DKEI or UKEI throws on the Decimal conversion.
    ''' </summary>
    Private Sub subMain_Update(ByVal dROW As DataRow, ByVal rowFind As DataRow)

        Dim decKOSU As Decimal '数量
        Dim decDKEI As Decimal
        Dim decUKEI As Decimal

        decKOSU = dROW.Item("KOSU")
        decDKEI = dROW.Item("DKEI")
        decUKEI = dROW.Item("UKEI")

        rowFind.Item("KOSU") = CDec(rowFind.Item("KOSU")) + decKOSU
        rowFind.Item("DKEI") = CDec(rowFind.Item("DKEI")) + decDKEI
        rowFind.Item("UKEI") = CDec(rowFind.Item("UKEI")) + decUKEI

    End Sub
    ''' <summary>
    ''' Clear removes only rows and the columns are added on every call, so this must run once per
    ''' table instance. Every column has a default of 0 or "", so a NewRow starts with zero totals,
    ''' which subMain_Update relies on.
    ''' </summary>
    Private Sub SubDataMain_Set()

        Dim udtKey(1) As DataColumn

        gdtbMain.Clear()

        '/* データテーブルにキー項目設定 */
        udtKey(0) = gdtbMain.Columns.Add("SEQ", Type.GetType("System.Int32"))
        udtKey(1) = gdtbMain.Columns.Add("SYOHN", Type.GetType("System.Int64"))

        gdtbMain.Columns("SEQ").DefaultValue = 0
        gdtbMain.Columns("SYOHN").DefaultValue = 0
        ' The primary key on SEQ and SYOHN lets Rows.Find work in subRowData_Syori. It also makes
        ' Rows.Add throw a ConstraintException if the same pair were added twice.
        gdtbMain.PrimaryKey = udtKey

        'gMain DataTable paramater Set 
        gdtbMain.Columns.Add("TENPO", Type.GetType("System.Int32")) '//入荷店舗
        gdtbMain.Columns("TENPO").DefaultValue = 0

        gdtbMain.Columns.Add("ATEN", Type.GetType("System.Int32")) '//出荷店舗
        gdtbMain.Columns("ATEN").DefaultValue = 0

        gdtbMain.Columns.Add("SDATE", Type.GetType("System.Int32")) '//処理日付
        gdtbMain.Columns("SDATE").DefaultValue = 0

        gdtbMain.Columns.Add("DENP", Type.GetType("System.Int32")) '//伝票番号
        gdtbMain.Columns("DENP").DefaultValue = 0

        gdtbMain.Columns.Add("TANTO", Type.GetType("System.Int64")) '//担当者
        gdtbMain.Columns("TANTO").DefaultValue = 0

        gdtbMain.Columns.Add("NM", Type.GetType("System.String")) '//商品名称
        gdtbMain.Columns("NM").DefaultValue = ""

        '//商品明細
        gdtbMain.Columns.Add("BUMON", Type.GetType("System.Int32"))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        gdtbMain.Columns.Add("MAKER", Type.GetType("System.Int32"))
        gdtbMain.Columns("MAKER").DefaultValue = 0
        gdtbMain.Columns.Add("HINBAN", Type.GetType("System.String"))
        gdtbMain.Columns("HINBAN").DefaultValue = ""
        gdtbMain.Columns.Add("COLORNM", Type.GetType("System.String"))
        gdtbMain.Columns("COLORNM").DefaultValue = ""
        gdtbMain.Columns.Add("SIZENM", Type.GetType("System.String"))
        gdtbMain.Columns("SIZENM").DefaultValue = ""
        gdtbMain.Columns.Add("KISETU", Type.GetType("System.Int32"))
        gdtbMain.Columns("KISETU").DefaultValue = 0

        gdtbMain.Columns.Add("KOSU", Type.GetType("System.Decimal"))
        gdtbMain.Columns("KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("DKIN", Type.GetType("System.Decimal"))
        gdtbMain.Columns("DKIN").DefaultValue = 0

        gdtbMain.Columns.Add("UKIN", Type.GetType("System.Decimal"))
        gdtbMain.Columns("UKIN").DefaultValue = 0

        gdtbMain.Columns.Add("DKEI", Type.GetType("System.Decimal"))
        gdtbMain.Columns("DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI", Type.GetType("System.Decimal"))
        gdtbMain.Columns("UKEI").DefaultValue = 0


    End Sub
    'XMLファイル項目属性定義読込み
    Private Sub subXml_画面定義_Read()

        ' If the file exists, it is deserialised and parsed. Otherwise defaults are written to it
        ' first and then parsed, so the next start reads the file. Either way, the parsed arrays
        ' are filled before Shown copies them into the dialog.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        If File.Exists(mstrXml画面定義_File) Then

            ' Reads with Shift_JIS to match how subXML_NoFile writes the file.
            Dim srReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try

                mXml画面定義 = CType(serializer.Deserialize(srReader), XmlData)
                srReader.Close()
                subXml_to_項目Data()

            Catch ex As Exception
                ' Any failure during deserialising or parsing shows the message that the helper
                ' returns, if there is one, then closes the reader and asks the form to close.
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                srReader.Close()
                Me.Close()

            End Try

        Else

            ' After this call, mXml画面定義 holds the defaults and the same rows are also on disk.
            subXML_NoFile()
            subXml_to_項目Data()

        End If

    End Sub
    ''' <summary>
    ''' Fills every definition field with a default comma row and writes the whole structure to the
    ''' definition file.
    ''' </summary>
    Private Sub subXML_NoFile()

        ' This header row names the fields of each item row, in order: Dummy, Name, Flag, Key,
        ' PosX, PosY, Inde, Tabs, Home, Order, Note, NoteContents, ToTxtFlag, InitFrom, InitTo,
        ' NnsMaxByte, CopyFlag, Memo1, Meno2. The trailing comma makes Split return 20 elements,
        ' and index 0 is never read.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,移動入荷リスト                                       ,                  ,"
        ' For example, this row parses to Flag 1, Key 3, position 220 by 110, InitFrom 0, InitTo
        ' 99999 and NnsMaxByte 5. In these defaults, only the title, the receiving store, the
        ' date, the operator, the slip number and the shipping store have Flag 1.
        mXml画面定義.Xml店舗 = "Dummy,移動先店舗*:   ,0001,003,0220,0110,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,移動先店舗を設定してください。　０－９９９９９                   ,                  ,"

        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,処理日*:       ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000001,範囲日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0000,006,0220,0250,0000,0000,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0210,0000,0000,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"

        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00000,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0001,011,0220,0260,0004,0001,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,取引区分 :     ,0000,019,0220,0260,0000,0000,0999,00000,0001,2:商品移動 4:部門振替 ,000000001,0000000000002,0000000000004,0000000001,00000000,取引区分を設定してください　０－９。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,伝票番号 : ,0001,015,0220,0310,0005,0001,0999,00000,0000,伝票番号              ,000000001,000000000000 ,0000009999999,0000000008,00000000,対象伝票番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00000,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' The product-code row keeps InitFrom as blanks and InitTo as "zzzzzzzzzzzzzzz".
        ' sub各項目定義変換処理 treats index 16 as text, so these values are never converted to numbers.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00000,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00000,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  伝票日付*: ,0000,001,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"

        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml店舗１ = "Dummy,移動元店舗*: ,0001,003,0220,0210,0003,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,移動元店舗を設定してください。　０－９９９９９                   ,                  ,"

        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"


        ' Check-group rows use a different layout: Dummy, flag, group caption, X, Y, width,
        ' height, then eight groups of box flag, X, Y and caption. That gives 40 elements, of
        ' which 1 to 38 are read.
        mXml画面定義.Xmlチェック1 = "Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' The radio rows start with a full-width space before Dummy. This only affects element 0,
        ' which the parser never reads.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,縦軸項目　　,820,100,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' Element 0 of each header row is a label. Elements 1 onward name the report and CSV
        ' columns: A holds the slip-level columns and B the product-level columns, and
        ' fncCSV_Write_Title reads both.
        mXml画面定義.Xml帳票ヘッダーA = "帳表 ,入荷店舗,出荷店舗,処理日付,伝票番号,担当者,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "帳票 ,商品,商品名称,アイテム,ブランド,品番,カラー,サイズ,季節,数量,売単価,売価合計,チェック,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""

        ' Append is False, so any existing file is replaced. The encoding matches the reader.
        Dim srWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        serializer.Serialize(srWriter, mXml画面定義)
        srWriter.Close()

    End Sub

    ''' <summary>
    ''' Splits each stored row and writes it to a fixed slot. Items 0 to 23 are always parsed, 24,
    ''' 27 and 28 only when present, and 25 and 26 never here. The check, radio and header arrays
    ''' start at index 1.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strData() As String


        gudt項目Data(0).mintHome = 14

        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)

        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)

        ' XmlSerializer leaves a string field as Nothing when its element is missing from the
        ' file, so these three optional rows are skipped rather than split.
        If mXml画面定義.Xml年月日５ = Nothing Then
        Else
            strData = Split(mXml画面定義.Xml年月日５, ",")
            Call sub各項目定義変換処理(strData, 24)
        End If

        If mXml画面定義.Xml店舗１ = Nothing Then
        Else
            strData = Split(mXml画面定義.Xml店舗１, ",")
            Call sub各項目定義変換処理(strData, 27)
        End If

        If mXml画面定義.Xmlテンダー = Nothing Then
        Else
            strData = Split(mXml画面定義.Xmlテンダー, ",")
            Call sub各項目定義変換処理(strData, 28)
        End If

        ' The check and radio rows use the 39-value layout described in subXML_NoFile.
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        ' gstrPrinterNm gets the raw printer field, which may be empty.
        gstrPrinterNm = mXml画面定義.Xmlプリンター


        ' The command line becomes at most five values in gudtCommandData(1) to (5); any further
        ' values are ignored.
        strData = Split(mstrCommand, ",")

        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub
    ''' <summary>
    ''' Converts by position using implicit conversion under Option Strict Off. Flag strings become
    ''' Boolean, so "1" gives True and "0" gives False, and "0220" becomes 220. Captions are
    ''' trimmed. A row with fewer than 39 elements throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        '0      1       2        3      4      5       6       7         8        8       10      11       12         13    14      
        'Org, 0, 区分選択 ,  220,   500,   590,     62,1 ,     100,      24, 取置中,   1,  861,      24,  引渡済み,  1,  232,      24,  

        '0      
        '15      16      17       18        19      20        21       22       23        24       25        26       27       28
        '取消済み, 0, box4    ,0 ,     588,      24, box5    , 0 ,    588,      24, box6    ,      0,      588,       14, box7,      0,     588,       14, box8    , 
        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            ' Each of the eight boxes takes four consecutive values: flag, X, Y and caption.
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim


        End With

    End Sub
    ''' <summary>
    ''' Radio rows are parsed exactly like check rows, position by position, into gudtラジオボックス項目Data.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)

            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub
    ''' <summary>
    ''' Parses one item row by position. Numeric fields convert implicitly, so "0220" becomes 220
    ''' and "0000000099999" becomes 99999. A row with fewer than 19 elements throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        '0       1      2      3      4     5      6      7     8       9    10       11        12         13          14          15          16           17        18 
        '     Name,  Flag,   Key,  PosX,  PosY,  Inde,  Tabs,  Home, Order,  Note,   NoteContents,    ToTxtFlag,  InitFrom,   InitTo,    NnsMaxByte,  CopyFlag,   Memo1, 
        '19   20
        ' Meno2
        With gudt項目Data(intI)

            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            ' The To-field flag is kept only for items with Flag 1. False converts to 0 here, so
            ' subモニター明細_共通項目作成 uses just the From value for every other item.
            If .mintFlag = 1 Then
                .mintToTxtFlag = strData(12)
            Else
                .mintToTxtFlag = False
            End If
            ' Item 16 keeps its range as text, with the upper bound trimmed. Every other item
            ' converts both bounds to Long, so a blank bound there would fail the conversion.
            If intI = 16 Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim
            Else
                .mlngInitFrom = strData(13)
                .mlngInitTo = strData(14)
            End If
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With


    End Sub
    ''' <summary>
    ''' Shifts the index by one. For "3,A" this gives (1) = "3" and (2) = "A". An empty command line
    ''' splits into one empty string, so (1) becomes "" and the processing type becomes 0.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)


        Dim i As Integer

        For i = 0 To strData.GetUpperBound(0)
            Select Case i
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Element 0 is trimmed, while names 1 to 30 are kept untrimmed, so spaces in a header name
    ''' reach the CSV title row. Each row needs at least 31 elements.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)


        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm0 = strData(0).Trim
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)

            .mstrHeaderNm10 = strData(10)

            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)

            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)

            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)

            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)

        End With

    End Sub

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Dim Index As Integer = e

    End Sub

    ''' <summary>
    ''' Both date bounds start at today in yyyy/MM/dd form. The store From field gets focus only
    ''' when gintIni処理店舗 is 99999; otherwise the date From field gets focus with its text selected.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            .txt日付From.Text = Format(Now, "yyyy/MM/dd")
            .txt日付To.Text = Format(Now, "yyyy/MM/dd")

            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

            ' The same 99999 test appears again in Disp_New_Go and in subモニター明細_共通項目作成, where any
            ' other value pins the store condition.
            If gintIni処理店舗 = 99999 Then
                .txt店舗From.Focus()
            Else
                .txt日付From.Focus()
                .txt日付From.SelectAll()
            End If

        End With
    End Sub
    ''' <summary>
    ''' Chooses where focus lands after a new display. With store processing at 99999, it goes to
    ''' store From only when item 1 has Flag 1, and otherwise to the year-month-day From field.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲

            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                End If

            Else
                .txt日付From.Focus()
            End If

        End With
    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Dim Index As Integer = e

        End With

    End Sub

    ''' <summary>
    ''' Returns at once if FormClosed has already cleared the dialog reference.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        Dim Index As Integer

        If gFrmプリント範囲 Is Nothing Then
            Exit Sub
        End If


        With gFrmプリント範囲

            If .mblnChk_Cancel = False Then
                Index = e

            End If

            ' The cancel flag is reset on every call, whatever its value was before.
            .mblnChk_Cancel = False

        End With


    End Sub

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Dim Index As Integer = e
        Select Case Index
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Dim Index As Integer = e
        Select Case Index
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Dim Index As Integer = e
        Select Case Index
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Dim Index As Integer = e
        Select Case Index
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Dim Index As Integer = e
        Select Case Index
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    ''' <summary>
    ''' Only a change of index updates mintBakGot_e; repeated events for the same item do nothing.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        If mintBakGot_e <> e Then
            mintBakGot_e = e

            With gFrmプリント範囲
                Dim Index As Integer = e
            End With
        End If


    End Sub

    ''' <summary>
    ''' Shows a message, lets the helper choose the file through pfcCSV_Write_Main, then acts on the
    ''' status it returns. Status 0 writes the head and the items, and 1, 2 and anything else show
    ''' different helper messages. The last-used path is remembered only when both write steps
    ''' succeed.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim strFile As String
        Dim intStatus As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' With the last-path option at 1, the dialog opens in the folder of the previous
        ' successful write; otherwise it opens in the configured CSV folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' The default file name is the title with its spaces stripped, an underscore, gstrPGMID
        ' and ".csv", for example "移動入荷リスト_" followed by gstrPGMID.
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()

        strFile = gobjCommDB.mstrCSV_Write_File_Name
        intStatus = gobjCommDB.mintCSV_Write_Status


        Select Case intStatus
            Case 0 '保存OK
                With gobjCommDB
                    If .FncGET_MSG(26, 26) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


                If (fncCSV_Write_Head()) Then
                    If (fncCSV_Write_Item()) Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        ' FormClosed writes this value back to the initial settings, so the next
                        ' run can open in the same folder.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End Select


    End Sub
    ''' <summary>
    ''' The first line holds the title and the program id in parentheses and is written with False
    ''' as the second argument; every later line uses True. Any failure shows a helper message and
    ''' returns False.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean


        Dim strWrite As String

        strWrite = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        ' The title row is written only after the first line succeeds, so a failed first write
        ' leaves no title row.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWrite) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If

            End With
            fncCSV_Write_Head = False
        End If

    End Function

    ''' <summary>
    ''' Builds one title row of 19 columns, which must stay in the same order as the values that
    ''' fncCSV_Write_Item writes. With the defaults, it begins with 入荷店舗コード, 入荷店舗名称 and ends with
    ''' 売価合計. Each column ends with a comma, including the last.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim strWrite As String
        Dim i1 As Integer


        strWrite = ""
        '//0
        i1 = 1
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm1 & "コード,"
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm1 & "名称,"

        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm2 & "コード,"
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm2 & "名称,"

        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm3 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm4 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm5 & "コード,"
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm5 & "名称,"

        ' From header B, only names 1 to 11 are used, matching the product number through to the
        ' sales total in each item line.
        i1 = 2
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm1 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm2 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm3 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm4 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm5 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm6 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm7 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm8 & ","

        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm9 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm10 & ","
        strWrite = strWrite & gudt帳票ヘッダー項目Data(i1).mstrHeaderNm11 & ","

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWrite) = True Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If

    End Function
    ''' <summary>
    ''' Writes one line per row of the already sorted gdtbMain and advances the progress bar, whose
    ''' maximum is the row count. On the first failed write it shows a helper message and returns
    ''' False; otherwise the result stays True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        Dim Rowdata As DataRow
        Dim intCnt As Integer
        Dim strWrite As String '//JCHAR

        intCnt = 0

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = intCnt

        End With

        ' Because the result is set before the loop, a table with no rows still reports success
        ' after writing only the two header lines.
        fncCSV_Write_Item = True

        For Each Rowdata In gdtbMain.Rows

            intCnt = intCnt + 1

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intCnt
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            strWrite = ""

            ' The stores and the operator are written as a code followed by a looked-up name. The
            ' department is written only as a name, and the maker only as a number.
            strWrite = strWrite & Format(CInt(Rowdata("TENPO")), "0") & ","
            strWrite = strWrite & FncTenpo_Nm_Get(Rowdata("TENPO")) & ","
            strWrite = strWrite & Format(CInt(Rowdata("ATEN")), "0") & ","
            strWrite = strWrite & FncTenpo_Nm_Get(Rowdata("ATEN")) & ","
            strWrite = strWrite & Format(CInt(Rowdata("SDATE")), "0") & ","
            strWrite = strWrite & Format(CInt(Rowdata("DENP")), "0") & ","
            strWrite = strWrite & Format(CInt(Rowdata("TANTO")), "0") & ","

            strWrite = strWrite & fncTANTO_Nm_Get(Rowdata("TANTO")) & ","
            strWrite = strWrite & Format(CLng(Rowdata("SYOHN")), "0") & ","
            strWrite = strWrite & CStr(Rowdata("NM")) & ","

            'Bumon            
            strWrite = strWrite & fncBUMON_Nm_Get(Rowdata("BUMON")) & ","
            strWrite = strWrite & Format(CInt(Rowdata("MAKER")), "0") & ","
            strWrite = strWrite & CStr(Rowdata("HINBAN")) & ","
            strWrite = strWrite & CStr(Rowdata("COLORNM")) & ","
            strWrite = strWrite & CStr(Rowdata("SIZENM")) & ","

            strWrite = strWrite & gfncその他名取得(3, Rowdata("KISETU")) & ","

            ' CInt rounds half to even before formatting, so a quantity of 2.5 is written as "2"
            ' and 3.5 as "4".
            strWrite = strWrite & Format(CInt(Rowdata("KOSU")), "0") & ","
            strWrite = strWrite & Format(CInt(Rowdata("UKIN")), "0") & ","
            strWrite = strWrite & Format(CInt(Rowdata("UKEI")), "0") & ","

            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWrite) = True Then

            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                Return False

            End If


        Next

    End Function
    Private Function FncCSV_Write(ByVal strData As String) As Boolean

        FncCSV_Write = True
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            FncCSV_Write = False
        End If

    End Function

    ''' <summary>
    ''' Resets the progress bar to 0 of 20 and clears the message, then acts on the key. 17 opens
    ''' the settings form, 1 saves the operator and closes both forms, and 5, 6, 7 and 8 first check
    ''' the input and then fetch. gintPrintType tells mFrmRptPrint which output to produce: 1 for
    ''' F5, 2 for F6 and 3 for F7.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim frmRptPrt As New mFrmRptPrint

        Dim intPDF_Flag As Integer

        Dim FrmSK0422_set As FrmSK0422_設定

        With gFrmプリント範囲

            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e

                ' The settings form is modal. The function-key panel is redrawn after it closes.
                Case 17
                    FrmSK0422_set = New FrmSK0422_設定
                    FrmSK0422_set.ShowDialog()
                    FrmSK0422_set = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' The operator entered in the dialog is copied to the global before closing, so
                ' FormClosed saves it.
                Case 1
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                ' Fncデータ取得実行 returns False only when no rows came back; in that case SubNo_Data
                ' has already shown its message.
                Case 5
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then

                            gintPrintType = 1

                            Call frmRptPrt.ShowDialog()
                            frmRptPrt = Nothing
                        End If
                    End If

                Case 6 '//印刷
                    If fnc実行条件チェック() Then

                        If Fncデータ取得実行() Then

                            gintPrintType = 2

                            With gobjCommDB
                                If .FncGET_MSG(24, 24) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()

                            Call frmRptPrt.ShowDialog()
                            frmRptPrt = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case 7 '//PDF
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The file choice comes before the report. Only status 0 shows the
                            ' report in PDF mode; other statuses keep the message that
                            ' subPDFFile_Out set.
                            intPDF_Flag = subPDFFile_Out()

                            If intPDF_Flag = 0 Then
                                gintPrintType = 3
                                Call frmRptPrt.ShowDialog()
                                frmRptPrt = Nothing

                                With gobjCommDB
                                    If .FncGET_MSG(29, 29) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End With
                                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                                gFrmプリント範囲.CntFP.Refresh()
                            End If

                        Else


                            ' When the fetch finds no rows, the message line is cleared after the
                            ' no-data message box.
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)

                        End If
                    End If

                Case 8 'ＣＳＶ書出し
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then

                            Call subＣＳＶ書出処理()

                        End If
                    End If

            End Select
        End With
        e = 0
    End Sub

    ''' <summary>
    ''' Returns True unless the dialog has flagged an input error. In that case the helper's message
    ''' is shown in the panel and nothing is fetched.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        fnc実行条件チェック = True

        With gFrmプリント範囲
            If .mblnERR_On Then
                '入力エラーあり!!  項目に入力エラーがあります.

                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                .CntFP.cntsubFP_Disp(5)
                Return False

            End If
        End With


    End Function

    ''' <summary>
    ''' Turns each active range on the dialog into a condition slot of gFrmモニター明細. The item-to-slot
    ''' mapping is 1→3, 3→1, 12→9, 9→10, 10→12, 14→20, 16→31, 17→32, 18→33, 19→30 and 27→23, and
    ''' items 4 to 8 and 11 keep their own number. A range that spans the whole field sets no
    ''' condition, and without a To field, From is used for both bounds.
    ''' </summary>
    Private Sub subモニター明細_共通項目作成()


        With gFrmモニター明細
            'データ抽出条件設定
            If gudt項目Data(1).mintFlag = 0 Then
            Else
                ' When processing is not pinned to store 99999, the store condition is fixed to
                ' the configured store, so store 12 gives From 12 To 12.
                If gintIni処理店舗 = 99999 Then

                    ' Flag 10 or 11 switches the item from a From/To range to the list of codes
                    ' ticked in the matching selection form.
                    If gudt項目Data(1).mintFlag = 10 Or _
                        gudt項目Data(1).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()

                    Else
                        ' From 0 with To at 99999 or more means all stores, and no condition is
                        ' set. From 3 To 99999 becomes a condition from 3 to 99999.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And _
                           CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            'コンディション設定
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = gFrmプリント範囲.txt店舗From.Text
                            .gPara基本(3).lngTo = gFrmプリント範囲.txt店舗To.Text
                        End If
                    End If

                Else
                    'コンディション設定
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗


                End If
            End If

            Dim lngFrom As Long
            Dim lngTo As Long

            ' The date text loses its slashes, so yyyy/MM/dd becomes an eight-digit number. lngTo
            ' stays 0 unless the date item has a To field.
            lngFrom = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
            If gudt項目Data(3).mintToTxtFlag = 1 Then
                lngTo = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")
            End If
            ' The date condition is skipped only for From 0 with To at 99999999 or more. With To
            ' left at 0, any From value sets a condition.
            If gudt項目Data(3).mintFlag = 1 Then
                If lngFrom = 0 And lngTo >= 99999999 Then
                Else
                    'コンディション設定
                    .gPara基本(1).blnWhereFlag = True

                    If gudt項目Data(3).mintToTxtFlag = 1 Then
                        .gPara基本(1).lngFrom = lngFrom
                        .gPara基本(1).lngTo = lngTo
                    Else
                        .gPara基本(1).lngFrom = lngFrom
                        .gPara基本(1).lngTo = lngFrom

                    End If

                End If
            End If

            If gudt項目Data(4).mintFlag = 1 Then

                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And _
                   CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then

                Else

                    'コンディション設定
                    .gPara基本(4).blnWhereFlag = True
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)
                    End If

                End If
            End If


            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And _
                   CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else

                    'コンディション設定
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If

                End If
            End If
            'データ抽出条件設定
            If gudt項目Data(6).mintFlag = 0 Then
            Else
                ' Department, supplier, maker and season use the same switch between a selection
                ' list and a range. The range bounds differ: 9999, 999999, 999999999 and 999.
                If gudt項目Data(6).mintFlag = 10 Or _
                    gudt項目Data(6).mintFlag = 11 Then
                    Call sub部門_範囲_To_集計()

                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And _
                       CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then

                    Else

                        'コンディション設定
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If

                    End If
                End If

            End If
            If gudt項目Data(7).mintFlag = 0 Then

            Else

                If gudt項目Data(7).mintFlag = 10 Or _
                    gudt項目Data(7).mintFlag = 11 Then
                    Call sub仕入先_範囲_To_集計()

                Else

                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And _
                       CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then

                    Else

                        'コンディション設定
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If

                End If

            End If
            If gudt項目Data(8).mintFlag = 0 Then

            Else
                If gudt項目Data(8).mintFlag = 10 Or _
                    gudt項目Data(8).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()

                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And _
                CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        'コンディション設定
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If

            End If

            'クラス
            If gudt項目Data(12).mintFlag = 1 Then

                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And _
                   CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then

                Else

                    'コンディション設定
                    .gPara基本(9).blnWhereFlag = True
                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If

                End If
            End If

            If gudt項目Data(9).mintFlag = 0 Then
            Else
                ' The product test runs when Flag is non-zero, not only when it is 1. The upper
                ' bound of 9999999999999 has 13 digits and still fits in a Long.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And _
                   CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then

                Else
                    'コンディション設定
                    .gPara基本(10).blnWhereFlag = True
                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If

                End If

            End If

            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And _
                   CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else

                    'コンディション設定
                    .gPara基本(11).blnWhereFlag = True
                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If

                End If

            End If

            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And _
                   CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else

                    'コンディション設定
                    .gPara基本(12).blnWhereFlag = True
                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If

                End If

            End If

            'レポート番号

            If gudt項目Data(14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And _
                   CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else

                    'コンディション設定
                    .gPara基本(20).blnWhereFlag = True
                    If gudt項目Data(14).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)

                    End If

                End If
            End If


            '品番番号
            If gudt項目Data(16).mintFlag = 1 Then
                ' The product-code range is compared as strings. A blank From with To at or above
                ' "zzzzzzzzzzzzzzz" sets no condition, and the bounds are passed untrimmed.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And _
                   gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then

                Else

                    'コンディション設定
                    .gPara基本(31).blnWhereFlag = True

                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gPara基本(31).strFrom = gFrmプリント範囲.txt品番From.Text
                        .gPara基本(31).strTo = gFrmプリント範囲.txt品番to.Text
                    Else
                        .gPara基本(31).strFrom = gFrmプリント範囲.txt品番From.Text
                        .gPara基本(31).strTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If

            End If

            'COLOR
            If gudt項目Data(17).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And _
                   CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                Else

                    'コンディション設定
                    .gPara基本(32).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(32).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(32).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(32).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(32).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                    End If

                End If

            End If

            'SIZE
            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And _
                   CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                Else

                    'コンディション設定
                    .gPara基本(33).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(33).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(33).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(33).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(33).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                    End If

                End If

            End If

            If gudt項目Data(19).mintFlag = 0 Then

            Else
                ' Choosing the season list sets slot 29 in sub季節_範囲_To_集計, while the plain season
                ' range uses slot 30.
                If gudt項目Data(19).mintFlag = 10 Or _
                    gudt項目Data(19).mintFlag = 11 Then
                    Call sub季節_範囲_To_集計()

                Else
                    If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And _
                       CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then

                    Else

                        'コンディション設定
                        .gPara基本(30).blnWhereFlag = True
                        If gudt項目Data(19).mintToTxtFlag = 1 Then
                            .gPara基本(30).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(30).lngTo = CLng(gFrmプリント範囲.txt季節To.Text)
                        Else
                            .gPara基本(30).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(30).lngTo = CLng(gFrmプリント範囲.txt季節From.Text)
                        End If

                    End If
                End If

            End If

            ' The shipping store uses slot 23 and the same whole-range test as the receiving
            ' store.
            If gudt項目Data(27).mintFlag = 1 Then

                If CLng(gFrmプリント範囲.txt店舗１From.Text) = 0 And _
                    CLng(gFrmプリント範囲.txt店舗１To.Text) >= 99999 Then
                Else
                    'コンディション設定
                    .gPara基本(23).blnWhereFlag = True
                    If gudt項目Data(27).mintToTxtFlag = 1 Then
                        .gPara基本(23).lngFrom = CLng(gFrmプリント範囲.txt店舗１From.Text)
                        .gPara基本(23).lngTo = CLng(gFrmプリント範囲.txt店舗１To.Text)
                    Else
                        .gPara基本(23).lngFrom = CLng(gFrmプリント範囲.txt店舗１From.Text)
                        .gPara基本(23).lngTo = CLng(gFrmプリント範囲.txt店舗１From.Text)

                    End If

                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the list of ticked stores in gFrmモニター明細. The list starts empty, then each ticked
    ''' entry grows the array by one and stores its code, so the count ends as the number of ticked
    ''' entries. For example, ticks at positions 0 and 2 give two codes and a count of 2.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim i1 As Integer

        Dim int_CNT As Integer


        int_CNT = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrmモニター明細
            '店舗FREEの配列作成
            int_CNT = -1
            .gPara基本(3).blnWhereFlag = True
            ' ReDim to -1 makes an empty array. If nothing is ticked, the array stays empty and
            ' the count stays 0, while the condition flag is still True.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            For i1 = 0 To gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max - 1

                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i1).blnTSEL = True Then
                    int_CNT = int_CNT + 1
                    .mintTENPO_Free_MAX = int_CNT + 1
                    ReDim Preserve .mudtTENPO_SET(int_CNT)
                    .mudtTENPO_SET(int_CNT) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i1).intCd
                End If
            Next

        End With

    End Sub
    ''' <summary>
    ''' Builds the department list with the same grow-by-one pattern, using condition slot 6.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()

        Dim i1 As Integer

        Dim int_CNT As Integer


        int_CNT = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrmモニター明細
            '部門FREEの配列作成
            int_CNT = -1
            .gPara基本(6).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For i1 = 0 To gFrmプリント範囲.gFrm部門選択.mintBumon_Max - 1

                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(i1).blnBSEL = True Then
                    int_CNT = int_CNT + 1
                    .mintBUMON_Free_MAX = int_CNT + 1
                    ReDim Preserve .mudtBUMON_SET(int_CNT)

                    .mudtBUMON_SET(int_CNT) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(i1).intCd

                End If

            Next

        End With

    End Sub
    ''' <summary>
    ''' Builds the supplier list with the same pattern, using condition slot 7.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()

        Dim i1 As Integer

        Dim int_CNT As Integer


        int_CNT = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrmモニター明細

            '仕入れ先FREEの配列作成
            int_CNT = -1
            .gPara基本(7).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0

            .mblnSiireFree = True


            For i1 = 0 To gFrmプリント範囲.gFrm仕入選択.mintSiire_Max - 1

                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(i1).blnSEL = True Then
                    int_CNT = int_CNT + 1
                    .mintSIIRE_Free_MAX = int_CNT + 1
                    ReDim Preserve .mudtSIIRE_SET(int_CNT)
                    .mudtSIIRE_SET(int_CNT) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(i1).intCd

                End If
            Next

        End With

    End Sub
    ''' <summary>
    ''' Builds the maker list with the same pattern, using condition slot 8.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()


        Dim i1 As Integer

        Dim int_CNT As Integer


        int_CNT = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrmモニター明細
            'メーカーFREEの配列作成
            int_CNT = -1
            .gPara基本(8).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For i1 = 0 To gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max - 1

                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(i1).blnSEL = True Then
                    int_CNT = int_CNT + 1

                    .mintMAKER_Free_MAX = int_CNT + 1
                    ReDim Preserve .mudtMAKER_SET(int_CNT)

                    .mudtMAKER_SET(int_CNT) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(i1).intCd
                End If
            Next

        End With
    End Sub
    ''' <summary>
    ''' Builds the season list with the same pattern. The condition flag it sets is slot 29.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()


        Dim i1 As Integer

        Dim int_CNT As Integer


        int_CNT = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrmモニター明細
            '季節FREEの配列作成
            int_CNT = -1
            .gPara基本(29).blnWhereFlag = True
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True


            For i1 = 0 To gFrmプリント範囲.gFrm季節選択.mintKisetu_Max - 1

                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(i1).blnSEL = True Then
                    int_CNT = int_CNT + 1
                    .mintKISETU_Free_MAX = int_CNT + 1
                    ReDim Preserve .mudtKISETU_SET(int_CNT)

                    .mudtKISETU_SET(int_CNT) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(i1).intCd

                End If
            Next

        End With


    End Sub
    ''' <summary>
    ''' Uses the helper's CSV file dialog with a PDF name and filter and returns the helper's
    ''' status, where 0 means a file was chosen. Each status shows a different helper message.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        Dim strFile As String
        Dim intStatus As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        ' The PDF dialog always starts in the configured PDF folder; there is no last-path option
        ' as there is for CSV.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()

        strFile = gobjCommDB.mstrCSV_Write_File_Name
        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0 '保存OK
                With gobjCommDB
                    If .FncGET_MSG(28, 28) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End Select

        subPDFFile_Out = intStatus

    End Function

    ''' <summary>
    ''' Clears gdtbMain, resets the detail parameters, fills the fixed and user conditions, and
    ''' chooses the fields to fetch. It then runs the detail dialog modally, takes its output table,
    ''' folds it into gdtbMain and sorts it. The result is True unless no rows came back.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean

        Dim dvSort As DataView
        Dim drwWork As DataRowView
        Dim dtbWork As DataTable
        Dim strSort As String

        Fncデータ取得実行 = True

        'データテーブルクリア
        strSort = " TENPO , ATEN , SDATE ,SEQ , BUMON , MAKER , HINBAN , SYOHN "

        ' Clearing first keeps one fetch's rows from adding onto the previous fetch's totals.
        gdtbMain.Clear()

        With gFrmモニター明細
            '基本データ項目設定
            Call .subPara_new()
            .gintBaraType = 0
            .gintTABLE = 38
            .gblnGeT明細 = True
            .gblnGet合計 = False

            .gblnFrmDisp = True
            .gPara基本(18).blnWhereFlag = True
            .gPara基本(18).lngFrom = 2
            .gPara基本(18).lngTo = 2
            .gblnSIIRE_ERR = True
            .gblnSort = False
            ' The order keys are store, then the date slot, then the slip-number slot, numbered 1,
            ' 2 and 3.
            .gPara基本(3).intOrderBy = 1 '店舗・日付・伝票No

            .gPara基本(1).intOrderBy = 2 '●発行日オーダー

            .gPara基本(20).intOrderBy = 3
            .gblnIDO_ERR = False

            '● 共通項目作成()
            Call subモニター明細_共通項目作成()

            ' Each flag asks the detail dialog to return one more field for the rows that
            ' subMain_Insert and subMain_Update read.
            .gPara取得M(8).blnGetFlag = True '店舗
            .gPara取得M(17).blnGetFlag = True '日付


            .gPara取得M(3).blnGetFlag = True '商品NO
            .gPara取得M(4).blnGetFlag = True '部門NO
            .gPara取得M(2).blnGetFlag = True '仕入れ先NO
            .gPara取得M(9).blnGetFlag = True 'メーカーNO
            .gPara取得M(12).blnGetFlag = True '季節No
            .gPara取得M(15).blnGetFlag = True 'カラーNO
            .gPara取得M(14).blnGetFlag = True 'サイズNO
            .gPara取得M(42).blnGetFlag = True 'M_区分 
            .gPara取得M(43).blnGetFlag = True 'M_部門 
            .gPara取得M(44).blnGetFlag = True 'M_分類
            .gPara取得M(46).blnGetFlag = True 'M_仕入区分 
            .gPara取得M(47).blnGetFlag = True 'M_種類 
            .gPara取得M(45).blnGetFlag = True 'M_台帳的 
            .gPara取得M(20).blnGetFlag = True '伝票No
            .gPara取得M(21).blnGetFlag = True '担当者
            .gPara取得M(23).blnGetFlag = True '数量
            .gPara取得M(25).blnGetFlag = True '売単価
            .gPara取得M(27).blnGetFlag = True '原単価
            ' The detail dialog runs modally, and its output table is taken only after it closes.
            .ShowDialog()

            gDBTableM = .gdtbOutTableM

        End With


        ' Folding happens before sorting, so the sort works on the merged rows.
        Call sub印刷ﾃﾞｰﾀ編集処理()


        ' The rows are sorted by receiving store, shipping store, date, SEQ, department, maker,
        ' product code and product. Clone copies the schema, including the primary key, and
        ' ImportRow copies the rows in view order into the new table, so later Finds and the CSV
        ' loop see the sorted order.
        dvSort = gdtbMain.DefaultView
        dtbWork = gdtbMain.Clone


        dvSort.Sort = strSort
        For Each drwWork In dvSort
            dtbWork.ImportRow(drwWork.Row)
        Next

        ' The old table instance is emptied, and gdtbMain then refers to the sorted copy.
        gdtbMain.Clear()
        gdtbMain = dtbWork

        Me.Refresh()

        ' The count comes from the fetched rows, not from the folded rows, so ten fetched rows
        ' that fold into four still count as ten.
        mdecRec_Cnt_M = gDBTableM.Rows.Count

        If mdecRec_Cnt_M > 0 Then

        Else
            Call SubNo_Data()
            Return False
        End If


    End Function


    ''' <summary>
    ''' Only when the helper returns the message text does this show it, move focus and reset the
    ''' progress bar.
    ''' </summary>
    Private Sub SubNo_Data()
        With gobjCommDB
            If .FncGET_MSG(15, 15) Then
                MsgBox(.mstrMsg_1)

                ' Focus goes to store From when that field is enabled, and to date From otherwise.
                If gFrmプリント範囲.txt店舗From.Enabled Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            End If
        End With

    End Sub

    ''' <summary>
    ''' Each public field is serialised as an XML element with the same name, so renaming a field
    ''' stops an existing file from filling it. Each field holds one comma row in the layouts
    ''' described in subXML_NoFile.
    ''' </summary>
    Public Structure XmlData

        Public Xml名称 As String

        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String

        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String

        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String
        Public Xml年月日５ As String

        Public Xml店舗１ As String
        Public Xmlテンダー As String

        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String

        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String


        ''' <summary>
        ''' An empty value leaves the header's printer slot untouched and gives gstrPrinterNm an
        ''' empty string.
        ''' </summary>
        Public Xmlプリンター As String


    End Structure

End Class
