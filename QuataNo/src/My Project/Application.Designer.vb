Option Strict On
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        ' 起動フォーム: モジュールは frmMain の既定インスタンスを使うため、それを渡す
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.QuataNo.frmMain
            MonoModalFix.Start()
        End Sub

    End Class

End Namespace
