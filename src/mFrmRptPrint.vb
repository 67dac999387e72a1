Imports cls共通処理
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf

''' <summary>帳票の出力（1=プレビュー 2=即印刷 3=ＰＤＦ、2と3は出力して閉じる）</summary>
Public Class mFrmRptPrint
    Inherits Form

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The report is built and run from gdtbMain before the output type is chosen, so all three
        ' types use the same layout.
        Dim rpt As New rptH0807TS
        rpt.DataSource = gdtbMain
        rpt.Run()
        Select Case gintPrintType
            Case 1
                Me.Text = gHeaderTitle
                Me.Size = New Size(1150, 760)
                Me.StartPosition = FormStartPosition.CenterScreen
                Me.Controls.Add(New Viewer With {.Dock = DockStyle.Fill, .Document = rpt.Document})
            Case 2
                ' If the chosen printer is empty or only spaces, the printer from the Xml settings
                ' is used.
                rpt.Document.Print(If(Len(Trim(gstrPrinterNm)) > 0, gstrPrinterNm, gstrIniプリンター))
                ' Setting DialogResult while a modal form is loading closes it, so direct print
                ' and PDF finish without showing the form. Any other print type leaves an empty
                ' window.
                Me.DialogResult = DialogResult.OK
            Case 3
                Call New PdfExport().Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.DialogResult = DialogResult.OK
        End Select
    End Sub
End Class
