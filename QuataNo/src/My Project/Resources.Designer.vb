Option Strict On
Option Explicit On

Namespace My.Resources

    ' 画像リソース(ボタン・アイコン・タイトル)
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataNo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AddTable() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddTable", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Calendar_schedule() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Calendar_schedule", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CascadeWindows() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CascadeWindows", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Color_font() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Color_font", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Comment() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Comment", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Copy", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cut() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cut", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteTable() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteTable", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DoubleLeftArrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DoubleLeftArrow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DoubleRightArrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DoubleRightArrow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_Redo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Redo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_Undo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Undo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Enter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Enter", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ESC() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ESC", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F3", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F4() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F4", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F5() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F5", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F9() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F9", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F10() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F10", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F11() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F11", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property F12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("F12", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FillDown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FillDown", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FillUp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FillUp", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Font() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Font", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GoToNext() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GoToNext", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GoToPrevious() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GoToPrevious", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MainIcon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("MainIcon", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property MainIconimage() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MainIconimage", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MainTitle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MainTitle", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MonthlyView() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MonthlyView", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Options() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Options", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Paste", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Print() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Print", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Properties", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh_Cancel() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh_Cancel", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Relationships() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Relationships", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TAB() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TAB", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Table() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Table", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Windows() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Windows", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
