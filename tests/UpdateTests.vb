''' <summary>
''' Info > Update suchen against the update server stand-in (stubs/UpdateServer, port 80 of
''' www.vendor.example, which /etc/hosts points at 127.0.0.1). The program's version is 5.0.0.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The server is started by StartServer and is killed in Dispose.
    ''' </summary>
    Private Server As Process
    ''' <summary>
    ''' xunit creates a new instance for each test, so each test copies files under its own name and
    ''' Dispose removes only those.
    ''' </summary>
    Private ReadOnly Name As String = "update_test_" & Guid.NewGuid.ToString("N")
    ''' <summary>
    ''' The update copies its files into the folder that this test executable runs from.
    ''' </summary>
    Private ReadOnly Programmordner As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>The server offers Version with a zip of a file and a folder named Name.</summary>
    Private Sub StartServer(ByVal Version As String)
        Dim Inhalt As String = Path.Combine(Path.GetTempPath(), Name)
        Directory.CreateDirectory(Path.Combine(Inhalt, Name))
        File.WriteAllText(Path.Combine(Inhalt, Name & ".txt"), "neu")
        File.WriteAllText(Path.Combine(Inhalt, Name, "liesmich.txt"), "auch neu")
        ' The script is found four folders above the program folder, under stubs/UpdateServer.
        Dim Skript As String = Path.GetFullPath(Path.Combine(Programmordner, "..", "..", "..", "..", "stubs", "UpdateServer", "update_server.py"))
        Server = Process.Start(New ProcessStartInfo("python3", """" & Skript & """ --version """ & Version & """ --text ""Neu: Test"" --files """ & Inhalt & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine waits until the server prints "ready", so no search starts before the server
        ' answers.
        Assert.Equal("ready", Server.StandardOutput.ReadLine())
    End Sub

    Private Function Suchen() As SelmeVo.frmDataexport
        Dim Haupt = StartMain()
        ' Dialogs is emptied after the start, so the counts below see only the dialogs of the
        ' update search.
        Dialogs.Clear()
        Haupt.mnInfoUpdate.PerformClick()
        Pump()
        Return Haupt
    End Function

    <Fact>
    Public Sub ANewerVersionIsOfferedAndItsFilesAreCopiedIntoTheProgramFolder()
        Dim Daten As String = NewDataFolder()
        StartServer("V 5.0.1")
        Answers.Enqueue(DialogResult.Yes) ' die neue Version installieren
        Answers.Enqueue(DialogResult.No)  ' das Programm jetzt nicht beenden
        Dim Haupt = Suchen()
        ' The offer shows the version, the server's text and the question, each on its own line.
        Assert.Contains(Dialogs, Function(d) d.Contains("V 5.0.1" & vbCrLf & "Neu: Test" & vbCrLf & "Do you want to install the new version now?"))
        Assert.Contains(Dialogs, Function(d) d.Contains("The program must be closed for the update."))
        ' The files are in place although the program was not closed, because No answered the
        ' question about closing.
        Assert.Equal("neu", File.ReadAllText(Path.Combine(Programmordner, Name & ".txt")))
        Assert.Equal("auch neu", File.ReadAllText(Path.Combine(Programmordner, Name, "liesmich.txt")))
        Assert.False(File.Exists(Path.Combine(Daten, "errorlog", "error.log")))
        Haupt.Close()
        Pump()
    End Sub

    ''' <summary>The same version is no newer one (so neither is an older): nothing is offered or copied.</summary>
    <Fact>
    Public Sub TheSameVersionIsLeftAlone()
        Dim Daten As String = NewDataFolder()
        StartServer("V 5.0.0")
        Dim Haupt = Suchen()
        ' Exactly one dialog appears: the search shows neither an offer nor a question about
        ' closing.
        Assert.Equal(1, Dialogs.Count)
        Assert.Contains("You have the latest version.", Dialogs(0))
        Assert.False(File.Exists(Path.Combine(Programmordner, Name & ".txt")))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub WithoutTheServerAnsweringTheErrorIsLoggedAndThereIsNoNewVersion()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = Suchen()
        Assert.Equal(1, Dialogs.Count)
        Assert.Contains("You have the latest version.", Dialogs(0))
        ' With no server started, the request fails, the error is logged under cls_Internet's
        ' GetHTMLText, and the user sees the same message as for an equal version.
        Assert.Contains("cls_Internet, Function GetHTMLText", File.ReadAllText(Path.Combine(Daten, "errorlog", "error.log")))
        Haupt.Close()
        Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the first two tests start a server, so there may be no process to kill.
        If Server IsNot Nothing Then Server.Kill() : Server.WaitForExit()
        For Each Ordner As String In {Path.Combine(Path.GetTempPath(), Name), Path.Combine(Programmordner, Name)}
            If Directory.Exists(Ordner) Then Directory.Delete(Ordner, True)
        Next
        ' File.Delete raises no error when the file is absent, as it is after a test that copied
        ' nothing.
        File.Delete(Path.Combine(Programmordner, Name & ".txt"))
    End Sub
End Class
