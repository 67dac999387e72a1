Imports cls共通処理
''' <summary>設定（即印字のプリンターを画面定義ファイルの Xmlプリンター へ保存）</summary>
Public Class FrmH0807TS_設定
    Inherits Form

    Private mXml画面定義 As mFrmH0807TS.XmlData
    Private mstrFile As String
    ''' <summary>
    ''' The whole XmlData document is loaded and saved with this serializer in Shift_JIS. OK
    ''' rewrites the file with only Xmlプリンター changed, keeping the other settings the serializer can
    ''' read back.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(mFrmH0807TS.XmlData))
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Friend WithEvents cmbプリンター As New ComboBox With {.Location = New Point(100, 20), .Width = 300}
    Friend WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(230, 60), .DialogResult = DialogResult.OK}
    Friend WithEvents btnCancel As New Button With {.Text = "取消", .Location = New Point(320, 60), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(420, 100)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {New Label With {.Text = "プリンター", .Location = New Point(12, 24), .AutoSize = True}, cmbプリンター, btnOK, btnCancel})
    End Sub

    Private Sub FrmH0807TS_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The path is the application path plus the print-range form's file name, so this dialog
        ' edits the same file that form reads. A missing or unreadable file makes StreamReader or
        ' Deserialize throw out of Load.
        mstrFile = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Using sr As New StreamReader(mstrFile, Shift_JIS)
            mXml画面定義 = DirectCast(serializer.Deserialize(sr), mFrmH0807TS.XmlData)
        End Using
        For Each strName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbプリンター.Items.Add(strName)
        Next
        ' Text is set rather than a list item, so a saved printer that is no longer installed
        ' still appears.
        cmbプリンター.Text = mXml画面定義.Xmlプリンター
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        mXml画面定義.Xmlプリンター = cmbプリンター.Text.Trim
        ' False overwrites the whole file rather than appending to it.
        Using sw As New StreamWriter(mstrFile, False, Shift_JIS)
            serializer.Serialize(sw, mXml画面定義)
        End Using
        ' Besides saving, the in-memory printer and the header panel are updated so the change
        ' takes effect at once. The button's DialogResult then closes the dialog; Cancel saves
        ' nothing.
        gstrPrinterNm = mXml画面定義.Xmlプリンター
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
    End Sub
End Class
