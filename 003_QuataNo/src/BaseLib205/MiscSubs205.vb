Namespace BaseLib205

    ' フォーム・ボタン・キー入力・編集コマンド
    Public Module MiscSubs205
        'SKELETON
        Public Sub SetColorFromOle(ByVal Ctrl As Control, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
        End Sub
        Public Sub SetBoxSelColor(ByVal Box As Control, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
        End Sub
        Public Sub SetWtopButton(ByVal Btn As Button, ByVal Img As Image, ByVal Text As String, ByVal FkeySel As Short, Optional ByVal p5 As Short = 0, Optional ByVal p6 As Short = 1)
        End Sub
        Public Sub SetDefaultButton(ByVal Btn As Button, Optional ByVal ImgF As Short = 0, Optional ByVal ForeOle As Integer = -2, Optional ByVal BackOle As Integer = -2)
        End Sub
        Public Sub SetBtnTPColor(ByVal Btn As Button, ByVal CS As ColorStrct, Optional ByVal Col1 As Integer = -2, Optional ByVal Col2 As Integer = -2, Optional ByVal Flag As Short = 1)
        End Sub
        Public Sub SetBtnBorder(ByVal Btn As Button, Optional ByVal BorderOle As Integer = -2, Optional ByVal Flag As Short = 1)
        End Sub
        Public Sub InitialSetButton(ByVal Btn As Button, ByVal ForeOle As Integer, ByVal BackOle As Integer, Optional ByVal Style As FlatStyle = -1, Optional ByVal OverOle As Integer = -2, Optional ByVal DownOle As Integer = -2, Optional ByVal ImgAlign As ContentAlignment = -1, Optional ByVal TxtAlign As ContentAlignment = -1)
        End Sub
        Public Sub SetDefaultTextBox(ByVal Box As TextBox, ByVal p2 As Integer, ByVal p3 As Integer, ByVal ForeOle As Integer, ByVal BackOle As Integer)
        End Sub
        Public Sub TextBoxPadding(ByVal Box As TextBox, ByVal TopPad As Integer, ByVal BottomPad As Integer)
        End Sub
        Public Sub GetStringSize(ByVal Ctrl As Control, ByVal Text As String, ByVal FontName As String, ByVal FontSize As Single, ByRef Height As Integer, ByRef Width As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular)
        End Sub
        Public Sub CenterForm(ByVal Frm As Form)
        End Sub
        Public Sub CenterForm2(ByVal Frm As Form, ByVal Parent As Form)
        End Sub
        Public Sub CenteringCtrl(ByVal Ctrl As Control, ByVal GroupWidth As Integer)
        End Sub
        Public Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
            Return 0
        End Function
        Public Sub SetInBoxHandler(ByVal Box As Control, ByVal EnterF As Boolean, ByVal KeyPressF As Boolean, ByVal KeyDownF As Boolean)
        End Sub
        Public Sub InBox_Enter(ByVal sender As Object, ByVal e As EventArgs)
        End Sub
        Public Sub InBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        End Sub
        Public Sub InBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        End Sub
        Public Sub KeySet205(ByVal KeyType As Short, ByRef KeyCode As Short, ByRef ShiftOrSel As Short)
        End Sub
        Public Sub FkeyToButton(ByVal Btn As Button, ByVal e As KeyEventArgs)
        End Sub
        Public Sub EditCut(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
        End Sub
        Public Sub EditCopy(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
        End Sub
        Public Sub EditPaste(ByVal Ctrl As Control, Optional ByVal Mode As Short = 0)
        End Sub
        Public Sub EditUndo(ByVal Ctrl As Control)
        End Sub
        Public Sub EditRedo(ByVal Ctrl As Control)
        End Sub
    End Module

End Namespace
