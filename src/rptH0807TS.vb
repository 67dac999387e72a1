Imports cls共通処理
Imports GrapeCity.ActiveReports
Imports cls画面

''' <summary>買掛管理表の帳票（店舗毎のグループ、仕入先毎の明細、税率毎の行）</summary>
Public Class rptH0807TS
    Inherits SectionReport

    ''' <summary>
    ''' The index of the gudt帳票ヘッダー項目Data entry that supplies this report's captions.
    ''' </summary>
    Private Const C_ヘッダー1 As Integer = 1
    Private txt店舗 As New TextBox With {.Width = 4, .FontSize = 10}
    ''' <summary>
    ''' Kept as a field because Detail_Format rewrites its text for each row. Left 5.34 is column
    ''' slot 3 (2.7 + 3 × 0.88), which the constructor loop leaves for this box.
    ''' </summary>
    Private txt消費税 As New TextBox With {.Left = 5.34F, .Width = 0.86F, .Alignment = HorizontalAlignment.Right}
    ''' <summary>
    ''' Starts 0.2 inches down, below the main detail line, so the per-rate lines printed here go
    ''' under each supplier row.
    ''' </summary>
    Private txt税率別 As New TextBox With {.Left = 0.9F, .Top = 0.2F, .Width = 6, .FontSize = 8}
    Private txt日付 As New TextBox With {.Top = 0.3F, .Width = 3}
    Private txtPage As New TextBox With {.Top = 0.3F, .Left = 9.89F, .Width = 1, .Alignment = HorizontalAlignment.Right}

    Public Sub New()
        ' The field order matches the captions Nm2 to Nm10, so strDataField(i) and strCaption(i)
        ' share a column.
        Dim strDataField() As String = {"ZENZAN", "HARAI", "SIIRE", "TAX", "SIIRE_S", "ZAN", "SIIRE_Y", "TAX_Y", "SIIRE_S_Y"}
        Dim i As Integer
        With gudt帳票ヘッダー項目Data(C_ヘッダー1)
            Dim strCaption() As String = {.mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5, .mstrHeaderNm6,
                                          .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9, .mstrHeaderNm10}
            PageHeader.Height = 0.85F
            PageHeader.Controls.Add(New Label With {.Width = 10.89F, .FontSize = 14, .Alignment = HorizontalAlignment.Center, .Text = gHeaderTitle})
            PageHeader.Controls.Add(txt日付)
            PageHeader.Controls.Add(txtPage)
            PageHeader.Controls.Add(New Label With {.Top = 0.6F, .Width = 2.6F, .Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm1})
            Detail.Controls.Add(New TextBox With {.Width = 0.6F, .DataField = "SIIRECD"})
            Detail.Controls.Add(New TextBox With {.Left = 0.7F, .Width = 1.9F, .DataField = "SIIRENM"})
            For i = 0 To 8
                ' Column i starts at 2.7 + i × 0.88 inches. For example, the last column (i = 8)
                ' starts at 9.74 and ends at 10.6.
                PageHeader.Controls.Add(New Label With {.Top = 0.6F, .Left = 2.7F + i * 0.88F, .Width = 0.86F, .FontSize = 7, .Alignment = HorizontalAlignment.Right, .Text = strCaption(i)})
                If i = 3 Then
                    Detail.Controls.Add(txt消費税)
                Else
                    Detail.Controls.Add(New TextBox With {.Left = 2.7F + i * 0.88F, .Width = 0.86F, .Alignment = HorizontalAlignment.Right, .DataField = strDataField(i), .OutputFormat = "#,##0"})
                End If
            Next
        End With
        Detail.Controls.Add(txt税率別)
        Detail.Height = 0.2F
        ' A group header is printed each time TENPO changes from the previous row, so rows of one
        ' store must be next to each other.
        GroupHeader1.DataField = "TENPO"
        GroupHeader1.Height = 0.3F
        GroupHeader1.Controls.Add(txt店舗)
        AddHandler PageHeader.Format, AddressOf PageHeader_Format
        AddHandler GroupHeader1.Format, AddressOf GroupHeader1_Format
        AddHandler Detail.Format, AddressOf Detail_Format
    End Sub

    Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As EventArgs)
        ' Uses the clock at the moment each page header is formatted, so pages can differ by a
        ' minute on a long run.
        txt日付.Text = "作成日 " & Format(Now, "yyyy/MM/dd HH:mm")
        txtPage.Text = "頁 " & PageNumber
    End Sub

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As EventArgs)
        ' 99999 in TENPO marks the total group, which gets a fixed caption instead of a store name
        ' lookup.
        If CInt(CurrentRow("TENPO")) = 99999 Then
            txt店舗.Text = "店舗合計"
        Else
            txt店舗.Text = "店舗 " & CurrentRow("TENPO").ToString & " " & gFnc店舗名称取得(CInt(CurrentRow("TENPO")))
        End If
    End Sub

    '税込仕入先の消費税は括弧で囲み、複数税率の時は税率毎の行を付ける
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs)
        Dim strLines As New List(Of String)
        txt消費税.Text = Format(CurrentRow("TAX"), "#,##0")
        ' A supplier with SOUGAKU = 1 shows its tax in brackets. For example, 1234 becomes
        ' "(1,234)".
        If CInt(CurrentRow("SOUGAKU")) = 1 Then
            txt消費税.Text = "(" & txt消費税.Text & ")"
        End If
        If gintMultipleTax = 1 Then
            ' The filter is built from integer values and the result is sorted by TAXRATE. For
            ' example, a row with rate 8, STaxedAmount 1000, UTaxedAmount 500, STax 80 and UTax 40
            ' prints "税率 8%  対象額 1,500  消費税 120".
            For Each dr As DataRow In gdtbTaxDataTable.Select("TENPO = " & CInt(CurrentRow("TENPO")) & " AND SIIRECD = " & CInt(CurrentRow("SIIRECD")), "TAXRATE")
                strLines.Add("税率 " & dr("TAXRATE").ToString & "%  対象額 " & Format(CDec(dr("STaxedAmount")) + CDec(dr("UTaxedAmount")), "#,##0") &
                             "  消費税 " & Format(CDec(dr("STax")) + CDec(dr("UTax")), "#,##0"))
            Next
        End If
        ' With a single rate the list is empty and the text becomes an empty string. Otherwise
        ' each rate is on its own line, separated by LF.
        txt税率別.Text = String.Join(vbLf, strLines)
    End Sub
End Class
