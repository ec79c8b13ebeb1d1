''' <summary>Job 1: start and close.</summary>
Public Class StartTests

    <Fact>
    Public Sub FreshStartAsksForTheCompanyAndKeepsItAfterARestart()
        Dim Daten As String = NewDataFolder()
        Inputs.Enqueue("Testlabor GmbH")
        Dim Haupt = StartMain()
        Assert.True(Directory.Exists(Path.Combine(Daten, "originals")))
        Assert.True(Haupt.MenuStrip1.Visible)
        Assert.Equal("Testlabor GmbH", Haupt._MNUser.Company_Name)
        Haupt.Close()
        Pump()
        Assert.True(File.Exists(Path.Combine(Daten, "ini", "ini.xml")))
        Assert.False(File.Exists(Path.Combine(Daten, "errorlog", "error.log")))

        Dialogs.Clear()
        Haupt = StartMain()
        Assert.Equal("Testlabor GmbH", Haupt._MNUser.Company_Name)
        Assert.Empty(Dialogs)
        Haupt.Close()
        Pump()
    End Sub
End Class
