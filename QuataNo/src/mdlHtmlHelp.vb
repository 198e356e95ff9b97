' Opens compiled HTML Help through the HtmlHelpA entry of hhctrl.ocx, at the table of contents, at
' a numeric context ID, or at the index with a keyword. Each open first closes any help window
' this module opened earlier, then sets HelpOnF and HelpFocusOnFlag. CloseHhelp clears both flags
' and does nothing while HelpOnF is False.
Option Strict Off
Option Explicit On

Module mdlHtmlHelp
    'HtmlHelpAPI
    Private Declare Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer
    ''' <summary>
    ''' A second declaration of the same HtmlHelpA entry with dwData typed as String, so keyword
    ''' text can be passed where HtmlHelp takes an integer.
    ''' </summary>
    Private Declare Function htmlHelpTopic Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As String) As Integer
    Private Declare Function ShellExecute Lib "shell32" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" () As Integer

    Private Const HH_DISPLAY_TOC As Short = &H1S
    Private Const HH_HELP_CONTEXT As Short = &HFS
    Private Const HH_DISPLAY_INDEX As Short = &H2S
    Private Const HH_CLOSE_ALL As Short = &H12S
    '…HHから持ってきた定数
    Private Const SW_NORMAL As Short = 1

    '****************************************************************
    '*      ヘルプ起動
    '****************************************************************
    Sub ShowHhelp(ByVal inhwnd As Integer, ByVal inHelpfile As String)
        Dim r As Integer

        ' Closing first means HelpOnF never stands for more than one open help session.
        If HelpOnF Then
            CloseHhelp()
        End If

        ' The return value is not checked, so the flags below are set even if no window opened.
        r = HtmlHelp(inhwnd, inHelpfile, HH_DISPLAY_TOC, 0)
        System.Windows.Forms.Application.DoEvents()

        HelpOnF = True
        HelpFocusOnFlag = True

    End Sub

    Sub ShowHhelpCT(ByVal inhwnd As Integer, ByVal inHelpfile As String, ByVal inContext As Integer)
        Dim r As Integer

        If HelpOnF Then
            CloseHhelp()
        End If

        ' inContext is the numeric context ID that the help file maps to a topic.
        r = HtmlHelp(inhwnd, inHelpfile, HH_HELP_CONTEXT, inContext)
        System.Windows.Forms.Application.DoEvents()

        HelpOnF = True
        HelpFocusOnFlag = True

    End Sub
    Sub ShowHhelpTopic(ByVal inhwnd As Integer, ByVal inHelpfile As String, Optional ByVal inKeyword As String = "")
        Dim r As Integer

        If HelpOnF Then
            CloseHhelp()
        End If

        ' With HH_DISPLAY_INDEX the string is the keyword shown in the index; it is empty by
        ' default.
        r = htmlHelpTopic(inhwnd, inHelpfile, HH_DISPLAY_INDEX, inKeyword)
        System.Windows.Forms.Application.DoEvents()

        HelpOnF = True
        HelpFocusOnFlag = True

    End Sub
    '****************************************************************
    '*      ヘルプ終了
    '****************************************************************
    Sub CloseHhelp()
        Dim r As Integer

        If HelpOnF Then
            ' HH_CLOSE_ALL uses no window or file, so 0 and a null character are passed; it closes
            ' the help windows opened by this process.
            r = HtmlHelp(0, vbNullChar, HH_CLOSE_ALL, 0)
            System.Windows.Forms.Application.DoEvents()

            HelpOnF = False
            HelpFocusOnFlag = False

        End If
    End Sub

    ''' <summary>
    ''' Set by each Show routine and cleared only by CloseHhelp.
    ''' </summary>
    Public HelpOnF As Boolean
    Public HelpNonFocusF As Boolean
    Public HelpFocusOnFlag As Boolean

End Module
