Imports cls共通処理
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf

''' <summary>帳票の出力（1=プレビュー 2=即印刷 3=ＰＤＦ）</summary>
Public Class mFrmRptPrint
    Inherits Form

    Private mrpt As New rptH0807TS

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        mrpt.DataSource = gdtbMain
        mrpt.Run()
        Me.Text = gHeaderTitle
        Me.Size = New Size(1150, 760)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(New Viewer With {.Dock = DockStyle.Fill, .Document = mrpt.Document})
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Select Case gintPrintType
            Case 2
                mrpt.Document.Print(If(Len(Trim(gstrPrinterNm)) > 0, gstrPrinterNm, gstrIniプリンター))
                Me.Close()
            Case 3
                Call New PdfExport().Export(mrpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub
End Class
