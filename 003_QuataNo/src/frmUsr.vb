Friend Class frmUsr
    Inherits System.Windows.Forms.Form
    'SKELETON
    Public Function UserCheckPrcs(ByVal LateDays As Short) As Short
        Return 1
    End Function
End Class
