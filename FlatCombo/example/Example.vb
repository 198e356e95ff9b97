Option Strict On
''' <summary>
''' Shows one FlatComboBox in each DropDownStyle, with the flat colours set.
''' </summary>
Module Example
    Sub Main()
        Dim frm As New Form
        frm.Text = "FlatComboBox"
        frm.ClientSize = New Size(400, 150)
        Dim styles() As ComboBoxStyle = {ComboBoxStyle.Simple, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList}
        For i As Integer = 0 To styles.Length - 1
            Dim lbl As New Label
            lbl.Text = styles(i).ToString
            lbl.SetBounds(10 + i * 130, 10, 120, 20)
            Dim cbo As New FlatCombo.FlatComboBox
            cbo.DropDownStyle = styles(i)
            cbo.Items.AddRange(New Object() {"食費", "住居費", "光熱費", "交通費"})
            cbo.SelectedIndex = i
            cbo.BorderColor = Color.SteelBlue
            cbo.ButtonColor = Color.LightSteelBlue
            cbo.ButtonForeColor = Color.DarkBlue
            ' The height is used by the Simple style only, for its always open list.
            cbo.SetBounds(10 + i * 130, 30, 120, 110)
            frm.Controls.AddRange(New Control() {lbl, cbo})
        Next
        Application.Run(frm)
    End Sub
End Module
