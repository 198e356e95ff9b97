Imports System.Linq
Imports QuataNo

''' <summary>frmUsr, the licence and trial check at start-up, and the trial's limit on the day (mdlIndt.Check1).</summary>
Public Class UserCheckTests

    ''' <summary>Answers the dialogs in turn from a timer: each step waits for its form on top, then acts.
    ''' After 20 s every shown form is closed, so a test fails instead of hanging.</summary>
    Friend Shared Sub Answer(ParamArray steps As Func(Of Form, Boolean)())
        Dim n, ticks As Integer
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                ticks += 1
                                Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                                If ticks > 200 Then
                                    If f IsNot Nothing Then f.Close() Else tm.Dispose()
                                ElseIf f IsNot Nothing AndAlso steps(n)(f) Then
                                    n += 1
                                    If n = steps.Length Then tm.Dispose()
                                End If
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>A step: act on the shown form of type T (and of this title, if given).</summary>
    Friend Shared Function OnForm(Of T As Form)(ByVal act As Action(Of T), Optional ByVal title As String = Nothing) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is T OrElse (title IsNot Nothing AndAlso f.Text <> title) Then Return False
                   act(CType(f, T))
                   Return True
               End Function
    End Function

    ''' <summary>Clicks frmMSG's button i (0 = the first).</summary>
    Friend Shared Sub ClickMsg(ByVal f As frmMSG, ByVal i As Integer)
        f.Controls.OfType(Of Button)().First(Function(b) b.Visible AndAlso CInt(b.Tag) = i).PerformClick()
    End Sub

    <Fact> Public Sub StopEndsTheProgramAndTrialStartsItNeverAsTheProduct()
        mdlMain.InitialFontSet(0)
        Answer(OnForm(Of frmUsr)(Sub(f) f.cmdCancel.PerformClick()))
        Assert.Equal(-1S, New frmUsr().UserCheckPrcs(UsrLateDays))
        Answer(OnForm(Of frmUsr)(Sub(f) f.cmdTrial.PerformClick()))
        Assert.Equal(1S, New frmUsr().UserCheckPrcs(UsrLateDays))
        ' Closing the window is no answer either.
        Answer(OnForm(Of frmUsr)(Sub(f) f.Close()))
        Assert.Equal(-1S, New frmUsr().UserCheckPrcs(UsrLateDays))
    End Sub

    <Fact> Public Sub TrialRefusesDay21AndTakesDay20()
        mdlMain.InitialVarSet()
        mdlMain.InitialControlSet(mdlMain.IT)
        mdlMain.IT.MaxOnDataQ = 100
        Dim fm = QuataNo.My.MyProject.Forms.frmMain
        fm.FormInit(True, False)
        mdlIndt.InDtFormSet(100)
        ' The new row under no data, in 2070-12; the day is being typed.
        NowDtQ = 0
        fm.Dgrid.Item(fm.Dgrid.GetColNm(mdlIndt.YearNm), 0).Value = "70"
        fm.Dgrid.Item(fm.Dgrid.GetColNm(mdlIndt.MonthNm), 0).Value = "12"
        Dim day = fm.Dgrid.GetColNm(mdlIndt.DayNm)
        Dim msg As String = ""
        DemoF = True
        Try
            ' Refused with the trial's message; 再入力 (the first button) asks for the day again.
            Answer(OnForm(Of frmMSG)(Sub(f)
                                         msg = f.lblMsg.Text
                                         ClickMsg(f, 0)
                                     End Sub))
            Assert.Equal(1S, mdlIndt.CheckInData("21", day, 0))
            Assert.Equal("試用モードでは20日までしか入力できません。", msg)
            Assert.Equal(0S, mdlIndt.CheckInData("20", day, 0))
        Finally
            DemoF = False
        End Try
    End Sub
End Class
