' Builds a payables summary per store and supplier, using a print-range dialog (gFrmプリント範囲) as its
' user interface. Load opens or borrows the database connection, shares it with the helper
' objects, copies the shared settings into globals, reads or creates the screen-definition XML and
' prepares the columns of gdtbMain. Shown hands the definition arrays to the dialog and blocks in
' its ShowDialog; every function key then comes back through gFrmプリント範囲_Out. On an output key, the
' conditions check builds gSiire_Item, and the query runs four fetches per supplier through
' gFrm買掛売掛明細 and folds the results into gdtbMain and two tax tables. The rows are then filtered
' and sorted, and sent to the print form or written as CSV. The shared state is gdtbMain,
' gSiire_Item, gSiire_Max and mdecRec_Cnt, which acts as a go/no-go flag for output.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section


Imports Oracle.DataAccess.Client
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Imports frmMASTER_GET
Imports clsCommDB
Imports clsTENPO
Imports clsBUMON
Imports clsSYSTM
Imports clsSIIRE
Imports clsSYOHN
Imports clsSNAME
Imports cls共通処理
Imports frmMASTER_GET.mFrmMs_Get
Imports Frm買掛売掛明細
Imports Frmプリント範囲
Imports clsTAXMF
Imports cls画面

''' <summary>
''' The form hosts the work rather than showing its own controls: Shown opens the print-range dialog
''' modally and closes this form once that dialog returns, so all user actions arrive as dialog
''' callbacks.
''' </summary>
Public Class mFrmH0807TS


#Region "共通宣言"

    ''' <summary>
    ''' Set to True only when Load opened a new connection itself. FormClosed closes the connection
    ''' only in that case, so a connection that was already open when Load ran is left open.
    ''' </summary>
    Private mblnDBOpen As Boolean                           'Dbを開いたか？

#End Region

#Region "画面定義ＸＭＬ設定"
    ' *03/08/27 クラス化
    Private mstr画面定義_File As String = "\INI\H0807TS_買掛管理表.xml"                        '画面MDB定義ファイル名
    ''' <summary>
    ''' Full path resolved in subXml_画面定義_Read. subXML_NoFile writes its defaults to this same path,
    ''' so the next start finds and reads that file.
    ''' </summary>
    Private mstrXml画面定義_File As String                                                       '画面XML定義ファイル名
    ''' <summary>
    ''' Used both to read and to write the definition XML, so the file on disk must stay in this
    ''' encoding for deserialisation to succeed.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")          'シフトコード

    ''' <summary>
    ''' Each field holds one comma-separated record. The converters read fixed positions starting at
    ''' index 1, so the first field (Use, Notuse, Dummy and so on) is a label that no converter
    ''' reads. Xml名称 lists the column names of the item records.
    ''' </summary>
    Structure XmlData
        Public Xml名称 As String

        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String     ' *03/04/21
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String     ' *04/10/05
        Public Xmlクラス As String     ' *03/04/23
        Public Xml委託 As String       ' *04/12/02
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Filled by deserialising the XML or by subXML_NoFile, then split into the global definition
    ''' arrays by subXml_to_項目Data.
    ''' </summary>
    Public mXml画面定義 As XmlData              'Xml画面定義

    ''' <summary>
    ''' Serialises the whole XmlData structure as one document; the file is read and written
    ''' together, never field by field.
    ''' </summary>
    Dim serializer As New XmlSerializer(GetType(XmlData))   ' *03/08/28 クラス化
#End Region

#Region "項目定義体"
    ''' <summary>
    ''' Set to the number of selected suppliers by sub対象仕入先条件取得. Each successful fetch then sets it
    ''' to 1 and subErr_Syori sets it to 0, and every output key tests it for greater than zero
    ''' before producing anything.
    ''' </summary>
    Dim mdecRec_Cnt As Decimal = 0          '取得レコード数
    Dim mdecRec_Cnt_M As Decimal = 0          '
    Dim mdecRec_Cnt_T As Decimal = 0          '

    Dim mTxtBox As NnsTextBox.NnsTextBox
    Dim mintTag As Integer
    Dim mstrCommand As String           ' *03/04/18
    Dim mintStepCo As Integer           ' *03/07/11
    Dim mintZan_S As Integer
    Dim mintSiire As Integer
    Dim mintHenpin As Integer
    Dim mintTax As Integer
    Dim mintSonota As Integer
    Dim mintHarai As Integer
    Dim mintZan_E As Integer
#End Region

#Region "   "
    ''' <summary>
    ''' Key numbers passed by the dialog to gFrmプリント範囲_Out and used as indexes into its Fkey array.
    ''' 13 and 17 are second-row keys whose panel labels read "F1 " and "F5 ".
    ''' </summary>
    Private Const C_F終了 As Integer = 1
    Private Const C_F中止 As Integer = 3
    Private Const C_F印刷 As Integer = 5
    Private Const C_F即印刷 As Integer = 6
    Private Const C_FＰＤＦ As Integer = 7
    Private Const C_FＣＳＶ As Integer = 8
    Private Const C_F実行 As Integer = 12
    Private Const C_F担当 As Integer = 13
    Private Const C_F設定 As Integer = 17

    Private Const C_RBN1_1 As Integer = 31
    Private Const C_RBN1_2 As Integer = 32
    Private Const C_RBN1_3 As Integer = 33
    Private Const C_RBN1_4 As Integer = 34
    Private Const C_RBN1_5 As Integer = 35
    Private Const C_RBN1_6 As Integer = 36

    Private Const C_RBN2_1 As Integer = 41
    Private Const C_RBN2_2 As Integer = 42
    Private Const C_RBN2_3 As Integer = 43
    Private Const C_RBN2_4 As Integer = 44
    Private Const C_RBN2_5 As Integer = 45
    Private Const C_RBN2_6 As Integer = 46

    Private Const C_RBN3_1 As Integer = 51
    Private Const C_RBN3_2 As Integer = 52
    Private Const C_RBN3_3 As Integer = 53
    Private Const C_RBN3_4 As Integer = 54
    Private Const C_RBN3_5 As Integer = 55
    Private Const C_RBN3_6 As Integer = 56


    ''' <summary>
    ''' Indexes into gudt項目Data. subXml_to_項目Data fills the slots in this numbering, and
    ''' sub買掛売掛明細_共通項目作成 reads the store slot (1) to decide whether a store filter applies.
    ''' </summary>
    Private Const C_店舗 As Integer = 1
    Private Const C_年月 As Integer = 2
    Private Const C_日付 As Integer = 3
    Private Const C_大分 As Integer = 4
    Private Const C_分類 As Integer = 5
    Private Const C_部門 As Integer = 6
    Private Const C_仕入先 As Integer = 7
    Private Const C_メーカー As Integer = 8
    Private Const C_商品 As Integer = 9
    Private Const C_得意先 As Integer = 10
    Private Const C_担当者 As Integer = 11      ' *04/10/05
    Private Const C_担当者変更 As Integer = 91
    Private Const C_クラス As Integer = 12      ' *03/04/23
    Private Const C_委託 As Integer = 13        ' *04/12/02
    Private Const C_レポート As Integer = 14
    Private Const C_レジ As Integer = 15     ' *05/01/05
    Private Const C_締日 As Integer = 16

    ''' <summary>
    ''' Each entry item has a From and a To slot at 2n-1 and 2n. For example, supplier (7) maps to
    ''' 13 and 14.
    ''' </summary>
    Private Const C_店舗F As Integer = 1
    Private Const C_年月F As Integer = 3
    Private Const C_日付F As Integer = 5
    Private Const C_大分F As Integer = 7
    Private Const C_分類F As Integer = 9
    Private Const C_部門F As Integer = 11
    Private Const C_仕入先F As Integer = 13
    Private Const C_メーカーF As Integer = 15
    Private Const C_商品F As Integer = 17
    Private Const C_得意先F As Integer = 19
    Private Const C_担当者F As Integer = 21     ' *04/10/05
    Private Const C_クラスF As Integer = 23     ' *03/04/23
    Private Const C_委託F As Integer = 25       ' *04/12/02
    Private Const C_レポートF As Integer = 27
    Private Const C_レジF As Integer = 29       ' *05/01/05
    Private Const C_店舗T As Integer = 2
    Private Const C_年月T As Integer = 4
    Private Const C_日付T As Integer = 6
    Private Const C_大分T As Integer = 8
    Private Const C_分類T As Integer = 10
    Private Const C_部門T As Integer = 12
    Private Const C_仕入先T As Integer = 14
    Private Const C_メーカーT As Integer = 16
    Private Const C_商品T As Integer = 18
    Private Const C_得意先T As Integer = 20
    Private Const C_担当者T As Integer = 22     ' *04/10/05
    Private Const C_クラスT As Integer = 24     ' *03/04/23
    Private Const C_委託T As Integer = 26       ' *04/12/02
    Private Const C_レポートT As Integer = 28
    Private Const C_レジT As Integer = 30       ' *05/01/05
    ''' <summary>
    ''' Check-box and radio indexes (1 to 3) select entries of gudtチェックボックス項目Data and
    ''' gudtラジオボックス項目Data; header indexes 1 to 4 select entries of gudt帳票ヘッダー項目Data.
    ''' </summary>
    Private Const C_チェック1 As Integer = 1
    Private Const C_チェック2 As Integer = 2
    Private Const C_ラジオ1 As Integer = 1
    Private Const C_ラジオ2 As Integer = 2
    Private Const C_ラジオ3 As Integer = 3
    Private Const C_ヘッダー1 As Integer = 1
    Private Const C_ヘッダー2 As Integer = 2
    Private Const C_ヘッダー3 As Integer = 3
    Private Const C_ヘッダー4 As Integer = 4
    Private Const C_基本 As Integer = 0
    Private Const C_バラ As Integer = 1
Private Const C_P部門売上 As Integer = 1
Private Const C_P商品売上 As Integer = 1
Private Const C_Pメーカー売上 As Integer = 1
#End Region


    ''' <summary>
    ''' Writes the session's staff number, staff level and last CSV path back into the shared
    ''' settings, calls the common shutdown routine, closes the connection if this form owns it, and
    ''' drops the shared helper references.
    ''' </summary>
    Private Sub mFrmH0807TS_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Xml設定項目の値を設定

        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")      ' *04/10/05
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")       ' *04/10/05

        ' gstrIniCSV_WRITE_PATHLast is updated after each successful CSV write, so the folder used
        ' last is kept for the next session when the last-path option is on.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast        ' ＣＳＶ書込パス（最終）"N30":
        ' The settings are assigned before this call, so anything it does with Xml初期設定 sees the
        ' values of this session.
        gobjCommDB.psb共通終了()
        ' Only a connection opened by this form is closed; a borrowed one stays open for whoever
        ' opened it.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' The helpers are released only after the common shutdown and the connection close,
        ' because both of those use gobjCommDB.
        gobjCommDB = Nothing

        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjSiire = Nothing
        gobjSystm = Nothing
        gobjSname = Nothing
        gFrmMs_Get = Nothing
        gFrm買掛売掛明細 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    ''' <summary>
    ''' Runs in a fixed order: common start, connection, sharing of the connection and gobjCommDB
    ''' with the helpers, system date, settings copy, command line, screen definition, system
    ''' master, and finally the table columns. A failure in common start or in opening the
    ''' connection ends the whole process.
    ''' </summary>
    Private Sub mFrmH0807TS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        '共通クラスSet
        gstrVER = "Ver " & Me.ProductVersion   ' ***04/02/24
        ' Both the version string and the application path are set before pfc共通開始, because
        ' gobjCommDB.mstrPATH has to be filled before that call.
        gstrAPL_PATH = Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH     ' ***04/02/24

        '共通処理開始
        If gobjCommDB.pfc共通開始() = False Then
            ' End stops the process at once; FormClosed does not run.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'データベースコネクション確立
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        ' Every master helper and both dialogs are given the same connection object, so all
        ' queries in a run go through one session.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate  ' *03/02/26
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMF.mcnnMate = gobjCommDB.mcnnMate  ' *04/02/25

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers receive the shared gobjCommDB, so messages and common settings come from the
        ' single instance built here.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB   ' *03/02/26
        gobjTaxMF.mobjcommDB = gobjCommDB   ' *04/02/25

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        'システムの日付と時刻を取得
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'Xml初期設定項目を設定
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)    ' *02/29/24
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)    ' *02/07/12
        gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)   ' *03/08/28 修正
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH   ' ＣＳＶ読込パス（初期）"N28":
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast   ' ＣＳＶ読込パス（最終）"N29":
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)   ' ＣＳＶ読込パスLast使用"N31":
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH   ' ＣＳＶ書込パス（初期）"N31"
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast   ' ＣＳＶ書込パス（最終）"N30":
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)   ' ＣＳＶ書込パスLast使用"N31":
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH         ' *04/04/05
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH         ' *04/04/05
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)   ' *04/10/05
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)    ' *03/08/27 ***04/10/05
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)  '*03/12/19
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)


        'コマンドラインパラメータを取得
        mstrCommand = Command()   ' ***04/02/24

        ' Resolves the definition path, then loads or creates the XML and converts it into the
        ' global arrays that Shown passes on to the dialog.
        subXml_画面定義_Read()       ' ***04/02/19

        'システムマスター読込
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' A value of 1 turns on the per-tax-rate fetch in fnc買掛税率別取得; any other value skips that
        ' fetch and leaves both tax tables empty.
        gintMultipleTax = gobjCommDB.MultipleTax

        ' The columns have to exist before any row is added. This must run once only, since adding
        ' a column whose name is already in the table raises an exception.
        subMainDataTable_Set()

    End Sub

    ''' <summary>
    ''' Gives the dialog its event handlers and definition arrays, applies the command line, sets up
    ''' the header and function-key panels, then blocks in the dialog's ShowDialog. This form is
    ''' closed once the dialog returns.
    ''' </summary>
    Private Sub FrmH0807TS_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim i As Integer

        With gFrmプリント範囲             ' ***04/02/16

            ' Out delivers function-key numbers to gFrmプリント範囲_Out; TxtIn is attached to a handler
            ' that does nothing.
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn

            .PblnRbn2_Date_Syori = False     ' ***04/01/28
            .mstr画面定義_File = mstr画面定義_File   ' ***04/02/16
            ' Assigning an array copies its reference, so after each assignment the dialog and
            ' this form share the same definition arrays. A change made to an element by either
            ' side is seen by the other.
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)                     ' ***04/01/24
            .gudtCommandData = gudtCommandData                                               ' ***04/01/23
            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)        ' ***04/01/23
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data                         ' ***04/01/23
            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)            ' ***04/01/23
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data                              ' ***04/01/23
            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)                          ' ***04/01/23
            .gudt項目Data = gudt項目Data                                                ' ***04/01/23
            ' This must come after the arrays are handed over, because it writes into the dialog's
            ' radio-group data.
            Call subCommand_処理()

            'タイトル設定
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd()  ' ***04/02/27

            .Text = " "

            'ヘッダーパネル設定
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            'ファンクションキーパネル設定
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

            .CntFP.mcntFPintF_FUNC(8) = False
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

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

            '画面制御用にFunction Keyの状態を保存
            For i = 1 To 24
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next

            ' The argument 1 to cntsubFP_Disp redraws the key captions. Elsewhere in the file, 5
            ' redraws the message text and 6 the progress bar.
            .CntFP.cntsubFP_Disp(1)
            .mblnChk_Cancel = False

            ' Replaces the "####0" form written earlier with five zero-padded digits, so staff 42
            ' shows as "00042".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' Enables the keys this report reacts to. F12 is not switched on here and
            ' gFrmプリント範囲_Out has no case for it.
            .Fkey(C_F終了) = True                                                           ' ***04/01/24
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = True
            .Fkey(C_F即印刷) = True
            .Fkey(C_FＰＤＦ) = True
            .Fkey(C_FＣＳＶ) = True
            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True

            ' Applies the Fkey states to the dialog before it is shown.
            .subFkey_Function()

            ' Blocks until the dialog closes. All queries, printing and CSV output run from its
            ' callbacks during this call.
            .ShowDialog()

        End With

        Me.Enabled = True       ' Mono は無効のフォームの Close を無視する
        Me.Close()

    End Sub


#Region "コマンドライン対応  ***03/04/18"

    ''' <summary>
    ''' Used only when radio group 2 is in use (mintFlag 1). The first command-line field picks
    ''' which of its options gets the checked flag: 1 to 5 select that option, while 0, 6, an empty
    ''' field, a non-numeric field or any other number select option 6. For example, a command line
    ''' of "3,abc" marks option 3. Flags already set from the definition are left as they are.
    ''' </summary>
    Private Sub subCommand_処理()


        With gFrmプリント範囲.gudtラジオボックス項目Data(C_ラジオ2)

            If .mintFlag = 1 Then
                Select Case gudtCommandData(1).mstrCommand

                    ' An empty command line splits into a single empty field, and VB string
                    ' comparison treats "" as equal to Nothing, so that case lands here too.
                    Case Nothing                        '標準フォーマットで表示
                        .mblnchkNm6_Chk = True
                    Case Else
                        If IsNumeric(gudtCommandData(1).mstrCommand) Then
                            Select Case CInt(gudtCommandData(1).mstrCommand)
                                Case 0
                                    .mblnchkNm6_Chk = True
                                Case 1
                                    .mblnchkNm1_Chk = True
                                Case 2
                                    .mblnchkNm2_Chk = True
                                Case 3
                                    .mblnchkNm3_Chk = True
                                Case 4
                                    .mblnchkNm4_Chk = True
                                Case 5
                                    .mblnchkNm5_Chk = True
                                Case 6
                                    .mblnchkNm6_Chk = True
                                Case Else
                                    .mblnchkNm6_Chk = True
                            End Select
                        Else
                            .mblnchkNm6_Chk = True
                        End If

                End Select
            End If

        End With

    End Sub

#End Region

#Region "Xml設定項目の読込み"
    ''' <summary>
    ''' Terminals (system type 1) prefer the system directory and fall back to the application path;
    ''' every other type uses the application path. An existing file is deserialised and converted,
    ''' and a missing one is first filled with defaults and written out.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        'サーバー環境と端末にて切り替え
        With gobjCommDB
            Select Case .gintSYS_TYPE
                Case 1 '<---端末
                    mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File                 ' ***04/02/19
                    ' The fallback also applies when neither path holds the file; subXML_NoFile
                    ' then creates it under the application path.
                    If File.Exists(mstrXml画面定義_File) = False Then           ' ***04/02/19
                        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File ' ***04/02/19
                    End If
                Case Else '<---それ以外
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File     ' ***04/02/19
            End Select
        End With

        '既存のXMLファイルが存在する場合は読込む
        If File.Exists(mstrXml画面定義_File) Then
            'XMLファイルを開く

            Dim sr As New StreamReader(mstrXml画面定義_File, Shift_JIS)

            'XMLファイルを読込む
            Try

                'シリアル化係員がXMLファイルを復元
                mXml画面定義 = DirectCast(serializer.Deserialize(sr), XmlData)

                'XMLファイルを閉じる
                sr.Close()

                ' Conversion runs inside the Try. A record with too few fields or a non-numeric
                ' value therefore raises here and ends in the same message-90 path as an
                ' unreadable file.
                subXml_to_項目Data()

            Catch ex As Exception

                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                'エラーが発生したときは、ファイルを閉じてメインフォームに戻る
                sr.Close()
                Me.Close()

            End Try

        Else
            'データファイルが存在しない時
            subXML_NoFile()
            subXml_to_項目Data()
        End If

    End Sub

    ''' <summary>
    ''' Fills every record with its default layout and saves the whole structure, overwriting any
    ''' file at the path. In an item record the fields after the label follow Xml名称: Name, Flag (1
    ''' used, 0 not used), Key, PosX, PosY, Index, Tabs, Home, Order, Note, NoteContents, ToTxtFlag,
    ''' InitFrom, InitTo, NnsMaxByte, CopyFlag, Memo1, Memo2. For example, the store record is used,
    ''' takes at most 5 bytes and allows 0 to 99999.
    ''' </summary>
    Private Sub subXML_NoFile()

        mXml画面定義.Xml名称 = "Dummy,Name              ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        'タイトル
        mXml画面定義.Xmlタイトル = "Use   ,             ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,買 掛 管 理 表                                             ,                  ,"
        '店舗           , ではセパレータだよ
        mXml画面定義.Xml店舗 = "Use   　　,店舗コード*: ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        '年月          , ではセパレータだよ
        mXml画面定義.Xml年月 = "Use       ,基準年月*:   ,0001,002,0220,0176,0002,0001,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000007,00000000,年月を設定してください。                                   ,                  ,"
        '日付          , ではセパレータだよ
        mXml画面定義.Xml日付 = "Use       ,基準日付*:   ,0001,003,0220,0201,0003,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000010,00000000,日付を設定してください。                                   ,                  ,"
        '大分類        , ではセパレータだよ
        mXml画面定義.Xml大分類 = "Notuse  ,大分類*:     ,0000,004,0220,0232,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        '分類           , ではセパレータだよ
        mXml画面定義.Xml分類 = "Notuse    ,分類*:       ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        '部門           , ではセパレータだよ
        mXml画面定義.Xml部門 = "Notuse    ,部門*:       ,0000,006,0220,0282,0000,0001,0005,00001,0000,部門                  ,000000000,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        '仕入先           , ではセパレータだよ
        mXml画面定義.Xml仕入先 = "Use     ,仕入先*:     ,0001,007,0220,0293,0005,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        'メーカー           , ではセパレータだよ
        mXml画面定義.Xmlメーカー = "Notuse,メーカー*:   ,0000,008,0220,0382,0000,0001,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        '商品           , ではセパレータだよ
        mXml画面定義.Xml商品 = "Notuse    ,商品*:       ,0000,009,0220,0332,0000,0001,0101,00001,0000,商品　　              ,000000000,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        '得意先           , ではセパレータだよ
        mXml画面定義.Xml得意先 = "Notuse  ,得意先*:     ,0000,010,0220,0554,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        '担当者           , ではセパレータだよ
        mXml画面定義.Xml担当者 = "Notuse  ,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        'クラス           , ではセパレータだよ
        mXml画面定義.Xmlクラス = "Notuse  ,クラス*:   　,0000,012,0220,0432,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        '委託           , ではセパレータだよ
        mXml画面定義.Xml委託 = "Notuse    ,委託   :     ,0000,013,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        'レポート           , ではセパレータだよ
        mXml画面定義.Xmlレポート = "Use　 ,締日 :    　 ,0001,015,0220,0236,0004,0001,0999,00001,0001,00-基準日付 ??-締日基準 ,000000000,0000000000000,0000000009999,0000000002,00000001,締日を設定してください。０＝基準日付範囲　？？＝締日　９９＝月末,                  ,"
        'レジ           , ではセパレータだよ
        mXml画面定義.Xmlレジ = "NotUse    ,レジ番号 :   ,0000,015,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        'チェックボックス1           , ではセパレータだよ
        mXml画面定義.Xmlチェック1 = "Use     ,1,プリント店舗  ,220,430,590,062,1,152,024,個別店舗  ,2,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        'チェックボックス2           , ではセパレータだよ
        mXml画面定義.Xmlチェック2 = "NotUse  ,0,明細プリント  ,220,500,590,062,1,152,024,明細行プリントする,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        'ラジオボックス1           , ではセパレータだよ
        mXml画面定義.Xmlラジオ1 = "　Use     ,1,出力順    　  ,820,110,180,150,2,030,040,仕入先ｺｰﾄﾞ,1,030,080,仕入先名  ,0,040,120,メーカー別,0,040,150,クラス別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
        'ラジオボックス2           , ではセパレータだよ
        mXml画面定義.Xmlラジオ2 = "　Use     ,1,プリント条件  ,820,280,180,150,2,030,040,取引有のみ,1,030,080,全  て    ,0,040,120,メーカー  ,0,040,160,４半期    ,0,040,200,年　次    ,1,040,240,期間指定,,,"
        'ラジオボックス3           , ではセパレータだよ
        mXml画面定義.Xmlラジオ3 = "　使用禁止,0,月範囲は      ,220,480,590,062,1,152,024,カレンダー,1,338,024,締日単位  ,0,040,110,NotUse    ,0,040,150,NotUse    ,0,040,190,NotUse    ,0,060,240,NotUse  ,,,"

        '帳票ヘッダー
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,仕　　入　　先,繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"


        'プリンター名称
        mXml画面定義.Xmlプリンター = ""

        'シリアル化係員がファイルへ書き込む
        Dim sw As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        ' The whole structure is written at once; the StreamWriter was opened with append False,
        ' so an existing file is replaced.
        serializer.Serialize(sw, mXml画面定義)

        'ファイルを閉じる
        sw.Close()


    End Sub

    ''' <summary>
    ''' Splits each record at commas and hands the parts to the converter for its kind. Because of
    ''' the plain Split, captions and names in the XML cannot contain commas. An item record needs
    ''' at least 19 parts and a check-box, radio or header record at least 31; a shorter one raises
    ''' an index exception in its converter.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim strWork() As String

        '各項目定義
        gudt項目Data(0).mintHome = C_レポート

        'タイトル
        strWork = Split(mXml画面定義.Xmlタイトル, ",")
        ' The title record goes into slot 0. Its converter also sets mintHome from the record, so
        ' the C_レポート value assigned just above is replaced by the record's own Home field.
        sub各項目定義変換処理(strWork, 0)

        '店舗
        strWork = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strWork, C_店舗)
        '年月
        strWork = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strWork, C_年月)
        '日付
        strWork = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strWork, C_日付)
        '大分類
        strWork = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strWork, C_大分)
        '分類
        strWork = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strWork, C_分類)
        '部門
        strWork = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strWork, C_部門)
        '仕入先
        strWork = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strWork, C_仕入先)
        'メーカー
        strWork = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strWork, C_メーカー)
        '商品
        strWork = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strWork, C_商品)
        '得意先
        strWork = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strWork, C_得意先)
        '担当者
        strWork = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strWork, C_担当者)
        'クラス
        strWork = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strWork, C_クラス)
        '委託
        strWork = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strWork, C_委託)
        'レポート
        strWork = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strWork, C_レポート)
        'レジ
        strWork = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strWork, C_レジ)
        'チェックボックス1
        strWork = Split(mXml画面定義.Xmlチェック1, ",")
        subチェックボックス定義変換処理(strWork, C_チェック1)    'チェックボックス定義変換処理

        'チェックボックス2
        strWork = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strWork, C_チェック2)    'チェックボックス定義変換処理

        'ラジオボックス1
        strWork = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(strWork, C_ラジオ1)

        'ラジオボックス2
        strWork = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strWork, C_ラジオ2)

        'ラジオボックス3
        strWork = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(strWork, C_ラジオ3)

        '帳票ヘッダーA
        strWork = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        sub帳票ヘッダー項目定義変換処理(strWork, C_ヘッダー1)
        '帳票ヘッダーB
        strWork = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strWork, C_ヘッダー2)
        '帳票ヘッダーC
        strWork = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strWork, C_ヘッダー3)
        '帳票ヘッダーD
        strWork = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strWork, C_ヘッダー4)

        ' The printer name is stored globally as well as shown in the header panel.
        gstrPrinterNm = mXml画面定義.Xmlプリンター       ' プリンタ名

        'コマンドラインパラメーター
        strWork = Split(mstrCommand, ",")
        subＣｏｍｍａｎｄ項目定義変換処理(strWork)


    End Sub

    ''' <summary>
    ''' Copies the first five comma-separated fields into gudtCommandData(1) to (5). Further fields
    ''' are ignored, and slots with no matching field keep their previous value. For example, "3,X"
    ''' sets slot 1 to "3" and slot 2 to "X".
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim i As Integer

        For i = 0 To strData.GetUpperBound(0)
            Select Case i
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)

                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
                Case Else

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Fields 1 to 30 become the header names of one entry, in order; field 0 is the label. The
    ''' trailing commas in the default records supply the empty names for the unused columns.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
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


    ''' <summary>
    ''' Layout: use flag, group caption, X, Y, width, height, then six groups of (flag, X, Y,
    ''' caption). CBool makes any non-zero flag True, so 1 or 2 enables an option, and 2 also checks
    ''' it. Each option is tested on its own, so several can start checked. In the default store
    ''' box, option 2 ("店舗合計") has flag 2, so only the all-store total starts checked.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)

            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            End If
            If CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            End If
            If CInt(strData(15)) = 2 Then

                .mblnchkNm3_Chk = True
            End If
            If CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            End If
            If CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            End If
            If CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If

        End With

    End Sub


    ''' <summary>
    ''' Same layout as the check boxes. Because of the ElseIf chain, only the first option whose
    ''' flag is 2 is marked checked. In the default radio group 2, option 1 ("取引有のみ") has flag 2 and
    ''' is the one selected.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)

            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            ElseIf CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            ElseIf CInt(strData(15)) = 2 Then

                .mblnchkNm3_Chk = True
            ElseIf CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            ElseIf CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            ElseIf CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If

        End With

    End Sub

    ''' <summary>
    ''' Fields 1 to 18 fill one item slot. Numeric fields keep their leading zeros in the file; CInt
    ''' and CLng drop them, so "0000000099999" becomes 99999 for the store range.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)

            .mstrName = strData(1)             '項目名称
            .mintFlag = CInt(strData(2))             '使用中止フラグ
            .mintKey = CInt(strData(3))             'メニューキー
            .mintPosX = CInt(strData(4))             '項目位置Ｘ
            .mintPosY = CInt(strData(5))              '項目位置Ｙ
            .mintIndex = CInt(strData(6))             'インデックス番号
            .mintTabStop = CInt(strData(7))             'テーブルストップ
            .mintHome = CInt(strData(8)) '移動項目名称
            .mintOrder = CInt(strData(9))             'オーダー番号
            .mintNoteFlag = CInt(strData(10))             'ノートフラグ
            .mstrNoteContents = strData(11)   'ノート内容
            .mintToTxtFlag = CInt(strData(12))             'テキストへ転送フラグ
            .mlngInitFrom = CLng(strData(13))              '初期値範囲（Ｆｒｏｍ）
            .mlngInitTo = CLng(strData(14))                '初期値範囲（Ｔｏ）
            .mintNnsMaxByte = CInt(strData(15))             '入力範囲（最大桁数）
            .mintCopyFlag = CInt(strData(16))             'コピーフラグ
            .mstrMemo1 = strData(17)               'メモ１（設定・担当者用）
            .mstrMemo2 = strData(18)                'メモ２（リンク項目名称用）

        End With

    End Sub
#End Region

#Region "ＣＳＶ書込み"
    ''' <summary>
    ''' Shows message 26, then derives the title and file name from the header title with full-width
    ''' and half-width spaces removed: "買 掛 管 理 表" becomes "買掛管理表" and the file "買掛管理表_&lt;program
    ''' id&gt;.csv". The folder is the last-used path when that option is 1, otherwise the initial
    ''' path. pfcCSV_Write_Main returns a status; only status 0 goes on to write, and 1, 2 and any
    ''' other value show messages 21, 22 and 20.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()
        Dim intCSV_Write_Status As Integer
        intCSV_Write_Status = 0

        '現在出力中のタイトルを保存
        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"   ' ***03/04/17

        'パスの取得
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If


        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"   ' ***03/04/17

        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"                 ' ***04/01/22
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"                                 ' ***04/01/22
        gobjCommDB.pfcCSV_Write_Main()
        intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        Select Case intCSV_Write_Status

            ' The title line and column line must succeed before the detail rows are written; a
            ' failure in either shows message 20 inside the called function and stops here.
            Case 0
                'ファイル書込み
                'タイトル出力
                If fncCSV_Write_Head() Then

                    '明細出力
                    If fncCSV_Write_Item() Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        ' The folder is remembered only after every row was written; FormClosed
                        ' saves it as the last CSV path.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path           ' ＣＳＶ書込パス（最終）"N31":
                    End If
                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With


            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select


    End Sub

    ''' <summary>
    ''' Writes the title line, for example "買掛管理表(&lt;program id&gt;)" followed by CR LF, then the
    ''' column-name line. Only this first write passes False to pfcCSV_Write_Item; every later write
    ''' passes True. Returns False if either write fails.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean


        Dim strDATA As String
        strDATA = ""
        fncCSV_Write_Head = False

        strDATA = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf   '***04/01/28

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strDATA) = True Then
            '  タイトル出力====================================================================================================================================================================================
            If fncCSV_Write_Title() = False Then
                Exit Function
            End If

            fncCSV_Write_Head = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
        End If

    End Function

    ''' <summary>
    ''' Thirteen columns: store code, store name, the supplier heading over two columns (code and
    ''' name), then the nine amounts in the order fncCSV_Write_Item writes them. Like the data
    ''' lines, it ends with a trailing comma.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean


        Dim strDATA As String
        strDATA = ""
        fncCSV_Write_Title = False

        '1行目
        strDATA = "店舗,店舗名称,仕　　入　　先,,"
        strDATA = strDATA & "繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,"

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strDATA) = True Then
            '  タイトル出力====================================================================================================================================================================================
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If

            End With
        End If

    End Function

    ''' <summary>
    ''' Writes one line per row of the sorted gdtbMain and moves the progress bar as it goes. Stops
    ''' at the first failed write and returns False; lines already written stay in the file. An
    ''' empty table writes nothing and returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        Dim strDATA As String
        strDATA = ""

        '2行目以降
        Dim i As Integer
        Dim intCo As Integer
        Dim drNewRow As DataRow

        intCo = gdtbMain.Columns.Count
        i = 0

        '行数カウント設定
        fncCSV_Write_Item = True

        ' Slot 0 of the progress bar is the total and slot 1 the current count; cntsubFP_Disp(6)
        ' redraws it.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = i

        For Each drNewRow In gdtbMain.Rows
            i = i + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = i
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            strDATA = ""
            '全店合計行は店舗コードを空にして店舗合計と出力
            If CInt(drNewRow("TENPO")) = 99999 Then
                strDATA = strDATA & ","
                strDATA = strDATA & "店舗合計,"
            Else
                strDATA = strDATA & drNewRow("TENPO").ToString & ","
                ' Store and supplier names go through fncCSV項目 so that a comma or quote inside a
                ' name cannot shift the columns; codes and amounts are written as plain text.
                strDATA = strDATA & fncCSV項目(gFnc店舗名称取得(CInt(drNewRow("TENPO")))) & ","
            End If

            '仕入先
            strDATA = strDATA & drNewRow("SIIRECD").ToString & ","
            '仕入先名称
            strDATA = strDATA & fncCSV項目(drNewRow("SIIRENM").ToString) & ","
            '繰越残高
            strDATA = strDATA & drNewRow("ZENZAN").ToString & ","
            '支払
            strDATA = strDATA & drNewRow("HARAI").ToString & ","
            '仕入（税抜）
            strDATA = strDATA & drNewRow("SIIRE").ToString & ","
            '税込仕入先の場合は消費税額を括弧で囲む
            If CInt(drNewRow("SOUGAKU")) = 1 Then
                ' SOUGAKU 1 marks a tax-inclusive supplier; its tax was derived from the inclusive
                ' total, and the parentheses set it apart, e.g. "(100)".
                strDATA = strDATA & "(" & drNewRow("TAX").ToString & "),"
            Else
                '消費税
                strDATA = strDATA & drNewRow("TAX").ToString & ","
            End If
            '仕入（税込）
            strDATA = strDATA & drNewRow("SIIRE_S").ToString & ","
            '買掛残高
            strDATA = strDATA & drNewRow("ZAN").ToString & ","
            '仕入累計（税抜）
            strDATA = strDATA & drNewRow("SIIRE_Y").ToString & ","
            '消費税（累計）
            strDATA = strDATA & drNewRow("TAX_Y").ToString & ","
            '仕入累計（税込）
            strDATA = strDATA & drNewRow("SIIRE_S_Y").ToString & ","

            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strDATA) = False Then
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                fncCSV_Write_Item = False
                Exit For
            End If

        Next

    End Function

    'カンマ・引用符を含む項目は引用符で囲む（中の引用符は二重にする）
    Private Function fncCSV項目(ByVal strItem As String) As String
        ' Only commas and double quotes trigger quoting. For example, A"B,C becomes "A""B,C",
        ' while a name without either character is returned as it is.
        If InStr(strItem, ",") > 0 Or InStr(strItem, """") > 0 Then
            Return """" & Replace(strItem, """", """""") & """"
        End If
        Return strItem
    End Function
#End Region

    '对Main表的各列进行定义
    Private Sub subMainDataTable_Set()

        ' Builds the schema of the main table: store plus supplier as the primary key, the
        ' supplier name, the tax type SOUGAKU, and decimal amount columns that all default to 0.
        ' The key lets Rows.Find locate the single row of each store and supplier; TENPO 99999
        ' holds the all-store total.
        gdtbMain.Clear()
        Dim dcKey(1) As DataColumn
        '定义Pri
        dcKey(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        dcKey(1) = gdtbMain.Columns.Add("SIIRECD", GetType(Integer))
        gdtbMain.Columns("SIIRECD").DefaultValue = 0
        ' With this key, adding a second row for the same store and supplier raises an exception,
        ' which is why every aggregation routine does a Find before it inserts.
        gdtbMain.PrimaryKey = dcKey
        '定义Key
        gdtbMain.Columns.Add("SIIRENM", GetType(String))
        gdtbMain.Columns("SIIRENM").DefaultValue = ""
        '定义税计算区分
        gdtbMain.Columns.Add("SOUGAKU", GetType(Integer))
        gdtbMain.Columns("SOUGAKU").DefaultValue = 0
        '定义数据列
        gdtbMain.Columns.Add("ZENZAN", GetType(Decimal))
        gdtbMain.Columns("ZENZAN").DefaultValue = 0
        gdtbMain.Columns.Add("HARAI", GetType(Decimal))
        gdtbMain.Columns("HARAI").DefaultValue = 0
        gdtbMain.Columns.Add("SIIRE", GetType(Decimal))
        gdtbMain.Columns("SIIRE").DefaultValue = 0
        gdtbMain.Columns.Add("TAX", GetType(Decimal))
        gdtbMain.Columns("TAX").DefaultValue = 0
        gdtbMain.Columns.Add("SIIRE_S", GetType(Decimal))
        gdtbMain.Columns("SIIRE_S").DefaultValue = 0
        gdtbMain.Columns.Add("ZAN", GetType(Decimal))
        gdtbMain.Columns("ZAN").DefaultValue = 0
        gdtbMain.Columns.Add("SIIRE_Y", GetType(Decimal))
        gdtbMain.Columns("SIIRE_Y").DefaultValue = 0
        gdtbMain.Columns.Add("TAX_Y", GetType(Decimal))
        gdtbMain.Columns("TAX_Y").DefaultValue = 0
        gdtbMain.Columns.Add("SIIRE_S_Y", GetType(Decimal))
        gdtbMain.Columns("SIIRE_S_Y").DefaultValue = 0
        ' HENPIN is summed only for the period; it does not appear in the output but counts toward
        ' the activity check that drops empty rows.
        gdtbMain.Columns.Add("HENPIN", GetType(Decimal))
        gdtbMain.Columns("HENPIN").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' One row per store, supplier and tax rate. STaxedAmount collects the taxable base of
    ''' tax-exclusive suppliers and UTaxedAmount that of tax-inclusive ones; STax and UTax receive
    ''' the tax worked out from those bases. A fresh table is built at the start of every query.
    ''' </summary>
    Private Function CreateTaxDataTable() As DataTable
        Dim table As DataTable = New DataTable

        Dim ColTenpo As DataColumn = table.Columns.Add("TENPO", GetType(Integer))
        Dim ColSiire As DataColumn = table.Columns.Add("SIIRECD", GetType(Integer))
        Dim ColTaxRate As DataColumn = table.Columns.Add("TAXRATE", GetType(Integer))
        table.PrimaryKey = New DataColumn() {ColTenpo, ColSiire, ColTaxRate}
        table.Columns.Add("TaxKubn", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("TaxComp", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("SOUGAKU", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("STaxedAmount", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("UTaxedAmount", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("STax", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("UTax", GetType(Decimal)).DefaultValue = 0
        Return table
    End Function

    ''' <summary>
    ''' One row per store, supplier, slip date, slip, sequence and rate. Sub税率別データ_Set fills it only
    ''' for individual stores and only for suppliers with TaxKubn 1 and SOUGAKU 0, so their tax can
    ''' be computed slip by slip.
    ''' </summary>
    Private Function CreateDenpDataTable() As DataTable
        Dim table As DataTable = New DataTable

        Dim ColTenpo As DataColumn = table.Columns.Add("TENPO", GetType(Integer))
        Dim ColSiire As DataColumn = table.Columns.Add("SIIRECD", GetType(Integer))
        Dim ColDATE As DataColumn = table.Columns.Add("SDATE", GetType(Integer))
        Dim ColDENP As DataColumn = table.Columns.Add("DENP", GetType(Integer))
        Dim ColSeq As DataColumn = table.Columns.Add("SEQ", GetType(Integer))
        Dim ColTaxRate As DataColumn = table.Columns.Add("TAXRATE", GetType(Integer))
        table.PrimaryKey = New DataColumn() {ColTenpo, ColSiire, ColDATE, ColDENP, ColSeq, ColTaxRate}
        table.Columns.Add("TaxKubn", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("TaxComp", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("SOUGAKU", GetType(Integer)).DefaultValue = 0
        table.Columns.Add("STaxedAmount", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("UTaxedAmount", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("STax", GetType(Decimal)).DefaultValue = 0
        table.Columns.Add("UTax", GetType(Decimal)).DefaultValue = 0
        Return table
    End Function

    '将前残数据更新到MainDataTable
    Private Sub Sub前残データ_Set(ByVal dROW As DataRow)

        ' Adds one carried-balance record (GTENPO, GSIIRE, TOT1_KURI) to the per-store row when
        ' individual stores are selected, and to the 99999 row when the all-store total is
        ' selected. With both selected, the same record counts twice. For example, supplier 500
        ' with 1000 at store 1 and 2000 at store 2 gives rows (1,500)=1000, (2,500)=2000 and
        ' (99999,500)=3000.
        Dim FindKey() As Object
        Dim intTenpo As Integer
        Dim rowFind As DataRow


        ReDim FindKey(1)
        ' The column value is converted implicitly from Object to Integer.
        intTenpo = dROW("GTENPO")


        '店舗毎
        If gblnTenpo_Item = True Then
            FindKey(0) = intTenpo
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_前残(dROW, intTenpo)
            Else
                Call subMain_Update_前残(rowFind, dROW)
            End If
        End If

        '全店
        If gblnTenpo_All = True Then
            FindKey(0) = 99999
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_前残(dROW, 99999)
            Else
                Call subMain_Update_前残(rowFind, dROW)
            End If
        End If

    End Sub

    '新しデータ行作成し、データテーブルに追加
    Private Sub subMain_Insert_前残(ByVal Row As DataRow, ByVal intTenpo As Integer)

        ' Creates the row for one store and supplier with all amounts at zero, applies the first
        ' record to it and only then adds it to the table, so the complete primary key is set
        ' before the row joins the keyed table.
        Dim strSiireName As String
        Dim intSiireTaxKbn As Integer
        Dim blnFindFlag As Boolean
        Dim newRow As DataRow
        newRow = gdtbMain.NewRow
        newRow("TENPO") = intTenpo
        newRow("SIIRECD") = CInt(Row("GSIIRE"))

        blnFindFlag = False
        Dim intSiireCD As Integer = Row("GSIIRE")

        strSiireName = String.Empty
        intSiireTaxKbn = 0

        Dim drSiire As Siiredata
        ' The name and tax type come from gSiire_Item, the list built during the conditions check.
        ' Only a supplier missing from that list costs a master lookup.
        For Each drSiire In gSiire_Item
            If intSiireCD = drSiire.intSiire Then
                strSiireName = drSiire.strNM
                intSiireTaxKbn = drSiire.intSOUGAKU
                blnFindFlag = True
                Exit For
            End If
        Next
        newRow("SIIRENM") = strSiireName
        ' SOUGAKU must be set before the update call, because the slip-total update picks its
        ' formula from this column.
        newRow("SOUGAKU") = intSiireTaxKbn

        ' A supplier found in neither the list nor the master gets an empty name and tax type 0,
        ' so its amounts are treated as tax-exclusive.
        If blnFindFlag = False Then
            With gobjSiire
                .sub_Clear_All()
                .mudtSIIRE(0).mintKAISYA = gintIni会社
                .mudtSIIRE(0).mintCD = Row("GSIIRE")
                If .fnc仕入先_get Then
                    newRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                    newRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
                Else
                    newRow("SIIRENM") = ""
                    newRow("SOUGAKU") = 0
                End If
            End With
        End If
        newRow("ZENZAN") = 0
        newRow("HARAI") = 0
        newRow("SIIRE") = 0
        newRow("TAX") = 0
        newRow("SIIRE_S") = 0
        newRow("ZAN") = 0
        newRow("SIIRE_Y") = 0
        newRow("TAX_Y") = 0
        newRow("SIIRE_S_Y") = 0
        newRow("HENPIN") = 0


        Call subMain_Update_前残(newRow, Row)
        gdtbMain.Rows.Add(newRow)

    End Sub

    '前残データ更新
    Private Sub subMain_Update_前残(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        ' ZAN is reset to the carried balance here. This relies on the carried-balance fetch
        ' running before the slip-total fetch for the supplier, which recomputes ZAN from all its
        ' parts.
        rowFind("ZENZAN") = CDec(rowFind("ZENZAN")) + CDec(ROW("TOT1_KURI"))
        rowFind("ZAN") = CDec(rowFind("ZENZAN"))
    End Sub

    '将伝票合计数据更新到MainDataTable
    Private Sub Sub伝票合計データ_Set(ByVal dROW As DataRow)

        Dim FindKey() As Object
        Dim intTenpo As Integer
        Dim rowFind As DataRow


        ReDim FindKey(1)
        intTenpo = dROW("GTENPO")


        '店舗毎
        If gblnTenpo_Item = True Then
            FindKey(0) = intTenpo
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_伝票合計(dROW, intTenpo)
            Else
                Call subMain_Update_伝票合計(rowFind, dROW)
            End If
        End If

        '全店
        If gblnTenpo_All = True Then
            FindKey(0) = 99999
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_伝票合計(dROW, 99999)
            Else
                Call subMain_Update_伝票合計(rowFind, dROW)
            End If
        End If

    End Sub

    '新しデータ行作成し、データテーブルに追加
    Private Sub subMain_Insert_伝票合計(ByVal Row As DataRow, ByVal intTenpo As Integer)

        Dim strSiireName As String
        Dim intSiireTaxKbn As Integer
        Dim blnFindFlag As Boolean
        Dim newRow As DataRow
        newRow = gdtbMain.NewRow
        newRow("TENPO") = intTenpo
        newRow("SIIRECD") = CInt(Row("GSIIRE"))

        blnFindFlag = False
        Dim intSiireCD As Integer = Row("GSIIRE")

        strSiireName = String.Empty
        intSiireTaxKbn = 0

        Dim drSiire As Siiredata
        For Each drSiire In gSiire_Item
            If intSiireCD = drSiire.intSiire Then
                strSiireName = drSiire.strNM
                intSiireTaxKbn = drSiire.intSOUGAKU
                blnFindFlag = True
                Exit For
            End If
        Next
        newRow("SIIRENM") = strSiireName
        newRow("SOUGAKU") = intSiireTaxKbn

        If blnFindFlag = False Then
            With gobjSiire
                .sub_Clear_All()
                .mudtSIIRE(0).mintKAISYA = gintIni会社
                .mudtSIIRE(0).mintCD = Row("GSIIRE")
                If .fnc仕入先_get Then
                    newRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                    newRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
                Else
                    newRow("SIIRENM") = ""
                    newRow("SOUGAKU") = 0
                End If
            End With
        End If
        newRow("ZENZAN") = 0
        newRow("HARAI") = 0
        newRow("SIIRE") = 0
        newRow("TAX") = 0
        newRow("SIIRE_S") = 0
        newRow("ZAN") = 0
        newRow("SIIRE_Y") = 0
        newRow("TAX_Y") = 0
        newRow("SIIRE_S_Y") = 0
        newRow("HENPIN") = 0


        Call subMain_Update_伝票合計(newRow, Row)
        gdtbMain.Rows.Add(newRow)

    End Sub

    '伝票合計データ更新
    Private Sub subMain_Update_伝票合計(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        '未税
        If CInt(rowFind("SOUGAKU")) = 0 Then
            ' Tax-exclusive (SOUGAKU 0): purchases plus returns give the net amount, and the slip
            ' tax is added as it stands. For example, purchases 1000, returns 0 and tax 100 add
            ' 1000 to SIIRE, 100 to TAX and 1100 to SIIRE_S.
            rowFind("SIIRE") = CDec(rowFind("SIIRE")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))
            rowFind("TAX") = CDec(rowFind("TAX")) + CDec(ROW("K_MEISAI_TAX"))
            rowFind("SIIRE_S") = CDec(rowFind("SIIRE_S")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) + CDec(ROW("K_MEISAI_TAX"))
            rowFind("HENPIN") = CDec(rowFind("HENPIN")) + CDec(ROW("K_MEISAI_HENPIN"))
            '税込
        ElseIf CInt(rowFind("SOUGAKU")) = 1 Then
            ' Tax-inclusive (SOUGAKU 1): K_MEISAI_TKKEI is taken as the net amount and the tax is
            ' what remains of the inclusive total. For example, purchases 1100, returns 0 and
            ' TKKEI 1000 add 1000 to SIIRE, 1100 to SIIRE_S and 100 to TAX. Any other SOUGAKU
            ' value changes only HARAI and ZAN.
            rowFind("SIIRE") = CDec(rowFind("SIIRE")) + CDec(ROW("K_MEISAI_TKKEI"))
            rowFind("SIIRE_S") = CDec(rowFind("SIIRE_S")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))
            rowFind("TAX") = CDec(rowFind("TAX")) + (CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) - CDec(ROW("K_MEISAI_TKKEI")))
            rowFind("HENPIN") = CDec(rowFind("HENPIN")) + CDec(ROW("K_MEISAI_HENPIN"))
        End If

        rowFind("HARAI") = CDec(rowFind("HARAI")) + CDec(ROW("K_MEISAI_HARAI"))
        ' The balance is recomputed from the running totals, not added to, so the order of the
        ' slip records does not matter. For example, ZENZAN 5000, SIIRE 1000, TAX 100 and HARAI
        ' 3000 give ZAN 3100.
        rowFind("ZAN") = CDec(rowFind("ZENZAN")) + CDec(rowFind("SIIRE")) + CDec(rowFind("TAX")) - CDec(rowFind("HARAI"))

    End Sub

    '将伝票合计数据更新到MainDataTable
    Private Sub Sub伝票年データ_Set(ByVal dROW As DataRow)

        ' Same per-store and all-store routing as the other two _Set routines, but for the
        ' year-to-date fetch.
        Dim FindKey() As Object
        Dim intTenpo As Integer
        Dim rowFind As DataRow


        ReDim FindKey(1)
        intTenpo = dROW("GTENPO")


        '店舗毎
        If gblnTenpo_Item = True Then
            FindKey(0) = intTenpo
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_伝票年(dROW, intTenpo)
            Else
                Call subMain_Update_伝票年(rowFind, dROW)
            End If
        End If

        '全店
        If gblnTenpo_All = True Then
            FindKey(0) = 99999
            FindKey(1) = CInt(dROW("GSIIRE"))
            rowFind = gdtbMain.Rows.Find(FindKey)
            If rowFind Is Nothing Then
                Call subMain_Insert_伝票年(dROW, 99999)
            Else
                Call subMain_Update_伝票年(rowFind, dROW)
            End If
        End If

    End Sub

    '新しデータ行作成し、データテーブルに追加
    Private Sub subMain_Insert_伝票年(ByVal Row As DataRow, ByVal intTenpo As Integer)

        ' Same construction as the other insert routines: name and tax type from the supplier list
        ' or the master, zero amounts, update, then add.
        Dim newRow As DataRow
        Dim strSiireName As String
        Dim intSiireTaxKbn As Integer
        Dim blnFindFlag As Boolean

        newRow = gdtbMain.NewRow
        newRow("TENPO") = intTenpo
        newRow("SIIRECD") = CInt(Row("GSIIRE"))

        blnFindFlag = False
        Dim intSiireCD As Integer = Row("GSIIRE")

        strSiireName = String.Empty
        intSiireTaxKbn = 0

        Dim drSiire As Siiredata
        For Each drSiire In gSiire_Item
            If intSiireCD = drSiire.intSiire Then
                strSiireName = drSiire.strNM
                intSiireTaxKbn = drSiire.intSOUGAKU
                blnFindFlag = True
                Exit For
            End If
        Next
        newRow("SIIRENM") = strSiireName
        newRow("SOUGAKU") = intSiireTaxKbn

        If blnFindFlag = False Then
            With gobjSiire
                .sub_Clear_All()
                .mudtSIIRE(0).mintKAISYA = gintIni会社
                .mudtSIIRE(0).mintCD = Row("GSIIRE")
                If .fnc仕入先_get Then
                    newRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                    newRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
                Else
                    newRow("SIIRENM") = ""
                    newRow("SOUGAKU") = 0
                End If
            End With
        End If
        newRow("ZENZAN") = 0
        newRow("HARAI") = 0
        newRow("SIIRE") = 0
        newRow("TAX") = 0
        newRow("SIIRE_S") = 0
        newRow("ZAN") = 0
        newRow("SIIRE_Y") = 0
        newRow("TAX_Y") = 0
        newRow("SIIRE_S_Y") = 0
        newRow("HENPIN") = 0


        Call subMain_Update_伝票年(newRow, Row)
        gdtbMain.Rows.Add(newRow)

    End Sub

    '伝票年データ更新
    Private Sub subMain_Update_伝票年(ByVal rowFind As DataRow, ByVal ROW As DataRow)

        '未税
        If CInt(rowFind("SOUGAKU")) = 0 Then
            ' Same split as the period update, but only into the three year-to-date columns; ZAN,
            ' HARAI and HENPIN are left alone.
            rowFind("SIIRE_Y") = CDec(rowFind("SIIRE_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))
            rowFind("TAX_Y") = CDec(rowFind("TAX_Y")) + CDec(ROW("K_MEISAI_TAX"))
            rowFind("SIIRE_S_Y") = CDec(rowFind("SIIRE_S_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) + CDec(ROW("K_MEISAI_TAX"))
            '税込
        ElseIf CInt(rowFind("SOUGAKU")) = 1 Then
            rowFind("SIIRE_Y") = CDec(rowFind("SIIRE_Y")) + CDec(ROW("K_MEISAI_TKKEI"))
            rowFind("SIIRE_S_Y") = CDec(rowFind("SIIRE_S_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))
            rowFind("TAX_Y") = CDec(rowFind("TAX_Y")) + (CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) - CDec(ROW("K_MEISAI_TKKEI")))
        End If

    End Sub

    '税率毎計算対象額取得
    Private Sub Sub税率別データ_Set(ByVal tenpo As Integer, ByVal siire As Integer, ByVal taxKubn As Integer, ByVal taxComp As Integer, ByVal sougaku As Integer, ByVal dROW As DataRow)

        ' Adds one slip line to the per-rate table and, for eligible rows, to the per-slip table.
        ' A rate of 0 on the line is looked up from the tax master by tax code and slip date, with
        ' code 0 looked up as code 1. If that lookup returns nothing, the amounts collect under
        ' rate 0, and the later passes compute no tax for that rate.
        Dim intDATE As Integer
        Dim rowFind As DataRow
        Dim intTaxKubn As Integer
        Dim intTaxRate As Integer       '消費税率

        intDATE = dROW("GDATE")
        intTaxKubn = dROW("K_MEISAI_SITZM_TAXNO_D")
        intTaxRate = dROW("K_MEISAI_SITZM_TAXRATE_D")

        If intTaxRate = 0 Then
            Dim procTaxCode As Integer = intTaxKubn
            If procTaxCode = 0 Then
                procTaxCode = 1
            End If
            Dim tax As clsTAXMF.TaxInfo = gobjTaxMF.GetTaxInfo(procTaxCode, intDATE)
            If Not tax Is Nothing Then
                intTaxRate = Convert.ToInt32(tax.RITU)
            End If
        End If

        rowFind = gdtbTaxDataTable.Rows.Find(New Object() {tenpo, siire, intTaxRate})
        If rowFind Is Nothing Then
            rowFind = gdtbTaxDataTable.NewRow()
            rowFind("TENPO") = tenpo
            rowFind("SIIRECD") = siire
            rowFind("TAXRATE") = intTaxRate
            rowFind("TaxKubn") = taxKubn
            rowFind("TaxComp") = taxComp
            rowFind("SOUGAKU") = sougaku
            gdtbTaxDataTable.Rows.Add(rowFind)
        End If
        ' Inclusive suppliers collect both the base and a tax taken directly as purchases plus
        ' returns minus TKKEI; exclusive suppliers collect only the base, and their tax is
        ' computed later. Any other SOUGAKU value only creates the row.
        If sougaku = 1 Then
            rowFind("UTaxedAmount") = CDec(rowFind("UTaxedAmount")) + CDec(dROW("K_MEISAI_SITZM_TAISYOU_S"))
            rowFind("UTax") = CDec(rowFind("UTax")) + (CDec(dROW("K_MEISAI_SITZM_SIIRE")) + CDec(dROW("K_MEISAI_SITZM_HENPIN")) - CDec(dROW("K_MEISAI_SITZM_TKKEI")))
        ElseIf sougaku = 0 Then
            rowFind("STaxedAmount") = CDec(rowFind("STaxedAmount")) + CDec(dROW("K_MEISAI_SITZM_TAISYOU_D"))
        End If

        ' The all-store row (99999) and supplier 9999999 get no per-slip rows; the slip pass adds
        ' its results to the 99999 row itself through UpdateTaxDataTable.
        If tenpo = 99999 Then
            Exit Sub
        End If

        If siire = 9999999 Then
            Exit Sub
        End If

        ' Per-slip rows are kept only for TaxKubn 1 with exclusive tax, so that tax can be
        ' computed on each slip before it is summed.
        If taxKubn = 1 AndAlso sougaku = 0 Then
            Dim denp As Integer = dROW("GDENP")
            Dim Seq As Integer = dROW("GSEQ")

            rowFind = gdtbDenpDataTable.Rows.Find(New Object() {tenpo, siire, intDATE, denp, Seq, intTaxRate})
            If rowFind Is Nothing Then
                rowFind = gdtbDenpDataTable.NewRow()
                rowFind("TENPO") = tenpo
                rowFind("SIIRECD") = siire
                rowFind("SDATE") = intDATE
                rowFind("DENP") = denp
                rowFind("SEQ") = Seq
                rowFind("TAXRATE") = intTaxRate
                rowFind("TaxKubn") = taxKubn
                rowFind("TaxComp") = taxComp
                rowFind("SOUGAKU") = sougaku
                gdtbDenpDataTable.Rows.Add(rowFind)
            End If
            rowFind("STaxedAmount") = CDec(rowFind("STaxedAmount")) + CDec(dROW("K_MEISAI_SITZM_TAISYOU_D"))
        End If
    End Sub

    ''' <summary>
    ''' Adds tax computed at slip level into the matching per-rate row. A missing row is skipped
    ''' without error.
    ''' </summary>
    Private Sub UpdateTaxDataTable(ByVal tenpo As Integer, ByVal siire As Integer, ByVal taxRate As Integer, ByVal STax As Decimal, ByVal UTax As Decimal)

        Dim rowFind As DataRow
        rowFind = gdtbTaxDataTable.Rows.Find(New Object() {tenpo, siire, taxRate})
        If Not rowFind Is Nothing Then
            rowFind("UTax") = CDec(rowFind("UTax")) + UTax
            rowFind("STax") = CDec(rowFind("STax")) + STax
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds gdtbMain and both tax tables from scratch. It reads the sort and filter choices,
    ''' runs the four fetches for each supplier, works out slip-level and then all-store tax,
    ''' removes suppliers with no activity when asked, and re-sorts the table. It shows message 15
    ''' if a fetch failed.
    ''' </summary>
    Private Sub sub問合せ実行処理()

        Dim i As Integer        'カウンター
        Dim strOrder As String

        strOrder = "TENPO , SIIRECD  "

        mintStepCo = 1           ' *03/07/11
        ' Code order is the default. When radio group 1 is in use, its first option means code
        ' order and any other option means name order.
        gblnOrderByCD = True
        If gudtラジオボックス項目Data(C_ラジオ1).mintFlag = 1 Then
            gblnOrderByCD = gFrmプリント範囲.rbn1_1.Checked
        End If

        ' "Activity only" is the default. When radio group 2 is in use, its first option keeps
        ' that filter and any other option keeps every supplier.
        gblnZanariOnly = True
        If gudtラジオボックス項目Data(C_ラジオ2).mintFlag = 1 Then
            gblnZanariOnly = gFrmプリント範囲.rbn2_1.Checked
        End If

        Dim drNewRow As DataRow
        Dim dtbSort As DataTable
        Dim intRow As Integer
        Dim dvSort As DataView
        Dim drvSort As DataRowView

        With gFrmプリント範囲

            With gobjCommDB                                                    ' *03/08/28
                If .FncGET_MSG(37, 37) = True Then   '対象データの抽出処理中です。しばらくお待ちください。
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            ' The progress total is the number of selected suppliers, and each pass of the fetch
            ' loop advances it by one.
            .CntFP.mcntFPintPbar(0) = gSiire_Max
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            'テーブルクリア
            gdtbMain.Clear()
            ' Clear keeps the columns of gdtbMain, while the two tax tables are replaced by new
            ' empty ones, so nothing from a previous key press is carried over.
            gdtbTaxDataTable = CreateTaxDataTable()
            gdtbDenpDataTable = CreateDenpDataTable()

            ' Four fetches run per supplier in a fixed order: carried balance, period slips,
            ' per-rate tax, then year-to-date. A cancelled fetch shows a message and resets the
            ' count, which later fetches leave at 0, so nothing is output. The loop goes on.
            For i = 0 To gSiire_Max - 1

                .CntFP.mcntFPintPbar(1) = i
                .CntFP.cntsubFP_Disp(6)

                '前残高取得=======================================================================================
                Call sub前残高取得(i)
                '伝票合計高取得=======================================================================================
                Call sub伝票合計取得(i)

                Call fnc買掛税率別取得(i)
                Call sub伝票年取得(i)


            Next

            ' Slip-level tax: for each slip and rate the tax is the result of GetPriceWithTax on
            ' the base minus the base, with TaxComp passed through. If that call returns 1100 for
            ' a base of 1000, the tax is 100. The result is stored on the slip row and added to
            ' the per-store row, the all-store row, or both, depending on the selection.
            For Each drTax As DataRow In gdtbDenpDataTable.Rows

                Dim tenpo As Integer
                Dim siire As Integer
                Dim procTaxRate As Integer
                Dim procTaxComp As Integer
                Dim procTaxedAmountS As Decimal
                Dim procTaxedAmountU As Decimal
                ' "As New Decimal" resets these to zero on every pass. A Dim without an
                ' initializer inside a VB loop keeps the value of the previous pass, which would
                ' carry one slip's tax into the next when the amount or rate is zero.
                Dim procTaxS As New Decimal
                Dim procTaxU As New Decimal
                tenpo = drTax("TENPO")
                siire = drTax("SIIRECD")
                procTaxRate = drTax("TAXRATE")
                procTaxComp = drTax("TaxComp")

                procTaxedAmountS = drTax("STaxedAmount")
                procTaxedAmountU = drTax("UTaxedAmount")

                Dim clsTax As cls共通.mclsTAX = New cls共通.mclsTAX

                If procTaxedAmountS <> 0 AndAlso procTaxRate <> 0 Then
                    procTaxS = clsTax.GetPriceWithTax(procTaxedAmountS, procTaxRate, 0, procTaxComp) - procTaxedAmountS
                End If

                ' Per-slip rows are created only for exclusive suppliers, so their UTaxedAmount
                ' stays at its default of 0 and this branch adds nothing for them.
                If procTaxedAmountU <> 0 AndAlso procTaxRate <> 0 Then
                    procTaxU = procTaxedAmountU - clsTax.GetPriceWithoutTax(procTaxedAmountU, procTaxRate, 0, procTaxComp)
                End If

                drTax("UTax") = CDec(drTax("UTax")) + procTaxU
                drTax("STax") = CDec(drTax("STax")) + procTaxS

                If gblnTenpo_Item = True Then
                    Call UpdateTaxDataTable(tenpo, siire, procTaxRate, procTaxS, procTaxU)
                End If

                If gblnTenpo_All = True Then
                    Call UpdateTaxDataTable(99999, siire, procTaxRate, procTaxS, procTaxU)
                End If

            Next

            ' All-store pass: for exclusive suppliers with TaxKubn 0, the tax is computed once on
            ' the base summed over all stores, rather than slip by slip. Rows of individual
            ' stores, rows of supplier 9999999 and rows with TaxKubn 1 are not changed here.
            For Each drTax As DataRow In gdtbTaxDataTable.Rows

                Dim procSougaku As Integer
                procSougaku = drTax("SOUGAKU")
                If procSougaku <> 1 Then

                    Rem 店舗と仕入先のデータを取得する
                    Dim tenpo As Integer
                    Dim siire As Integer
                    Dim procTaxRate As Integer
                    Dim procTaxKubun As Integer
                    Dim procTaxComp As Integer
                    tenpo = drTax("TENPO")
                    siire = drTax("SIIRECD")
                    procTaxRate = drTax("TAXRATE")
                    procTaxKubun = drTax("TaxKubn")
                    procTaxComp = drTax("TaxComp")

                    Rem 全店の仕入先行で税区分が０の時、対象額から税額を計算する
                    If tenpo = 99999 AndAlso siire <> 9999999 AndAlso procTaxKubun = 0 Then

                        Dim procTaxedAmountS As Decimal
                        Dim procTaxedAmountU As Decimal
                        Dim procTaxS As New Decimal
                        Dim procTaxU As New Decimal
                        procTaxedAmountS = drTax("STaxedAmount")
                        procTaxedAmountU = drTax("UTaxedAmount")

                        Dim clsTax As cls共通.mclsTAX = New cls共通.mclsTAX

                        If procTaxedAmountS <> 0 AndAlso procTaxRate <> 0 Then
                            procTaxS = clsTax.GetPriceWithTax(procTaxedAmountS, procTaxRate, 0, procTaxComp) - procTaxedAmountS
                        End If

                        If procTaxedAmountU <> 0 AndAlso procTaxRate <> 0 Then
                            procTaxU = procTaxedAmountU - clsTax.GetPriceWithoutTax(procTaxedAmountU, procTaxRate, 0, procTaxComp)
                        End If

                        drTax("UTax") = CDec(drTax("UTax")) + procTaxU
                        drTax("STax") = CDec(drTax("STax")) + procTaxS
                    End If
                End If

            Next

            '取引有のみの場合、動きのない仕入先を除く
            intRow = 0
            ' Goes backwards so that removing a row does not shift the rows still to be checked. A
            ' row is removed only when its period purchases, returns, tax, payments, carried
            ' balance and year-to-date purchases and tax are all zero; a supplier with nothing but
            ' a payment is kept.
            If gblnZanariOnly Then
                For intRow = gdtbMain.Rows.Count - 1 To 0 Step -1
                    drNewRow = gdtbMain.Rows(intRow)
                    If CDec(drNewRow("SIIRE")) = 0 And CDec(drNewRow("HENPIN")) = 0 And CDec(drNewRow("TAX")) = 0 And CDec(drNewRow("HARAI")) = 0 And CDec(drNewRow("ZENZAN")) = 0 AndAlso (CDec(drNewRow("SIIRE_Y")) = 0 And CDec(drNewRow("TAX_Y")) = 0) Then
                        gdtbMain.Rows.Remove(drNewRow)
                    End If
                Next
            End If

            '出力順に並び替え
            If gblnOrderByCD Then
                strOrder = "TENPO , SIIRECD  "
            Else
                strOrder = "TENPO , SIIRENM  "
            End If
            ' The rows are copied in the view's order into a clone, which keeps the columns and
            ' primary key. gdtbMain is then replaced by the clone; the old table object is cleared
            ' first, so any other reference to it sees no rows.
            dvSort = gdtbMain.DefaultView
            dtbSort = gdtbMain.Clone()
            dvSort.Sort = strOrder
            For Each drvSort In dvSort
                dtbSort.ImportRow(drvSort.Row)
            Next
            gdtbMain.Clear()
            gdtbMain = dtbSort

            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)


            '件数チェック
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    If .FncGET_MSG(15, 15) Then                       '該当するデータはありません。
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                If gFrmプリント範囲.txt店舗From.Enabled Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If  '件数がなかったらスタート店舗にフォーカス

                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
            End If
        End With

    End Sub
#Region "Daytableに日付情報を設定"
    ''' <summary>
    ''' Sets the fiscal start, the closing day, and a single month as both start and end month, then
    ''' asks gobj日付管理 for that month's first and last dates. Each eight-digit yyyymmdd integer is
    ''' formatted with slashes and converted into the global Date values.
    ''' </summary>
    Private Sub subDate_get(ByVal intSouYyyyMm As Integer)

        With gobj日付管理
            'パラメータの設定
            .mint期首 = gint期首
            .mint締日 = gint締日
            .mintStart年月度 = intSouYyyyMm         '取得する月を渡す　 ***04/01/19
            .mintEnd年月度 = intSouYyyyMm           '取得する月を渡す　 ***04/01/19

            '定義
            Call .Fnc年月範囲取得()
            gdtmS_Date = Format(.mintStart月日付, "0000/00/00")
            gdtmE_Date = Format(.mintEnd月日付, "0000/00/00")

        End With


    End Sub

#End Region

    ''' <summary>
    ''' Passes the entered store range, as text, to the store helper so that it can fill gdtbMain
    ''' for the configured company.
    ''' </summary>
    Private Sub subMain_Table_Date_set()

        gobjTenpo.mintKAISYA = gintIni会社
        gobjTenpo.Fnc店舗をDataTableへ(gdtbMain, gFrmプリント範囲.txt店舗From.Text, gFrmプリント範囲.txt店舗To.Text)

    End Sub

    '前残高取得
    Private Sub sub前残高取得(ByVal intI As Integer)

        ' Every fetch follows the same pattern: reset the parameters of gFrm買掛売掛明細, set the store
        ' filter, set the supplier's period and code, choose grouping and output items, then run
        ' it modally through ShowDialog. The grouping by store (level 0) then supplier (level 1)
        ' yields rows carrying GTENPO, GSIIRE and TOT1_KURI.
        With gFrm買掛売掛明細
            .subPara_new()
            .gintDataTableNo = 1               '１：データテーブルへセット処理　２：単独処理
            .gintBaraType = 0
            ' The fetch window is shown modally but minimized, so the query runs without covering
            ' the dialog.
            .WindowState = FormWindowState.Minimized
            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "


            ' This must come after subPara_new, which resets the parameters, and before the period
            ' and supplier settings that follow.
            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True
            ' The period is the supplier's own range from gSiire_Item: the entered dates, or the
            ' closing-day range when the 締日 field is non-zero.
            .gPara基本(1).lngFrom = gSiire_Item(intI).intSime_DateS
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True
            ' From and To are the same code, so each fetch covers exactly one supplier.
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire


            .gPara基本(2).intGroup = 0
            .gPara基本(3).intGroup = 1
            .gPara取得(1).blnGetFlag = True      '読込対象項目
            .gPara取得(1).intTotal41 = 1
            .gPara取得(2).blnGetFlag = True      '読込対象項目
            .gPara取得(2).intTotal41 = 1

            .gPara取得(41).blnGetFlag = True      '年度累計額を合計は４１

            .gPara明細(1).blnGetFlag = True
            .ShowDialog()

            If .gblnCancel Then
                Call subErr_Syori()
                Exit Sub
            Else
                ' mdecRec_Cnt only marks that a fetch succeeded. It is not the number of rows
                ' returned. Once a fetch of this run has failed it stays 0.
                If mdecRec_Cnt <> 0 Then mdecRec_Cnt = 1
                Call sub前残取得処理_1()
            End If

        End With
    End Sub
    '前残データセット
    Private Sub sub前残取得処理_1()
        Dim RecordCnt As Integer = 0
        Dim dRow As DataRow

        With gFrm買掛売掛明細
            RecordCnt = .gudtOutTable_1.Rows.Count        '処理件数カウント
            If RecordCnt <> 0 Then
                For RecordCnt = 0 To RecordCnt - 1                      'テーブルカウント
                    dRow = .gudtOutTable_1.Rows(RecordCnt)

                    '前残データ
                    Call Sub前残データ_Set(dRow)

                Next
            End If
        End With

    End Sub

    '対象取得
    Private Sub sub伝票合計取得(ByVal intI As Integer)

        ' Same period, supplier and grouping as the carried-balance fetch. The selected detail
        ' items give the K_MEISAI_SIIRE, HENPIN, TAX, TKKEI and HARAI columns read by
        ' subMain_Update_伝票合計.
        With gFrm買掛売掛明細
            .subPara_new()
            .gintDataTableNo = 1               '１：データテーブルへセット処理　２：単独処理
            .gintBaraType = 0
            .gblnFrmDisp = True
            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "

            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gSiire_Item(intI).intSime_DateS
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire

            .gPara基本(2).intGroup = 0
            .gPara基本(3).intGroup = 1

            .gPara取得(3).blnGetFlag = True      '読込対象項目
            .gPara明細(2).blnGetFlag = True      '読込対象項目
            .gPara明細(3).blnGetFlag = True      '読込対象項目
            .gPara明細(4).blnGetFlag = True
            .gPara明細(6).blnGetFlag = True
            .gPara明細(13).blnGetFlag = True
            .gPara明細(14).blnGetFlag = True
            .gPara明細(28).blnGetFlag = True
            .gPara明細(22).blnGetFlag = True

            .ShowDialog()

            If .gblnCancel Then
                Call subErr_Syori()
                Exit Sub
            Else
                If mdecRec_Cnt <> 0 Then mdecRec_Cnt = 1
                Call sub伝票合計取得処理_1()
            End If

        End With
    End Sub
    '伝票合計取得処理
    Private Sub sub伝票合計取得処理_1()
        Dim RecordCnt As Integer = 0
        Dim dRow As DataRow

        With gFrm買掛売掛明細
            RecordCnt = .gudtOutTable_1.Rows.Count        '処理件数カウント
            If RecordCnt <> 0 Then
                For RecordCnt = 0 To RecordCnt - 1                      'テーブルカウント
                    dRow = .gudtOutTable_1.Rows(RecordCnt)

                    '伝票合計データ
                    Call Sub伝票合計データ_Set(dRow)

                Next
            End If
        End With

    End Sub

    '消費税毎データを取得
    Private Function fnc買掛税率別取得(ByVal intI As Integer) As Boolean
        ' Per-rate fetch, run only when multiple tax rates are on (gintMultipleTax 1). It groups
        ' more finely than the other fetches, down to rows carrying GDATE, GDENP, GSEQ and the
        ' rate and amount fields read by Sub税率別データ_Set. The Boolean result is False only when the
        ' fetch was cancelled.
        Dim drWork As DataRow
        Dim intTENPO, intSIIRE As Integer
        Dim intTaxKubn As Integer
        Dim intTaxComp As Integer
        Dim intSougaku As Integer
        Dim drSiire As Siiredata

        fnc買掛税率別取得 = True

        If gintMultipleTax <> 1 Then Exit Function

        With gFrm買掛売掛明細
            .subPara_new()
            .gintDataTableNo = 1               '１：データテーブルへセット処理　２：単独処理
            .gintBaraType = 0
            .gblnFrmDisp = True
            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "

            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gSiire_Item(intI).intSime_DateS
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire

            .gPara基本(2).intGroup = 0
            .gPara基本(3).intGroup = 1
            ' Adding grouping levels after store and supplier splits the result into the rows that
            ' the per-slip table is keyed on.
            .gPara基本(1).intGroup = 2
            .gPara基本(7).intGroup = 3
            .gPara基本(5).intGroup = 4
            .gPara基本(6).intGroup = 5
            .gPara基本(10).intGroup = 6

            .gPara取得(5).blnGetFlag = True      '読込対象項目

            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True
            .gPara明細(25).blnGetFlag = True
            .gPara明細(26).blnGetFlag = True
            .gPara明細(28).blnGetFlag = True
            .gPara明細(41).blnGetFlag = True
            .gPara明細(42).blnGetFlag = True

            .ShowDialog()

            If .gblnCancel Then
                Call subErr_Syori()
                fnc買掛税率別取得 = False
                Exit Function
            Else
                If mdecRec_Cnt <> 0 Then mdecRec_Cnt = 1
                For Each drWork In .gudtOutTable_1.Rows
                    intTENPO = drWork("GTENPO")
                    intSIIRE = drWork("GSIIRE")
                    intTaxKubn = 0
                    intTaxComp = 0
                    intSougaku = 0
                    ' The supplier's tax code, tax rounding and tax type come from gSiire_Item; a
                    ' supplier not in the list is treated as 0 for all three.
                    For Each drSiire In gSiire_Item
                        If intSIIRE = drSiire.intSiire Then
                            intTaxKubn = drSiire.intTaxKubn
                            intTaxComp = drSiire.intTaxComp
                            intSougaku = drSiire.intSOUGAKU
                            Exit For
                        End If
                    Next
                    ' Each row always goes to its own store, whatever the individual-store
                    ' setting, and additionally to 99999 when the all-store total is selected.
                    Call Sub税率別データ_Set(intTENPO, intSIIRE, intTaxKubn, intTaxComp, intSougaku, drWork)
                    If gblnTenpo_All = True Then
                        Call Sub税率別データ_Set(99999, intSIIRE, intTaxKubn, intTaxComp, intSougaku, drWork)
                    End If
                Next

            End If

        End With
    End Function

    ''' <summary>
    ''' Year-to-date fetch for one supplier: from the start of the fiscal year that holds the
    ''' supplier's period start, up to its period end. Its rows are added into the _Y columns.
    ''' </summary>
    Private Sub sub伝票年取得(ByVal intI As Integer)

        With gFrm買掛売掛明細
            .subPara_new()
            .gintDataTableNo = 1               '１：データテーブルへセット処理　２：単独処理
            .gintBaraType = 0
            .gblnFrmDisp = True

            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True


            '年開始を求める
            With gobj日付管理
                .mint期首 = gint期首
                .mint締日 = gint締日
                .mint週開始 = gintIni週開始曜日
                .mintStartDate = gSiire_Item(intI).intSime_DateS
                .mintEndDate = gSiire_Item(intI).intSime_DateS

                Call .Fnc日付範囲取得()
                Call .Fnc年月範囲取得()
                gFrm買掛売掛明細.gPara基本(1).lngFrom = .mintStart年日付
            End With

            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire

            .gPara基本(2).intGroup = 0
            .gPara基本(3).intGroup = 1

            .gPara取得(3).blnGetFlag = True      '読込対象項目
            .gPara明細(2).blnGetFlag = True      '読込対象項目
            .gPara明細(3).blnGetFlag = True      '読込対象項目
            .gPara明細(4).blnGetFlag = True
            .gPara明細(28).blnGetFlag = True
            .gPara明細(22).blnGetFlag = True
            .gPara明細(23).blnGetFlag = True
            .ShowDialog()

            If .gblnCancel Then
                Call subErr_Syori()
                Exit Sub
            Else
                If mdecRec_Cnt <> 0 Then mdecRec_Cnt = 1
                Call sub伝票年取得処理_1()
            End If

        End With
    End Sub
    '伝票年データセット
    Private Sub sub伝票年取得処理_1()
        Dim RecordCnt As Integer = 0
        Dim dRow As DataRow

        With gFrm買掛売掛明細
            RecordCnt = .gudtOutTable_1.Rows.Count        '処理件数カウント
            If RecordCnt <> 0 Then
                For RecordCnt = 0 To RecordCnt - 1                      'テーブルカウント
                    dRow = .gudtOutTable_1.Rows(RecordCnt)

                    '伝票年データ
                    Call Sub伝票年データ_Set(dRow)

                Next
            End If
        End With

    End Sub
    'エラー処理
    Private Sub subErr_Syori()
        ' Setting mdecRec_Cnt to zero suppresses every output for this key press, since later
        ' successful fetches only change it when it is already non-zero. The supplier loop still
        ' runs to its end.
        MsgBox("エラーが発生しましたので、処理を中止してください。")
        mdecRec_Cnt = 0
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
        End With

    End Sub

    ''' <summary>
    ''' Handles the function keys of the dialog. The output keys (F5 preview, F6 direct print, F7
    ''' PDF, F8 CSV) first run the conditions check, then the query, and produce output only when
    ''' mdecRec_Cnt is still above zero.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal e As System.Int32)
        ' A new print form is built for each key press and disposed after one ShowDialog.
        ' gintPrintType (1 preview, 2 direct print, 3 PDF) tells it which output to produce.
        Dim frmPRINT As New mFrmRptPrint

        Dim frmH0807TS_s As FrmH0807TS_設定

        With gFrmプリント範囲

            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e

                ' Opens the settings form modally and redraws the key captions afterwards.
                Case C_F設定    '設定
                    frmH0807TS_s = New FrmH0807TS_設定
                    frmH0807TS_s.ShowDialog()
                    frmH0807TS_s.Dispose()
                    frmH0807TS_s = Nothing
                    .CntFP.cntsubFP_Disp(1)


                Case C_F終了    '終了
                    ' The staff number entered in the dialog is copied back first, so FormClosed
                    ' saves the current value.
                    glngIni担当者 = .glngIni担当者

                    .Close()
                    ' Closing this form also ends the ShowDialog call in Shown, which then calls
                    ' Close again.
                    Me.Close()

                Case C_F印刷
                    If Fnc実行条件チェック() = True Then

                        Call sub問合せ実行処理()

                        ' When the query found nothing or a fetch failed, message 15 is shown on
                        ' the panel instead; after a failed fetch the query has already shown the
                        ' same message in a box.
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 1
                            frmPRINT.ShowDialog()
                            frmPRINT.Dispose()
                            frmPRINT = Nothing

                        Else
                            With gobjCommDB
                                If .FncGET_MSG(15, 15) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                Case C_F即印刷
                    If Fnc実行条件チェック() = True Then

                        Call sub問合せ実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                ' Messages 24 and 25 are set before and after printing, and
                                ' Refresh repaints the panel at once because the print dialog
                                ' blocks the UI thread.
                                If .FncGET_MSG(24, 24) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()

                            gintPrintType = 2
                            frmPRINT.ShowDialog()
                            frmPRINT.Dispose()
                            frmPRINT = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()
                        End If
                    End If

                Case C_FＰＤＦ
                    If Fnc実行条件チェック() = True Then

                        Call sub問合せ実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            ' The print form runs only if the PDF file step returned status 0.
                            ' Message 29 is set afterwards in either case, so it replaces the
                            ' status message that subPDFFile_Out left on the panel.
                            If subPDFFile_Out() = 0 Then
                                gintPrintType = 3
                                frmPRINT.ShowDialog()
                                frmPRINT.Dispose()
                                frmPRINT = Nothing
                            End If

                            With gobjCommDB
                                If .FncGET_MSG(29, 29) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case C_FＣＳＶ


                    If Fnc実行条件チェック() = True Then

                        'データ抽出
                        Call sub問合せ実行処理()

                        ' Writes the CSV from gdtbMain, which at this point is the filtered and
                        ' sorted table the query produced.
                        If mdecRec_Cnt > 0 Then

                            'ＣＳＶファイル書込み

                            Call subＣＳＶ書出処理()

                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If

            End Select
            ' The dialog's cancel flag is cleared after every key, whatever the branch.
            .mblnChk_Cancel = False

        End With

    End Sub

    ''' <summary>
    ''' Attached in Shown to the dialog's text-input event. It does nothing, so text entry triggers
    ''' no processing in this form.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As System.Int32)


    End Sub

#Region "yyコンポーネントより受けたコマンド実行条件チェック"

    ''' <summary>
    ''' Reads the store check boxes into gblnTenpo_Item and gblnTenpo_All, rejects a run with
    ''' neither selected (message 17), then loads the suppliers in the entered range and builds
    ''' gSiire_Item. It returns False when the range holds no supplier, the master read fails, or
    ''' the closing-day filter keeps none.
    ''' </summary>
    Private Function Fnc実行条件チェック() As Boolean
        'True = 条件ＯＫ
        'Flase = 条件ＮＧ

        Dim RecCo As Integer                                                        'レコードカウンター

        Dim intFrom As Integer                                                      '
        Dim intTo As Integer                                                        '

        ' The text is converted implicitly to Integer, so an empty or non-numeric supplier field
        ' raises a conversion exception.
        intFrom = gFrmプリント範囲.txt仕入先From.Text
        intTo = gFrmプリント範囲.txt仕入先To.Text

        Fnc実行条件チェック = True

        '-----------------------------------------------------------------------------
        With gFrmプリント範囲
            ' These two flags decide, for every later aggregation, whether records go to per-store
            ' rows, to the 99999 all-store row, or to both.
            gblnTenpo_Item = .chk1_1.Checked    '店舗毎スイッチ　True>店舗毎ｘFalse>店舗毎ｘ
            gblnTenpo_All = .chk1_2.Checked     '全店集計スイッチ　True>全店集計有ΩFalse>全店集計ｘ
            gblnItem = .chk2_1.Checked            '明細プリント　True=ΩFalse=ｘ

            If gblnTenpo_Item = False And gblnTenpo_All = False Then
                'データ明細とデータ合計スイッチの非選択チェック
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                Fnc実行条件チェック = False
            Else
                '対象仕入先範囲取得
                With gobjCommDB
                    If .FncGET_MSG(37, 37) = True Then   '対象データの抽出処理中です。しばらくお待ちください。
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                        gFrmプリント範囲.CntFP.Refresh()
                    End If
                End With

                With gobjSiire
                    .mintKAISYA = gintIni会社
                    ' dtbSiire receives one row per supplier in the range, with the code in the
                    ' SIIRE column.
                    If .FncSIIRE範囲_取得(dtbSiire, intFrom, intTo) Then
                        RecCo = dtbSiire.Rows.Count

                        ' An empty range shows no message here; the key handler simply skips
                        ' output.
                        If RecCo = 0 Then
                            mdecRec_Cnt = 0
                            Fnc実行条件チェック = False
                        Else
                            Call sub対象仕入先条件取得(RecCo)
                            If mdecRec_Cnt = 0 Then
                                Fnc実行条件チェック = False
                            End If
                        End If
                    Else
                        Fnc実行条件チェック = False
                    End If
                End With

                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            End If
        End With
    End Function
    ''' <summary>
    ''' Builds gSiire_Item with the period, tax attributes and name of each supplier. When the 締日
    ''' field is 0, every supplier is kept with the entered date range. Otherwise only suppliers for
    ''' which Fnc締日のチェック returns non-zero are kept, and each gets its own range from the matching
    ''' closing day. gSiire_Max and mdecRec_Cnt end up as the number kept, 0 if none.
    ''' </summary>
    Private Sub sub対象仕入先条件取得(ByVal intMax As Integer)


        Dim intnI As Integer                                                            'Loopｶｳﾝﾀｰ
        Dim ii As Integer                                                   '
        Dim ln締日 As Integer
        Dim intReport As Integer
        Dim intS As Integer
        Dim intE As Integer
        Dim drWork As DataRow                                                       'work

        intReport = gFrmプリント範囲.txtレポートFrom.Text
        ' Slashes are stripped from the dates and the text is converted implicitly to an
        ' eight-digit integer, the same yyyymmdd form used as the fetch range.
        intS = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
        intE = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")

        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = intMax
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        intnI = -1
        For ii = 0 To intMax - 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = ii
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            drWork = dtbSiire.Rows(ii)

            If intReport = 0 Then
                intnI = intnI + 1
                ' In this branch every supplier is kept, so ii and intnI move together and the
                ' array grows by one each pass.
                ReDim Preserve gSiire_Item(ii)
                gSiire_Item(intnI).intSiire = drWork("SIIRE")
                gSiire_Item(intnI).intSime_DateS = intS
                gSiire_Item(intnI).intSime_DateE = intE

                With gobjSiire
                    .sub_Clear_All()
                    .mudtSIIRE(0).mintKAISYA = gintIni会社
                    .mudtSIIRE(0).mintCD = drWork("SIIRE")
                    If .fnc仕入先_get Then
                        gSiire_Item(intnI).intSOUGAKU = .mudtSIIRE(0).mintSOUGAKU
                        gSiire_Item(intnI).intTaxKubn = .mudtSIIRE(0).mintTAXKUBN
                        gSiire_Item(intnI).intTaxComp = .mudtSIIRE(0).mintTAXCOMP
                        gSiire_Item(intnI).strNM = .mudtSIIRE(0).mstrNM
                        gSiire_Item(intnI).strKANA = .mudtSIIRE(0).mstrKANA
                    Else
                        ' When the master read fails, the tax fields are still copied from element
                        ' 0 as the clear left them; only the name and kana are set to empty.
                        gSiire_Item(intnI).intSOUGAKU = .mudtSIIRE(0).mintSOUGAKU
                        gSiire_Item(intnI).intTaxComp = .mudtSIIRE(0).mintTAXCOMP
                        gSiire_Item(intnI).intTaxKubn = .mudtSIIRE(0).mintTAXKUBN
                        gSiire_Item(intnI).strNM = String.Empty
                        gSiire_Item(intnI).strKANA = String.Empty
                    End If
                End With
            Else

                With gobjSiire

                    .sub_Clear_All()
                    .mudtSIIRE(0).mintKAISYA = gintIni会社
                    .mudtSIIRE(0).mintCD = drWork("SIIRE")
                    ' A non-zero result is passed on as the index into gobjSiire.mintSime_date.
                    ' sub範囲日付を取得する reads that array before the object is cleared and read again
                    ' below.
                    ln締日 = .Fnc締日のチェック(intReport)


                    If ln締日 <> 0 Then
                        intnI = intnI + 1
                        ReDim Preserve gSiire_Item(intnI)
                        gSiire_Item(intnI).intSiire = drWork("SIIRE")
                        '仕入先複数の場合、それぞれの範囲を取得する
                        Call sub範囲日付を取得する(ln締日, intnI)

                        .sub_Clear_All()
                        .mudtSIIRE(0).mintKAISYA = gintIni会社
                        .mudtSIIRE(0).mintCD = drWork("SIIRE")
                        If .fnc仕入先_get Then
                            gSiire_Item(intnI).intSOUGAKU = .mudtSIIRE(0).mintSOUGAKU
                            gSiire_Item(intnI).intTaxKubn = .mudtSIIRE(0).mintTAXKUBN
                            gSiire_Item(intnI).intTaxComp = .mudtSIIRE(0).mintTAXCOMP
                            gSiire_Item(intnI).strNM = .mudtSIIRE(0).mstrNM
                            gSiire_Item(intnI).strKANA = .mudtSIIRE(0).mstrKANA
                        Else
                            gSiire_Item(intnI).intSOUGAKU = .mudtSIIRE(0).mintSOUGAKU
                            gSiire_Item(intnI).intTaxComp = .mudtSIIRE(0).mintTAXCOMP
                            gSiire_Item(intnI).intTaxKubn = .mudtSIIRE(0).mintTAXKUBN
                            gSiire_Item(intnI).strNM = String.Empty
                            gSiire_Item(intnI).strKANA = String.Empty
                        End If
                    End If
                End With
            End If
        Next
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
        ' intnI starts at -1, so no kept supplier gives a count of 0 and the caller returns False.
        gSiire_Max = intnI + 1
        mdecRec_Cnt = gSiire_Max

    End Sub

    '締日区分は２の時、対象仕入先ごとの期間を取得する
    Private Sub sub範囲日付を取得する(ByVal intNo As Integer, ByVal intJ As Integer)

        Dim dtmE_Date As Date
        Dim Ms As Integer
        Dim int月日数 As Integer
        Dim ln年月 As Integer

        ' A month YYYYMM becomes YYYYMM00, so adding a closing day of 20 gives YYYYMM20 as the end
        ' date.
        ln年月 = CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", "")) * 100
        dtmE_Date = CDate(Format(CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", "")) * 100 + 1, "0000/00/00"))

        If gobjSiire.mintSime_date(intNo) = 99 Then
            int月日数 = Date.DaysInMonth(dtmE_Date.Year, dtmE_Date.Month)
            gSiire_Item(intJ).intSime_DateE = ln年月 + int月日数
        Else
            gSiire_Item(intJ).intSime_DateE = ln年月 + gobjSiire.mintSime_date(intNo)
        End If

        ' For a later slot, the start is the previous slot's day plus one. With closing days 10
        ' and 20, slot 2 gives the range YYYYMM11 to YYYYMM20.
        If intNo > 1 Then
            intNo = intNo - 1
            If gobjSiire.mintSime_date(intNo) = 99 Then
                int月日数 = Date.DaysInMonth(dtmE_Date.Year, dtmE_Date.Month)
                gSiire_Item(intJ).intSime_DateS = ln年月 + int月日数
            Else
                gSiire_Item(intJ).intSime_DateS = ln年月 + gobjSiire.mintSime_date(intNo) + 1
            End If
        Else
            ' For the first slot, the last non-zero slot from 6 down is used in the previous
            ' month. dtmE_Date holds the first day of the month; stepping back a month and adding
            ' the closing day gives the day after it. With a single closing day of 20, the start
            ' is the 21st of the previous month and the end the 20th of the entered month.
            For Ms = 6 To 1 Step -1
                If gobjSiire.mintSime_date(Ms) <> 0 Then
                    intNo = Ms
                    dtmE_Date = dtmE_Date.AddMonths(-1)
                    If gobjSiire.mintSime_date(intNo) = 99 Then
                        int月日数 = Date.DaysInMonth(dtmE_Date.Year, dtmE_Date.Month)
                        gSiire_Item(intJ).intSime_DateS = Format(dtmE_Date.AddDays(int月日数), "yyyyMMdd")
                    Else
                        gSiire_Item(intJ).intSime_DateS = Format(dtmE_Date.AddDays(gobjSiire.mintSime_date(intNo)), "yyyyMMdd")
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Sets the store filter shared by every fetch, and only when the store item is in use. A
    ''' processing-store setting of 99999 means the entered range applies, and a range of 0 to 99999
    ''' or more drops the filter. Any other setting fixes the filter to that one store.
    ''' </summary>
    Private Sub sub買掛売掛明細_共通項目作成()

        With gFrm買掛売掛明細

            'ヒントコメントの設定
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "
            '指定がされていなければ、店舗範囲に設定されたものとする

            '処理店舗指定
            If gudt項目Data(C_店舗).mintFlag = 1 Then
                If gintIni処理店舗 = 99999 Then

                    ' With the full range the WHERE flag is turned off, so the query runs with no
                    ' store condition.
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(2).blnWhereFlag = False
                    Else
                        .gPara基本(2).blnWhereFlag = True
                        .gPara基本(2).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                        .gPara基本(2).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                    End If

                Else
                    .gPara基本(2).blnWhereFlag = True
                    .gPara基本(2).lngFrom = gintIni処理店舗
                    .gPara基本(2).lngTo = gintIni処理店舗
                End If
            End If


        End With

    End Sub
    'PDFファイルへ出力処理開始 ( END )
    Private Function subPDFFile_Out() As Integer

        ' Uses the CSV path members of gobjCommDB for the PDF file as well: the title, the initial
        ' PDF path (the last-used path is not consulted), the name "<title>_<program id>.PDF" and
        ' a PDF filter. It shows message 29, 21, 23 or 20 for status 0, 1, 2 or any other value,
        ' and returns the status, so the caller prints only on 0.
        Dim intCSV_Write_Status As Integer
        intCSV_Write_Status = 0

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"   ' ***03/04/17

        'パスの取得
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH  ' ***04/03/08

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"     ' ***04/03/08

        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"                 ' ***04/01/22
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"                                 ' ***04/01/22

        gobjCommDB.pfcCSV_Write_Main()
        intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        Select Case intCSV_Write_Status

            Case 0
                With gobjCommDB

                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If

                End With

                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If

                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With

            Case 2

                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If

                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With


            Case Else
                With gobjCommDB

                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
        End Select

        Return intCSV_Write_Status


    End Function


End Class
