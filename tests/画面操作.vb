Imports System.Reflection
Imports Oracle.DataAccess.Client
Imports cls共通処理
Imports Frmプリント範囲

''' <summary>テスト用: データの準備、プログラムの起動、キー操作とモーダル画面への応答</summary>
Public Module 画面操作
    Public ReadOnly gstrDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly gstrDef As String = gstrDir & "INI/H0807TS_買掛管理表.xml"
    Public ReadOnly SJIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Public gstrMsgBox As New List(Of String)                    '表示されたメッセージボックス
    Public gstr帳票 As String                                    '最後に閉じたプレビューの文字
    ''' <summary>
    ''' Each handler returns True once it has dealt with a form and is then dequeued; False leaves
    ''' it waiting for a later form.
    ''' </summary>
    Private mqueHandler As New Queue(Of Func(Of Form, Boolean))   'モーダル画面への応答（順に）
    ''' <summary>
    ''' Stops subモーダル応答 from re-entering when a click inside it lets the timer tick again.
    ''' </summary>
    Private mblnBusy As Boolean

    ''' <summary>テストデータ（2025年、会社1、期首4月・月末締め）</summary>
    Public Sub subテストデータ(Optional ByVal strAdd As String = "")
        ' One batch empties all six tables and reloads them; strAdd is appended after the last
        ' statement, so extra SQL runs in the same command.
        Dim strSQL As String = "DELETE FROM SYSTM; DELETE FROM TENPO; DELETE FROM SIIRE; DELETE FROM TAXMF; DELETE FROM SITZM; DELETE FROM KAIZAN;
INSERT INTO SYSTM VALUES (1, 4, 99);
INSERT INTO TENPO VALUES (1, 1, '本店'), (1, 2, '支店');
INSERT INTO SIIRE VALUES (1, 10, 'C商店', 'C', 0, 0, 0, 20, 0, 0, 0, 0, 0), (1, 20, 'B商店', 'B', 1, 0, 1, 99, 0, 0, 0, 0, 0),
 (1, 30, 'A商店', 'A', 0, 1, 2, 10, 20, 99, 0, 0, 0), (1, 40, 'D商店', 'D', 0, 0, 0, 99, 0, 0, 0, 0, 0);
INSERT INTO TAXMF VALUES (1, 20190101, 8), (1, 20191001, 10), (2, 20191001, 8);
INSERT INTO KAIZAN VALUES (1, 10, 1000), (2, 10, 500), (1, 20, 2000);
INSERT INTO SITZM VALUES (1, 10, 20250405, 1, 1, 10000, 0, 1000, 10000, 0, 1, 10, 11000, 10000),
 (1, 10, 20250610, 2, 1, 20005, 0, 2000, 20005, 0, 1, 0, 22005, 20005), (1, 10, 20250615, 3, 1, 0, -3000, -300, -3000, 0, 1, 10, -3300, -3000),
 (2, 10, 20250620, 4, 1, 0, 0, 0, 0, 5000, 0, 0, 0, 0), (1, 20, 20250612, 5, 1, 11000, 0, 0, 10000, 0, 1, 10, 11000, 10000),
 (1, 20, 20250101, 6, 1, 5400, 0, 0, 5000, 0, 2, 8, 5400, 5000), (1, 30, 20250611, 7, 1, 1001, 0, 100, 1001, 0, 1, 10, 1101, 1001),
 (1, 30, 20250611, 7, 2, 1001, 0, 100, 1001, 0, 1, 10, 1101, 1001), (2, 30, 20250625, 8, 1, 500, 0, 40, 500, 0, 2, 8, 540, 500);" & strAdd
        Using cnn As OracleConnection = fnc接続()
            Call New OracleCommand(strSQL, cnn).ExecuteNonQuery()
        End Using
    End Sub

    Public Function fnc接続() As OracleConnection
        Dim strXml As String = File.ReadAllText(gstrDir & "INI/初期設定.xml", SJIS)
        Dim cnn As New OracleConnection(System.Text.RegularExpressions.Regex.Match(strXml, "<Xmlオラクル>(.*)</Xmlオラクル>").Groups(1).Value)
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>プログラムを起動し、プリント範囲画面が出たら操作を行う（最後は F1 で終了）</summary>
    Public Sub sub起動(ByVal strCommand As String, ByVal subStep As Action(Of mFrmプリント範囲), Optional ByVal blnDefKeep As Boolean = False)
        Dim exStep As Exception = Nothing
        ' The first call saves a pristine copy as 初期設定.orig, and every later call restores it, so
        ' settings that one launch saves (担当者, CSV folder) never reach the next.
        If File.Exists(gstrDir & "INI/初期設定.orig") Then
            File.Copy(gstrDir & "INI/初期設定.orig", gstrDir & "INI/初期設定.xml", True)
        Else
            File.Copy(gstrDir & "INI/初期設定.xml", gstrDir & "INI/初期設定.orig")
        End If
        ' Without the file the program writes its defaults; blnDefKeep preserves a file the test
        ' has just edited.
        If Not blnDefKeep Then File.Delete(gstrDef)
        ' The program's globals outlive a launch within this process, so the shared objects and
        ' forms are recreated before each start.
        gobjCommDB = New clsCommDB.mclsCommDB : gobjTenpo = New clsTENPO.mclsTENPO : gobjBumon = New clsBUMON.mclsBUMON
        gobjSiire = New clsSIIRE.mclsSIIRE : gobjSyohn = New clsSYOHN.mclsSYOHN : gobjSname = New clsSNAME.mclsSNAME
        gobjSystm = New clsSYSTM.mclsSYSTM : gobjTaxMF = New clsTAXMF.mclsTAXMF : gFrmMs_Get = New frmMASTER_GET.mFrmMs_Get
        gFrm買掛売掛明細 = New Frm買掛売掛明細.mFrm買掛売掛明細 : gFrmプリント範囲 = New mFrmプリント範囲
        gstrMsgBox.Clear() : mqueHandler.Clear()
        Array.Clear(gudtチェックボックス項目Data, 0, 4) : Array.Clear(gudtラジオボックス項目Data, 0, 4)     '前回の起動の選択を残さない
        ' A new gdtbMain makes sure fnc行 sees only rows from this launch.
        H0807TS.gdtbMain = New DataTable
        Dim frmHost As New H0807TS.mFrmH0807TS
        Dim dlg As mFrmプリント範囲 = gFrmプリント範囲
        ' Stands in for the command-line argument and is set when the host form loads.
        AddHandler frmHost.Load, Sub() gudtCommandData(1).mstrCommand = strCommand
        ' BeginInvoke runs the step after Shown returns; its exception is kept in exStep because
        ' one thrown inside the message loop would not reach the caller.
        AddHandler dlg.Shown, Sub() dlg.BeginInvoke(Sub()
                                                        Try
                                                            subStep(dlg)
                                                        Catch ex As Exception
                                                            exStep = ex
                                                        End Try
                                                        ' F1 ends the program if the step left the dialog
                                                        ' open, which lets Application.Run return.
                                                        If dlg.Visible Then sub押す(dlg, Keys.F1)
                                                    End Sub)
        ' The WinForms timer ticks on the UI thread every 100 ms, also inside a modal dialog's own
        ' loop, so subモーダル応答 can answer that dialog.
        Using tmr As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler tmr.Tick, AddressOf subモーダル応答
            Application.Run(frmHost)
        End Using
        If exStep IsNot Nothing Then Throw New Exception("操作中の失敗", exStep)
    End Sub

    ''' <summary>日付範囲（締日 0）と店舗別の指定</summary>
    Public Sub sub範囲(ByVal dlg As mFrmプリント範囲, Optional ByVal blnTenpo As Boolean = True)
        ' blnTenpo sets chk1_1, which adds per-store rows next to the 99999 store totals.
        dlg.txt日付From.Text = "2025/06/01"
        dlg.txt日付To.Text = "2025/06/30"
        dlg.chk1_1.Checked = blnTenpo
    End Sub

    ''' <summary>gdtbMain の行（繰越,支払,仕入,税,税込,残高,累計仕入,累計税,累計税込）</summary>
    Public Function fnc行(ByVal intTenpo As Integer, ByVal intSiire As Integer) As String
        ' Find needs gdtbMain's primary key of store and supplier; store 99999 holds the
        ' store-total rows, and a missing pair gives Nothing.
        Dim dr As DataRow = H0807TS.gdtbMain.Rows.Find({intTenpo, intSiire})
        If dr Is Nothing Then Return Nothing
        ' Values are formatted with "0", so C商店 at store 1 gives
        ' 12000,0,17005,1700,18705,30705,27005,2700,29705.
        Return String.Join(",", {"ZENZAN", "HARAI", "SIIRE", "TAX", "SIIRE_S", "ZAN", "SIIRE_Y", "TAX_Y", "SIIRE_S_Y"}.Select(Function(c) CDec(dr(c)).ToString("0")))
    End Function

    ''' <summary>キーを押す（Shift+F5 は Keys.F5 Or Keys.Shift）</summary>
    Public Sub sub押す(ByVal frm As Form, ByVal key As Keys)
        ' OnKeyDown is protected, so reflection calls it; this raises the form's KeyDown handling
        ' directly, regardless of focus and without the message queue.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>次に開くモーダル画面への応答を予約する</summary>
    Public Sub sub予約(ByVal fnc As Func(Of Form, Boolean))
        mqueHandler.Enqueue(fnc)
    End Sub

    ''' <summary>ファイル保存画面にファイル名を入れて保存（Nothing なら取消）</summary>
    Public Function fncファイル指定(ByVal strFile As String) As Func(Of Form, Boolean)
        Return Function(f)
                   ' Returns False for other forms, so the handler stays queued until the file
                   ' dialog appears.
                   If Not f.GetType.Name.Contains("DialogForm") Then Return False
                   Dim lst As List(Of Control) = fnc全部品(f)
                   If strFile Is Nothing Then
                       ' Buttons are matched by caption, so this depends on the dialog showing
                       ' Save and Cancel.
                       lst.OfType(Of Button).First(Function(b) b.Text.Contains("Cancel")).PerformClick()
                   Else
                       ' The name box is the first control whose exact type is ComboBox with
                       ' DropDown style, which skips derived combo types.
                       lst.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                       lst.OfType(Of Button).First(Function(b) b.Text.Contains("Save")).PerformClick()
                   End If
                   Return True
               End Function
    End Function

    ''' <summary>入力画面の最初の入力欄に文字を入れて確定</summary>
    Public Function fnc入力確定(ByVal strText As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim lst As List(Of Control) = fnc全部品(f)
                   ' Controls come depth first, so this is the first input in control order; a
                   ' form without one keeps the handler queued.
                   Dim ctl As Control = lst.FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox)
                   If ctl Is Nothing Then Return False
                   ctl.Text = strText
                   lst.OfType(Of Button).First(Function(b) b.DialogResult = DialogResult.OK OrElse b.Text = "OK").PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Collects every descendant depth first, each parent before its children.
    ''' </summary>
    Private Function fnc全部品(ByVal ctl As Control) As List(Of Control)
        Dim lst As New List(Of Control)
        For Each c As Control In ctl.Controls
            lst.Add(c)
            lst.AddRange(fnc全部品(c))
        Next
        Return lst
    End Function

    Private Sub subモーダル応答(ByVal sender As Object, ByVal e As EventArgs)
        If mblnBusy Then Exit Sub
        mblnBusy = True
        Try
            ' The forms are copied to a list because closing a form changes Application.OpenForms
            ' during the loop.
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                If Not f.Visible OrElse Not f.Modal Then Continue For
                ' Each message box is recorded from its private msgbox_text field and then closed,
                ' so none can block a test.
                If f.GetType.Name = "MessageBoxForm" Then
                    gstrMsgBox.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                    f.Close()
                ElseIf TypeOf f Is H0807TS.mFrmRptPrint AndAlso gintPrintType = 1 Then
                    Dim vw As GrapeCity.ActiveReports.Viewer = fnc全部品(f).OfType(Of GrapeCity.ActiveReports.Viewer).First
                    gstr帳票 = String.Join(vbLf, vw.Document.Pages.SelectMany(Function(p) p.Items).Select(Function(t) t.Text))
                    f.Close()
                ElseIf mqueHandler.Count > 0 AndAlso Not (TypeOf f Is mFrmプリント範囲) AndAlso Not (TypeOf f Is Frm買掛売掛明細.mFrm買掛売掛明細) Then
                    If mqueHandler.Peek()(f) Then mqueHandler.Dequeue()
                End If
            Next
        Finally
            mblnBusy = False
        End Try
    End Sub
End Module
