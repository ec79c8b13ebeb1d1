' TEMPORARY shell so the build runs; replaced by the real frmFP100.vb.
Friend Class frmFP100 : Inherits Form
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
        End Set
    End Property
    Friend Sub _SetText()
    End Sub

End Class
