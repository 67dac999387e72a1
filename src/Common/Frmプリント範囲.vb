Imports Oracle.DataAccess.Client
Imports clsCommDB
Imports cls画面
Imports NnsTextBox

Namespace Global.Frmプリント範囲

    ''' <summary>プリント範囲の入力画面（画面定義から項目を作り、ファンクションキーを親へ渡す）</summary>
    Public Class mFrmプリント範囲
        Inherits Form

        ''' <summary>
        ''' Raised after each function key that passes the enable and validation checks, carrying
        ''' the key number 1–24 (13–24 are Shift+F1–F12), so the owner carries out the key's job.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' Raised when Enter is accepted in a text box; the argument is the field index 1–15 kept
        ''' in that box's Tag.
        ''' </summary>
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)

        Public mcnnMate As OracleConnection
        Public gobjCommDB As mclsCommDB
        Public PblnRbn2_Date_Syori As Boolean
        Public mstr画面定義_File As String
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtチェック項目Data
        Public gudtラジオボックス項目Data() As udtチェック項目Data
        Public gudt項目Data() As udt項目Data
        ''' <summary>
        ''' Per-key enable flags indexed 1–24; subFkey処理 ignores any key whose flag is False, and
        ''' subFkey_Function copies them to the function panel.
        ''' </summary>
        Public Fkey(24) As Boolean
        Public mblnChk_Cancel As Boolean
        Public glngIni担当者 As Long

        Public WithEvents CntHP As New cntヘッダーパネル
        Public WithEvents CntFP As New cntファンクションパネル
        Public txt店舗From, txt店舗To, txt年月From, txt日付From, txt日付To, txt仕入先From, txt仕入先To, txtレポートFrom As NnsTextBox.NnsTextBox
        Public lbl仕入先 As Label
        Public chk1_1, chk1_2, chk2_1 As CheckBox
        Public rbn1_1, rbn2_1 As RadioButton

        Private Const C_年月 As Integer = 2
        Private Const C_日付 As Integer = 3
        ''' <summary>
        ''' Field slots use indexes 1–15; each index matches gudt項目Data(i) and the Tag of both boxes
        ''' in that slot.
        ''' </summary>
        Private mtxtFrom(15), mtxtTo(15) As NnsTextBox.NnsTextBox
        Private mlbl(15) As Label

        ''' <summary>
        ''' Only the header and function panels are built here; the input fields are built in Load
        ''' from gudt項目Data and the check and radio arrays, so the caller must fill those arrays
        ''' before the form is shown.
        ''' </summary>
        Public Sub New()
            Me.ClientSize = New Size(1024, 700)
            Me.KeyPreview = True
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)
        End Sub

        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Dim i, n As Integer
            glngIni担当者 = cls共通処理.glngIni担当者
            ' The From box sits 130 pixels right of the label, and its width is 9 pixels per
            ' allowed character plus 12, e.g. a maximum of 6 gives 66 pixels.
            For i = 1 To 15
                Dim udt As udt項目Data = gudt項目Data(i)
                mlbl(i) = New Label With {.Text = udt.mstrName, .AutoSize = True, .Location = New Point(udt.mintPosX, udt.mintPosY + 3)}
                mtxtFrom(i) = New NnsTextBox.NnsTextBox With {.Location = New Point(udt.mintPosX + 130, udt.mintPosY), .Width = udt.mintNnsMaxByte * 9 + 12,
                                                             .mintMaxByte = udt.mintNnsMaxByte, .TabIndex = udt.mintIndex, .Tag = i, .mblnDate = (i = C_年月 Or i = C_日付)}
                ' The To box starts 30 pixels after the From box, leaving room for the "～" label
                ' placed 8 pixels after it; both boxes share the field's TabIndex.
                mtxtTo(i) = New NnsTextBox.NnsTextBox With {.Location = New Point(mtxtFrom(i).Right + 30, udt.mintPosY), .Width = mtxtFrom(i).Width,
                                                           .mintMaxByte = udt.mintNnsMaxByte, .TabIndex = udt.mintIndex, .Tag = i, .mblnDate = mtxtFrom(i).mblnDate}
                Me.Controls.AddRange(New Control() {mlbl(i), mtxtFrom(i), mtxtTo(i)})
                If udt.mintToTxtFlag = 1 Then
                    Me.Controls.Add(New Label With {.Text = "～", .AutoSize = True, .Location = New Point(mtxtFrom(i).Right + 8, udt.mintPosY + 3), .Visible = (udt.mintFlag = 1)})
                End If
                If udt.mintNoteFlag = 1 Then
                    Me.Controls.Add(New Label With {.Text = udt.mstrNoteContents, .AutoSize = True, .Location = New Point(mtxtFrom(i).Right + 16, udt.mintPosY + 3)})
                End If
                ' mintFlag = 1 shows a field, and its To box also needs mintToTxtFlag = 1; hidden
                ' boxes are disabled, which keeps them out of first-field focus and whole-form
                ' validation.
                mlbl(i).Visible = (udt.mintFlag = 1)
                mtxtFrom(i).Visible = (udt.mintFlag = 1)
                mtxtFrom(i).Enabled = (udt.mintFlag = 1)
                mtxtTo(i).Visible = (udt.mintFlag = 1 And udt.mintToTxtFlag = 1)
                mtxtTo(i).Enabled = mtxtTo(i).Visible
                ' Entering any box shows that field's first memo text in the function panel.
                AddHandler mtxtFrom(i).Enter, AddressOf subTxt_Enter
                AddHandler mtxtTo(i).Enter, AddressOf subTxt_Enter
            Next
            ' Named references to fixed slots for callers; they are only set during Load, so
            ' reading them earlier gives Nothing.
            txt店舗From = mtxtFrom(1) : txt店舗To = mtxtTo(1)
            txt年月From = mtxtFrom(C_年月)
            txt日付From = mtxtFrom(C_日付) : txt日付To = mtxtTo(C_日付)
            txt仕入先From = mtxtFrom(7) : txt仕入先To = mtxtTo(7) : lbl仕入先 = mlbl(7)
            txtレポートFrom = mtxtFrom(14)
            ' Defaults are written after every box exists, because sub初期値設定 writes all slots 1–15,
            ' hidden ones included.
            sub初期値設定()

            ' Three check box groups and three radio groups are built from entries 1–3 of the item
            ' arrays.
            For n = 1 To 3
                Dim chk() As CheckBox = fncグループ作成(Of CheckBox)(gudtチェックボックス項目Data(n))
                Dim rbn() As RadioButton = fncグループ作成(Of RadioButton)(gudtラジオボックス項目Data(n))
                For i = 1 To 6
                    chk(i).Checked = fncChk(gudtチェックボックス項目Data(n), i)
                    ' Radio buttons are only ever set to True here; within one group box checking
                    ' a later button clears the earlier one, so the last flagged button stays
                    ' checked.
                    If fncChk(gudtラジオボックス項目Data(n), i) Then rbn(i).Checked = True
                Next
                ' Only group 1's buttons 1–2 and group 2's button 1 are exposed to callers; the
                ' others remain inside their group boxes.
                If n = 1 Then chk1_1 = chk(1) : chk1_2 = chk(2) : rbn1_1 = rbn(1)
                If n = 2 Then chk2_1 = chk(1) : rbn2_1 = rbn(1)
            Next
        End Sub

        ''' <summary>
        ''' Focus is set in Shown rather than Load, since a control cannot take focus before the
        ''' form is visible.
        ''' </summary>
        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            sub先頭項目へ()
        End Sub

        'グループボックスと６個のボタン
        Private Function fncグループ作成(Of T As {ButtonBase, New})(ByVal udt As udtチェック項目Data) As T()
            ' Slot 0 stays Nothing so indexes 1–6 line up with the numbered fields of
            ' udtチェック項目Data; the constraint lets one routine create either CheckBox or
            ' RadioButton.
            Dim ctl(6) As T
            Dim gbx As New GroupBox With {.Text = udt.mstrGbxNm, .Location = New Point(udt.mintLocationX, udt.mintLocationY),
                                          .Size = New Size(udt.mintSizeWidth, udt.mintSizeHeight), .Visible = (udt.mintFlag = 1)}
            Dim blnFlag() As Boolean = {False, udt.mblnchkNm1Flag, udt.mblnchkNm2Flag, udt.mblnchkNm3Flag, udt.mblnchkNm4Flag, udt.mblnchkNm5Flag, udt.mblnchkNm6Flag}
            Dim intX() As Integer = {0, udt.mintchkNm1_X, udt.mintchkNm2_X, udt.mintchkNm3_X, udt.mintchkNm4_X, udt.mintchkNm5_X, udt.mintchkNm6_X}
            Dim intY() As Integer = {0, udt.mintchkNm1_Y, udt.mintchkNm2_Y, udt.mintchkNm3_Y, udt.mintchkNm4_Y, udt.mintchkNm5_Y, udt.mintchkNm6_Y}
            Dim strNm() As String = {"", udt.mstrchkNm1, udt.mstrchkNm2, udt.mstrchkNm3, udt.mstrchkNm4, udt.mstrchkNm5, udt.mstrchkNm6}
            For i As Integer = 1 To 6
                ' Positions are relative to the group box, because each button is added to it
                ' rather than to the form.
                ctl(i) = New T With {.Text = strNm(i), .Location = New Point(intX(i), intY(i)), .AutoSize = True, .Visible = blnFlag(i)}
                gbx.Controls.Add(ctl(i))
            Next
            Me.Controls.Add(gbx)
            Return ctl
        End Function

        ''' <summary>
        ''' Returns the initial checked flag for button i through a 1-based array literal; i outside
        ''' 0–6 throws.
        ''' </summary>
        Private Function fncChk(ByVal udt As udtチェック項目Data, ByVal i As Integer) As Boolean
            Return {False, udt.mblnchkNm1_Chk, udt.mblnchkNm2_Chk, udt.mblnchkNm3_Chk, udt.mblnchkNm4_Chk, udt.mblnchkNm5_Chk, udt.mblnchkNm6_Chk}(i)
        End Function

        '各項目を初期値へ（日付は当月の初日～末日）
        Private Sub sub初期値設定()
            ' The month field gets the current month in both boxes; the date field runs from the
            ' 1st to the month's last day, found by adding a month and stepping back one day (the
            ' 30th in a 30-day month).
            Dim dtm As Date = New Date(Today.Year, Today.Month, 1)
            For i As Integer = 1 To 15
                Select Case i
                    Case C_年月
                        mtxtFrom(i).Text = Format(dtm, "yyyy/MM")
                        mtxtTo(i).Text = Format(dtm, "yyyy/MM")
                    Case C_日付
                        mtxtFrom(i).Text = Format(dtm, "yyyy/MM/dd")
                        mtxtTo(i).Text = Format(dtm.AddMonths(1).AddDays(-1), "yyyy/MM/dd")
                    Case Else
                        ' Other fields take numeric defaults from the item definitions as plain
                        ' numbers without padding.
                        mtxtFrom(i).Text = gudt項目Data(i).mlngInitFrom.ToString
                        mtxtTo(i).Text = gudt項目Data(i).mlngInitTo.ToString
                End Select
            Next
        End Sub

        Private Sub sub先頭項目へ()
            Dim txt As NnsTextBox.NnsTextBox = Nothing
            ' Picks the enabled From box with the lowest TabIndex; on a tie the lower slot wins
            ' because the test is strict, and with no enabled field focus does not move.
            For i As Integer = 1 To 15
                If mtxtFrom(i).Enabled AndAlso (txt Is Nothing OrElse mtxtFrom(i).TabIndex < txt.TabIndex) Then txt = mtxtFrom(i)
            Next
            If txt IsNot Nothing Then txt.Focus()
        End Sub

        Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
            CntFP.mcntFPstrMsg = gudt項目Data(CInt(DirectCast(sender, Control).Tag)).mstrMemo1
            CntFP.cntsubFP_Disp(5)
        End Sub

        '項目チェック（誤りはメモ１を表示してフォーカスを残す）
        Private Function fnc項目チェック(ByVal txt As NnsTextBox.NnsTextBox) As Boolean
            ' Plain fields accept digits only, and an empty box fails because the pattern needs at
            ' least one digit.
            Dim strPattern As String = "^[0-9]+$"
            Dim strText As String = txt.Text
            Select Case CInt(txt.Tag)
                Case C_年月
                    strPattern = "^[0-9]{4}/[0-9]{2}$"
                    ' The month field is given a day so IsDate can test it as a full date, e.g.
                    ' "yyyy/13" becomes "yyyy/13/01" and is rejected.
                    strText = strText & "/01"
                Case C_日付
                    strPattern = "^[0-9]{4}/[0-9]{2}/[0-9]{2}$"
            End Select
            ' The shape test uses the raw text; only boxes flagged mblnDate also need IsDate, so a
            ' well-shaped but impossible day such as 31 in a 30-day month is refused.
            If System.Text.RegularExpressions.Regex.IsMatch(txt.Text, strPattern) AndAlso (Not txt.mblnDate OrElse IsDate(strText)) Then
                Return True
            End If
            ' On failure the field's memo is shown and the box keeps focus with its text selected
            ' for retyping.
            CntFP.mcntFPstrMsg = gudt項目Data(CInt(txt.Tag)).mstrMemo1
            CntFP.cntsubFP_Disp(5)
            txt.Focus()
            txt.SelectAll()
            Return False
        End Function

        Private Function fnc全項目チェック() As Boolean
            Dim lst As New List(Of NnsTextBox.NnsTextBox)
            For i As Integer = 1 To 15
                If mtxtFrom(i).Enabled Then lst.Add(mtxtFrom(i))
                If mtxtTo(i).Enabled Then lst.Add(mtxtTo(i))
            Next
            ' Sorting by TabIndex makes the first error the earliest field in tab order;
            ' TrueForAll stops at the first failure, so only that field gets focus and its
            ' message.
            lst.Sort(Function(a, b) a.TabIndex.CompareTo(b.TabIndex))
            Return lst.TrueForAll(Function(t) fnc項目チェック(t))
        End Function

        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            ' F1–F12 map to keys 1–12 and Shift+F1–F12 to 13–24, e.g. Shift+F1 gives 1 + 12 = 13,
            ' the staff-number key.
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                subFkey処理(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            ElseIf e.KeyCode = Keys.Enter AndAlso TypeOf ActiveControl Is NnsTextBox.NnsTextBox Then
                e.Handled = True
                e.SuppressKeyPress = True
                ' Only a valid entry moves on; the event is raised before focus leaves, so
                ' ActiveControl.Tag still names the checked field.
                If fnc項目チェック(DirectCast(ActiveControl, NnsTextBox.NnsTextBox)) Then
                    RaiseEvent Frmプリント範囲_TxtIn(CInt(ActiveControl.Tag))
                    Me.SelectNextControl(ActiveControl, True, True, True, True)
                End If
            End If
        End Sub

        Private Sub CntFP_FuncClick(ByVal intKey As Integer) Handles CntFP.FuncClick
            subFkey処理(intKey)
        End Sub

        Private Sub subFkey処理(ByVal intKey As Integer)
            If Fkey(intKey) = False Then Exit Sub
            ' Keys 5–8 need every enabled field to pass validation first; a failure cancels the
            ' key and no Out event is raised.
            If intKey >= 5 AndAlso intKey <= 8 AndAlso fnc全項目チェック() = False Then Exit Sub
            Select Case intKey
                ' Key 3 resets all fields to defaults and returns to the first field, then still
                ' raises Out.
                Case 3      '中止
                    sub初期値設定()
                    sub先頭項目へ()
                Case 13     '担当者
                    ' Accepts one to five digits; Cancel or any other input leaves the staff
                    ' number as it was, and the header shows it padded to five digits, e.g. 42
                    ' becomes 00042.
                    Dim strNo As String = InputBox("担当者番号（０－９９９９９）", CntHP.mcntHP_NAME(0), Format(glngIni担当者, "0"))
                    If System.Text.RegularExpressions.Regex.IsMatch(strNo, "^[0-9]{1,5}$") Then
                        glngIni担当者 = CLng(strNo)
                        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                        CntHP.mcntHP_Disp()
                    End If
            End Select
            ' Every enabled key that passed validation reaches here, keys 3 and 13 included after
            ' their local work, so the owner sees all of them.
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

        'ファンクションキーの状態を表示
        Public Sub subFkey_Function()
            ' Must be called after changing Fkey for the panel to reflect it; the panel is redrawn
            ' in mode 1, while field messages use mode 5.
            For i As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(i) = Fkey(i)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

    End Class

End Namespace
