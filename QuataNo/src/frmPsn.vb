''' <summary>
''' Shows a dialog with four modes: a list of user names to pick from (mode 1, or mode 3 to pick the
''' user to import from), boxes for entering a new user name and password (mode 0), or a prompt that
''' waits for Ctrl+Delete to confirm a deletion (mode 2). SetFont and SetColor only store styles, so
''' they must come before SetPsnForm, which applies them while choosing the mode and laying out
''' controls from top to bottom. Every command button and shortcut key reports its outcome by
''' writing a code to the shared PsnWorkNm before hiding or closing the form. The help button opens
''' a separate help window, and SubHelpOnF and textPos let the form close that window on exit and
''' send focus back to the field last in use.
''' </summary>
Friend Class frmPsn


    ''' <summary>
    ''' Set by cmdHelp_Click. Each exit path checks it so the help window closes with the form, and
    ''' while it is true Alt+F4 closes only the help window.
    ''' </summary>
    Dim SubHelpOnF As Boolean = False   'True ならSubヘルプ画面表示中を示す.
    ''' <summary>
    ''' Set by SetPsnForm and read by every layout, key and help routine. Value 3 is also used, for
    ''' picking the import source user; it shows only the list, [確定] and [中止].
    ''' </summary>
    Dim PsnMode As Short            '0=登録モード, 1=選択モード, 2=Delete押された初期表示, 
    ''' <summary>
    ''' Updated by the text boxes' GotFocus handlers so that, in mode 0, focus can return to the box
    ''' last in use after help or a stray key.
    ''' </summary>
    Private textPos As Short            '現在カーソルのある位置,0=User, 1=PW
    Dim PsWd(1) As String
    ''' <summary>
    ''' Filled by SetFont. If it was never set, SetCtrlFont falls back to the shared default when
    ''' SetPsnForm runs.
    ''' </summary>
    Dim Font205 As FontStrct                        'フォント指定の構造体
    ''' <summary>
    ''' Filled by SetColor. If it was never set, SetCtrlColor falls back to the shared default near
    ''' the end of SetPsnForm.
    ''' </summary>
    Dim Color205 As ColorStrct                        'カラー指定の構造体

    '************************************************
    '           このフォームで表示される全てのコントロールに対して
    '           有効なフォントの指定を行う.
    '
    '       入力
    '           FT  :   使用するフォント
    '************************************************
    Public Sub SetFont(ByVal FT As FontStrct)
        ' Nothing is applied here. The font takes effect only when SetPsnForm calls SetCtrlFont,
        ' so this must be called first.
        Font205 = FT
    End Sub

    '************************************************
    '           このフォームで表示される全てのコントロールに対して
    '           有効なカラーの指定を行う.
    '
    '       入力
    '           CS  :   使用するカラー
    '************************************************
    Public Sub SetColor(ByVal CS As ColorStrct)
        ' Nothing is applied here. The colors take effect only when SetPsnForm calls SetCtrlColor.
        Color205 = CS
    End Sub

    ''' <summary>
    ''' Falls back in two steps: first to the shared default if no font set was given, then to
    ''' Initialize if that default is also uninitialized. The assignments below therefore always
    ''' read an initialized set.
    ''' </summary>
    Private Sub SetCtrlFont()
        With Me
            If Not Font205.InitializedFlag Then
                Font205 = Font205Default
            End If
            If Not Font205.InitializedFlag Then
                Font205.Initialize()
            End If

            .Font = Font205.FontMp

            .lblMsg.Font = Font205.FontSp
            .lblOnePtHelp.Font = Font205.FontSSp
            .lstPsnName.Font = Font205.FontMp
            .cmdHelp.Font = Font205.FontSS
            .cmdOk.Font = Font205.FontSS
            .cmdAdd.Font = Font205.FontSS
            .cmdReg.Font = Font205.FontSS
            .cmdDel.Font = Font205.FontSS
            .cmdCancel.Font = Font205.FontSS
            .lblPsnName.Font = Font205.FontSS
            .lblPW.Font = Font205.FontSS


        End With

    End Sub
    ''' <summary>
    ''' Uses the same two-step fallback as SetCtrlFont. It runs after BtnSet so that the buttons it
    ''' colors already have their final parent and size.
    ''' </summary>
    Private Sub SetCtrlColor()

        With Me

            If Not Color205.InitializedFlag Then
                Color205 = Color205Default
            End If
            If Not Color205.InitializedFlag Then
                Color205.Initialize()
            End If

            '----- Set Ctrl Color 2003.10.01 Add
            SetColorFromOle(Me, -2, Color205.LightBack)              'ﾌｫｰﾑの背景色
            SetColorFromOle(.lblMsg, Color205.Msg2, -2)        'ラベルの文字色、背景色
            SetColorFromOle(.lblOnePtHelp, Color205.HelpFore, Color205.HelpBack)
            SetColorFromOle(.picHelpFrame, -2, Color205.HelpFrame)
            SetColorFromOle(.lstPsnName, Color205.Msg1, Color205.WhiteBack)
            SetColorFromOle(.fraPsn, -2, Color205.LightBack)

            ' For colored buttons, the shared BtnBorderColOfst is swapped to &H505050 for these
            ' six buttons and restored afterwards, so other users of that shared value keep their
            ' own setting.
            If BtnBackColorFlag = 1 Then                        'カラーボタン
                Dim Bofst As Integer = BtnBorderColOfst
                BtnBorderColOfst = &H505050
                SetBtnTPColor(.cmdHelp, Color205, -2, -2, 1)   'ボタン
                SetBtnTPColor(.cmdOk, Color205, -2, -2, 1)   'ボタン
                SetBtnTPColor(.cmdAdd, Color205, -2, -2, 1)   'ボタン
                SetBtnTPColor(.cmdDel, Color205, -2, -2, 1)   'ボタン
                SetBtnTPColor(.cmdReg, Color205, -2, -2, 1)   'ボタン
                SetBtnTPColor(.cmdCancel, Color205, -2, -2, 1)   'ボタン
                BtnBorderColOfst = Bofst
            Else
                SetColorFromOle(.cmdHelp, Color205.HelpBtnFore, Color205.HelpBtnBack)
                SetColorFromOle(.cmdOk, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdAdd, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdDel, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdReg, Color205.ButtonFore, Color205.ButtonBack)
                SetColorFromOle(.cmdCancel, Color205.ButtonFore, Color205.ButtonBack)
            End If

        End With

    End Sub

    '************************************************
    '           ユーザ名などの変更を行うフォームの設定を行う. 
    '       入力
    '           PMode   :   0   = 登録(copy 又は Add) image
    '                       1   = 選択
    '       ＊＊＊入出力
    '           PsnInf  :       ユーザ情報
    '************************************************
    Public Sub SetPsnForm(ByVal Pmode As Integer, Optional ByVal selPsnQ As Short = -1)
        ' A negative count (the default) takes the number of users from PsnInf.PsnQ. This count
        ' sets only the list height.
        If selPsnQ < 0 Then
            selPsnQ = PsnInf.PsnQ
        End If
        PsnMode = Pmode
        '************************************************
        '        表示するコントロールの設定を行う 
        '************************************************
        '----- Set Ctrl Font 2003.10.01 Add
        SetCtrlFont()


        '----- Fontサイズを調べる
        Dim Icon As Image
        Dim strstr As String
        Dim Size As Short
        Dim HSize As Integer, VSize As Integer
        Dim Top As Integer, Left As Integer
        Dim maxRight As Integer, maxBottom As Integer
        ' VSize and HSize receive the height and width of one letter "A", and all spacing below is
        ' measured in these units. Top acts as a cursor: each block is placed at Top, which is
        ' then pushed down past it.
        GetStringSize(Me, "A", Me.Font.Name, Me.Font.Size, VSize, HSize, FontStyle.Regular)
        Me.Icon = MainIcon
        Top = 20 : Left = 33
        '************************************************
        '        ラベルの設定を行う 
        '************************************************
        With Me.lblMsg
            ' The instruction line appears only in the list modes; mode 3 words it for the import
            ' source.
            If PsnMode = 1 Or PsnMode = 3 Then
                .Top = Top : .Left = Left
                Top = Top + .Height + VSize
                If PsnMode = 3 Then
                    .Text = "ｲﾝﾎﾟｰﾄ元のユーザ名を選択してください。"
                Else
                    .Text = "ユーザ名を選択してください。"
                End If
                .Visible = True
            Else
                .Visible = False
            End If
        End With
        '************************************************
        '        ヘルプピクチャー、ヘルプボタンの設定を行う 
        '************************************************
        With Me.picHelpFrame
            ' Mode 3 drops the whole help area, so Top stays just below the message label. Other
            ' modes build the help strip and move Top two pixels below it.
            If PsnMode = 3 Then
                .Visible = False
                Me.lblOnePtHelp.Visible = False
                Me.cmdHelp.Visible = False
            Else
                .Top = Top : .Left = Left
                Call OnePtHelpSet(1)
                Top = .Bottom + 2
                maxRight = .Right
            End If
        End With
        SetToolTip(Me.cmdHelp, "現在の作業に関する説明画面を表示します")

        '************************************************
        '        ユーザ名選択リストボックスの設定を行う 
        '************************************************

        If PsnMode = 1 Or PsnMode = 3 Then
            With Me.lstPsnName
                .Top = Top
                .Left = Left
                .Width = Me.picHelpFrame.Width
                ' One text row per user. For example, with VSize 15 and four users the list is 60
                ' high.
                .Height = VSize * selPsnQ
                Top = Top + .Height
                .Visible = True
                maxRight = .Left + .Width
            End With
            Me.fraPsn.Visible = False
            '************************************************
            '        ユーザ名枠(User、PW)の設定を行う 
            '************************************************

        ElseIf PsnMode = 0 Then
            With Me
                ' Both boxes get the library defaults and are made one and a half letters high and
                ' twenty half-width letters wide, matching the 20-character limit in the help
                ' text. Each label is dropped half a letter below its box's top so it sits level
                ' with the box.
                Call .SetTextBox(Me.txtPsnName)

                With Me.txtPsnName
                    .Height = CInt(VSize * 1.5)
                    .Width = HSize * 20
                    .TextAlign = HorizontalAlignment.Left

                    '*********Label Centering
                    Me.lblPsnName.Top = CInt(.Top + VSize * 0.5)

                End With
                Call .SetTextBox(Me.txtPW)
                With Me.txtPW
                    .Height = Me.txtPsnName.Height                        'サイズをユーザ名と同じ
                    .Width = Me.txtPsnName.Width
                    .TextAlign = HorizontalAlignment.Left
                    '*********Label Centering
                    Me.lblPW.Top = CInt(.Top + VSize * 0.5)
                End With

                With Me.fraPsn
                    ' Adding the label's left offset to the name box's right edge gives the frame
                    ' the same margin on its right as on its left.
                    .Width = Me.txtPsnName.Right + Me.lblPsnName.Left
                    .Top = Top
                    .Left = Left
                    .Visible = True
                    Top = Top + .Height
                    maxRight = .Left + .Width
                End With
            End With
            Me.lstPsnName.Visible = False
        Else
            ' Mode 2 shows neither the list nor the entry frame, leaving only the help strip and
            ' [中止].
            Me.fraPsn.Visible = False
            Me.lstPsnName.Visible = False
        End If

        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.Play2
        Else
            Icon = My.Resources.Enter
        End If
        strstr = "確定"
        ' When FkeySelF is 0, each button shows a picture icon; otherwise it shows the image of
        ' its key (Enter, F2, F4, F12, Esc), matching the shortcuts handled in frmPsn_KeyDown.
        Call SetWtopButton(Me.cmdOk, Icon, strstr, FkeySelF, 0, 1)
        SetToolTip(Me.cmdOk, "名称の選択を確定します")


        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.AddTable
        Else
            Icon = My.Resources.F2
        End If
        strstr = "追加"
        Call SetWtopButton(Me.cmdAdd, Icon, strstr, FkeySelF, 0, 1)
        SetToolTip(Me.cmdAdd, "名称を追加するときこのボタンを押します")


        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.DeleteTable
        Else
            Icon = My.Resources.F4
        End If
        strstr = "削除"
        Call SetWtopButton(Me.cmdDel, Icon, strstr, FkeySelF, 0, 1)
        SetToolTip(Me.cmdDel, "現在選択中の名称を削除します")


        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.Play2
        Else
            Icon = My.Resources.F12
        End If
        strstr = "登録"
        Call SetWtopButton(Me.cmdReg, Icon, strstr, FkeySelF, 0, 1)
        SetToolTip(Me.cmdReg, "登録して終了します")

        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.Close
        Else
            Icon = My.Resources.ESC
        End If
        strstr = "中止"
        Call SetWtopButton(Me.cmdCancel, Icon, strstr, FkeySelF, 0, 1)
        SetToolTip(Me.cmdCancel, "作業を中止して終了します")

        ' BtnSet picks which buttons appear in this mode and sizes fraBTN, which is then placed
        ' below everything else.
        Call Me.BtnSet()

        ' ｺﾏﾝﾄﾞﾎﾞﾀﾝサイズ分 表示高さ延長
        With Me.fraBTN
            .Left = Left
            .Top = Top + 2
            Top = .Bottom
        End With
        '----- Set Ctrl Color 2003.10.01 Add
        Call SetCtrlColor()

        '----- Set MainForm Size
        Dim Ww As Short
        ' The width comes from the widest of three blocks: the mode's main block, the help strip
        ' and the button row. Modes other than 0 and 1 start from 0.
        If PsnMode = 1 Then
            Ww = lstPsnName.Right
        ElseIf PsnMode = 0 Then
            Ww = fraPsn.Right
        Else
            '＊＊＊_Mod_Start 13/04/08
            Ww = 0
            '＊＊＊_Mod_End 13/04/08
        End If
        Ww = IsMax(Ww, Me.picHelpFrame.Right)
        Ww = IsMax(Ww, Me.fraBTN.Right)

        '＊＊＊_Mod_Start 14/02/17
        Me.Width = Ww + Left + WinFrameWidth * 2
        ' The width adds Left once more so the right margin equals the left one, plus both window
        ' frames. The height adds one letter of bottom margin plus the title bar and lower frame.
        Me.Height = Top + VSize + WinTitleHeight + WinFrameWidth
    End Sub
    '*****************************************************
    '       ToolTipの設定
    '  ＊入力
    '       ct  :   設定するコントロール
    '       msg :   表示するメッセージ
    '*****************************************************
    Private Sub SetToolTip(ByVal ct As Control, ByVal msg As String)
        Me.ToolTip1.SetToolTip(ct, msg)
    End Sub
    '************************************************
    '           画面下段の表示を行う. 
    '************************************************

    Private Sub BtnSet()
        Dim btnFont As String
        btnFont = BsFontNameP           'フォント

        Dim btnPT As Long
        btnPT = Font205.FontM.Size         'フォントサイズ
        Dim Icon As Image           'ボタン用 表示用ICON
        Dim strstr As String

        Dim Top As Integer
        Dim Left As Integer
        Top = 0                         'top
        Left = 0                         'left
        ' Buttons go left to right inside fraBTN with a one-pixel gap, and [中止] is always last.
        ' For example, with BsBtnWidth 80 in mode 1, [確定] is at 0, [追加] at 81, [削除] at 162 and
        ' [中止] at 243, so the row ends at 323.
        If PsnMode = 1 Or PsnMode = 3 Then
            Me.cmdReg.Visible = False
            With Me.cmdOk
                .Parent = Me.fraBTN
                .Height = BsBtnHeight
                .Width = BsBtnWidth
                .Top = Top
                .Left = Left
                .Visible = True
                Left = .Left + .Width + 1
            End With
            ' Import selection offers only confirm and cancel.
            If PsnMode <> 3 Then
                With Me.cmdAdd
                    .Parent = Me.fraBTN
                    .Height = BsBtnHeight
                    .Width = BsBtnWidth
                    .Top = Top
                    .Left = Left
                    .Visible = True
                    Left = .Left + .Width + 1
                End With
                With Me.cmdDel
                    .Parent = Me.fraBTN
                    .Height = BsBtnHeight
                    .Width = BsBtnWidth
                    .Top = Top
                    .Left = Left
                    .Visible = True
                    Left = .Left + .Width + 1
                End With
            End If
        ElseIf PsnMode = 0 Then
            Me.cmdAdd.Visible = False
            Me.cmdDel.Visible = False
            Me.cmdOk.Visible = False

            With Me.cmdReg
                .Parent = Me.fraBTN
                .Height = BsBtnHeight
                .Width = BsBtnWidth
                .Top = Top
                .Left = Left
                .Visible = True
                Left = .Left + .Width + 1
            End With
        Else
            Me.cmdAdd.Visible = False
            Me.cmdDel.Visible = False
            Me.cmdOk.Visible = False
            Me.cmdReg.Visible = False
        End If
        With Me.cmdCancel
            .Parent = Me.fraBTN
            .Height = BsBtnHeight
            .Width = BsBtnWidth
            .Top = Top
            .Left = Left
            .Visible = True
        End With
        ' The frame is one button high and ends exactly at the right edge of [中止], so the form
        ' width can be taken from its Right.
        With Me.fraBTN
            .BorderStyle = BorderStyle.None
            .Height = BsBtnHeight
            .Width = Me.cmdCancel.Right
        End With
    End Sub

    '************************************************************
    '           画面上段の１行ヘルプピクチャーの設定を行う. 
    '
    '       入力
    '           PicInt  : 1=xsetform, 2=SubSetForm
    '************************************************************
    Private Sub OnePtHelpSet(ByVal picInt As Short)
        Dim Icon As Image           'ボタン用 表示用ICON
        Dim strstr As String
        Dim HSize As Integer, VSize As Integer, ButW As Integer, lblPos As Integer
        Dim KanjiH As Integer, KanjiW As Integer, MsgW As Integer
        Dim LineCount As Short      '改行を含めたラベル行数
        Dim MsgStr As String

        ' The button height stands in for VSize here, so the help button is never shorter than a
        ' normal button.
        ButW = BsBtnWidth
        VSize = BsBtnHeight

        ' LineCount must equal the number of lines in MsgStr, because the label height is KanjiH
        ' times this count. The last branch serves mode 2.
        If PsnMode = 1 Then
            LineCount = 2
            MsgStr = " ユーザ名をWｸﾘｯｸするか、" & vbCrLf & " ↓↑で選択して[確定]"
        ElseIf PsnMode = 0 Then
            LineCount = 3
            MsgStr = " ユーザ名(全角" & Format(10, "") & _
                    "桁／半角" & Format(CShort(20), "") & "桁以内)を入力して[登録]ﾎﾞﾀﾝを押す" & vbCrLf & _
                    " 必要ならパスワード(" & Format(CShort(20), "") & _
                    "桁以内)も登録します" & vbCrLf & _
                    " パスワードが不要なら空白にしておきます"
        Else
            LineCount = 2
            MsgStr = " [Ctrl]ｷｰと[Delete]ｷｰを同時に押せば、" & vbCrLf & _
                            " 削除を実行します  ( [Esc]で中止 )"
        End If

        'Setボタン用のIcon
        If FkeySelF = 0 Then
            Icon = My.Resources.Help
        Else
            Icon = My.Resources.F1
        End If
        strstr = "説明"

        ' The strip appears when the shared OnePtHelpF is set, and always in selection mode.
        ' Otherwise only a bare help button remains, parented to the form itself.
        If CBool(OnePtHelpF) Or PsnMode = 1 Then
            With Me.lblOnePtHelp

                .Visible = True
                .Parent = Me.picHelpFrame

                GetStringSize(Me.lblOnePtHelp, "漢", .Font.Name, .Font.Size, KanjiH, KanjiW, FontStyle.Regular)

                ' A non-negative IT.IoDspSize gives the label 2 pixels of top padding and no extra
                ' width. Any other value gives no padding and 5 extra pixels of width.
                If IT.IoDspSize >= 0 Then
                    .Padding = New Padding(0, 2, 0, 0)
                    lblPos = 0
                Else
                    .Padding = New Padding(0, 0, 0, 0)
                    lblPos = 5
                End If
                .Text = MsgStr

                GetStringSize(Me.lblOnePtHelp, .Text, .Font.Name, .Font.Size, HSize, MsgW, FontStyle.Regular)

                ' The width is the measured message plus two kanji widths plus lblPos. The height
                ' is one kanji row per line; for example, KanjiH 16 with three lines gives 48. The
                ' label starts ButW pixels in, just right of the help button.
                .Width = MsgW + KanjiW * 2 + lblPos
                .Height = KanjiH * LineCount
                .Top = 1
                .Left = ButW
            End With
            'Setボタン(ヘルプ)の配置
            With Me.cmdHelp
                .Parent = Me.picHelpFrame
                Call SetWtopButton(Me.cmdHelp, Icon, strstr, FkeySelF, 0, 1)
                .Top = 0
                .Left = 0
                .Width = ButW
                ' The button is at least a normal button's height and at least two pixels taller
                ' than the label. The strip then takes this height and ends one pixel past the
                ' label.
                .Height = IsMax(Me.lblOnePtHelp.Height + 2, VSize)
            End With


            'ヘルプピクチャーの配置
            With Me.picHelpFrame
                .Visible = True
                .BorderStyle = BorderStyle.None
                .Width = Me.lblOnePtHelp.Right + 1
                .Height = Me.cmdHelp.Height
            End With
        Else
            Me.picHelpFrame.Visible = False
            Me.lblOnePtHelp.Visible = False

            'Setボタン(ヘルプ)の配置
            With Me.cmdHelp
                .Parent = Me
                Call SetWtopButton(Me.cmdHelp, Icon, strstr, FkeySelF, 0, 1)
                .Width = ButW
                .Height = VSize
            End With
        End If

    End Sub
    Private Sub Form_Activate()

    End Sub

    ''' <summary>
    ''' Unload mode 0 goes through [中止], so that path sets the cancel code and closes any help
    ''' window.
    ''' </summary>
    Private Sub Form_QueryUnload(ByVal Cancel As Integer, ByVal UnloadMode As Integer)

        If UnloadMode = 0 Then
            cmdCancel.PerformClick()
        End If
    End Sub

    Private Sub lstPsnName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPsnName.Click

    End Sub

    ''' <summary>
    ''' A double-click confirms the selection in the same way as Enter or [確定].
    ''' </summary>
    Private Sub lstPsnName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPsnName.DoubleClick
        Me.cmdOk.PerformClick()
    End Sub

    ''' <summary>
    ''' Library defaults are applied first, then only the overrides given: a negative top or left,
    ''' or no font, keeps the default. The input handlers are attached last.
    ''' </summary>
    Private Sub SetTextBox(ByRef Box As TextBox, Optional ByVal argFont As Font = Nothing, Optional ByVal argTop As Integer = -1, Optional ByVal argLeft As Integer = -1)
        With Box
            BaseLib205.SetDefaultTextBox(Box, 0, 0, -2, -2)
            If argTop >= 0 Then
                .Top = argTop
            End If
            If argLeft >= 0 Then
                .Left = argLeft
            End If
            If Not IsNothing(argFont) Then
                .Font = argFont
            End If
            BaseLib205.SetInBoxHandler(Box, True, True, True)
        End With
    End Sub

    Private Sub txtPW_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPW.GotFocus
        textPos = 1
    End Sub

    Private Sub txtPsnName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPsnName.GotFocus
        textPos = 0
    End Sub

    ''' <summary>
    ''' PsnWorkNm -1 tells the caller that nothing was chosen. Unlike the other buttons, this one
    ''' closes the form rather than hiding it.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        PsnWorkNm = -1              'Cancel
        If SubHelpOnF Then
            Call CloseHhelp()
        End If
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Hide, unlike Close, leaves this form instance and its controls, including the list
        ' selection, in place after the dialog leaves the screen.
        PsnWorkNm = 2               '確定(登録モードでは不使用)
        If SubHelpOnF Then
            Call CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReg.Click
        ' Result code 1 follows the same pattern as [確定]: it closes help if open, then hides the
        ' form.
        PsnWorkNm = 1               '登録
        If SubHelpOnF Then
            Call CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Result code 3, handled the same way as [確定].
        PsnWorkNm = 3               '追加
        If SubHelpOnF Then
            Call CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        ' Result code 4, handled the same way as [確定]; the actual removal is left to the caller.
        PsnWorkNm = 4               '削除
        If SubHelpOnF Then
            Call CloseHhelp()
        End If
        Me.Hide()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The help topic number depends only on whether the form is in selection mode and is
        ' passed through unchanged.
        Dim Hid As Integer
        If PsnMode = 1 Then
            Hid = 910
        Else
            Hid = 900
        End If
        Beep()
        SubHelpOnF = True
        Call ShowHhelpCT(Me.Handle.ToInt32, SubHelpFile, Hid)

        ' Unless help is set not to take focus, this pumps messages until HelpFocusOnFlag is
        ' false. frmPsn_Activated clears that flag when this form is activated again, which ends
        ' the wait.
        If Not HelpNonFocusF Then
            Do While HelpFocusOnFlag
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
        ' Focus goes back to the mode's input: the list, or whichever text box textPos recorded.
        If PsnMode = 1 Then
            Me.lstPsnName.Focus()
        ElseIf PsnMode = 0 Then
            If textPos = 0 Then
                Me.txtPsnName.Focus()
            Else
                Me.txtPW.Focus()
            End If
        Else
            Me.Focus()
        End If
    End Sub

    Private Sub frmPsn_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The form is recentred on every activation. When activation comes back from the help
        ' window, the handler only clears the flag and leaves focus to cmdHelp_Click.
        CenterForm(Me)
        If HelpFocusOnFlag Then
            HelpFocusOnFlag = False
            Exit Sub
        End If

        ' KeyPreview lets frmPsn_KeyDown see keys before the focused list or text box does.
        Me.KeyPreview = True

        If PsnMode = 1 Then
            With Me.lstPsnName
                If .Visible Then
                    .Focus()
                End If
            End With
        ElseIf PsnMode = 0 Then
            With Me.txtPsnName
                If .Visible Then
                    .Focus()
                End If
            End With
        End If

    End Sub

    Private Sub frmPsn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Boolean = e.Alt          'Alt Key Check
        ' While help is shown, Alt+F4 closes only the help window and is marked handled, so the
        ' form stays open.
        If e.Alt And KeyCode = Keys.F4 AndAlso SubHelpOnF Then 'Alt+F4     'Hhelp表示中の時は,このｷｰは無効
            e.Handled = True
            Call CloseHhelp()
            SubHelpOnF = False
            Exit Sub
        End If
        ' Shortcuts go through PerformClick, which raises Click only when the button can be
        ' selected, so keys for buttons hidden in the current mode do nothing.
        Select Case KeyCode
            Case Keys.Enter 'リターンキー
                ' Enter confirms only in the list modes; in mode 0 it is left to the text box.
                If PsnMode = 1 Or PsnMode = 3 Then
                    cmdOk.PerformClick()
                    e.Handled = True
                End If
            Case Keys.F1
                e.Handled = True '前の項ﾍﾙﾌﾟ
                cmdHelp.PerformClick()
            Case Keys.F2
                cmdAdd.PerformClick()
                e.Handled = True
            Case Keys.F4
                ' With help not shown, Alt+F4 counts as cancel, and plain F4 as delete.
                If e.Alt Then
                    cmdCancel.PerformClick()
                Else
                    cmdDel.PerformClick()
                End If
                e.Handled = True
            Case Keys.Delete
                ' Only the delete confirmation mode (2) acts on Ctrl+Delete: it closes with code
                ' 10 without going through any button. The key is swallowed in every mode.
                If PsnMode = 2 And e.Control Then     '選択Modeで押されたら削除実行
                    e.Handled = True
                    Call CloseHhelp()
                    PsnWorkNm = 10
                    Me.Close()
                End If
                e.Handled = True
            Case Keys.F12
                ' Registration by F12 applies only in mode 0.
                If PsnMode = 0 Then
                    cmdReg.PerformClick()
                End If
                e.Handled = True
            Case Keys.Escape 'Esc
                cmdCancel.PerformClick()
                e.Handled = True
            Case Else
                ' Any other key pulls focus back to the mode's input control, whether the list or
                ' the last-used text box.
                If PsnMode = 1 Then
                    Me.lstPsnName.Focus()
                ElseIf PsnMode = 0 Then
                    If textPos = 0 Then
                        Me.txtPsnName.Focus()
                    Else
                        Me.txtPW.Focus()
                    End If
                Else
                    Me.Focus()
                End If
        End Select

    End Sub
End Class
