''' <summary>
''' The LIMS window (frmLIMS) and sending the marked online rows through clsSendToLIMS to a
''' file, to the LIS stand-in (stubs/lims/lis.py) on a serial pty pair and over TCP on 127.0.0.1.
''' </summary>
Public Class LimsTests
    Implements IDisposable

    Private ReadOnly Prozesse As New List(Of Process)
    Private ReadOnly Geräte As New List(Of Process)
    Private ReadOnly Zusatzwerte As New Queue(Of String)
    Private WithEvents Zusatzfenster As New Timer With {.Interval = 50, .Enabled = True}
    Private ReadOnly Lis As String = Path.Combine(RepoRoot, "stubs", "lims", "lis.py")
    Private Const STX As Char = ChrW(2), ETX As Char = ChrW(3)

    ''' <summary>Answers frmAddFenster, field by field, from Zusatzwerte.</summary>
    Private Sub Zusatzfenster_Tick(sender As Object, e As EventArgs) Handles Zusatzfenster.Tick
        Dim f = Application.OpenForms.OfType(Of SelmeVo.frmAddFenster).FirstOrDefault()
        If f Is Nothing OrElse Not f.Visible OrElse Zusatzwerte.Count = 0 Then Return
        f.txtField.Text = Zusatzwerte.Dequeue()
        f.cmdOK.PerformClick()
    End Sub

    Private Function OpenLIMS(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.frmLIMS
        Haupt.mnLIMS.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of SelmeVo.frmLIMS).Single()
    End Function

    ''' <summary>The online window with one measured row as the photometer sends it (value 12.3456, 2 digits).</summary>
    Private Function OnlineWithRow(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.frmOnline
        Haupt.mnOnline.PerformClick()
        Pump()
        Dim f = Haupt.MdiChildren.OfType(Of SelmeVo.frmOnline).Single()
        f.SetOriginalData(String.Join(Haupt._Photometer.Separator, {"1", "CSB", "Probe 7", "15.12.2026", "10:30", "1", "12.3456", "mg/l", "", "2"}))
        Return f
    End Function

    ''' <summary>
    ''' Number, sample ID and value only: "1;Probe 7;12.35", no start, end or checksum, CR LF; on a serial
    ''' line the settings' default parity (Even).
    ''' </summary>
    Private Sub PlainRecord(ByVal Haupt As SelmeVo.frmDataexport, ByVal Typ As Integer)
        With Haupt._LIMS
            .Type = Typ
            .FieldCount = 3
            .SepChar = 23
            .StartChar = 0
            .EndChar = 0
            For i As Integer = 0 To 11
                .StandardFieldPosition(i) = 0
            Next
            .StandardFieldPosition(0) = 1
            .StandardFieldPosition(2) = 2
            .StandardFieldPosition(3) = 3
        End With
    End Sub

    Private Function StartLis(ByVal Argumente As String) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo("python3", """" & Lis & """ " & Argumente) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Prozesse.Add(p)
        Return p
    End Function

    ''' <summary>The LIS stand-in on a serial pty pair (stubs/serial) whose program end is Port in the working folder.</summary>
    Private Sub StartSerialLis(ByVal Port As String, ByVal Ausgabe As String, ByVal Antworten As Boolean)
        Geräte.Add(StartDevice(Port, If(Antworten, {"python3", Lis, Ausgabe, "--answer"}, {"python3", Lis, Ausgabe})))
    End Sub

    Private Function WaitForFile(ByVal Datei As String, ByVal Länge As Integer) As String
        Dim Ende As Date = Now.AddSeconds(30)
        Do Until File.Exists(Datei) AndAlso New FileInfo(Datei).Length >= Länge OrElse Now > Ende
            Pump(50)
        Loop
        Return If(File.Exists(Datei), File.ReadAllText(Datei, Text.Encoding.ASCII), String.Empty)
    End Function

    ''' <summary>
    ''' The LIMS window sets a file output; a measured row sent from the online window is written as
    ''' the record layout says: selected fields at their positions, sizes cut, the additional field
    ''' asked for, separator, checksum (sum of the data characters mod 7) before the end character.
    ''' With the counter every record gets its own file.
    ''' </summary>
    <Fact>
    Public Sub ARowSentToAFileHasTheConfiguredLayout()
        NewDataFolder()
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "selmevo_lims_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Ordner)
        Dim Haupt = StartMain()
        Dim f = OpenLIMS(Haupt)
        f.cboTyp.SelectedIndex = 1
        f.txtPfad.Text = Ordner
        f.txtDatei.Text = "lims.txt"
        f.chkZaehler.Checked = True
        f.cboStart.SelectedIndex = 2
        f.cboTrenner.SelectedIndex = 23
        f.cboEnde.SelectedIndex = 4
        f.cboZeilenende.SelectedIndex = 21
        f.numFelder.Value = 5
        f.chkPruefsumme.Checked = True
        f.cboPruefsummePos.SelectedIndex = 0
        For i As Integer = 0 To 11
            f.dgvFelder.Rows(i).Cells(1).Value = 0
        Next
        f.dgvFelder.Rows(0).Cells(1).Value = 1
        f.dgvFelder.Rows(2).Cells(1).Value = 2
        f.dgvFelder.Rows(2).Cells(2).Value = 5
        f.dgvFelder.Rows(3).Cells(1).Value = 4
        f.dgvFelder.Rows(5).Cells(1).Value = 3
        f.dgvZusatz.Rows.Add("Auftrag", 5, 0)
        f.cmdOK.PerformClick()
        Pump()

        Dim Online = OnlineWithRow(Haupt)
        Zusatzwerte.Enqueue("A-17")
        Online.btnLIMS.PerformClick()
        ' "1;Probe;mg/l;12.35;A-17": character sum 1619, mod 7 = 2.
        Assert.Equal(STX & "1;Probe;mg/l;12.35;A-17;2" & ETX & vbCrLf, WaitForFile(Path.Combine(Ordner, "lims_1.txt"), 1))
        Zusatzwerte.Enqueue("A-18")
        Online.btnLIMS.PerformClick()
        Assert.Equal(STX & "1;Probe;mg/l;12.35;A-18;3" & ETX & vbCrLf, WaitForFile(Path.Combine(Ordner, "lims_2.txt"), 1))
        Assert.Empty(Zusatzwerte)
        Haupt.Close()
        Pump()
        Directory.Delete(Ordner, True)
    End Sub

    ''' <summary>What the LIMS window saves goes to ini\lims.xml (encrypted) and is there again after a restart.</summary>
    <Fact>
    Public Sub SettingsAreReadBackAfterARestart()
        NewDataFolder()
        Dim Haupt = StartMain()
        Dim f = OpenLIMS(Haupt)
        f.cboTyp.SelectedIndex = 3
        f.txtServer.Text = "localhost"
        f.numTCPPort.Value = 4711
        f.txtPfad.Text = "/tmp/lims"
        f.txtDatei.Text = "out.txt"
        f.cboPort.SelectedIndex = 6
        f.cboBaud.SelectedIndex = 3
        f.cboParitaet.SelectedIndex = 2
        f.chkBidirektional.Checked = True
        f.cboTrenner.SelectedIndex = 22
        f.chkPruefsumme.Checked = True
        f.numFelder.Value = 9
        f.dgvFelder.Rows(4).Cells(1).Value = 0
        f.dgvFelder.Rows(3).Cells(2).Value = 8
        f.dgvZusatz.Rows.Add("Auftrag", 10, 12)
        f.dgvZusatz.Rows.Add("Prüfer", 11, 0)
        f.cmdOK.PerformClick()
        Pump()
        Haupt.Close()
        Pump()
        Dim Datei As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ini", "lims.xml")
        Assert.DoesNotContain("localhost", File.ReadAllText(Datei))

        Haupt = StartMain()
        With Haupt._LIMS
            Assert.Equal({3, 4711, 6, 3, 2, 22, 9, 2}, { .Type, .TCP_Port, .COMPort, .Baud, .Parity, .SepChar, .FieldCount, .AdditionalFields})
            Assert.Equal({"localhost", "/tmp/lims", "out.txt", "Auftrag", "Prüfer"}, { .Server, .FilePath, .FileName, .AdditionalFieldNames(0), .AdditionalFieldNames(1)})
            Assert.True(.IsBidirectional AndAlso .CheckSum)
            Assert.Equal({1, 2, 3, 4, 0, 6}, .StandardFieldPosition.Take(6))
            Assert.Equal({0, 0, 0, 8, 0}, .StandardFieldSize.Take(5))
            Assert.Equal({10, 11, 12, 0}, .AdditionalFieldPosition.Concat(.AdditionalFieldSize))
        End With
        f = OpenLIMS(Haupt)
        Assert.Equal({"localhost", "Auftrag"}, {f.txtServer.Text, CStr(f.dgvZusatz.Rows(0).Cells(0).Value)})
        Haupt.Close()
        Pump()
    End Sub

    ''' <summary>Over TCP the record reaches the LIS on this machine (server "localhost").</summary>
    <Fact>
    Public Sub ARowSentOverTCPReachesTheLis()
        NewDataFolder()
        Dim Ausgabe As String = Path.GetTempFileName()
        Dim LisProzess As Process = StartLis("""" & Ausgabe & """ --tcp 0")
        Dim Port As Integer = CInt(LisProzess.StandardOutput.ReadLine().Split(" "c)(1))
        Dim Haupt = StartMain()
        PlainRecord(Haupt, 3)
        Haupt._LIMS.Server = "localhost"
        Haupt._LIMS.TCP_Port = Port
        Dim Online = OnlineWithRow(Haupt)
        Online.btnLIMS.PerformClick()
        Assert.Equal("1;Probe 7;12.35" & vbCrLf, WaitForFile(Ausgabe, 17))

        ' The LIS closing the connection ends the thread that waits for its answers.
        Dim Sender As Object = GetType(SelmeVo.frmOnline).GetField("LIMSSender", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Online)
        Dim Empfang = CType(GetType(SelmeVo.clsSendToLIMS).GetField("ReceiveThread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Sender), Threading.Thread)
        LisProzess.Kill()
        Assert.True(Empfang.Join(5000))
        Haupt.Close()
        Pump()
        File.Delete(Ausgabe)
    End Sub

    ''' <summary>
    ''' Over the serial line the LIS gets the record; bidirectional, its space acknowledges it, and a LIS
    ''' that does not answer leaves a timeout in the error log.
    ''' </summary>
    <Fact>
    Public Sub RowsSentOverTheSerialLineReachTheLisAndAMissingAnswerIsLogged()
        NewDataFolder()
        Dim Satz As String = "1;Probe 7;12.35" & vbCrLf
        Dim Antwortend As String = Path.GetTempFileName(), Stumm As String = Path.GetTempFileName()
        StartSerialLis("COM19", Antwortend, True)
        StartSerialLis("COM20", Stumm, False)
        Dim Haupt = StartMain()
        PlainRecord(Haupt, 2)
        Haupt._LIMS.COMPort = 18
        Haupt._LIMS.IsBidirectional = True
        Dim Online = OnlineWithRow(Haupt)
        Online.btnLIMS.PerformClick()
        Online.btnLIMS.PerformClick()
        Assert.Equal(Satz & Satz, WaitForFile(Antwortend, 34))
        Assert.DoesNotContain("no answer", File.ReadAllText(Haupt._Writer.Error_Log_Path))

        Haupt._LIMS.COMPort = 19
        Online.btnLIMS.PerformClick()
        Assert.Equal(Satz, WaitForFile(Stumm, 17))
        Assert.Contains("timeout error during bidirectional connection : no answer", File.ReadAllText(Haupt._Writer.Error_Log_Path))
        Haupt.Close()
        Pump()
        File.Delete(Antwortend)
        File.Delete(Stumm)
    End Sub

    ''' <summary>The stand-ins end, and lims.xml in the program folder goes, so other tests start with the defaults.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Zusatzfenster.Dispose()
        ' A failed test leaves the main window open: close it, so the next test starts the program afresh.
        Dim Haupt As Form = Application.OpenForms.OfType(Of SelmeVo.frmDataexport).FirstOrDefault()
        If Haupt IsNot Nothing Then Haupt.Close() : Pump()
        Geräte.ForEach(AddressOf StopDevice)
        For Each p As Process In Enumerable.Reverse(Prozesse)
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        Next
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ini", "lims.xml"))
    End Sub
End Class
