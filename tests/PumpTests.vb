''' <summary>The FP 100 pump window over clsFP100, with the pump stand-in (stubs/fp100) on a pty pair.</summary>
Public Class PumpTests
    Implements IDisposable

    Private ReadOnly Geraete As New List(Of Process)

    ''' <summary>The pump stand-in on Port (a /dev/ttyS name, so the search lists it), holding the values given.</summary>
    Private Sub StartPump(ByVal Port As String, ParamArray Werte() As String)
        ' The port goes to start.sh, followed by python3, the script and the given values as its
        ' options.
        Geraete.Add(StartDevice(Port, {"python3", Path.Combine(RepoRoot, "stubs", "fp100", "fp100.py")}.Concat(Werte).ToArray()))
    End Sub

    Private Function OpenWindow(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.frmFP100
        Haupt.mnFP100.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of SelmeVo.frmFP100).Single()
    End Function

    <Fact>
    Public Sub OpeningFindsThePumpShowsItsInfoAndReadsBackTheSavedValues()
        NewDataFolder()
        Dim Haupt = StartMain()
        Haupt.Last_Com_Name = "COM8"
        StartPump("/dev/ttyS58", "--software", "2.31", "--sn", "SN-4711", "--pump-time", "7", "--rinse", "30", "--speed", "80", "--interval", "10",
                  "--limit", "5", "--extern", "12300", "--intern", "4900", "--voltage", "11500", "--pump-minutes", "125")
        Dim f = OpenWindow(Haupt)
        ' Worked example: --pump-minutes 125 is shown as "2:05 h", since 125 = 2·60 + 5. APP 1,
        ' REV A and 0:00 h are not passed as options.
        Assert.Equal({"/dev/ttyS58", "2.31", "SN-4711", "APP 1", "REV A", "0:00 h", "2:05 h", "11500", "12300", "4900", "7"},
                     {f.txtPort.Text, f.txtSoftware.Text, f.txtBoardSN.Text, f.txtBoardAPP.Text, f.txtBoardREV.Text, f.txtGeraetelaufzeit.Text,
                      f.txtPumpenLaufzeit.Text, f.txtSpannung.Text, f.txtExtern.Text, f.txtIntern.Text, f.txtPumpzeit.Text})
        Assert.Equal({30D, 80D, 10D, 5D}, {f.numSpuelzeit.Value, f.numGeschwindigkeit.Value, f.numIntervall.Value, f.numLimit.Value})

        f.numSpuelzeit.Value = 45
        f.numGeschwindigkeit.Value = 90
        f.numIntervall.Value = 20
        f.numLimit.Value = 3
        f.cmdSpeichern.PerformClick()
        Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmFP100", "Saved")))
        ' The rinse time is zeroed before searching again, so a 45 read back can only come from
        ' the pump.
        f.numSpuelzeit.Value = 0
        f.cmdSuchen.PerformClick()
        Assert.Equal({45D, 90D, 20D, 3D}, {f.numSpuelzeit.Value, f.numGeschwindigkeit.Value, f.numIntervall.Value, f.numLimit.Value})
        Assert.Equal("7", f.txtPumpzeit.Text)
        Haupt.Close()
        Pump()
    End Sub

    ''' <summary>
    ''' The pump on the photometer's port is not asked; a port where nothing answers is given up. A pump
    ''' found before and gone now leaves none of its values in the window.
    ''' </summary>
    <Fact>
    Public Sub WithoutAPumpAnsweringTheWindowSaysSoAndSavesNothing()
        NewDataFolder()
        Dim Haupt = StartMain()
        ' A pump answers on /dev/ttyS58, but that is set as the photometer's port. The window's
        ' port of /dev/ttyS57 shows that this pump was not taken.
        Haupt.Last_Com_Name = "/dev/ttyS58"
        ' Frueher is not added to Geraete, because it is stopped here before the second search.
        Dim Frueher As Process = StartDevice("/dev/ttyS57", "python3", Path.Combine(RepoRoot, "stubs", "fp100", "fp100.py"), "--sn", "SN-0815", "--rinse", "30")
        StartPump("/dev/ttyS58")
        ' This port prints ready but never answers a query. The search has to give it up.
        Geraete.Add(StartDevice("/dev/ttyS59", "bash", "-c", "echo ready; exec sleep infinity"))
        Dim f = OpenWindow(Haupt)
        Assert.Equal({"/dev/ttyS57", "SN-0815", "30"}, {f.txtPort.Text, f.txtBoardSN.Text, f.numSpuelzeit.Text})
        StopDevice(Frueher)
        f.cmdSuchen.PerformClick()
        ' With no pump found, the port shows "---", the text fields are emptied, the rinse time
        ' goes back to 0 and saving is disabled.
        Assert.Equal("---", f.txtPort.Text)
        Assert.Equal({"", "", "0"}, {f.txtSoftware.Text, f.txtBoardSN.Text, f.numSpuelzeit.Text})
        Assert.False(f.cmdSpeichern.Enabled)
        Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmFP100", "NoPump")))
        Haupt.Close()
        Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Geraet As Process In Geraete
            StopDevice(Geraet)
        Next
    End Sub
End Class
