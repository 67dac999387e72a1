Imports Oracle.DataAccess.Client

''' <summary>H0807TS 買掛管理表の変数</summary>
Public Module modH0807TS
    Public Const gstrPGMID As String = "H0807TS"
    ''' <summary>
    ''' A single connection object, created without a connection string, shared by everything that
    ''' uses this module.
    ''' </summary>
    Public mcnnMate As New OracleConnection

    Public Structure Siiredata
        Public intSiire As Integer
        Public intSime_DateS As Integer     '期間開始 yyyymmdd
        Public intSime_DateE As Integer     '期間終了 yyyymmdd
        Public intSOUGAKU As Integer
        Public intTaxKubn As Integer
        Public intTaxComp As Integer
        Public strNM As String
        Public strKANA As String
    End Structure
    Public gSiire_Item() As Siiredata       '対象仕入先
    Public gSiire_Max As Integer
    Public dtbSiire As DataTable

    ''' <summary>
    ''' This is the report data source. It needs TENPO, SIIRECD, SIIRENM, SOUGAKU, TAX and the nine
    ''' amount columns. Rows must be ordered by TENPO, and TENPO 99999 prints as the store total
    ''' group.
    ''' </summary>
    Public gdtbMain As New DataTable
    ''' <summary>
    ''' When gintMultipleTax is 1, this is searched by TENPO and SIIRECD. It needs the columns
    ''' TAXRATE, STaxedAmount, UTaxedAmount, STax and UTax.
    ''' </summary>
    Public gdtbTaxDataTable As New DataTable
    Public gdtbDenpDataTable As New DataTable

    Public gblnTenpo_Item As Boolean        '店舗毎
    Public gblnTenpo_All As Boolean         '全店集計
    Public gblnItem As Boolean              '明細プリント
    Public gblnOrderByCD As Boolean         '仕入先コード順
    Public gblnZanariOnly As Boolean        '取引有のみ
    Public gintMultipleTax As Integer       '1=複数税率
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gdtmS_Date As Date
    Public gdtmE_Date As Date
End Module
