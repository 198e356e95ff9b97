Namespace BaseLib205

    ' 文字列(Shift_JISバイト数)・日付・パス・ファイル入出力
    Public Module FileIO205
        'SKELETON
        Public Function IsMax(ByVal a As Integer, ByVal b As Integer) As Integer
            Return 0
        End Function
        Public Function IsMin(ByVal a As Integer, ByVal b As Integer) As Integer
            Return 0
        End Function
        Public Function BetweenMaxMin(ByVal Value As Integer, ByVal MaxV As Integer, ByVal MinV As Integer) As Integer
            Return 0
        End Function
        Public Function LeftAsc(ByVal s As String, ByVal n As Integer) As String
            Return ""
        End Function
        Public Function RightAsc(ByVal s As String, ByVal n As Integer) As String
            Return ""
        End Function
        Public Function LenAsc(ByVal s As String) As Integer
            Return 0
        End Function
        Public Function ConvToByte(ByVal s As String) As Byte()
            Return Nothing
        End Function
        Public Function ConvToUnicode(ByVal b() As Byte) As String
            Return ""
        End Function
        Public Function MidByte(ByVal b() As Byte, ByVal Start As Integer, ByVal Length As Integer) As Byte()
            Return Nothing
        End Function
        Public Function RtrimNull(ByVal s As String) As String
            Return ""
        End Function
        Public Sub CnvCvi(ByRef Value As Integer, ByVal cvs() As Byte)
        End Sub
        Public Sub CnvMki(ByVal Value As Integer, ByVal cvs() As Byte)
        End Sub
        Public Function ConvGenToCur(ByVal s As String, ByVal Width As Short) As String
            Return ""
        End Function
        Public Function ConvCurToGen(ByVal s As String, ByVal Width As Short) As String
            Return ""
        End Function
        Public Function DateConv(ByVal s As String, ByVal Sep As String) As String
            Return ""
        End Function
        Public Function DateConvWide(ByVal s As String, ByVal Mode As Short, ByVal Flag As Boolean) As String
            Return ""
        End Function
        Public Function DateConvToSN(ByVal s As String) As Integer
            Return 0
        End Function
        Public Function DateConvFromSN(ByVal SN As Integer, Optional ByVal Sep As String = "/") As String
            Return ""
        End Function
        Public Function CheckDate(ByVal s As String) As Short
            Return 0
        End Function
        Public Function GetLastDay(ByVal Year As Short, ByVal Month As Short) As Short
            Return 0
        End Function
        Public Function IncDate(ByVal ymd As String, ByVal Days As Integer) As String
            Return ""
        End Function
        Public Function CalcDecAll(ByVal Expr As String, ByVal n As Integer) As Decimal
            Return 0
        End Function
        Public Function AddAppPath(ByVal FileName As String) As String
            Return ""
        End Function
        Public Function LinkPathFile(ByVal PathName As String, ByVal FileName As String) As String
            Return ""
        End Function
        Public Function SetPathMark(ByVal PathName As String) As String
            Return ""
        End Function
        Public Sub GetPathFile(ByVal FullName As String, ByRef PathName As String, ByRef FileName As String)
        End Sub
        Public Function ClearPrimName(ByVal FileName As String) As String
            Return ""
        End Function
        Public Function GetDirName2(ByVal Owner As Form, ByVal Title As String, ByVal Msg As String, ByRef PathName As String, ByVal Flag As Short) As Short
            Return 0
        End Function
        Public Function GetOpenFileName205(ByVal InitDir As String, ByVal FileName As String, ByVal Title As String, ByVal Filter As String) As String
            Return ""
        End Function
        Public Sub DeleteDirectoryAll(ByVal PathName As String)
        End Sub
        Public Sub DeleteFileAll(ByVal PathName As String)
        End Sub
        Public Function FileCheck(ByVal FileName As String) As Short
            Return 0
        End Function
        Public Sub ResetPath()
        End Sub
        Public Function CsvRead(ByVal FileName As String, ByRef Data() As String, ByVal DspName As String, ByVal Flag As Short) As Integer
            Return 0
        End Function
        Public Function CsvWrite(ByVal FileName As String, ByVal Data() As String, ByVal DspName As String, ByVal DataQ As Integer, Optional ByVal Flag As Boolean = False) As Integer
            Return 0
        End Function
        Public Function TextRead(ByVal FileName As String, ByRef Data() As String, ByVal DspName As String, ByVal Flag As Short) As Integer
            Return 0
        End Function
        Public Function TextWrite(ByVal FileName As String, ByVal Data() As String, ByVal DspName As String, ByVal DataQ As Integer, Optional ByVal Flag As Boolean = False) As Integer
            Return 0
        End Function
        Public Sub ErrDisp(ByVal Job As String, ByVal Msg As String)
        End Sub
        Public Sub WaitSub(ByVal Sec As Single)
        End Sub
    End Module

End Namespace
