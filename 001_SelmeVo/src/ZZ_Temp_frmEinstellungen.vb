' TEMPORARY shell so the build runs; replaced by the real frmEinstellungen.vb.
Friend Class frmEinstellungen : Inherits Form
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
        End Set
    End Property
    Friend Sub _SetText()
    End Sub
    Friend lblCheck1 As New Label, lblCheck2 As New Label, ProgressBar1 As New ProgressBar
End Class
