Namespace Global.Frmプリント範囲

    ''' <summary>ヘッダーパネル（タイトル・プログラムID・版・店舗・端末・担当者・プリンター）</summary>
    Public Class cntヘッダーパネル
        Inherits UserControl

        ''' <summary>
        ''' There are twelve slots. mcntHP_Disp shows slot 0 as the title, slots 1 and 2 on the
        ''' left, and slots 3 to 8 and 11 on the right. Slots 9 and 10 are never displayed.
        ''' </summary>
        Public mcntHP_NAME(11) As String
        Private mlblTitle As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(Control.DefaultFont.FontFamily, 16, FontStyle.Bold)}
        Private mlblLeft As New Label With {.Dock = DockStyle.Left, .Width = 260, .TextAlign = ContentAlignment.MiddleLeft}
        Private mlblRight As New Label With {.Dock = DockStyle.Right, .Width = 420, .TextAlign = ContentAlignment.MiddleRight}

        Public Sub New()
            Me.Height = 60
            Me.Dock = DockStyle.Top
            Me.BackColor = Color.Navy
            Me.ForeColor = Color.White
            ' WinForms docks the last control in the collection first. Because the Fill title
            ' label is added first, it gets only the space left between the 260-pixel left label
            ' and the 420-pixel right label.
            Me.Controls.AddRange(New Control() {mlblTitle, mlblLeft, mlblRight})
        End Sub

        Public Sub mcntHP_Init()
            ' Clears every slot to Nothing. The & operator in mcntHP_Disp treats Nothing as an
            ' empty string, so cleared slots show as blanks rather than failing.
            Array.Clear(mcntHP_NAME, 0, mcntHP_NAME.Length)
        End Sub

        Public Sub mcntHP_Disp()
            ' The labels change only when this is called, so callers must fill mcntHP_NAME first.
            ' The settings dialog sets slot 11 and then calls this.
            mlblTitle.Text = mcntHP_NAME(0)
            mlblLeft.Text = mcntHP_NAME(1) & "  " & mcntHP_NAME(2)
            ' Slots 3 and 4, 5 and 6, and 7 and 8 are joined as pairs with no space inside a pair
            ' and two spaces between pairs. Slot 11 goes on a second line of the right label.
            mlblRight.Text = mcntHP_NAME(3) & mcntHP_NAME(4) & "  " & mcntHP_NAME(5) & mcntHP_NAME(6) & "  " &
                             mcntHP_NAME(7) & mcntHP_NAME(8) & vbCrLf & mcntHP_NAME(11)
        End Sub
    End Class

    ''' <summary>ファンクションキーパネル（キー・メッセージ・進捗）</summary>
    Public Class cntファンクションパネル
        Inherits UserControl

        ''' <summary>
        ''' Raised with the key number 1 to 24, taken from the clicked button's Tag.
        ''' </summary>
        Public Event FuncClick(ByVal intKey As Integer)

        ''' <summary>
        ''' Every per-key array has upper bound 24, and only indexes 1 to 24 are used. Index 0 is
        ''' never read.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        Public mcntFPintPbar(1) As Integer      '0=最大 1=値
        Private mlblMsg As New Label With {.Location = New Point(4, 4), .Size = New Size(700, 20)}
        Private mpbr As New ProgressBar With {.Location = New Point(712, 4), .Size = New Size(300, 18)}
        Private mbtn(24) As Button

        Public Sub New()
            Dim i As Integer
            Me.Height = 110
            Me.Dock = DockStyle.Bottom
            Me.BackColor = Color.Gainsboro
            Me.Controls.AddRange(New Control() {mlblMsg, mpbr})
            ' Twelve buttons per row, with a pitch of 84 pixels across and 40 pixels down. For
            ' example, i = 12 goes to (928, 28) and i = 13 wraps to (4, 68).
            For i = 1 To 24
                mbtn(i) = New Button With {.Tag = i, .TabStop = False, .Size = New Size(80, 38),
                                           .Location = New Point(4 + ((i - 1) Mod 12) * 84, 28 + ((i - 1) \ 12) * 40)}
                ' The handler reads the key number from the sender's Tag instead of the loop
                ' variable, so every button reports its own number.
                AddHandler mbtn(i).Click, Sub(s, e) RaiseEvent FuncClick(CInt(DirectCast(s, Button).Tag))
                Me.Controls.Add(mbtn(i))
            Next
        End Sub

        ''' <summary>
        ''' Colours and progress bar values are not cleared. Earlier colours stay until overwritten,
        ''' and the buttons keep their old look until cntsubFP_Disp(1) is called.
        ''' </summary>
        Public Sub mcntFP_Init()
            Array.Clear(mcntFPintF_FUNC, 0, mcntFPintF_FUNC.Length)
            Array.Clear(mcntFPstrL_NAME, 0, mcntFPstrL_NAME.Length)
            Array.Clear(mcntFPstrB_NAME, 0, mcntFPstrB_NAME.Length)
            mcntFPstrMsg = ""
        End Sub

        '1=キー表示 5=メッセージ表示 6=進捗表示
        Public Sub cntsubFP_Disp(ByVal intNo As Integer)
            Dim i As Integer
            ' Only 1, 5 and 6 do anything; any other number leaves the panel unchanged.
            Select Case intNo
                Case 1
                    For i = 1 To 24
                        mbtn(i).Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                        ' An unset Color is Color.Empty, so keys without an assigned colour show
                        ' black text on white.
                        mbtn(i).BackColor = If(mcntFPcolBColor(i).IsEmpty, Color.White, mcntFPcolBColor(i))
                        mbtn(i).ForeColor = If(mcntFPcolFColor(i).IsEmpty, Color.Black, mcntFPcolFColor(i))
                        ' A disabled button raises no Click, so FuncClick never fires for a key
                        ' whose flag is False.
                        mbtn(i).Enabled = mcntFPintF_FUNC(i)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    ' Refresh repaints at once, so the message appears even while the UI thread is
                    ' busy in a long loop.
                    mlblMsg.Refresh()
                Case 6
                    ' ProgressBar throws when Value is outside Minimum to Maximum, so the maximum
                    ' is kept at least 1 and the value is clamped. For example, a maximum of 0 and
                    ' a value of 5 give Maximum 1 and Value 1.
                    mpbr.Maximum = Math.Max(mcntFPintPbar(0), 1)
                    mpbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbr.Maximum)
                    mpbr.Refresh()
            End Select
        End Sub
    End Class

End Namespace
