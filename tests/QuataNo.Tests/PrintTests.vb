Imports System.Drawing.Printing
Imports QuataNo
Imports QuataNo.BaseLib205

' Printing: frmPr (PrDataIn), PrintHhaData and the totals print through mdlDvPr to the stand-in
' PDF printer (stubs/cups-pdf-printer.sh), read back with pdftotext.
Public Class PrintTests

    Private Shared Inited As Boolean

    Private Shared Sub Init()
        If Inited Then Return
        mdlMain.InitialVarSet()
        mdlIni.InitDefault(mdlMain.IT)
        mdlMain.InitialControlSet(mdlMain.IT)
        Inited = True
    End Sub

    ' Runs act while a timer answers the dialogs: a shown frmPr goes to onPr, a shown frmMSG's
    ' text is kept and its button clicked. Returns the messages.
    Private Shared Function Drive(act As Action, onPr As Action(Of frmPr)) As List(Of String)
        Dim msgs As New List(Of String)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not f.Visible Then Continue For
                                       If TypeOf f Is frmPr Then
                                           onPr(DirectCast(f, frmPr)) : Return
                                       ElseIf TypeOf f Is frmMSG Then
                                           msgs.Add(DirectCast(f, frmMSG).lblMsg.Text)
                                           f.Controls.OfType(Of Button).First().PerformClick() : Return
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return msgs
    End Function

    <Fact> Public Sub PixelAndMillimetreFollowTheDpi()
        Using b As New Bitmap(1, 1)
            b.SetResolution(300, 150)
            Using g = Graphics.FromImage(b)
                Assert.Equal(25.4, PixelToMM_X(300, g), 3)
                Assert.Equal(25.4, PixelToMM_Y(150, g), 3)
                Assert.Equal(1753.9, MMToPixel_Y(297, g), 1)
            End Using
        End Using
    End Sub

    <Fact> Public Sub TotalsDialogHasNoDatesAndClampsTheOffsets()
        Init()
        Dim ttl = "集計", usr = "", pp As Short = 9, x As Short = 5, y As Short = 0, r As Integer = -9
        Dim nodates As Boolean
        Drive(Sub() r = mdlMain.PrDataIn("集計データの印刷", "msg", "", "", "", "", ttl, usr, pp, x, y),
              Sub(p)
                  nodates = p.txtDATA Is Nothing
                  p.txtUsr.Text = "山田花子" : p.optPPsizeB5.Checked = True : p.txtPosLeft.Text = "40"
                  p.cmdOK.PerformClick()
              End Sub)
        Assert.True(nodates)
        Assert.Equal({0, 13, 30, 0}, {r, pp, x, y})
        Assert.Equal({"集計", "山田花子"}, {ttl, usr})
    End Sub

End Class
