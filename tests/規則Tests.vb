Imports Oracle.DataAccess.Client
Imports cls共通処理
Imports H0807TS

''' <summary>ジョブが拠る規則（集計、締日の期間、税率別、日付管理、抽出、定義、エラー）</summary>
Public Class 規則
    ''' <summary>
    ''' Every test runs on a new instance, so this reloads the fixed data before each one.
    ''' </summary>
    Public Sub New()
        subテストデータ()
    End Sub

    <Fact> Public Sub 集計_税抜と税込の仕入先_店舗別と店舗合計()
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       sub押す(dlg, Keys.F5)
                       ' C商店 at store 1: the carry-over of 12,000 is KAIZAN 1,000 plus the April
                       ' purchase of 11,000, and the balance 30,705 = 12,000 − 0 + 18,705.
                       Assert.Equal("12000,0,17005,1700,18705,30705,27005,2700,29705", fnc行(1, 10))
                       ' Store 2 carries 500 over and pays 5,000, leaving 500 − 5,000 = −4,500.
                       Assert.Equal("500,5000,0,0,0,-4500,0,0,0", fnc行(2, 10))
                       ' Row 99999 adds both stores: 12,500 carried over and 30,705 − 4,500 =
                       ' 26,205.
                       Assert.Equal("12500,5000,17005,1700,18705,26205,27005,2700,29705", fnc行(99999, 10))
                       Assert.Equal("7400,0,10000,1000,11000,18400,10000,1000,11000", fnc行(1, 20))
                       Assert.Equal("0,0,2502,240,2742,2742,2502,240,2742", fnc行(99999, 30))
                       Assert.Null(fnc行(1, 40))
                       sub範囲(dlg, False)
                       sub押す(dlg, Keys.F5)
                       Assert.Null(fnc行(1, 10))
                       Assert.NotNull(fnc行(99999, 10))
                   End Sub)
    End Sub

    <Fact> Public Sub 集計_全ては動きのない仕入先も出し_仕入先名順に並べる()
        ' The added zero KAIZAN balance gives D商店 a record, which the full listing must still show
        ' with all zeros.
        subテストデータ("INSERT INTO KAIZAN VALUES (1, 40, 0);")
        sub起動("", Sub(dlg)
                      sub範囲(dlg, False)
                      dlg.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of RadioButton)).First(Function(r) r.Text.StartsWith("仕入先名")).Checked = True
                      sub押す(dlg, Keys.F5)
                      ' Sorting by name gives A商店, B商店, C商店, D商店, that is codes 30, 20, 10, 40.
                      Assert.Equal({30, 20, 10, 40}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("SIIRECD"))))
                      Assert.Equal("0,0,0,0,0,0,0,0,0", fnc行(99999, 40))
                  End Sub)
    End Sub

    <Fact> Public Sub 締日_初めの締日は前月から_後の締日は前の締日の翌日から()
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       dlg.txt年月From.Text = "2025/06"
                       dlg.txtレポートFrom.Text = "20"
                       sub押す(dlg, Keys.F5)
                       ' For closing day 20, C商店, whose only closing day is 20, starts the day
                       ' after May's closing, 20250521; A商店, which closes on the 10th, the 20th
                       ' and month end, starts the day after its 10th.
                       Assert.Equal({"10:20250521-20250620", "30:20250611-20250620"}, gSiire_Item.Take(gSiire_Max).Select(Function(s) s.intSiire & ":" & s.intSime_DateS & "-" & s.intSime_DateE))
                       Assert.Equal("12000,0,17005,1700,18705,30705,27005,2700,29705", fnc行(1, 10))
                       Assert.Equal("500,5000,0,0,0,-4500,0,0,0", fnc行(2, 10))
                       Assert.Null(fnc行(2, 30))
                       dlg.txtレポートFrom.Text = "99"
                       sub押す(dlg, Keys.F5)
                       ' Day 99 is month end: B商店 and D商店 take all of June, and A商店 starts after
                       ' its closing on the 20th.
                       Assert.Equal({"20:20250601-20250630", "30:20250621-20250630", "40:20250601-20250630"}, gSiire_Item.Take(gSiire_Max).Select(Function(s) s.intSiire & ":" & s.intSime_DateS & "-" & s.intSime_DateE))
                   End Sub)
    End Sub

    <Fact> Public Sub 税率別_税率0はマスターから_明細毎と店舗合計で計算する()
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       sub押す(dlg, Keys.F5)
                       Dim fnc As Func(Of Integer, Integer, Integer, String) = Function(t, s, r)
                                                                                    Dim dr As DataRow = gdtbTaxDataTable.Rows.Find({t, s, r})
                                                                                    Return If(dr Is Nothing, Nothing, String.Join(",", {"STaxedAmount", "UTaxedAmount", "STax", "UTax"}.Select(Function(c) CDec(dr(c)).ToString("0"))))
                                                                                End Function
                       ' The 20250610 line has rate 0, yet all 17,005 lands under 10, so rate 0
                       ' resolves through TAXMF; C商店's tax is computed only on the store total,
                       ' with 1,700.5 truncated to 1,700.
                       Assert.Equal("17005,0,0,0", fnc(1, 10, 10))
                       Assert.Null(fnc(1, 10, 0))
                       Assert.Equal("17005,0,1700,0", fnc(99999, 10, 10))
                       ' B商店's 11,000 sits in the tax-included column, with tax 11,000 × 10/110 =
                       ' 1,000.
                       Assert.Equal("0,11000,0,1000", fnc(1, 20, 10))
                       ' A商店 is taxed per line: each 1,001 × 10% = 100.1 rounds up to 101, giving
                       ' 202 rather than the stored 100 + 100.
                       Assert.Equal("2002,0,202,0", fnc(1, 30, 10))
                       Assert.Equal("2002,0,202,0", fnc(99999, 30, 10))
                       Assert.Equal("500,0,40,0", fnc(99999, 30, 8))
                   End Sub)
    End Sub

    <Fact> Public Sub 税率別_端数処理は切捨て_四捨五入_切上げ()
        Dim tax As New cls共通.mclsTAX
        ' The last argument selects rounding: 0 truncates (1,109.9 → 1,109), 1 rounds to nearest
        ' (1,105.5 → 1,106, 1,104.4 → 1,104), and 2 rounds up away from zero (1,101.1 → 1,102,
        ' −1,101.1 → −1,102).
        Assert.Equal(1109D, tax.GetPriceWithTax(1009, 10, 0, 0))
        Assert.Equal(1106D, tax.GetPriceWithTax(1005, 10, 0, 1))
        Assert.Equal(1104D, tax.GetPriceWithTax(1004, 10, 0, 1))
        Assert.Equal(1102D, tax.GetPriceWithTax(1001, 10, 0, 2))
        Assert.Equal(-1102D, tax.GetPriceWithTax(-1001, 10, 0, 2))
        ' Removing tax rounds the tax part, 1,105 × 10/110 = 100.45: truncated or rounded to 100
        ' it leaves 1,005, and rounded up to 101 it leaves 1,004.
        Assert.Equal(1005D, tax.GetPriceWithoutTax(1105, 10, 0, 0))
        Assert.Equal(1005D, tax.GetPriceWithoutTax(1105, 10, 0, 1))
        Assert.Equal(1004D, tax.GetPriceWithoutTax(1105, 10, 0, 2))
    End Sub

    <Fact> Public Sub 日付管理_締日後は翌月度_年度は期首月の月度から()
        ' With closing day 20, a date after the 20th belongs to the next month's period: 20250521
        ' is 202506 and 20250520 is 202505.
        Dim dtm As New cls共通.mcls日付管理 With {.mint期首 = 4, .mint締日 = 20, .mintStartDate = 20250521, .mintEndDate = 20250520}
        dtm.Fnc日付範囲取得()
        Assert.Equal(202506, dtm.mintStart年月度)
        Assert.Equal(202505, dtm.mintEnd年月度)
        dtm.Fnc年月範囲取得()
        ' Going back from periods, 202506 begins 20250521 and 202505 ends 20250520; the year
        ' begins with period 202504 (期首 4), which starts 20250321.
        Assert.Equal(20250521, dtm.mintStart月日付)
        Assert.Equal(20250520, dtm.mintEnd月日付)
        Assert.Equal(20250321, dtm.mintStart年日付)
        ' Closing day 99 is month end: February 2025 runs from 0201 to 0228 and falls in the year
        ' that began 20240401.
        dtm = New cls共通.mcls日付管理 With {.mint期首 = 4, .mint締日 = 99, .mintStart年月度 = 202502, .mintEnd年月度 = 202502}
        dtm.Fnc年月範囲取得()
        Assert.Equal(20250201, dtm.mintStart月日付)
        Assert.Equal(20250228, dtm.mintEnd月日付)
        Assert.Equal(20240401, dtm.mintStart年日付)
    End Sub

    <Fact> Public Sub 抽出_条件_集計_取得元()
        Using cnn As OracleConnection = fnc接続()
            Dim frm As New Frm買掛売掛明細.mFrm買掛売掛明細 With {.gcnnMate = cnn}
            Dim fnc As Func(Of String) = Function() String.Join("|", frm.gudtOutTable_1.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
            frm.subPara_new()
            ' The leading output columns follow intGroup, with store at 0 and supplier at 1; the
            ' dates, with -1, only filter.
            frm.gPara基本(1) = New Frm買掛売掛明細.mFrm買掛売掛明細.udt基本 With {.blnWhereFlag = True, .lngFrom = 20250601, .lngTo = 20250630, .intGroup = -1}
            frm.gPara基本(3) = New Frm買掛売掛明細.mFrm買掛売掛明細.udt基本 With {.blnWhereFlag = True, .lngFrom = 10, .lngTo = 10, .intGroup = 1}
            frm.gPara基本(2).intGroup = 0
            frm.gPara取得(3).blnGetFlag = True
            frm.gPara明細(2).blnGetFlag = True
            frm.gPara明細(6).blnGetFlag = True
            frm.gPara明細(13).blnGetFlag = True
            frm.ShowDialog()
            Assert.Equal("1,10,20005,0|2,10,0,5000", fnc())
            Assert.Equal("K_MEISAI_HARAI", frm.gudtOutTable_1.Columns(3).ColumnName.ToUpper)
            frm.gPara取得(3).blnGetFlag = False
            frm.gPara取得(5).blnGetFlag = True
            ' Giving the date position 2 adds it as a third key column, with one row per day.
            frm.gPara基本(1).intGroup = 2
            frm.ShowDialog()
            Assert.Equal("1,10,20250610,20005,0|1,10,20250615,0,0|2,10,20250620,0,5000", fnc())
            Assert.Equal("K_MEISAI_SITZM_SIIRE", frm.gudtOutTable_1.Columns(3).ColumnName.ToUpper)
            frm.subPara_new()
            frm.gPara基本(1) = New Frm買掛売掛明細.mFrm買掛売掛明細.udt基本 With {.blnWhereFlag = True, .lngFrom = 20250601, .lngTo = 20250630, .intGroup = -1}
            frm.gPara基本(2).intGroup = 0
            frm.gPara基本(3).intGroup = 1
            frm.gPara取得(1) = New Frm買掛売掛明細.mFrm買掛売掛明細.udt取得 With {.blnGetFlag = True, .intTotal41 = 1}
            frm.gPara取得(2) = New Frm買掛売掛明細.mFrm買掛売掛明細.udt取得 With {.blnGetFlag = True, .intTotal41 = 1}
            frm.gPara取得(41).blnGetFlag = True
            frm.ShowDialog()
            ' With intTotal41 set to 1, the carry-over includes KAIZAN: 1,000 + 11,000 = 12,000,
            ' 2,000 + 5,400 = 7,400, and store 2's 500 alone.
            Assert.Equal("1,10,12000|1,20,7400|2,10,500", fnc())
            frm.gPara取得(2).intTotal41 = 0
            frm.ShowDialog()
            ' With 0 on gPara取得(2), only purchases before June remain, 11,000 in April and 5,400
            ' in January, and store 2 drops out.
            Assert.Equal("1,10,11000|1,20,5400", fnc())
            ' A connection to a missing database must end in gblnCancel rather than an exception.
            frm.gcnnMate = New OracleConnection("User Id=h0807ts;Password=h0807ts;Data Source=127.0.0.1:5433/nosuchdb")
            frm.ShowDialog()
            Assert.True(frm.gblnCancel)
        End Using
    End Sub

    <Fact> Public Sub 画面定義_チェックは2で選択_ラジオは最初の2だけ()
        sub起動("", Sub(dlg)
                      Assert.False(dlg.chk1_1.Checked)
                      Assert.True(dlg.chk1_2.Checked)
                      Assert.True(dlg.rbn1_1.Checked)
                      Assert.False(dlg.chk2_1.Parent.Visible)
                      Assert.False(dlg.Controls.OfType(Of TextBox).Any(Function(t) t.Visible AndAlso CInt(t.Tag) = 4))
                  End Sub)
        Dim strDef As String = File.ReadAllText(gstrDef, SJIS)
        ' Changing the state field from 1 to 2 on the supplier-code and 個別店舗 lines makes chk1_1
        ' checked on the next launch.
        File.WriteAllText(gstrDef, strDef.Replace("030,040,仕入先ｺｰﾄﾞ,1,030,080,", "030,040,仕入先ｺｰﾄﾞ,2,030,080,").Replace(",1,152,024,個別店舗", ",2,152,024,個別店舗"), SJIS)
        sub起動("", Sub(dlg)
                      Assert.True(dlg.chk1_1.Checked)
                      Assert.True(dlg.chk1_2.Checked)
                      Assert.True(dlg.rbn1_1.Checked)
                  End Sub, True)
    End Sub

    <Fact> Public Sub エラー_入力誤り_店舗未選択_締める仕入先なし_抽出失敗()
        gstr帳票 = Nothing
        sub起動("1", Sub(dlg)
                       sub範囲(dlg)
                       dlg.txt仕入先From.Text = ""
                       sub押す(dlg, Keys.F5)
                       Assert.StartsWith("仕入先を設定してください。", dlg.CntFP.mcntFPstrMsg)
                       Assert.Same(dlg.txt仕入先From, dlg.ActiveControl)
                       ' Enter on the empty field keeps focus there; once the field holds 0, Enter
                       ' moves to txt仕入先To.
                       sub押す(dlg, Keys.Enter)
                       Assert.Same(dlg.txt仕入先From, dlg.ActiveControl)
                       dlg.txt仕入先From.Text = "0"
                       sub押す(dlg, Keys.Enter)
                       Assert.Same(dlg.txt仕入先To, dlg.ActiveControl)
                       dlg.chk1_2.Checked = False
                       sub範囲(dlg, False)
                       sub押す(dlg, Keys.F5)
                       Assert.Equal("プリント店舗を選択してください。", dlg.CntFP.mcntFPstrMsg)
                       dlg.chk1_2.Checked = True
                       ' No supplier closes on the 15th, so nothing is gathered and neither a
                       ' preview nor a message box appears.
                       dlg.txtレポートFrom.Text = "15"
                       sub押す(dlg, Keys.F5)
                       Assert.Equal(0, gSiire_Max)
                       Assert.Null(gstr帳票)
                       Assert.Empty(gstrMsgBox)
                       dlg.txtレポートFrom.Text = "0"
                       Using cnn As OracleConnection = fnc接続()
                           ' Renaming KAIZAN makes the extraction fail; Finally restores the name
                           ' even if the key press throws, because the next data reset deletes
                           ' from KAIZAN.
                           Call New OracleCommand("ALTER TABLE KAIZAN RENAME TO KAIZAN_X", cnn).ExecuteNonQuery()
                           Try
                               sub押す(dlg, Keys.F5)
                           Finally
                               Call New OracleCommand("ALTER TABLE KAIZAN_X RENAME TO KAIZAN", cnn).ExecuteNonQuery()
                           End Try
                       End Using
                       Assert.Contains("エラーが発生しましたので、処理を中止してください。", gstrMsgBox)
                   End Sub)
    End Sub
End Class
