' TEMPORARY shell so the build runs; replaced by the real cls_Internet.vb.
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
