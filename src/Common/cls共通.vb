Namespace Global.cls共通

    ''' <summary>消費税計算</summary>
    Public Class mclsTAX

        '税込金額 = 金額 + 端数処理した税額
        Public Function GetPriceWithTax(ByVal decKin As Decimal, ByVal decRitu As Decimal, ByVal intKeta As Integer, ByVal intComp As Integer) As Decimal
            ' Tax is computed on the net amount, then rounded, e.g. 999 at 8% truncated to yen
            ' gives 79.92 → 79, so 1078.
            Return decKin + fnc端数処理(decKin * decRitu / 100D, intKeta, intComp)
        End Function

        '税抜金額 = 税込金額 - 端数処理した内税額
        Public Function GetPriceWithoutTax(ByVal decKin As Decimal, ByVal decRitu As Decimal, ByVal intKeta As Integer, ByVal intComp As Integer) As Decimal
            ' Included tax is amount × rate / (100 + rate), e.g. 1000 at 8% gives 74.07…,
            ' truncated to 74, so 926.
            Return decKin - fnc端数処理(decKin * decRitu / (100D + decRitu), intKeta, intComp)
        End Function

        '0=切捨て 1=四捨五入 2=切上げ（桁数 0=円単位）
        Private Function fnc端数処理(ByVal decTax As Decimal, ByVal intKeta As Integer, ByVal intComp As Integer) As Decimal
            ' decBai scales to the wanted digits, e.g. intKeta 1 gives 10, so 12.34 is rounded as
            ' 123.4; mode 2 raises the magnitude and keeps the sign (-1.2 → -2), and any other
            ' mode truncates toward zero.
            Dim decBai As Decimal = CDec(10 ^ intKeta)
            Select Case intComp
                Case 1
                    Return Math.Round(decTax * decBai, MidpointRounding.AwayFromZero) / decBai
                Case 2
                    Return Math.Sign(decTax) * Math.Ceiling(Math.Abs(decTax) * decBai) / decBai
                Case Else
                    Return Math.Truncate(decTax * decBai) / decBai
            End Select
        End Function
    End Class

    ''' <summary>日付管理（期首・締日による月度）</summary>
    Public Class mcls日付管理
        Public mint期首 As Integer              '期首月
        Public mint締日 As Integer              '締日（99=月末）
        Public mint週開始 As Integer
        Public mintStartDate As Integer         'yyyymmdd
        Public mintEndDate As Integer
        Public mintStart年月度 As Integer       'yyyymm
        Public mintEnd年月度 As Integer
        Public mintStart月日付 As Integer       'yyyymmdd
        Public mintEnd月日付 As Integer
        Public mintStart年日付 As Integer

        '日付の月度（締日より後の日は翌月度）
        Public Function Fnc日付範囲取得() As Boolean
            mintStart年月度 = fnc月度(mintStartDate)
            mintEnd年月度 = fnc月度(mintEndDate)
            Return True
        End Function

        '月度の初日・末日と、その年度の初日
        Public Function Fnc年月範囲取得() As Boolean
            Dim int年度年月 As Integer
            mintStart月日付 = fnc月度初日(mintStart年月度)
            mintEnd月日付 = fnc月度末日(mintEnd年月度)
            ' For 期首 4, a start month Y02 gives a year start of (Y-1)04, while Y05 gives Y04.
            int年度年月 = (mintStart年月度 \ 100) * 100 + mint期首
            If mintStart年月度 Mod 100 < mint期首 Then
                int年度年月 = int年度年月 - 100
            End If
            mintStart年日付 = fnc月度初日(int年度年月)
            Return True
        End Function

        ''' <summary>
        ''' Days after 締日 belong to the next month's period, e.g. with 締日 20, day 21 of month M
        ''' counts as M+1 and December rolls into the next year; 99 keeps the calendar month.
        ''' </summary>
        Private Function fnc月度(ByVal intDate As Integer) As Integer
            Dim dtm As New Date(intDate \ 10000, (intDate \ 100) Mod 100, 1)
            If mint締日 <> 99 AndAlso intDate Mod 100 > mint締日 Then
                dtm = dtm.AddMonths(1)
            End If
            Return dtm.Year * 100 + dtm.Month
        End Function

        ''' <summary>
        ''' The period ends on 締日 capped at the month length, e.g. 締日 30 in a 28-day month gives the
        ''' 28th.
        ''' </summary>
        Private Function fnc月度末日(ByVal int年月 As Integer) As Integer
            Dim intDays As Integer = Date.DaysInMonth(int年月 \ 100, int年月 Mod 100)
            If mint締日 <> 99 AndAlso mint締日 < intDays Then
                intDays = mint締日
            End If
            Return int年月 * 100 + intDays
        End Function

        ''' <summary>
        ''' A period starts the day after the previous period ends, e.g. with 締日 20 month M starts
        ''' on the 21st of M-1; if the previous end was capped at month length, adding it reaches
        ''' the 1st of M.
        ''' </summary>
        Private Function fnc月度初日(ByVal int年月 As Integer) As Integer
            If mint締日 = 99 Then Return int年月 * 100 + 1
            Dim dtm As Date = New Date(int年月 \ 100, int年月 Mod 100, 1).AddMonths(-1)
            Dim int前月末 As Integer = fnc月度末日(dtm.Year * 100 + dtm.Month)
            Dim dtm末 As Date = dtm.AddDays(int前月末 Mod 100)
            Return CInt(Format(dtm末, "yyyyMMdd"))
        End Function
    End Class

End Namespace
