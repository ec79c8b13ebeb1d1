''' <summary>
''' Die Einstellungen der Datenbank (Export der Online-Messungen) haben ein eigenes Fenster,
''' frmDatabaseSettings; es öffnet sich aus den Einstellungen mit cmdDatenbank.
''' </summary>
Partial Friend Class frmEinstellungen

    Friend WithEvents cmdDatenbank As New Button With {.Name = "cmdDatenbank", .Location = New Point(12, 192), .Width = 150}

    Private Sub frmEinstellungen_Load_DB(sender As Object, e As EventArgs) Handles MyBase.Load
        Controls.Add(cmdDatenbank)
    End Sub

    Private Sub cmdDatenbank_Click(sender As Object, e As EventArgs) Handles cmdDatenbank.Click
        MyParent.OpenDatabaseSettings()
    End Sub

End Class
