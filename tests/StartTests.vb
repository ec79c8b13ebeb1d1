''' <summary>Start and close; the settings and the language file the start rests on.</summary>
Public Class StartTests

    <Fact>
    Public Sub FreshStartAsksForTheCompanyAndKeepsItAfterARestart()
        Dim Daten As String = NewDataFolder()
        ' The queued input answers the company prompt that a fresh start shows.
        Inputs.Enqueue("Testlabor GmbH")
        Dim Haupt = StartMain()
        Assert.True(Directory.Exists(Path.Combine(Daten, "originals")))
        Assert.True(Haupt.MenuStrip1.Visible)
        Assert.Equal("Testlabor GmbH", Haupt._MNUser.Company_Name)
        Haupt.Close()
        Pump()
        Assert.True(File.Exists(Path.Combine(Daten, "ini", "ini.xml")))
        ' A clean start and close leave no error file.
        Assert.False(File.Exists(Path.Combine(Daten, "errorlog", "error.crp")))

        Dialogs.Clear()
        Haupt = StartMain()
        Assert.Equal("Testlabor GmbH", Haupt._MNUser.Company_Name)
        ' The second start raises no dialog because the company name was kept.
        Assert.Empty(Dialogs)
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub SettingsAreReadBackAsSavedAndATamperedFileFallsBackToTheDefaults()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Haupt.Last_Com_Name = "COM7"
        Haupt.Last_Photometer = SelmeVo.frmDataexport.enumPhotometer.PF3
        Haupt.Close()
        Pump()
        Dim Ini As String = Path.Combine(Daten, "ini", "ini.xml")
        ' COM7 is not stored as plain text in ini.xml, yet the next start reads it back.
        Assert.DoesNotContain("COM7", File.ReadAllText(Ini))

        Haupt = StartMain()
        Assert.Equal("COM7", Haupt.Last_Com_Name)
        Assert.Equal(SelmeVo.frmDataexport.enumPhotometer.PF3, Haupt.Last_Photometer)
        Haupt.Close()
        Pump()

        ' One appended character makes the settings file unreadable. The start then uses the
        ' default COM1 and shows a dialog.
        File.AppendAllText(Ini, "x")
        Haupt = StartMain()
        Assert.Equal("COM1", Haupt.Last_Com_Name)
        Assert.NotEmpty(Dialogs)
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub AnErrorTheErrorLogCannotTakeIsShownOnce()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim Log As String = Path.Combine(Daten, "errorlog", "error.log")
        File.Delete(Log)
        ' A folder at the log file's path makes writing the log fail. Single checks that the
        ' failure message appears exactly once.
        Directory.CreateDirectory(Log)
        Try
            Haupt._Writer.Save_Error("Testfehler")
            Assert.Single(Dialogs, Function(d) d.Contains("Function SaveText"))
        Finally
            ' The folder is removed in Finally, so it goes even when the assertion fails.
            Directory.Delete(Log)
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheLanguageFileTheProgramCloses()
        NewDataFolder()
        Dim Mitgeliefert As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "language")
        ' The language folder beside the test binaries is renamed, and it is moved back in Finally
        ' so later tests find it.
        Directory.Move(Mitgeliefert, Mitgeliefert & ".weg")
        Try
            Dim Haupt = StartMain()
            ' StartMain returns a form that is already disposed, which shows the program closed
            ' itself.
            Assert.True(Haupt.IsDisposed)
            Assert.Contains(Dialogs, Function(d) d.StartsWith("ERROR!"))
        Finally
            Directory.Move(Mitgeliefert & ".weg", Mitgeliefert)
        End Try
    End Sub
End Class
