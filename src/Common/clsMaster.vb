Imports Oracle.DataAccess.Client
Imports clsCommDB

Namespace Global.clsTENPO
    ''' <summary>店舗マスター</summary>
    Public Class mclsTENPO
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mintKAISYA As Integer

        '店舗名称取得（ない時は空）
        Public Function fnc店舗名称_get(ByVal intCD As Integer) As String
            Dim dtb As New DataTable
            Dim cmd As New OracleCommand("SELECT NM FROM TENPO WHERE KAISYA = :kaisya AND CD = :cd", mcnnMate)
            cmd.Parameters.Add("kaisya", mintKAISYA)
            cmd.Parameters.Add("cd", intCD)
            Call New OracleDataAdapter(cmd).Fill(dtb)
            If dtb.Rows.Count = 0 Then Return ""
            Return dtb.Rows(0)("NM").ToString
        End Function

        '範囲内の店舗をDataTableへ追加
        Public Function Fnc店舗をDataTableへ(ByVal dtb As DataTable, ByVal strFrom As String, ByVal strTo As String) As Boolean
            Dim dtbTenpo As New DataTable
            Dim cmd As New OracleCommand("SELECT CD FROM TENPO WHERE KAISYA = :kaisya AND CD BETWEEN :cdfrom AND :cdto ORDER BY CD", mcnnMate)
            cmd.Parameters.Add("kaisya", mintKAISYA)
            cmd.Parameters.Add("cdfrom", CInt(strFrom))
            cmd.Parameters.Add("cdto", CInt(strTo))
            Call New OracleDataAdapter(cmd).Fill(dtbTenpo)
            For Each dr As DataRow In dtbTenpo.Rows
                Dim drNew As DataRow = dtb.NewRow
                drNew("TENPO") = dr("CD")
                dtb.Rows.Add(drNew)
            Next
            Return True
        End Function
    End Class
End Namespace

Namespace Global.clsSIIRE
    ''' <summary>仕入先マスター</summary>
    Public Class mclsSIIRE
        Public Structure udtSIIRE
            Public mintKAISYA As Integer
            Public mintCD As Integer
            Public mstrNM As String
            Public mstrKANA As String
            Public mintSOUGAKU As Integer       '0=税抜 1=税込
            Public mintTAXKUBN As Integer       '0=請求毎 1=伝票明細毎
            Public mintTAXCOMP As Integer       '端数処理
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mintKAISYA As Integer
        ''' <summary>
        ''' Element 0 serves as both the lookup key (company and code set by the caller) and the
        ''' result.
        ''' </summary>
        Public mudtSIIRE(0) As udtSIIRE
        Public mintSime_date(6) As Integer      '締日１～６（99=月末 0=未使用）

        ''' <summary>
        ''' Clears key and result together, so mintKAISYA and mintCD must be set again before
        ''' fnc仕入先_get.
        ''' </summary>
        Public Sub sub_Clear_All()
            mudtSIIRE(0) = New udtSIIRE
            Array.Clear(mintSime_date, 0, mintSime_date.Length)
        End Sub

        '仕入先取得（mudtSIIRE(0)の会社・コード）
        Public Function fnc仕入先_get() As Boolean
            Dim dtb As New DataTable
            Dim i As Integer
            Dim cmd As New OracleCommand("SELECT NM, KANA, SOUGAKU, TAXKUBN, TAXCOMP, SIME1, SIME2, SIME3, SIME4, SIME5, SIME6 FROM SIIRE WHERE KAISYA = :kaisya AND CD = :cd", mcnnMate)
            cmd.Parameters.Add("kaisya", mudtSIIRE(0).mintKAISYA)
            cmd.Parameters.Add("cd", mudtSIIRE(0).mintCD)
            Call New OracleDataAdapter(cmd).Fill(dtb)
            If dtb.Rows.Count = 0 Then Return False
            With dtb.Rows(0)
                mudtSIIRE(0).mstrNM = .Item("NM").ToString
                mudtSIIRE(0).mstrKANA = .Item("KANA").ToString
                mudtSIIRE(0).mintSOUGAKU = CInt(.Item("SOUGAKU"))
                mudtSIIRE(0).mintTAXKUBN = CInt(.Item("TAXKUBN"))
                mudtSIIRE(0).mintTAXCOMP = CInt(.Item("TAXCOMP"))
                For i = 1 To 6
                    mintSime_date(i) = CInt(.Item("SIME" & i))
                Next
            End With
            Return True
        End Function

        '範囲内の仕入先コード（列 SIIRE）
        Public Function FncSIIRE範囲_取得(ByRef dtb As DataTable, ByVal lngFrom As Long, ByVal lngTo As Long) As Boolean
            ' The caller's table is replaced before the query, so a failure hands back an empty
            ' table with False; this uses the class field mintKAISYA, not mudtSIIRE(0).mintKAISYA.
            dtb = New DataTable
            Try
                Dim cmd As New OracleCommand("SELECT CD AS SIIRE FROM SIIRE WHERE KAISYA = :kaisya AND CD BETWEEN :cdfrom AND :cdto ORDER BY CD", mcnnMate)
                cmd.Parameters.Add("kaisya", mintKAISYA)
                cmd.Parameters.Add("cdfrom", lngFrom)
                cmd.Parameters.Add("cdto", lngTo)
                Call New OracleDataAdapter(cmd).Fill(dtb)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '締日のチェック（締日と同じ締日番号１～６、ない時は０）
        Public Function Fnc締日のチェック(ByVal intDay As Integer) As Integer
            Dim i As Integer
            If fnc仕入先_get() = False Then Return 0
            For i = 1 To 6
                If mintSime_date(i) = intDay Then Return i
            Next
            Return 0
        End Function
    End Class
End Namespace

Namespace Global.clsSYSTM
    ''' <summary>システムマスター</summary>
    Public Class mclsSYSTM
        Public Structure udtSYSTM
            Public mintKAISYA As Integer
            Public mintHAJIME As Integer        '期首月
            Public mintSIME As Integer          '締日（99=月末）
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            mudtSYSTM(0) = New udtSYSTM
        End Sub

        ''' <summary>
        ''' Looks up by mudtSYSTM(0).mintKAISYA and takes the first row; False when the company has
        ''' no row.
        ''' </summary>
        Public Function fncシステム_get() As Boolean
            Dim dtb As New DataTable
            Dim cmd As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :kaisya", mcnnMate)
            cmd.Parameters.Add("kaisya", mudtSYSTM(0).mintKAISYA)
            Call New OracleDataAdapter(cmd).Fill(dtb)
            If dtb.Rows.Count = 0 Then Return False
            mudtSYSTM(0).mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
            mudtSYSTM(0).mintSIME = CInt(dtb.Rows(0)("SIME"))
            Return True
        End Function
    End Class
End Namespace

Namespace Global.clsTAXMF
    Public Class TaxInfo
        Public RITU As Decimal                  '税率（％）
    End Class

    ''' <summary>消費税マスター</summary>
    Public Class mclsTAXMF
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB

        '税コードと日付（yyyymmdd）以前で最新の開始日の税率
        Public Function GetTaxInfo(ByVal intTaxNo As Integer, ByVal intDate As Integer) As TaxInfo
            Dim dtb As New DataTable
            Dim cmd As New OracleCommand("SELECT RITU FROM TAXMF WHERE TAXNO = :taxno AND SDATE <= :sdate ORDER BY SDATE DESC", mcnnMate)
            cmd.Parameters.Add("taxno", intTaxNo)
            cmd.Parameters.Add("sdate", intDate)
            Call New OracleDataAdapter(cmd).Fill(dtb)
            If dtb.Rows.Count = 0 Then Return Nothing
            Return New TaxInfo With {.RITU = CDec(dtb.Rows(0)("RITU"))}
        End Function
    End Class
End Namespace

Namespace Global.clsBUMON
    Public Class mclsBUMON
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
    End Class
End Namespace

Namespace Global.clsSYOHN
    Public Class mclsSYOHN
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
    End Class
End Namespace

Namespace Global.clsSNAME
    Public Class mclsSNAME
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
    End Class
End Namespace

Namespace Global.frmMASTER_GET
    Public Class mFrmMs_Get
        Inherits Form
        Public mcnnMate As OracleConnection
    End Class
End Namespace
