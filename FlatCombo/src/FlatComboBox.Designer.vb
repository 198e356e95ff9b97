Imports System.ComponentModel
Partial Class FlatComboBox
    Inherits System.Windows.Forms.ComboBox

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Component Designer
    Private components As IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BackColor = System.Drawing.SystemColors.Window
    End Sub
End Class
