' TEMPORARY shells so the compiler gets to method bodies; each is replaced by its real file.
Friend Class frmOnline : Inherits Form
    Friend DataGrid As New DataGridView
    Friend Sub _SetText()
    End Sub
End Class
Friend Class frmLIMS : Inherits Form
    Friend Sub _SetText()
    End Sub
End Class
Friend Class frmCompany : Inherits Form
    Friend Sub _SetText()
    End Sub
End Class
Friend Class frmFP100 : Inherits Form
End Class
Friend Class frmEinstellungen : Inherits Form
    Friend lblCheck1 As New Label, lblCheck2 As New Label, ProgressBar1 As New ProgressBar
End Class
Friend Class cls_Internet : Implements IDisposable
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
        End Set
    End Property
    Friend Function GetHTMLText(url As String, ct As String) As String
        Return ""
    End Function
    Friend Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
