' TEMPORARY shell so the build runs; replaced by the real frmOnline.vb.
Friend Class frmOnline : Inherits Form
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
        End Set
    End Property
    Friend Sub _SetText()
    End Sub
    Friend DataGrid As New DataGridView
    Friend Sub SetOriginalData(Daten As String)
    End Sub
End Class
