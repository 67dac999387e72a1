Imports System.Diagnostics
Imports Oracle.DataAccess.Client
Imports cls共通処理
Imports H0807TS

''' <summary>ジョブ毎のテスト（プログラムを起動してキーで操作する）</summary>
Public Class ジョブ
    ''' <summary>
    ''' Each test runs on a new instance, so the constructor reloads the fixed data set before every
    ''' test.
    ''' </summary>
    Public Sub New()
        subテストデータ()
    End Sub

    <Fact> Public Sub 起動_画面定義ファイルを書き次回は読む()
        ' sub起動 deletes the definition file first, so this launch writes the defaults; 00001 is
        ' the 担当者 code padded to five digits.
        sub起動("", Sub(dlg)
                      Assert.Equal("買 掛 管 理 表", dlg.CntHP.mcntHP_NAME(0))
                      Assert.Equal("00001", dlg.CntHP.mcntHP_NAME(8))
                      Assert.Equal(4, gint期首)
                      Assert.Equal("0", dlg.txt仕入先From.Text)
                      Assert.Equal("999999", dlg.txt仕入先To.Text)
                  End Sub)
        Dim strDef As String = File.ReadAllText(gstrDef, SJIS)
        Assert.Contains("仕　　入　　先,繰越残高", strDef)
        ' The supplier range is kept as 13-digit zero-padded codes, so 0000000000777 must show as
        ' 777 in txt仕入先To.
        File.WriteAllText(gstrDef, strDef.Replace("買 掛 管 理 表", "買掛テスト").Replace("0000000999999,0000000006", "0000000000777,0000000006"), SJIS)
        ' blnDefKeep keeps the edited file, which shows that the second launch reads the
        ' definition rather than rewriting it.
        sub起動("", Sub(dlg)
                      Assert.Equal("買掛テスト", dlg.CntHP.mcntHP_NAME(0))
                      Assert.Equal("777", dlg.txt仕入先To.Text)
                  End Sub, True)
    End Sub

    <Fact> Public Sub 起動_データベースがない時は終了する()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "h0807ts_nodb")
        Directory.CreateDirectory(strDir & "/INI")
        For Each strFile As String In Directory.GetFiles(gstrDir, "*.dll").Concat({gstrDir & "H0807TS.exe"})
            File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)), True)
        Next
        ' 初期設定.orig exists only once sub起動 has run, which the first test of this class does under
        ' the runner's declaration order.
        File.WriteAllText(strDir & "/INI/初期設定.xml", File.ReadAllText(gstrDir & "INI/初期設定.orig", SJIS).Replace("/h0807ts<", "/nosuchdb<"), SJIS)
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", "H0807TS.exe") With {.WorkingDirectory = strDir, .UseShellExecute = False})
        Threading.Thread.Sleep(8000)
        Assert.False(p.HasExited)       'メッセージを表示して待つ
        ' xdotool sends Return to the waiting box, and the program must then exit within 10
        ' seconds instead of running on without a database.
        Process.Start("xdotool", "key Return").WaitForExit()
        Assert.True(p.WaitForExit(10000))
    End Sub

    <Fact> Public Sub コマンドライン_引数1は取引有のみ_なしは期間指定()
        ' An empty argument leaves rbn2_1 off and sets mblnchkNm6_Chk of radio entry 2 instead.
        sub起動("1", Sub(dlg) Assert.True(dlg.rbn2_1.Checked))
        sub起動("", Sub(dlg)
                      Assert.False(dlg.rbn2_1.Checked)
                      Assert.True(dlg.gudtラジオボックス項目Data(2).mblnchkNm6_Chk)
                  End Sub)
    End Sub

    <Fact> Public Sub F5_表示はプレビューに店舗と仕入先毎の行()
        ' Cleared first so the asserts see only text captured from this run's preview.
        gstr帳票 = Nothing
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       sub押す(dlg, Keys.F5)
                   End Sub)
        Assert.Contains("店舗 1 本店", gstr帳票)
        Assert.Contains("店舗合計", gstr帳票)
        ' 30,705 is C商店's balance: carry-over 12,000 (KAIZAN 1,000 plus April's 11,000) plus
        ' June's taxed purchases of 18,705, with no payment.
        Assert.Contains("30,705", gstr帳票)
        Assert.Contains("(1,000)", gstr帳票)
        ' C商店's 17,005 at 10% is 1,700.5, shown as 1,700.
        Assert.Contains("税率 10%  対象額 17,005  消費税 1,700", gstr帳票)
    End Sub

    <Fact> Public Sub F6_即印字は画面定義のプリンターか初期設定のプリンターへ()
        Dim strSpool As String = gstrDir & "spool"
        ' Emptied first so Assert.Single counts only the PDF this F6 spooled.
        If Directory.Exists(strSpool) Then Directory.Delete(strSpool, True)
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       sub押す(dlg, Keys.F6)
                       Assert.Equal("印刷が終了しました。", dlg.CntFP.mcntFPstrMsg)
                   End Sub)
        Assert.Single(Directory.GetFiles(strSpool, "事務所プリンター_*.pdf"))
    End Sub

    <Fact> Public Sub F7_ＰＤＦは指定のファイルへ_取消は書かない()
        ' Now.Ticks makes the name unique, so a PDF left by an earlier run cannot satisfy the
        ' final check.
        Dim strPdf As String = gstrDir & "out/f7_" & Now.Ticks & ".pdf"
        Directory.CreateDirectory(gstrDir & "out")
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       sub予約(fncファイル指定(strPdf))
                       sub押す(dlg, Keys.F7)
                       Assert.Equal("ＰＤＦ出力が終了しました。", dlg.CntFP.mcntFPstrMsg)
                       ' Cancelling the save dialog still reports the finished message.
                       sub予約(fncファイル指定(Nothing))
                       sub押す(dlg, Keys.F7)
                       Assert.Equal("ＰＤＦ出力が終了しました。", dlg.CntFP.mcntFPstrMsg)
                   End Sub)
        Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & strPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strText As String = p.StandardOutput.ReadToEnd()
        Assert.Contains("C商店", strText)
        Assert.Contains("30,705", strText)
        ' GetFiles returns paths with the platform separator, so strPdf's slashes are converted
        ' before comparing.
        Assert.Single(Directory.GetFiles(gstrDir & "out", "f7_*.pdf").Where(Function(f) f = strPdf.Replace("/", Path.DirectorySeparatorChar)))
    End Sub

    <Fact> Public Sub F8_ＣＳＶはShift_JISで行を書き_フォルダーを覚える()
        Dim strCsv As String = gstrDir & "out/f8.csv"
        Directory.CreateDirectory(gstrDir & "out")
        File.Delete(strCsv)
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       ' A .txt name is rejected with a message, and no such file may exist
                       ' afterwards.
                       sub予約(fncファイル指定(gstrDir & "out/f8.txt"))
                       sub押す(dlg, Keys.F8)
                       Assert.Equal("ファイル名が正しくありません。", dlg.CntFP.mcntFPstrMsg)
                       sub予約(fncファイル指定(Nothing))
                       sub押す(dlg, Keys.F8)
                       Assert.Equal("ファイルの指定を取り消しました。", dlg.CntFP.mcntFPstrMsg)
                       sub予約(fncファイル指定(strCsv))
                       sub押す(dlg, Keys.F8)
                       Assert.Equal("ＣＳＶ出力が終了しました。", dlg.CntFP.mcntFPstrMsg)
                   End Sub)
        ' The file is read back in Shift_JIS: a title, a blank line, the header, then one row per
        ' store and supplier, each ending in a comma.
        Dim strLines() As String = File.ReadAllLines(strCsv, SJIS)
        Assert.Equal({"買掛管理表(H0807TS)", "",
                      "店舗,店舗名称,仕　　入　　先,,繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,",
                      "1,本店,10,C商店,12000,0,17005,1700,18705,30705,27005,2700,29705,",
                      "1,本店,20,B商店,7400,0,10000,(1000),11000,18400,10000,1000,11000,"}, strLines.Take(5))
        ' The last row is A商店's store total with a blank store code: 2,502 = 1,001 + 1,001 at
        ' store 1 plus 500 at store 2, and tax 240 = 100 + 100 + 40.
        Assert.Equal(",店舗合計,30,A商店,0,0,2502,240,2742,2742,2502,240,2742,", strLines.Last)
        Assert.False(File.Exists(gstrDir & "out/f8.txt"))
        ' The folder of the last CSV is stored as a full path in 初期設定.xml.
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & Path.GetFullPath(gstrDir & "out"), File.ReadAllText(gstrDir & "INI/初期設定.xml", SJIS))
    End Sub

    <Fact> Public Sub ShiftF5_設定はプリンターを画面定義へ保存し即印字に使う()
        Dim strSpool As String = gstrDir & "spool"
        If Directory.Exists(strSpool) Then Directory.Delete(strSpool, True)
        sub起動("1", Sub(dlg)
                       sub予約(fnc入力確定("テストプリンター"))
                       ' Shift+F5 opens an input box that the queued handler fills; the name then
                       ' shows at index 11 of the header and names the F6 spool file.
                       sub押す(dlg, Keys.F5 Or Keys.Shift)
                       Assert.Equal("テストプリンター", dlg.CntHP.mcntHP_NAME(11))
                       sub範囲(dlg)
                       sub押す(dlg, Keys.F6)
                   End Sub)
        Assert.Contains("<Xmlプリンター>テストプリンター</Xmlプリンター>", File.ReadAllText(gstrDef, SJIS))
        Assert.Single(Directory.GetFiles(strSpool, "テストプリンター_*.pdf"))
    End Sub

    <Fact> Public Sub ShiftF1_担当者を変えると終了時に保存する()
        sub起動("", Sub(dlg)
                      ' The queued handler answers the 担当者 input box; the padded value 00123 must
                      ' be in 初期設定.xml after the program ends.
                      sub予約(fnc入力確定("123"))
                      sub押す(dlg, Keys.F1 Or Keys.Shift)
                      Assert.Equal("00123", dlg.CntHP.mcntHP_NAME(8))
                  End Sub)
        Assert.Contains("<Xml担当者>00123</Xml担当者>", File.ReadAllText(gstrDir & "INI/初期設定.xml", SJIS))
    End Sub

    <Fact> Public Sub F3_中止は初期値に戻し先頭の項目へ()
        sub起動("", Sub(dlg)
                      dlg.txt仕入先From.Text = "55"
                      dlg.txt日付From.Text = "2001/01/01"
                      ' F3 must restore the defaults of edited fields, with the date default being
                      ' the first of the current month, and focus the first item.
                      sub押す(dlg, Keys.F3)
                      Assert.Equal("0", dlg.txt仕入先From.Text)
                      Assert.Equal(Format(Today, "yyyy/MM") & "/01", dlg.txt日付From.Text)
                      Assert.Same(dlg.txt店舗From, dlg.ActiveControl)
                  End Sub)
    End Sub

    <Fact> Public Sub F1_終了は接続を閉じて設定を保存する()
        sub起動("", Sub(dlg)
                      ' Set directly, so F1 alone must save it padded to five digits, close the
                      ' shared connection and release gobjCommDB.
                      dlg.glngIni担当者 = 42
                      sub押す(dlg, Keys.F1)
                  End Sub)
        Assert.Equal(ConnectionState.Closed, mcnnMate.State)
        Assert.Null(gobjCommDB)
        Assert.Contains("<Xml担当者>00042</Xml担当者>", File.ReadAllText(gstrDir & "INI/初期設定.xml", SJIS))
    End Sub
End Class
