Imports Oracle.DataAccess.Client

Namespace Global.Frm買掛売掛明細

    ''' <summary>買掛・売掛明細の抽出（ShowDialog で条件どおりに抽出して閉じる）</summary>
    Public Class mFrm買掛売掛明細
        Inherits Form

        Public Structure udtヒント
            Public strHinto As String
        End Structure
        Public Structure udt基本
            Public blnWhereFlag As Boolean
            Public lngFrom As Long
            Public lngTo As Long
            Public intGroup As Integer          '-1=集計しない 0～=集計順
        End Structure
        Public Structure udt取得
            Public blnGetFlag As Boolean
            Public intTotal41 As Integer        '1=取得41の合計に含める
        End Structure
        Public Structure udt明細
            Public blnGetFlag As Boolean
        End Structure

        Public gcnnMate As OracleConnection
        Public gintDataTableNo As Integer       '1=gudtOutTable_1へセット
        Public gintBaraType As Integer
        Public gblnFrmDisp As Boolean
        Public gblnCancel As Boolean
        ''' <summary>
        ''' Parameter arrays are indexed from 1: 基本 slots match mstr基本 and 明細 slots match keys of
        ''' mstr明細; of the hints, only entry 7 is read, placed right after SELECT.
        ''' </summary>
        Public gParaヒント(10) As udtヒント
        Public gPara基本(10) As udt基本
        Public gPara取得(50) As udt取得
        Public gPara明細(50) As udt明細
        Public gudtOutTable_1 As New DataTable

        '基本キー（列名）、明細項目（列名, 式）
        Private mstr基本() As String = {"", "SDATE", "TENPO", "SIIRE", "", "TAXNO", "TAXRATE", "DENP", "", "", "SEQ"}
        ''' <summary>
        ''' Blank names in mstr基本 (slots 4, 8, 9) never filter or group; each mstr明細 entry gives an
        ''' output suffix and an SQL expression, and the loop follows insertion order, so columns
        ''' come out in key order 1, 2, 3, 4, 6, 25 and so on.
        ''' </summary>
        Private mstr明細 As New Dictionary(Of Integer, String()) From {
            {1, {"KURI", "SIIRE_KIN + HENPIN + TAX - HARAI"}}, {2, {"SIIRE", "SIIRE_KIN"}}, {3, {"HENPIN", "HENPIN"}},
            {4, {"TAX", "TAX"}}, {6, {"HARAI", "HARAI"}}, {25, {"TAXNO_D", "TAXNO"}}, {26, {"TAXRATE_D", "TAXRATE"}},
            {28, {"TKKEI", "TKKEI"}}, {41, {"TAISYOU_S", "TAISYOU_S"}}, {42, {"TAISYOU_D", "TAISYOU_D"}}}

        ''' <summary>
        ''' subPara_new runs in the constructor so a fresh form starts with no filters, no grouping
        ''' and nothing requested.
        ''' </summary>
        Public Sub New()
            Me.ShowInTaskbar = False
            subPara_new()
        End Sub

        Public Sub subPara_new()
            Dim i As Integer
            For i = 0 To 10
                gParaヒント(i).strHinto = ""
                ' intGroup = -1 marks a key as not grouped; a plain New udt基本 would give 0, which
                ' means first in group order.
                gPara基本(i) = New udt基本 With {.intGroup = -1}
            Next
            Array.Clear(gPara取得, 0, gPara取得.Length)
            Array.Clear(gPara明細, 0, gPara明細.Length)
            gblnCancel = False
        End Sub

        ''' <summary>
        ''' The query runs during Load and DialogResult is set there, so ShowDialog returns without
        ''' user input and the caller reads the result and gudtOutTable_1.
        ''' </summary>
        Private Sub mFrm買掛売掛明細_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Try
                gudtOutTable_1 = New DataTable
                Dim cmd As OracleCommand = fncSQL作成()
                Call New OracleDataAdapter(cmd).Fill(gudtOutTable_1)
                gblnCancel = False
            Catch ex As Exception
                ' Any failure while building or running the query, such as a closed connection,
                ' reports Cancel.
                gblnCancel = True
            End Try
            Me.DialogResult = If(gblnCancel, DialogResult.Cancel, DialogResult.OK)
        End Sub

        Private Function fncSQL作成() As OracleCommand
            Dim strGroup As New List(Of String)        '集計キー（集計順）
            Dim strWhere As New List(Of String)
            Dim strSelect As New List(Of String)
            Dim strSQL As String
            Dim i As Integer
            Dim cmd As OracleCommand

            For i = 1 To 10
                ' Grouping keys are collected and then sorted by intGroup, e.g. SIIRE with 0 and
                ' TENPO with 1 gives "SIIRE, TENPO"; each is aliased G plus its name, with SDATE
                ' becoming GDATE.
                If gPara基本(i).intGroup >= 0 AndAlso mstr基本(i) <> "" Then strGroup.Add(mstr基本(i))
            Next
            strGroup.Sort(Function(a, b) gPara基本(Array.IndexOf(mstr基本, a)).intGroup.CompareTo(gPara基本(Array.IndexOf(mstr基本, b)).intGroup))
            For Each strKey As String In strGroup
                strSelect.Add(strKey & " AS G" & strKey.Replace("SDATE", "DATE"))
            Next

            If gPara取得(41).blnGetFlag Then
                '取得41: 期間前の伝票(1)と繰越残高(2)の合計
                Dim strUnion As New List(Of String)
                ' Only store and supplier can group the carried-forward total and only their
                ' ranges filter it; the date range becomes SDATE < :f1 instead, taking slips dated
                ' before the period start.
                Dim strKeys As String = String.Join(", ", strGroup.FindAll(Function(s) s = "TENPO" Or s = "SIIRE"))
                For i = 2 To 3
                    If gPara基本(i).blnWhereFlag Then strWhere.Add(mstr基本(i) & " BETWEEN :f" & i & " AND :t" & i)
                Next
                ' Part 1 sums slip values as SIIRE_KIN + HENPIN + TAX - HARAI and part 2 reads the
                ' stored KURI balance; each part is included only when its 取得 flag is set and its
                ' intTotal41 is 1.
                If gPara取得(1).blnGetFlag AndAlso gPara取得(1).intTotal41 = 1 Then
                    strUnion.Add("SELECT " & strKeys & ", " & mstr明細(1)(1) & " AS KURI FROM SITZM WHERE " &
                                 String.Join(" AND ", strWhere.Concat({"SDATE < :f1"})))
                End If
                If gPara取得(2).blnGetFlag AndAlso gPara取得(2).intTotal41 = 1 Then
                    strUnion.Add("SELECT " & strKeys & ", KURI FROM KAIZAN" & If(strWhere.Count > 0, " WHERE " & String.Join(" AND ", strWhere), ""))
                End If
                ' Only the store and supplier grouping columns survive, plus TOT1_KURI as the
                ' total per group.
                strSelect = strSelect.FindAll(Function(s) s.StartsWith("TENPO ") Or s.StartsWith("SIIRE "))
                strSelect.Add("SUM(KURI) AS TOT1_KURI")
                strSQL = "SELECT " & gParaヒント(7).strHinto & " " & String.Join(", ", strSelect) &
                         " FROM (" & String.Join(" UNION ALL ", strUnion) & ") T" &
                         If(strKeys <> "", " GROUP BY " & strKeys & " ORDER BY " & strKeys, "")
                cmd = New OracleCommand(strSQL, gcnnMate)
                ' f1 is added here; the range parameters for slots 2–3 are added after the branch.
                cmd.Parameters.Add("f1", gPara基本(1).lngFrom)
            Else
                '取得3=伝票合計 5=伝票明細毎
                Dim blnSum As Boolean = Not gPara取得(5).blnGetFlag
                For i = 1 To 10
                    If gPara基本(i).blnWhereFlag AndAlso mstr基本(i) <> "" Then strWhere.Add(mstr基本(i) & " BETWEEN :f" & i & " AND :t" & i)
                Next
                For Each kv As KeyValuePair(Of Integer, String()) In mstr明細
                    If gPara明細(kv.Key).blnGetFlag Then
                        ' Aliases differ by mode, e.g. item 2 gives SUM(SIIRE_KIN) AS
                        ' K_MEISAI_SIIRE when summing and SIIRE_KIN AS K_MEISAI_SITZM_SIIRE
                        ' otherwise.
                        strSelect.Add(If(blnSum, "SUM(" & kv.Value(1) & ") AS K_MEISAI_", kv.Value(1) & " AS K_MEISAI_SITZM_") & kv.Value(0))
                    End If
                Next
                strSQL = "SELECT " & gParaヒント(7).strHinto & " " & String.Join(", ", strSelect) & " FROM SITZM" &
                         If(strWhere.Count > 0, " WHERE " & String.Join(" AND ", strWhere), "")
                If strGroup.Count > 0 Then
                    strSQL &= If(blnSum, " GROUP BY " & String.Join(", ", strGroup), "") & " ORDER BY " & String.Join(", ", strGroup)
                End If
                cmd = New OracleCommand(strSQL, gcnnMate)
            End If
            For Each strW As String In strWhere
                ' The slot number is recovered from the column name before the first space, so
                ' each clause gets f<n> and t<n> from gPara基本(n).
                i = Array.IndexOf(mstr基本, strW.Substring(0, strW.IndexOf(" "c)))
                cmd.Parameters.Add("f" & i, gPara基本(i).lngFrom)
                cmd.Parameters.Add("t" & i, gPara基本(i).lngTo)
            Next
            Return cmd
        End Function

    End Class

End Namespace
