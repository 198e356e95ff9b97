' Helpers for fixed-width Shift_JIS text, money and date strings, a small Decimal calculator, path
' handling, and Shift_JIS CSV and text files. Every byte-width measure goes through the one SJis
' encoding, so a full-width character counts 2 bytes and an ASCII character counts 1. Date strings
' are split by SplitDate and checked by MakeDate. The serial-number pair DateConvToSN and
' DateConvFromSN lets IncDate add days. CalcDecAll drives CalcExpr, CalcTerm and CalcFactor, which
' share one ByRef position. The readers call FileCheck first, and the readers and CsvWrite report
' exceptions through ErrDisp, while TextWrite lets them reach the caller.
Namespace BaseLib205

    ' 文字列(Shift_JISバイト数)・日付・パス・ファイル入出力
    Public Module FileIO205

        ' 固定長フィールドやファイルはShift_JIS(932)で数える
        Private ReadOnly SJis As System.Text.Encoding = System.Text.Encoding.GetEncoding(932)
        ' パスの区切り (呼出し側は "\" で組み立てる。MONO_IOMAP=all で動作)
        Private Const PathMark As String = "\"

        '----------------------------------------------------
        ' 数値
        Public Function IsMax(ByVal a As Integer, ByVal b As Integer) As Integer
            If a > b Then Return a
            Return b
        End Function
        Public Function IsMin(ByVal a As Integer, ByVal b As Integer) As Integer
            If a < b Then Return a
            Return b
        End Function
        ' Value を MinV～MaxV に収める (引数の順は 値, 最大, 最小)
        Public Function BetweenMaxMin(ByVal Value As Integer, ByVal MaxV As Integer, ByVal MinV As Integer) As Integer
            ' Max is tested first: BetweenMaxMin(15, 10, 1) gives 10 and BetweenMaxMin(-3, 10, 1)
            ' gives 1.
            If Value > MaxV Then Return MaxV
            If Value < MinV Then Return MinV
            Return Value
        End Function

        '----------------------------------------------------
        ' Shift_JISバイト数の文字列操作
        ' 左から n バイト。全角文字を割らず、足りない分は空白で埋めて丁度 n バイトにする
        Public Function LeftAsc(ByVal s As String, ByVal n As Integer) As String
            If n <= 0 Then Return ""
            If s Is Nothing Then s = ""
            Dim sb As New System.Text.StringBuilder
            Dim cnt As Integer = 0
            ' Each character is measured on its own, and the loop stops at the first one that
            ' would pass n. A full-width character that would straddle the limit is dropped and
            ' its room becomes a space. Example: with n = 5 and three full-width characters, two
            ' fit (4 bytes), the third would make 6, so two characters plus one space are
            ' returned.
            For Each c As Char In s
                Dim w As Integer = SJis.GetByteCount(c.ToString)
                If cnt + w > n Then Exit For
                sb.Append(c)
                cnt += w
            Next
            ' cnt never exceeds n, so the padding is never negative.
            Return sb.ToString & Space(n - cnt)
        End Function
        ' 右から n バイト。足りない分は左を空白で埋める (右寄せ)
        Public Function RightAsc(ByVal s As String, ByVal n As Integer) As String
            If n <= 0 Then Return ""
            If s Is Nothing Then s = ""
            Dim cnt As Integer = 0
            Dim i As Integer = s.Length
            ' Walks backwards from the last character, keeping what fits. RightAsc("12345", 3)
            ' gives "345", and RightAsc("ab", 4) gives "  ab".
            Do While i > 0
                Dim w As Integer = SJis.GetByteCount(s.Substring(i - 1, 1))
                If cnt + w > n Then Exit Do
                cnt += w
                i -= 1
            Loop
            Return Space(n - cnt) & s.Substring(i)
        End Function
        Public Function LenAsc(ByVal s As String) As Integer
            If s Is Nothing Then Return 0
            Return SJis.GetByteCount(s)
        End Function
        Public Function ConvToByte(ByVal s As String) As Byte()
            If s Is Nothing Then s = ""
            Return SJis.GetBytes(s)
        End Function
        Public Function ConvToUnicode(ByVal b() As Byte) As String
            If b Is Nothing Then Return ""
            Return SJis.GetString(b)
        End Function
        ' Start は1から。範囲外の分は返さない
        Public Function MidByte(ByVal b() As Byte, ByVal Start As Integer, ByVal Length As Integer) As Byte()
            Dim st As Integer = Start - 1
            ' Start 0, a Start past the end, a zero Length or Nothing all give an empty array
            ' rather than an exception.
            If b Is Nothing OrElse st < 0 OrElse st >= b.Length OrElse Length <= 0 Then Return New Byte() {}
            ' Length is cut to what remains. With 5 bytes, Start 4 and Length 10, st is 3 and n is
            ' min(10, 2) = 2.
            Dim n As Integer = IsMin(Length, b.Length - st)
            Dim r(n - 1) As Byte
            Array.Copy(b, st, r, 0, n)
            Return r
        End Function
        ' 固定長文字列の NUL 以降と末尾の空白を除く
        Public Function RtrimNull(ByVal s As String) As String
            If s Is Nothing Then Return ""
            ' The string is cut at the first NUL, and VB RTrim then removes trailing spaces only.
            Dim p As Integer = s.IndexOf(ChrW(0))
            If p >= 0 Then s = s.Substring(0, p)
            Return RTrim(s)
        End Function
        ' CVI/MKI 相当 : cvs(1)=下位バイト cvs(2)=上位バイト (cvs(0)は未使用)
        Public Sub CnvCvi(ByRef Value As Integer, ByVal cvs() As Byte)
            ' cvs needs at least three elements. On a little-endian machine the two bytes form a
            ' signed 16-bit value that is then widened: {&HFF, &H7F} gives 32767, and {&HFF, &HFF}
            ' gives -1.
            Value = BitConverter.ToInt16(New Byte() {cvs(1), cvs(2)}, 0)
        End Sub
        Public Sub CnvMki(ByVal Value As Integer, ByVal cvs() As Byte)
            ' Only the low 16 bits are stored, so 65535 and -1 write the same two bytes.
            cvs(1) = CByte(Value And &HFF)
            cvs(2) = CByte((Value >> 8) And &HFF)
        End Sub

        '----------------------------------------------------
        ' 金額 : 数値文字列 → 桁区切り表示 (Width>0 なら右寄せ)。空白は空白のまま
        Public Function ConvGenToCur(ByVal s As String, ByVal Width As Short) As String
            ' Commas go before Val because Val stops at the first character it cannot read, so
            ' "1,234" would give 1. "12abc" gives 12, and a non-numeric string gives 0, shown as
            ' "0".
            Dim wk As String = Trim((s & "").Replace(",", ""))
            If wk = "" Then Return ""
            ' "#,0" drops the fraction and groups digits with the current culture's separator:
            ' 1234567 becomes "1,234,567".
            wk = Format(Val(wk), "#,0")
            ' RightAsc pads on the left to Width bytes, and a longer result keeps only its
            ' rightmost Width bytes.
            If Width > 0 Then wk = RightAsc(wk, Width)
            Return wk
        End Function
        ' 金額 : 表示 → 数値文字列 (区切り・空白・継続マーク"+"を除く。Width>0 なら最大桁数)
        Public Function ConvCurToGen(ByVal s As String, ByVal Width As Short) As String
            Dim sb As New System.Text.StringBuilder
            For Each c As Char In s & ""
                ' Only ASCII digits, minus and period survive, wherever they are: "-1,234+"
                ' becomes "-1234". Full-width digits are dropped.
                If "0123456789-.".IndexOf(c) >= 0 Then sb.Append(c)
            Next
            Dim wk As String = sb.ToString
            ' The cut keeps the leftmost Width characters.
            If Width > 0 AndAlso wk.Length > Width Then wk = wk.Substring(0, Width)
            Return wk
        End Function

        '----------------------------------------------------
        ' 日付 : "yyyyMMdd" / "yyyy/MM/dd" / "yy-MM-dd" などを年月日に分ける
        Private Function SplitDate(ByVal s As String, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer) As Boolean
            Dim wk As String = Trim(s & "")
            ' Any mix of "/", "-" and "." splits the parts.
            Dim p() As String = wk.Split("/"c, "-"c, "."c)
            If p.Length = 1 Then
                ' Without separators, exactly 8 characters are required, cut 4 + 2 + 2.
                If wk.Length <> 8 Then Return False
                p = New String() {wk.Substring(0, 4), wk.Substring(4, 2), wk.Substring(6, 2)}
            End If
            If p.Length <> 3 Then Return False
            For Each x As String In p
                ' Each part must be 1 to 4 ASCII digits. The explicit range test rejects other
                ' Unicode digits, so CInt below cannot fail.
                If x = "" OrElse x.Length > 4 Then Return False
                For Each c As Char In x
                    If c < "0"c OrElse c > "9"c Then Return False
                Next
            Next
            y = CInt(p(0)) : m = CInt(p(1)) : d = CInt(p(2))
            Return True
        End Function
        ' 年月日の妥当性 (2桁年は西暦に直す)
        Private Function MakeDate(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer, ByRef dt As Date) As Boolean
            ' A year below 100 is widened through the invariant calendar's two-digit-year window,
            ' while three-digit years stay as given.
            If y < 100 Then y = Globalization.CultureInfo.InvariantCulture.Calendar.ToFourDigitYear(y)
            If y < 1 OrElse y > 9999 OrElse m < 1 OrElse m > 12 Then Return False
            ' The day is checked against DaysInMonth, so day 30 of month 2 returns False before
            ' New Date could throw.
            If d < 1 OrElse d > Date.DaysInMonth(y, m) Then Return False
            dt = New Date(y, m, d)
            Return True
        End Function
        Private Function FormatYMD(ByVal dt As Date, ByVal Sep As String) As String
            Return Format(dt.Year, "0000") & Sep & Format(dt.Month, "00") & Sep & Format(dt.Day, "00")
        End Function
        ' yyyyMMdd ⇔ yyyy<Sep>MM<Sep>dd
        Public Function DateConv(ByVal s As String, ByVal Sep As String) As String
            Dim y, m, d As Integer
            ' No validation happens here: a month of 13 is reformatted, not rejected. Only text
            ' SplitDate cannot read comes back unchanged.
            If Not SplitDate(s, y, m, d) Then Return s
            ' A two-digit year is padded, not widened: 24 becomes "0024".
            Return Format(y, "0000") & Sep & Format(m, "00") & Sep & Format(d, "00")
        End Function
        ' Mode 0 : yyyyMMdd → "yyyy年MM月dd日"   Mode 1 : "yyyy年MM月dd日" → yyyyMMdd
        ' (Flag は呼出し側が Mode 0 で False、Mode 1 で True を渡すのみ)
        Public Function DateConvWide(ByVal s As String, ByVal Mode As Short, ByVal Flag As Boolean) As String
            Dim y, m, d As Integer
            If Mode = 0 Then
                If Not SplitDate(s, y, m, d) Then Return s
                Return Format(y, "0000") & "年" & Format(m, "00") & "月" & Format(d, "00") & "日"
            End If
            ' A complete "年月日" string splits into four parts, the last one empty, so three or more
            ' parts are needed. Val turns a non-numeric part into 0, printed as zeros.
            Dim p() As String = (s & "").Split("年"c, "月"c, "日"c)
            If p.Length < 3 Then Return s
            Return Format(Val(p(0)), "0000") & Format(Val(p(1)), "00") & Format(Val(p(2)), "00")
        End Function
        ' 日付の通し番号 (Date.ToOADate、GetDateSN と同じ)。不正な日付は例外
        Public Function DateConvToSN(ByVal s As String) As Integer
            Dim y, m, d As Integer
            Dim dt As Date
            ' Unlike DateConv, this requires a real calendar date.
            If Not SplitDate(s, y, m, d) OrElse Not MakeDate(y, m, d, dt) Then
                Throw New ArgumentException("日付が異常です (" & s & ")")
            End If
            ' The date has no time of day, so ToOADate is a whole day count and CInt loses
            ' nothing.
            Return CInt(dt.ToOADate)
        End Function
        Public Function DateConvFromSN(ByVal SN As Integer, Optional ByVal Sep As String = "/") As String
            ' FormatYMD always writes a four-digit year.
            Return FormatYMD(Date.FromOADate(SN), Sep)
        End Function
        ' 0 : 正しい日付  -1 : 異常 (2月30日など)
        Public Function CheckDate(ByVal s As String) As Short
            Dim y, m, d As Integer
            Dim dt As Date
            ' Same parse and check as DateConvToSN, reporting -1 instead of throwing.
            If Not SplitDate(s, y, m, d) OrElse Not MakeDate(y, m, d, dt) Then Return -1
            Return 0
        End Function
        Public Function GetLastDay(ByVal Year As Short, ByVal Month As Short) As Short
            ' Date.DaysInMonth throws for a month outside 1 to 12.
            Return CShort(Date.DaysInMonth(Year, Month))
        End Function
        ' yyyyMMdd に Days 日を加える
        Public Function IncDate(ByVal ymd As String, ByVal Days As Integer) As String
            ' Days may be negative. The empty separator returns yyyyMMdd, and a bad input throws
            ' ArgumentException from DateConvToSN.
            Return DateConvFromSN(DateConvToSN(ymd) + Days, "")
        End Function

        '----------------------------------------------------
        ' 計算式 (+ - * / と括弧) を Decimal で計算する。式が異常なら例外
        ' n : 呼出し側は30 (桁数)。割り算の結果は小数 n 桁(最大28)に丸める
        Public Function CalcDecAll(ByVal Expr As String, ByVal n As Integer) As Decimal
            ' 桁区切りのカンマと空白は無視する (表示中の金額をそのまま確定した場合)
            Dim wk As String = (Expr & "").Replace(",", "").Replace(" ", "").Replace("　", "")
            ' pos is shared by the three parse functions, and each one advances it past the text
            ' it consumed.
            Dim pos As Integer = 0
            ' The scale is clamped to 0 to 28, the range Math.Round accepts for Decimal, so the
            ' callers' 30 becomes 28.
            Dim r As Decimal = CalcExpr(wk, pos, IsMin(IsMax(n, 0), 28))
            ' Parsing stops at the first character no rule accepts. Leftovers such as "2)" or "3x"
            ' leave pos short of the end and are rejected.
            If pos <> wk.Length Then Throw New FormatException("計算式が異常です (" & Expr & ")")
            Return r
        End Function
        Private Function CalcExpr(ByVal s As String, ByRef pos As Integer, ByVal dec As Integer) As Decimal
            ' This is the lowest precedence level, evaluated left to right, so "10-3-2" gives 5.
            Dim r As Decimal = CalcTerm(s, pos, dec)
            Do While pos < s.Length AndAlso (s(pos) = "+"c OrElse s(pos) = "-"c)
                Dim op As Char = s(pos)
                pos += 1
                If op = "+"c Then r += CalcTerm(s, pos, dec) Else r -= CalcTerm(s, pos, dec)
            Loop
            Return r
        End Function
        Private Function CalcTerm(ByVal s As String, ByRef pos As Integer, ByVal dec As Integer) As Decimal
            Dim r As Decimal = CalcFactor(s, pos, dec)
            Do While pos < s.Length AndAlso (s(pos) = "*"c OrElse s(pos) = "/"c)
                Dim op As Char = s(pos)
                pos += 1
                Dim v As Decimal = CalcFactor(s, pos, dec)
                ' Only division is rounded, using Math.Round's default round-half-to-even. With
                ' dec 0, "5/2" gives 2. A zero divisor throws DivideByZeroException, and an
                ' oversized product throws OverflowException.
                If op = "*"c Then r *= v Else r = Math.Round(r / v, dec)
            Loop
            Return r
        End Function
        Private Function CalcFactor(ByVal s As String, ByRef pos As Integer, ByVal dec As Integer) As Decimal
            If pos >= s.Length Then Throw New FormatException("計算式が異常です")
            Select Case s(pos)
                Case "-"c
                    pos += 1
                    ' Signs recurse, so "--5" gives 5 and "-(2+3)" gives -5.
                    Return -CalcFactor(s, pos, dec)
                Case "+"c
                    pos += 1
                    Return CalcFactor(s, pos, dec)
                Case "("c
                    pos += 1
                    Dim r As Decimal = CalcExpr(s, pos, dec)
                    ' A "(" without a matching ")" is rejected here.
                    If pos >= s.Length OrElse s(pos) <> ")"c Then Throw New FormatException("計算式の括弧が異常です")
                    pos += 1
                    Return r
            End Select
            Dim st As Integer = pos
            Do While pos < s.Length AndAlso (Char.IsDigit(s(pos)) OrElse s(pos) = "."c)
                pos += 1
            Loop
            If pos = st Then Throw New FormatException("計算式が異常です")
            ' Only digits and dots are collected, so "1.2.3" reaches Decimal.Parse and throws
            ' FormatException. The invariant culture keeps "." as the decimal point.
            Return Decimal.Parse(s.Substring(st, pos - st), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture)
        End Function

        '----------------------------------------------------
        ' パス・ファイル
        ' 実行ファイルのフォルダ + FileName
        Public Function AddAppPath(ByVal FileName As String) As String
            ' 区切りは OS のもの: Image.FromFile など GDI+ に渡るパスは MONO_IOMAP が効かない
            Return LinkPathFile(AppDomain.CurrentDomain.BaseDirectory, FileName).Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        End Function
        ' パスとファイル名を区切り1つで結ぶ (FileName 末尾の区切りはそのまま)
        Public Function LinkPathFile(ByVal PathName As String, ByVal FileName As String) As String
            Dim fn As String = FileName & ""
            ' With no folder, FileName comes back unchanged, including any leading separators.
            If PathName & "" = "" Then Return fn
            ' Leading separators are removed so the join has exactly one: "dir" and "\f.txt" give
            ' "dir\f.txt".
            Do While fn.StartsWith("\") OrElse fn.StartsWith("/")
                fn = fn.Substring(1)
            Loop
            Return SetPathMark(PathName) & fn
        End Function
        ' 末尾に区切りがなければ "\" を付ける
        Public Function SetPathMark(ByVal PathName As String) As String
            Dim pt As String = PathName & ""
            ' A trailing "/" counts too, so such paths are not given a second separator.
            If pt = "" OrElse pt.EndsWith("\") OrElse pt.EndsWith("/") Then Return pt
            Return pt & PathMark
        End Function
        ' フルパスをフォルダ(末尾の区切り付き)とファイル名に分ける
        Public Sub GetPathFile(ByVal FullName As String, ByRef PathName As String, ByRef FileName As String)
            Dim fn As String = FullName & ""
            ' The later of either separator splits the name: "a\b/c.txt" gives "a\b/" and "c.txt".
            ' With no separator p is -1, so PathName is "" and FileName is the whole input.
            Dim p As Integer = IsMax(fn.LastIndexOf("\"c), fn.LastIndexOf("/"c))
            PathName = fn.Substring(0, p + 1)
            FileName = fn.Substring(p + 1)
        End Sub
        ' 拡張子(ピリオドを含む)を除く。フォルダ部分は残す
        Public Function ClearPrimName(ByVal FileName As String) As String
            Dim fn As String = FileName & ""
            Dim p As Integer = fn.LastIndexOf("."c)
            ' A dot before the last separator belongs to a folder name, so "v1.2\file" is returned
            ' unchanged. A name such as ".txt" becomes "".
            If p < 0 OrElse p < IsMax(fn.LastIndexOf("\"c), fn.LastIndexOf("/"c)) Then Return fn
            Return fn.Substring(0, p)
        End Function
        ' フォルダ選択 : 0 OK (PathName に選んだフォルダ)  -1 キャンセル
        Public Function GetDirName2(ByVal Owner As Form, ByVal Title As String, ByVal Msg As String, ByRef PathName As String, ByVal Flag As Short) As Short
            Using dlg As New FolderBrowserDialog
                With dlg
                    .Description = Title & vbNewLine & Msg
                    .ShowNewFolderButton = True
                    ' SelectedPath is only preset for an existing folder; otherwise the dialog
                    ' opens at its default.
                    If System.IO.Directory.Exists(PathName & "") Then .SelectedPath = PathName
                    ' On cancel, PathName keeps the value passed in.
                    If .ShowDialog(Owner) <> DialogResult.OK Then Return -1
                    PathName = .SelectedPath
                End With
            End Using
            Return 0
        End Function
        ' ファイル選択 : 選んだファイルのフルパス、キャンセルなら ""
        Public Function GetOpenFileName205(ByVal InitDir As String, ByVal FileName As String, ByVal Title As String, ByVal Filter As String) As String
            Using dlg As New OpenFileDialog
                With dlg
                    .Title = Title
                    .Filter = Filter
                    .InitialDirectory = InitDir
                    .FileName = FileName
                    ' The dialog itself refuses names of files that do not exist.
                    .CheckFileExists = True
                    If .ShowDialog() <> DialogResult.OK Then Return ""
                    Return .FileName
                End With
            End Using
        End Function
        ' フォルダを中身(読取専用も)ごと削除する。失敗しても例外は出さない
        Public Sub DeleteDirectoryAll(ByVal PathName As String)
            Try
                If Not System.IO.Directory.Exists(PathName) Then Exit Sub
                ' Read-only files anywhere below are reset first, because a recursive
                ' Directory.Delete cannot remove them.
                For Each f As String In System.IO.Directory.GetFiles(PathName, "*", System.IO.SearchOption.AllDirectories)
                    System.IO.File.SetAttributes(f, System.IO.FileAttributes.Normal)
                Next
                System.IO.Directory.Delete(PathName, True)
            Catch ex As Exception
            End Try
        End Sub
        ' フォルダ内のファイルを全て削除する (フォルダがなければ何もしない)
        Public Sub DeleteFileAll(ByVal PathName As String)
            Try
                If Not System.IO.Directory.Exists(PathName) Then Exit Sub
                ' Only files directly in the folder are deleted; subfolders and their contents
                ' stay.
                For Each f As String In System.IO.Directory.GetFiles(PathName)
                    System.IO.File.SetAttributes(f, System.IO.FileAttributes.Normal)
                    System.IO.File.Delete(f)
                Next
            Catch ex As Exception
            End Try
        End Sub
        ' 0 : ファイルあり  1 : なし  -1 : 異常 (名前が不正、フォルダ)
        Public Function FileCheck(ByVal FileName As String) As Short
            Try
                If Trim(FileName & "") = "" Then Return -1
                ' Folders are tested first because File.Exists is False for a folder, which would
                ' otherwise report 1.
                If System.IO.Directory.Exists(FileName) Then Return -1
                If System.IO.File.Exists(FileName) Then Return 0
                Return 1
            Catch ex As Exception
                Return -1
            End Try
        End Function
        ' カレントフォルダを実行ファイルのフォルダに戻す
        Public Sub ResetPath()
            Try
                System.IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
            Catch ex As Exception
            End Try
        End Sub

        '----------------------------------------------------
        ' CSV・テキストファイル (Shift_JIS)
        ' CSV : 全レコードを Data に読む。戻り値 レコード数 (ファイルなし 0、エラー -1)
        ' 各項目は "" で囲み、中の " は "" にする。1行に複数項目があってもよい
        Public Function CsvRead(ByVal FileName As String, ByRef Data() As String, ByVal DspName As String, ByVal Flag As Short) As Integer
            Dim lst As New List(Of String)
            Try
                ' A missing file, a folder and an invalid name all lead here, giving 0 entries
                ' rather than -1.
                If FileCheck(FileName) <> 0 Then
                    Data = New String() {}
                    Return 0
                End If
                Dim txt As String = System.IO.File.ReadAllText(FileName, SJis)
                Dim cur As New System.Text.StringBuilder
                ' inQ means inside quotes. lineUsed records that the current line produced
                ' something, so a quoted empty field "" still yields an entry.
                Dim inQ As Boolean = False, lineUsed As Boolean = False
                Dim i As Integer = 0
                Do While i < txt.Length
                    Dim c As Char = txt(i)
                    If inQ Then
                        If c = """"c Then
                            ' Inside quotes, a doubled quote adds one quote and a single quote
                            ' ends quoting. Line breaks inside quotes stay in the field.
                            If i + 1 < txt.Length AndAlso txt(i + 1) = """"c Then
                                cur.Append(c)
                                i += 1
                            Else
                                inQ = False
                            End If
                        Else
                            cur.Append(c)
                        End If
                    ElseIf c = """"c Then
                        inQ = True
                        lineUsed = True
                    ElseIf c = ","c Then
                        ' Each field becomes its own entry, whatever line it is on. A file with
                        ' "a","b" on one line and "c" on the next gives 3 entries.
                        lst.Add(cur.ToString) : cur.Length = 0
                        lineUsed = True
                    ElseIf c = vbCr OrElse c = vbLf Then
                        ' 空行は数えない
                        If lineUsed OrElse cur.Length > 0 Then lst.Add(cur.ToString)
                        ' After the CR of a CRLF pair, the LF finds nothing pending, so the pair
                        ' ends only one entry.
                        cur.Length = 0
                        lineUsed = False
                    Else
                        cur.Append(c)
                        lineUsed = True
                    End If
                    i += 1
                Loop
                ' This picks up a last line that has no line break.
                If lineUsed OrElse cur.Length > 0 Then lst.Add(cur.ToString)
            Catch ex As Exception
                ErrDisp(DspName & " の読込み", ex.Message & vbNewLine & "( " & FileName & " )")
                Data = New String() {}
                Return -1
            End Try
            Data = lst.ToArray
            Return lst.Count
        End Function
        ' CSV : Data(0)～Data(DataQ-1) を1行1項目で書く。戻り値 書いた数 (エラー -1)
        Public Function CsvWrite(ByVal FileName As String, ByVal Data() As String, ByVal DspName As String, ByVal DataQ As Integer, Optional ByVal Flag As Boolean = False) As Integer
            Try
                Dim sb As New System.Text.StringBuilder
                For i As Integer = 0 To DataQ - 1
                    ' Every entry is quoted with inner quotes doubled, one per CRLF line, which
                    ' CsvRead reads back as the same strings. A DataQ larger than the array throws
                    ' and is reported as -1.
                    sb.Append("""").Append((Data(i) & "").Replace("""", """""")).Append("""").Append(vbCrLf)
                Next
                System.IO.File.WriteAllText(FileName, sb.ToString, SJis)
            Catch ex As Exception
                ErrDisp(DspName & " の書込み", ex.Message & vbNewLine & "( " & FileName & " )")
                Return -1
            End Try
            Return DataQ
        End Function
        ' テキスト : 1行1要素 (空行も数える)。戻り値 行数 (ファイルなし 0、エラー -1)
        Public Function TextRead(ByVal FileName As String, ByRef Data() As String, ByVal DspName As String, ByVal Flag As Short) As Integer
            Try
                If FileCheck(FileName) <> 0 Then
                    Data = New String() {}
                    Return 0
                End If
                ' Empty lines are kept, and a final line break does not add an extra line.
                Data = System.IO.File.ReadAllLines(FileName, SJis)
            Catch ex As Exception
                ErrDisp(DspName & " の読込み", ex.Message & vbNewLine & "( " & FileName & " )")
                Data = New String() {}
                Return -1
            End Try
            Return Data.Length
        End Function
        ' テキスト : Data(0)～Data(DataQ-1) を1行ずつ書く。失敗は例外で呼出し側へ返す
        Public Function TextWrite(ByVal FileName As String, ByVal Data() As String, ByVal DspName As String, ByVal DataQ As Integer, Optional ByVal Flag As Boolean = False) As Integer
            Dim sb As New System.Text.StringBuilder
            For i As Integer = 0 To DataQ - 1
                ' Every line, including the last, ends with CRLF.
                sb.Append(Data(i) & "").Append(vbCrLf)
            Next
            System.IO.File.WriteAllText(FileName, sb.ToString, SJis)
            Return DataQ
        End Function

        '----------------------------------------------------
        ' エラーメッセージ (Job : 処理名、Msg : 内容)
        Public Sub ErrDisp(ByVal Job As String, ByVal Msg As String)
            ' Job is both the first line of the message and the box title.
            MsgBox(Job & vbNewLine & Msg, MsgBoxStyle.Exclamation, Job)
        End Sub
        ' Sec 秒待つ (その間も画面を更新する)
        Public Sub WaitSub(ByVal Sec As Single)
            Dim sw As Stopwatch = Stopwatch.StartNew
            ' Sec of 0 or less returns at once. During the wait, DoEvents runs pending UI events,
            ' so handlers can run before this returns.
            Do While sw.Elapsed.TotalSeconds < Sec
                Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Loop
        End Sub
    End Module

End Namespace
