Imports clsCommDB
Imports clsTENPO
Imports clsBUMON
Imports clsSYSTM
Imports clsSIIRE
Imports clsSYOHN
Imports clsSNAME
Imports clsTAXMF
Imports cls画面
Imports frmMASTER_GET
Imports Frm買掛売掛明細
Imports Frmプリント範囲

Namespace Global.cls共通処理

    ''' <summary>各プログラム共通の変数</summary>
    Public Module mod共通変数
        ''' <summary>
        ''' These shared objects are created once, when the module is first used, and every form
        ''' works on the same instances. Anything set on them, such as mintKAISYA on gobjTenpo,
        ''' stays set for later callers.
        ''' </summary>
        Public gobjCommDB As New mclsCommDB
        Public gobjTenpo As New mclsTENPO
        Public gobjBumon As New mclsBUMON
        Public gobjSiire As New mclsSIIRE
        Public gobjSyohn As New mclsSYOHN
        Public gobjSname As New mclsSNAME
        Public gobjSystm As New mclsSYSTM
        Public gobjTaxMF As New mclsTAXMF
        Public gobj日付管理 As New cls共通.mcls日付管理
        Public gFrmMs_Get As New mFrmMs_Get
        Public gFrm買掛売掛明細 As New mFrm買掛売掛明細
        ''' <summary>
        ''' The settings dialog takes the screen definition file name (mstr画面定義_File) and the header
        ''' panel (CntHP) from this instance, so it must be the same print-range form the user sees.
        ''' </summary>
        Public gFrmプリント範囲 As New mFrmプリント範囲

        Public gstrVER As String
        ''' <summary>
        ''' The settings dialog joins this path directly to the screen definition file name, with no
        ''' separator added, so any separator must already be in one of the two strings.
        ''' </summary>
        Public gstrAPL_PATH As String
        Public gintSTART_Date As Integer
        Public gintSTART_Time As Integer

        'Xml初期設定項目
        Public gintIni会社 As Integer
        Public gintIni店舗 As Integer
        Public gstrIni名称 As String
        Public gintIni端末 As Integer
        Public gstrIni端末名称 As String
        Public glngIni担当者 As Long
        Public gintIni複数起動 As Integer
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
        ''' <summary>
        ''' Direct printing falls back to this printer when gstrPrinterNm is empty or only spaces.
        ''' </summary>
        Public gstrIniプリンター As String
        Public gintIni週開始曜日 As Integer
        Public gintIniTotalPage As Integer

        '画面定義
        Public gudt項目Data(15) As udt項目Data
        Public gudtCommandData(5) As udtCommandData
        Public gudtチェックボックス項目Data(3) As udtチェック項目Data
        Public gudtラジオボックス項目Data(3) As udtチェック項目Data
        ''' <summary>
        ''' Upper bound 4 gives five entries (indexes 0 to 4); rptH0807TS reads entry 1 for its
        ''' column captions.
        ''' </summary>
        Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
        Public gHeaderTitle As String
        ''' <summary>
        ''' The settings dialog sets this when the user presses OK, so the next direct print uses
        ''' the new printer without a restart.
        ''' </summary>
        Public gstrPrinterNm As String
        Public gintPrintType As Integer         '1=プレビュー 2=即印刷 3=ＰＤＦ

        'ファンクションキーの色
        Public gcolB表示 As Color = Color.LightSkyBlue
        Public gcolF表示 As Color = Color.Black
        Public gcolB即印字 As Color = Color.LightGreen
        Public gcolF即印字 As Color = Color.Black
        Public gcolBＰＤＦ As Color = Color.Khaki
        Public gcolFＰＤＦ As Color = Color.Black
        Public gcolBＣＳＶ As Color = Color.Plum
        Public gcolFＣＳＶ As Color = Color.Black

        '店舗名称取得（ない時は空）
        Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
            ' The company code is copied into the shared object on every call. The lookup then
            ' always uses the current gintIni会社, even if another caller changed mintKAISYA in
            ' between.
            gobjTenpo.mintKAISYA = gintIni会社
            Return gobjTenpo.fnc店舗名称_get(intTenpo)
        End Function
    End Module

End Namespace
