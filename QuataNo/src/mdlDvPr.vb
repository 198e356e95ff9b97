' Prints one page of fields, each placed in millimetres, through the shared pdcPrinter. DrvPrint
' sets the paper, orientation and copies, stores the page in PrFM and PrText, and attaches
' PrintPageSub only for its single Print call. PrintPageSub then draws each field with
' DrvPrintField. DrvPrintField works on any Graphics it is given, and it reports each field's
' drawn size in mm through Sts. Helpers convert between pixels and millimetres and list the
' installed printers.
Namespace BaseLib205

    ' 印刷ドライバー
    ' 1ページ分のフィールド(文字・罫線・枠)を mm 単位の位置で pdcPrinter へ印刷する
    Public Module mdlDvPr
        ''' <summary>
        ''' Shared by every call; DrvPrInit recreates it if it has been set to Nothing.
        ''' </summary>
        Public pdcPrinter As New Printing.PrintDocument
        Public PreViewF As Boolean      ' 画面への描画中 (DrvPrintField は渡された Graphics に描く)
        Public MaxFldQ As Integer

        ' 印刷フィールド
        Public Structure DrvPrStrct
            Public FldType As Short      ' 0=文字, 2=罫線・枠
            Public FontName As String
            Public FontSize As Single
            Public FontItalic As Boolean
            Public FontBold As Boolean
            Public x As Single           ' mm
            Public y As Single           ' mm
            Public ImgWidth As Single    ' 0.1mm
            Public ImgHeight As Single   ' 0.1mm
            Public LineWidth As Short    ' 0=細線, 3=太線
        End Structure

        ' 用紙・フィールド定義
        Public Structure FmDvStrct
            Public Drct As Short         ' 0=縦
            Public PPtype As Short       ' 9=A4, 13=B5
            Public PPx As Single         ' mm
            Public PPy As Single         ' mm
            ''' <summary>
            ''' PrintPageSub reads FldDt and the text array at indexes 0 to fldQ-1, so both arrays
            ''' must hold at least fldQ entries.
            ''' </summary>
            Public fldQ As Integer
            Public FldDt() As DrvPrStrct
        End Structure

        ' 画面表示フィールドの状態
        Public Structure DspFldStrct
            Public Width As Single
            Public Height As Single
        End Structure

        Private Const DefaultFontName As String = "ＭＳ 明朝"
        Private Const DefaultFontSize As Single = 9

        ' 印刷中のページ (PrintPage で使用)
        Private PrFM As FmDvStrct
        Private PrText() As String

        ' 印刷ドライバーの初期化  引数は旧ドライバー(NOWFONT.dat)用で使用しない
        Public Function DrvPrInit(ByVal a1 As Integer, ByVal a2 As Integer, ByVal a3 As Integer, ByVal a4 As Integer, ByVal BackColor As Integer, ByVal a6 As Integer, ByVal s As String, ByVal Ratio As Single, ByVal a9 As Integer) As Short
            If pdcPrinter Is Nothing Then pdcPrinter = New Printing.PrintDocument
            PreViewF = False
            Return 0
        End Function

        ' 文字フィールドの既定値
        Public Sub DrvPrDefault(ByRef PD As DrvPrStrct)
            With PD
                .FldType = 0
                .FontName = DefaultFontName
                .FontSize = DefaultFontSize
                .FontItalic = False
                .FontBold = False
                .x = 0 : .y = 0
                .ImgWidth = 0 : .ImgHeight = 0
                .LineWidth = 0
            End With
        End Sub

        ' 新しい用紙定義 (A4 縦、フィールドなし)
        Public Sub GetFmNewDt(ByRef FM As FmDvStrct)
            With FM
                .Drct = 0
                .PPtype = Printing.PaperKind.A4
                .PPx = 210
                .PPy = 297
                .fldQ = 0
                ' With fldQ at 0, the PrintPageSub loop does not run, so the Nothing array is
                ' never indexed.
                .FldDt = Nothing
            End With
        End Sub

        ' 1フィールドを g へ描く  位置は PD.x + x, PD.y + y (mm)
        ' 罫線・枠: 幅 0 で縦線、高さ 0 で横線、両方あれば枠
        ' 描画はポイント単位、文字の大きさもワールド単位(=ポイント)で指定する
        ' (Mono の印刷ではポイント以外の単位で文字の位置が、ポイント指定のフォントで大きさが正しく換算されない)
        Public Function DrvPrintField(ByVal g As Graphics, ByRef PD As DrvPrStrct, ByRef Text As String, ByVal x As Single, ByVal y As Single, ByRef Sts As DspFldStrct) As Short
            ' About 2.835 points per mm, so a field at 10 mm lands at about 28.35 pt.
            Const Pt As Single = 72 / 25.4!     ' 1mm のポイント数
            ' The caller's page unit is saved here and restored in Finally, so the Graphics is
            ' returned unchanged even if drawing throws.
            Dim OldUnit As GraphicsUnit = g.PageUnit
            Dim px, py, w, h As Single

            g.PageUnit = GraphicsUnit.Point
            Try
                With PD
                    px = (.x + x) * Pt : py = (.y + y) * Pt
                    If .FldType = 2 Then
                        ' Sizes are stored in 0.1 mm units; for example, ImgWidth 500 is 50 mm,
                        ' which is about 141.7 pt.
                        w = .ImgWidth / 10 * Pt : h = .ImgHeight / 10 * Pt
                        Sts.Width = .ImgWidth / 10 : Sts.Height = .ImgHeight / 10
                        ' When both sizes are 0, nothing is drawn, but Sts still reports 0 x 0.
                        If w > 0 Or h > 0 Then
                            ' 線の太さ 0:0.1mm ～ 3:0.4mm
                            Using pn As New Pen(Color.Black, (.LineWidth + 1) * 0.1! * Pt)
                                If w > 0 And h > 0 Then
                                    g.DrawRectangle(pn, px, py, w, h)
                                Else
                                    ' Here one of w or h is 0, so the line runs straight across or
                                    ' straight down from the field origin.
                                    g.DrawLine(pn, px, py, px + w, py + h)
                                End If
                            End Using
                        End If
                    ElseIf Text <> "" Then
                        Dim st As FontStyle = FontStyle.Regular
                        If .FontBold Then st = st Or FontStyle.Bold
                        If .FontItalic Then st = st Or FontStyle.Italic
                        Using ft As New Font(If(.FontName = "", DefaultFontName, .FontName), .FontSize, st, GraphicsUnit.World, 128)
                            ' 1文字ずつ等幅(半角は全角の半分)の位置に置く。呼出し側は桁数 x 半角幅で配置する
                            ' (Mono の印刷は文字送りをポイントに丸めるため、まとめて描くと桁がずれる)
                            Dim cx As Single = px
                            For Each c As Char In Text
                                ' Half-width and full-width spaces are not drawn, but they still
                                ' advance the position.
                                If c <> " "c And c <> "　"c Then g.DrawString(c, ft, Brushes.Black, cx, py)
                                ' The step is LenAsc(c) times half the font size in points, so the
                                ' column pitch depends on the per-character count LenAsc returns.
                                cx = cx + LenAsc(c) * .FontSize / 2
                            Next
                            ' The width is converted back from points to mm, so callers get the
                            ' same units they used to place the field.
                            Sts.Width = (cx - px) / Pt : Sts.Height = ft.GetHeight(g) / Pt
                        End Using
                    Else
                        Sts.Width = 0 : Sts.Height = 0
                    End If
                End With
            Finally
                g.PageUnit = OldUnit
            End Try
            Return 0
        End Function

        ' 1ページ印刷  Copies 部数(部単位なし)
        ' BaseX/BaseY は呼出し側でフィールド位置に加算済みのため使用しない
        Public Function DrvPrint(ByRef FM As FmDvStrct, ByRef Text() As String, ByVal Copies As Short, ByVal BaseX As Short, ByVal BaseY As Short, ByVal Flag As Integer) As Short
            Try
                With pdcPrinter
                    SetPaper(FM)
                    .DefaultPageSettings.Landscape = (FM.Drct <> 0)
                    ' A copy count of 0 or less is raised to 1.
                    If Copies < 1 Then Copies = 1
                    .PrinterSettings.Copies = Copies
                    .PrinterSettings.Collate = False

                    PrFM = FM : PrText = Text
                    ' The handler is added on each call and removed in Finally, so repeated
                    ' DrvPrint calls never stack handlers or print a page twice.
                    AddHandler .PrintPage, AddressOf PrintPageSub
                    Try
                        .Print()
                    Finally
                        RemoveHandler .PrintPage, AddressOf PrintPageSub
                        PrText = Nothing
                    End Try
                End With
            Catch ex As Exception
                ' Any exception from setting the paper or from Print is reported to the user and
                ' turns into a return value of -1.
                MsgBox("印刷に失敗しました。" & vbCrLf & "(" & ex.Message & ")", MsgBoxStyle.OkOnly)
                Return -1
            End Try
            Return 0
        End Function

        ' 用紙: 種類が一致するもの、無ければ寸法が一致するもの、無ければ寸法指定
        Private Sub SetPaper(ByRef FM As FmDvStrct)
            ' The paper size is in hundredths of an inch; for example, 210 mm becomes 826.8, which
            ' rounds to 827, and 297 mm becomes 1169.
            Dim w As Integer = CInt(FM.PPx / 25.4 * 100)   ' 1/100 inch
            Dim h As Integer = CInt(FM.PPy / 25.4 * 100)
            Dim ps As Printing.PaperSize

            With pdcPrinter
                For Each ps In .PrinterSettings.PaperSizes
                    If ps.Kind = FM.PPtype Then
                        .DefaultPageSettings.PaperSize = ps
                        Exit Sub
                    End If
                Next
                For Each ps In .PrinterSettings.PaperSizes
                    ' The match tolerance is 5 hundredths of an inch (about 1.27 mm) on each side.
                    If Math.Abs(ps.Width - w) <= 5 And Math.Abs(ps.Height - h) <= 5 Then
                        .DefaultPageSettings.PaperSize = ps
                        Exit Sub
                    End If
                Next
                ' When neither search matches, a custom size is used, named after the PaperKind
                ' enum value (for example "A4").
                .DefaultPageSettings.PaperSize = New Printing.PaperSize(CType(FM.PPtype, Printing.PaperKind).ToString, w, h)
            End With
        End Sub

        Private Sub PrintPageSub(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
            Dim i As Integer
            Dim Sts As DspFldStrct = Nothing

            For i = 1 To PrFM.fldQ
                DrvPrintField(e.Graphics, PrFM.FldDt(i - 1), PrText(i - 1), 0, 0, Sts)
            Next i
            ' Each call always prints exactly one page.
            e.HasMorePages = False
        End Sub

        Public Function PixelToMM_X(ByVal Px As Single, ByVal g As Graphics) As Single
            ' For example, 96 px at 96 dpi gives 25.4 mm.
            Return Px * 25.4! / g.DpiX
        End Function

        Public Function PixelToMM_Y(ByVal Px As Single, ByVal g As Graphics) As Single
            Return Px * 25.4! / g.DpiY
        End Function

        Public Function MMToPixel_Y(ByVal MM As Single, ByVal g As Graphics) As Single
            Return MM * g.DpiY / 25.4!
        End Function

        Public Function SetNewFont(ByVal FontName As String, ByVal FontSize As Single) As Font
            Return New Font(FontName, FontSize, FontStyle.Regular, GraphicsUnit.Point, 128)
        End Function

        ' インストールされているプリンター名  戻り値は数
        Public Function GetPrinterName(ByRef Names() As String) As Short
            Dim i As Short
            Dim n As Short = Printing.PrinterSettings.InstalledPrinters.Count

            ' When no printers are installed, n is 0, so Names becomes an empty array and 0 is
            ' returned.
            ReDim Names(n - 1)
            For i = 1 To n
                Names(i - 1) = Printing.PrinterSettings.InstalledPrinters(i - 1)
            Next i
            Return n
        End Function

        ' 既定のプリンター名
        Public Function GetNowPrinter() As String
            ' A new PrinterSettings starts out on the system default printer, so its name is the
            ' default printer's name.
            Return New Printing.PrinterSettings().PrinterName
        End Function
    End Module

End Namespace
