' Keeps forms usable on Mono by reading the list of forms that each dialog disabled, through a
' private field found by reflection. Start creates one 100 ms timer. Each tick gathers the forms
' still held by visible or modal dialogs, and empties the lists of hidden ones. It then enables
' every other disabled open form and hooks VisibleChanged once per form. That handler releases a
' dialog's forms as soon as it hides. Late binding under Option Strict Off turns the Object
' returned by GetValue into an ArrayList.
Option Strict Off
Option Explicit On

Imports System.Reflection

Namespace My

    ''' <summary>
    ''' Mono 対策（Windows では何もしない）: Mono の ShowDialog は他の開いているフォームを
    ''' Enabled = False にし、ダイアログの FormClosed でだけ元に戻す。このプログラムのダイアログは
    ''' Hide で終わるので、呼び出し元 (frmMain など) が使えないまま残る。表示中のダイアログに
    ''' 止められていないフォームを、タイマーで Enabled に戻す。
    ''' </summary>
    Friend Module MonoModalFix

        ' Mono の Form が ShowDialog で止めたフォームを覚えておくフィールド
        Private ReadOnly DisabledList As FieldInfo = _
            GetType(Form).GetField("disabled_by_showdialog", BindingFlags.Instance Or BindingFlags.NonPublic)

        Private WithEvents Tmr As Timer

        Friend Sub Start()
            ' The field is absent outside Mono, so nothing starts there. A second call also exits,
            ' which keeps a single timer.
            If DisabledList Is Nothing OrElse Tmr IsNot Nothing Then Exit Sub
            Tmr = New Timer With {.Interval = 100}
            Tmr.Start()
        End Sub

        Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
            Dim held As New ArrayList
            Dim lst As ArrayList

            For Each f As Form In Application.OpenForms
                lst = DisabledList.GetValue(f)
                If lst Is Nothing Then Continue For
                ' A hidden, non-modal dialog has finished, so its list is cleared rather than
                ' kept.
                If f.Visible OrElse f.Modal Then
                    held.AddRange(lst)
                Else
                    lst.Clear()     '終わったダイアログ
                End If
            Next
            For Each f As Form In Application.OpenForms
                ' Enables any disabled form that no live dialog holds, whatever disabled it.
                If Not f.Enabled AndAlso Not held.Contains(f) Then f.Enabled = True
                ' Hooked stops a form from getting a second handler on later ticks.
                If Not Hooked.Contains(f) Then Hooked.Add(f) : AddHandler f.VisibleChanged, AddressOf Form_VisibleChanged
            Next
        End Sub

        ' 隠れたダイアログが止めたフォームはその場で戻す（呼び出し元がメッセージを処理せずに次の
        ' ダイアログを ShowDialog すると、タイマーより先に「Enabled でない」例外になるため）
        Private ReadOnly Hooked As New List(Of Form)

        Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim dlg As Form = sender
            Dim lst As ArrayList = DisabledList.GetValue(dlg)
            ' Acts only when the form has just become hidden and has a list.
            If dlg.Visible OrElse lst Is Nothing Then Exit Sub
            Dim held As New ArrayList
            For Each f As Form In Application.OpenForms
                ' The hiding dialog is left out, so only other visible dialogs keep their forms
                ' disabled.
                If f IsNot dlg AndAlso f.Visible AndAlso DisabledList.GetValue(f) IsNot Nothing Then held.AddRange(DisabledList.GetValue(f))
            Next
            For Each f As Form In lst.ToArray()
                If Not held.Contains(f) Then f.Enabled = True
            Next
            ' Clearing stops the next tick from seeing this dialog's list again.
            lst.Clear()
        End Sub

    End Module

End Namespace
