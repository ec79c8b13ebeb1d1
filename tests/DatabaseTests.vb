Imports System.Data.Odbc
Imports SelmeVo

''' <summary>
''' Job 4e: the database settings window and the export to a database through ODBC, against the
''' MariaDB server that .ci/run starts (database and user selmevo, see README.md).
''' </summary>
Public Class DatabaseTests
    Private Const Verbindung As String = "Driver={MariaDB Unicode};Server=localhost;Database=selmevo;User=selmevo;Password=selmevo;"
    Private ReadOnly DefDatei As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ini", "db_def.ini")

    <Fact>
    Public Sub SettingsWindowSetsTheOdbcConnectionAndKeepsTheFieldMapping()
        Dim Daten As String = NewDataFolder()
        File.Delete(DefDatei)
        Dim Haupt = StartMain()
        Haupt.OpenDatabaseSettings()
        Pump()
        Dim Fenster = Haupt.MdiChildren.OfType(Of frmDatabaseSettings).Single()
        Fenster.CheckBox1.Checked = True
        Fenster.rbtODBC.Checked = True
        Fenster.lstConnection.SelectedIndex = 0
        Fenster.txtUser.Text = "selmevo"
        Fenster.cmdUser_Name.PerformClick()
        Fenster.txtPassword.Text = "selmevo"
        Fenster.cmdPassword.PerformClick()
        Fenster.txtDatabase.Text = "selmevo"
        Fenster.cmdDB_Name.PerformClick()
        Assert.Equal(Verbindung, Fenster.txtConnection.Text)
        Fenster.txtTable.Text = "measurements"
        Fenster.cmdCheckConnection.PerformClick()
        Pump()
        Assert.Contains(Dialogs, Function(d) d.Contains("ODBC database connection to selmevo was checked successfully!"))
        Fenster.cmdCopySchema.PerformClick()
        Assert.Contains("absorption as float", Clipboard.GetText())
        Fenster.DataGrid.Rows(9).Cells(6).Value = False
        Fenster.cmdOK.PerformClick()
        Pump()
        Assert.True(Fenster.IsDisposed)
        Assert.Equal(3, Haupt.Connection_Type)
        Assert.True(Haupt.Save_To_DB)
        Assert.Equal(Verbindung, Haupt.Connection_String)

        Haupt.OpenDatabaseSettings()
        Pump()
        Fenster = Haupt.MdiChildren.OfType(Of frmDatabaseSettings).Single()
        Assert.Equal(22, Fenster.DataGrid.Rows.Count)
        Assert.Equal(False, Fenster.DataGrid.Rows(9).Cells(6).Value)
        Assert.Equal("absorption", Fenster.DataGrid.Rows(21).Cells(3).Value)
        Assert.True(Fenster.rbtODBC.Checked)
        Fenster.Close()
        Haupt.Close()
        Pump()
        Assert.False(File.Exists(Path.Combine(Daten, "errorlog", "error.crp")))
    End Sub
End Class
