Namespace BaseLib205

    ' 印刷ドライバー
    Public Module mdlDvPr
        Public pdcPrinter As New Printing.PrintDocument
        Public PreViewF As Boolean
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
            Public fldQ As Integer
            Public FldDt() As DrvPrStrct
        End Structure

        ' 画面表示フィールドの状態
        Public Structure DspFldStrct
            Public Width As Single
            Public Height As Single
        End Structure

        Public Function DrvPrInit(ByVal a1 As Integer, ByVal a2 As Integer, ByVal a3 As Integer, ByVal a4 As Integer, ByVal BackColor As Integer, ByVal a6 As Integer, ByVal s As String, ByVal Ratio As Single, ByVal a9 As Integer) As Short
            Return 0
        End Function

        Public Sub DrvPrDefault(ByRef PD As DrvPrStrct)
        End Sub

        Public Sub GetFmNewDt(ByRef FM As FmDvStrct)
        End Sub

        Public Function DrvPrintField(ByVal g As Graphics, ByRef PD As DrvPrStrct, ByRef Text As String, ByVal x As Single, ByVal y As Single, ByRef Sts As DspFldStrct) As Short
            Return 0
        End Function

        Public Function DrvPrint(ByRef FM As FmDvStrct, ByRef Text() As String, ByVal Copies As Short, ByVal BaseX As Short, ByVal BaseY As Short, ByVal Flag As Integer) As Short
            Return 0
        End Function

        Public Function PixelToMM_X(ByVal Px As Single, ByVal g As Graphics) As Single
            Return 0
        End Function

        Public Function PixelToMM_Y(ByVal Px As Single, ByVal g As Graphics) As Single
            Return 0
        End Function

        Public Function MMToPixel_Y(ByVal MM As Single, ByVal g As Graphics) As Single
            Return 0
        End Function

        Public Function SetNewFont(ByVal FontName As String, ByVal FontSize As Single) As Font
            Return Nothing
        End Function

        Public Function GetPrinterName(ByRef Names() As String) As Short
            Return 0
        End Function

        Public Function GetNowPrinter() As String
            Return ""
        End Function
    End Module

End Namespace
