' 置換部品: 帳票エンジン（ActiveReports）の代用品。どのレジストリにもないため、
' 本プロジェクトの帳票が呼ぶ部分だけを持つ。セクションを文字のページに割り付け、
' Viewer は画面に描き、PdfExport は PDF（標準の日本語 CID フォント）を書き、
' Print はプリンターの代わりにスプール用フォルダー（実行ファイルの隣の spool）へ
' 「プリンター名_日時.pdf」を１ジョブ１ファイルで書く。
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Namespace Global.GrapeCity.ActiveReports

    ''' <summary>帳票の文字項目（位置と大きさはインチ）</summary>
    Public Class TextBox
        Public Left, Top, Width As Single
        Public FontSize As Single = 9
        Public Alignment As HorizontalAlignment = HorizontalAlignment.Left
        Public Text As String = ""
        Public DataField As String = ""
        Public OutputFormat As String = ""
    End Class

    Public Class Label
        Inherits TextBox
    End Class

    ''' <summary>帳票のセクション（Format は割り付けの直前に呼ばれる）</summary>
    Public Class ReportSection
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Public Height As Single = 0.25
        Public DataField As String = ""         'グループの区切り項目
        Public ReadOnly Controls As New List(Of TextBox)

        Friend Sub OnFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>セクション形式の帳票</summary>
    Public Class SectionReport
        Public ReadOnly PageHeader As New ReportSection
        Public ReadOnly GroupHeader1 As New ReportSection
        Public ReadOnly Detail As New ReportSection
        Public PageWidth As Single = 11.69F
        Public PageHeight As Single = 8.27F
        Public Margin As Single = 0.4F
        Public DataSource As DataTable
        Public Document As SectionDocument
        Public PageNumber As Integer
        Public CurrentRow As DataRow
        Private mdblY As Single

        Public Sub Run()
            Dim objGroup As Object = Nothing
            Document = New SectionDocument With {.PageWidth = PageWidth, .PageHeight = PageHeight}
            PageNumber = 0
            For Each dr As DataRow In DataSource.Rows
                If GroupHeader1.DataField <> "" AndAlso (CurrentRow Is Nothing OrElse Not dr(GroupHeader1.DataField).Equals(objGroup)) Then
                    CurrentRow = dr
                    objGroup = dr(GroupHeader1.DataField)
                    subSection(GroupHeader1)
                End If
                CurrentRow = dr
                subSection(Detail)
            Next
            If PageNumber = 0 Then subNewPage()
        End Sub

        Private Sub subNewPage()
            PageNumber += 1
            Document.Pages.Add(New Page)
            mdblY = Margin
            subSection(PageHeader, False)
        End Sub

        Private Sub subSection(ByVal sec As ReportSection, Optional ByVal blnBreak As Boolean = True)
            Dim sngLine As Single
            Dim sngH As Single = sec.Height
            sec.OnFormat()
            For Each ctl As TextBox In sec.Controls
                If ctl.DataField <> "" AndAlso CurrentRow IsNot Nothing Then
                    ctl.Text = Microsoft.VisualBasic.Format(CurrentRow(ctl.DataField), ctl.OutputFormat)
                End If
                sngLine = ctl.FontSize / 72.0F * 1.3F
                sngH = Math.Max(sngH, ctl.Top + ctl.Text.Split(ControlChars.Lf).Length * sngLine)
            Next
            If blnBreak AndAlso (PageNumber = 0 OrElse mdblY + sngH > PageHeight - Margin) Then subNewPage()
            For Each ctl As TextBox In sec.Controls
                sngLine = ctl.FontSize / 72.0F * 1.3F
                Dim strLines() As String = ctl.Text.Replace(ControlChars.Cr, "").Split(ControlChars.Lf)
                For i As Integer = 0 To strLines.Length - 1
                    Document.Pages(Document.Pages.Count - 1).Items.Add(New PageText With {
                        .X = Margin + ctl.Left, .Y = mdblY + ctl.Top + i * sngLine, .Width = ctl.Width,
                        .Size = ctl.FontSize, .Alignment = ctl.Alignment, .Text = strLines(i)})
                Next
            Next
            mdblY += sngH
        End Sub
    End Class

    ''' <summary>プレビュー（ページを縦に並べて描く）</summary>
    Public Class Viewer
        Inherits ScrollableControl
        Private Const C_DPI As Single = 96
        Private mdoc As SectionDocument

        ''' <summary>
        ''' This stub viewer only paints the pages stacked vertically and has no toolbar, zoom or
        ''' print button, unlike the ActiveReports Viewer, which has its own toolbar.
        ''' </summary>
        Public Sub New()
            Me.AutoScroll = True
            Me.BackColor = Color.DimGray
            Me.DoubleBuffered = True
        End Sub

        Public Property Document() As SectionDocument
            Get
                Return mdoc
            End Get
            Set(ByVal value As SectionDocument)
                mdoc = value
                AutoScrollMinSize = New Size(CInt(mdoc.PageWidth * C_DPI) + 20, CInt((mdoc.PageHeight * C_DPI + 10) * mdoc.Pages.Count) + 10)
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mdoc Is Nothing Then Exit Sub
            Dim g As Graphics = e.Graphics
            g.TranslateTransform(AutoScrollPosition.X + 10, AutoScrollPosition.Y + 10)
            For Each pg As Page In mdoc.Pages
                g.FillRectangle(Brushes.White, 0, 0, mdoc.PageWidth * C_DPI, mdoc.PageHeight * C_DPI)
                For Each t As PageText In pg.Items
                    Using fnt As New Font(Me.Font.FontFamily, t.Size, GraphicsUnit.Point)
                        Dim sngW As Single = g.MeasureString(t.Text, fnt).Width
                        Dim sngX As Single = t.X * C_DPI
                        If t.Alignment = HorizontalAlignment.Right Then sngX += t.Width * C_DPI - sngW
                        If t.Alignment = HorizontalAlignment.Center Then sngX += (t.Width * C_DPI - sngW) / 2
                        g.DrawString(t.Text, fnt, Brushes.Black, sngX, t.Y * C_DPI)
                    End Using
                Next
                g.TranslateTransform(0, mdoc.PageHeight * C_DPI + 10)
            Next
        End Sub
    End Class

End Namespace

Namespace Global.GrapeCity.ActiveReports.Document.Section
    ''' <summary>割り付けたページ</summary>
    Public Class Page
        Public ReadOnly Items As New List(Of PageText)
    End Class

    Public Class PageText
        Public X, Y, Width, Size As Single
        Public Alignment As HorizontalAlignment
        Public Text As String
    End Class
End Namespace

Namespace Global.GrapeCity.ActiveReports.Document
    ''' <summary>帳票の実行結果</summary>
    Public Class SectionDocument
        Public PageWidth, PageHeight As Single
        Public ReadOnly Pages As New List(Of Page)

        'プリンターの代わり: spool フォルダーへ「プリンター名_日時.pdf」
        Public Sub Print(ByVal strPrinter As String)
            Dim strDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "spool")
            Directory.CreateDirectory(strDir)
            For Each c As Char In Path.GetInvalidFileNameChars()
                strPrinter = strPrinter.Replace(c, "_"c)
            Next
            Call New Export.Pdf.PdfExport().Export(Me, Path.Combine(strDir, strPrinter & "_" & Format(Now, "yyyyMMddHHmmssfff") & ".pdf"))
        End Sub
    End Class
End Namespace

Namespace Global.GrapeCity.ActiveReports.Export.Pdf
    ''' <summary>PDF 書出し（HeiseiKakuGo-W5、UniJIS-UCS2-H、埋め込みなし）</summary>
    Public Class PdfExport
        Public Sub Export(ByVal doc As SectionDocument, ByVal strFile As String)
            Dim lstObj As New List(Of String)
            Dim strKids As New StringBuilder
            Dim i As Integer
            Dim sbCMap As New StringBuilder("/CIDInit /ProcSet findresource begin 12 dict begin begincmap /CIDSystemInfo << /Registry (Adobe) /Ordering (UCS) /Supplement 0 >> def /CMapName /UCS def /CMapType 2 def 1 begincodespacerange <0000> <FFFF> endcodespacerange" & vbLf)
            For i = 0 To 255
                If i Mod 100 = 0 Then sbCMap.Append(Math.Min(100, 256 - i) & " beginbfrange" & vbLf)
                sbCMap.AppendFormat("<{0:X2}00> <{0:X2}FF> <{0:X2}00>" & vbLf, i)
                If i Mod 100 = 99 Or i = 255 Then sbCMap.Append("endbfrange" & vbLf)
            Next
            sbCMap.Append("endcmap CMapName currentdict /CMap defineresource pop end end")
            lstObj.Add("<< /Type /Catalog /Pages 2 0 R >>")
            lstObj.Add("")
            lstObj.Add("<< /Type /Font /Subtype /Type0 /BaseFont /HeiseiKakuGo-W5 /Encoding /UniJIS-UCS2-H /DescendantFonts [4 0 R] /ToUnicode 5 0 R >>")
            lstObj.Add("<< /Type /Font /Subtype /CIDFontType0 /BaseFont /HeiseiKakuGo-W5 /CIDSystemInfo << /Registry (Adobe) /Ordering (Japan1) /Supplement 2 >> /FontDescriptor 6 0 R /DW 1000 /W [1 95 500 231 389 500] >>")
            lstObj.Add(fncStream(sbCMap.ToString))
            lstObj.Add("<< /Type /FontDescriptor /FontName /HeiseiKakuGo-W5 /Flags 4 /FontBBox [-92 -250 1010 922] /ItalicAngle 0 /Ascent 880 /Descent -120 /CapHeight 737 /StemV 93 >>")
            For Each pg As Page In doc.Pages
                Dim sb As New StringBuilder
                For Each t As PageText In pg.Items
                    Dim sngW As Single = 0
                    Dim strHex As New StringBuilder
                    For Each c As Char In t.Text
                        ' The stub estimates text width for alignment as half the font size for
                        ' each character below code 128 and the full size for all others. The
                        ' ActiveReports PDF export lays text out with the font's real metrics.
                        sngW += If(AscW(c) < 128, 0.5F, 1.0F) * t.Size / 72.0F
                        strHex.Append(AscW(c).ToString("X4"))
                    Next
                    Dim sngX As Single = t.X
                    If t.Alignment = HorizontalAlignment.Right Then sngX += t.Width - sngW
                    If t.Alignment = HorizontalAlignment.Center Then sngX += (t.Width - sngW) / 2
                    sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, "BT /F1 {0:0.##} Tf {1:0.##} {2:0.##} Td <{3}> Tj ET" & vbLf,
                                    t.Size, sngX * 72, (doc.PageHeight - t.Y) * 72 - t.Size, strHex)
                Next
                lstObj.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0:0.##} {1:0.##}] /Resources << /Font << /F1 3 0 R >> >> /Contents {2} 0 R >>",
                                         doc.PageWidth * 72, doc.PageHeight * 72, lstObj.Count + 2))
                strKids.Append(lstObj.Count & " 0 R ")
                lstObj.Add(fncStream(sb.ToString))
            Next
            lstObj(1) = "<< /Type /Pages /Kids [" & strKids.ToString & "] /Count " & doc.Pages.Count & " >>"

            Using fs As New FileStream(strFile, FileMode.Create)
                Dim lstPos As New List(Of Long)
                Dim subWrite As Action(Of String) = Sub(s) fs.Write(Encoding.ASCII.GetBytes(s), 0, s.Length)
                subWrite("%PDF-1.4" & vbLf)
                For i = 0 To lstObj.Count - 1
                    lstPos.Add(fs.Position)
                    subWrite((i + 1) & " 0 obj" & vbLf & lstObj(i) & vbLf & "endobj" & vbLf)
                Next
                Dim lngXref As Long = fs.Position
                subWrite("xref" & vbLf & "0 " & (lstObj.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each lngPos As Long In lstPos
                    subWrite(lngPos.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                subWrite("trailer" & vbLf & "<< /Size " & (lstObj.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & lngXref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub

        Private Function fncStream(ByVal strData As String) As String
            Return "<< /Length " & strData.Length & " >>" & vbLf & "stream" & vbLf & strData & vbLf & "endstream"
        End Function
    End Class
End Namespace
