Imports SelmeVo

''' <summary>
''' The settings window and the search for the photometer, reading its memory into an
''' encrypted netCDF original, and opening and restoring originals; against the photometer stand-in
''' (stubs/photometer) on a pseudo-terminal.
''' </summary>
Public Class PhotometerTests
    Private Shared ReadOnly Photometer As String = Path.Combine(RepoRoot, "stubs", "photometer", "photometer.py")
    Private Const Speichertext As String = "Nr;Test;Wert;Einheit" & vbCrLf & "1;Nitrat;12.5;mg/l" & vbCrLf & "2;Phosphat;80;µg/l" & vbCrLf
    Private Shared ReadOnly Rahmen() As Char = {ChrW(2), ChrW(3), ControlChars.Cr, ControlChars.Lf}

    ''' <summary>
    ''' A port the search walks (SerialPort.GetPortNames lists /dev/ttyS*), of this test run only; a high
    ''' number, as the search tries the highest first.
    ''' </summary>
    Private Shared Function SuchPort() As String
        Return "/dev/ttyS" & (990000 + Process.GetCurrentProcess().Id Mod 10000).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The memory text as the device keeps it (Windows code page) in a file beside the data folder.</summary>
    Private Shared Function Speicherdatei(ByVal Daten As String) As String
        Dim Datei As String = Path.Combine(Daten, "..", "speicher.txt")
        File.WriteAllText(Datei, Speichertext, Text.Encoding.GetEncoding(1252))
        Return Datei
    End Function

    ''' <summary>The text of the display window (the newest: the main window makes one at its start).</summary>
    Private Shared Function Anzeige() As String
        Return Application.OpenForms.OfType(Of frmAnzeige)().Last().txtAnzeige.Text
    End Function

    ''' <summary>Sets model and port in the settings window as a user does, and closes it with OK.</summary>
    Friend Shared Sub Einstellen(ByVal Haupt As frmDataexport, ByVal Modell As frmDataexport.enumPhotometer, ByVal Port As String)
        Haupt.mnEinstellungen.PerformClick()
        Haupt._EinstellungenFenster.lstPhotometer.SelectedItem = Modell
        Haupt._EinstellungenFenster.cboPort.Text = Port
        Haupt._EinstellungenFenster.cmdOK.PerformClick()
    End Sub

    Private Shared Sub Schliessen(ByVal Haupt As frmDataexport)
        If Haupt IsNot Nothing AndAlso Not Haupt.IsDisposed Then Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheSearchFindsThePhotometerAndTheSettingsKeepIt()
        NewDataFolder()
        Dim Port As String = SuchPort()
        Dim Geraet As Process = StartDevice(Port, "python3", Photometer, "--model", "PF12+", "--serial", "4711")
        Dim Haupt As frmDataexport = Nothing
        Try
            Haupt = StartMain()
            Haupt.btnSettings.PerformClick()
            Dim Einstellungen As frmEinstellungen = Haupt._EinstellungenFenster
            ' PF3 and PF12+ answer the same probe: looking for the one finds the other.
            Einstellungen.lstPhotometer.SelectedItem = frmDataexport.enumPhotometer.PF3
            Einstellungen.cmdSuchen.PerformClick()
            Assert.EndsWith("NPF12P4711 - " & Port, Einstellungen.lblCheck2.Text)
            Assert.Equal(frmDataexport.enumPhotometer.PF12P, Einstellungen.lstPhotometer.SelectedItem)
            Einstellungen.cmdOK.PerformClick()
            Haupt.Close()
            Pump()

            Haupt = StartMain()
            Assert.Equal(Port, Haupt.Last_Com_Name)
            Assert.Equal(frmDataexport.enumPhotometer.PF12P, Haupt.Last_Photometer)
        Finally
            Schliessen(Haupt)
            StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>A read while the device is off gets no data; once it is on, the next read gets the memory.</summary>
    <Fact>
    Public Sub TheMemoryReadBecomesAnOriginalThatOpensAndRestoresTheSameText()
        Dim Daten As String = NewDataFolder()
        Dim Geraet As Process = Nothing
        Dim Haupt As frmDataexport = Nothing
        Try
            Haupt = StartMain()
            Einstellen(Haupt, frmDataexport.enumPhotometer.PF3, "COM31")
            Haupt.mnOffline.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmDataexport", "NoData")))
            Geraet = StartDevice("COM31", "python3", Photometer, "--model", "PF3", "--memory", Speicherdatei(Daten))
            Dialogs.Clear()
            Dim Vorher() As String = Directory.GetFiles(Haupt.Original_Save_Path)
            Haupt.mnOffline.PerformClick()
            Assert.Equal(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Dim Original As String = Directory.GetFiles(Haupt.Original_Save_Path).Except(Vorher).Single()
            Assert.StartsWith("offline_", Path.GetFileName(Original))
            Assert.DoesNotContain("Nitrat", File.ReadAllText(Original, Text.Encoding.GetEncoding(1252)))

            Files.Enqueue(Original)
            Haupt.mn_Ooffline.PerformClick()
            Assert.Contains("data_origin : ", Anzeige())
            Assert.EndsWith(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Files.Enqueue(Original)
            Haupt.mn_O2offline.PerformClick()
            Assert.Equal(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Assert.Empty(Dialogs.Where(Function(d) Not d.StartsWith(Haupt._lang.GetLangVal("frmDataexport", "MenuOpenOriginal") & " |", StringComparison.Ordinal)))
        Finally
            Schliessen(Haupt)
            If Geraet IsNot Nothing Then StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>A changed line fails the data hash: a warning (the text is still shown), and in high security the file is refused and goes to quarantine.</summary>
    <Fact>
    Public Sub ATamperedOriginalIsRefusedInHighSecurityAndOnlyShownWithAWarningOtherwise()
        NewDataFolder()
        Dim Haupt As frmDataexport = StartMain()
        Try
            Dim Vorher() As String = Directory.GetFiles(Haupt.Original_Save_Path)
            Haupt.SaveOriginal(Speichertext, frmDataexport.enumOriginalType.OffLine)
            Dim Original As String = Directory.GetFiles(Haupt.Original_Save_Path).Except(Vorher).Single()
            Dim Win1252 As Text.Encoding = Text.Encoding.GetEncoding(1252)
            Haupt._Encryptor.Set_Data = File.ReadAllText(Original, Win1252)
            Haupt._Encryptor.Decrypt()
            Dim Geaendert As String = Haupt._Encryptor.Get_Data.Replace("12.5", "99.5")
            Haupt._Encryptor.Set_Data = Geaendert
            Haupt._Encryptor.Encrypt()
            File.SetAttributes(Original, FileAttributes.Normal)
            File.WriteAllText(Original, Haupt._Encryptor.Get_Data, Win1252)
            Dim Beschaedigt As String = Haupt._lang.GetLangVal("clsOriginal", "CorruptData")

            Files.Enqueue(Original)
            Haupt.mn_Ooffline.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Beschaedigt))
            Assert.Contains("1;Nitrat;99.5;mg/l", Anzeige())
            ' One character broken: the text can't be decoded, so the file is no original.
            Dim Inhalt As String = File.ReadAllText(Original, Win1252)
            Dim Kaputt As String = Path.Combine(Haupt.Original_Save_Path, "kaputt.nc")
            File.WriteAllText(Kaputt, Inhalt.Remove(Inhalt.Length \ 2, 1).Insert(Inhalt.Length \ 2, "*"), Win1252)
            Files.Enqueue(Kaputt)
            Haupt.mn_Ooffline.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("clsOriginal", "WrongFile")))

            Dialogs.Clear()
            Haupt.Is_Save = True
            Files.Enqueue(Original)
            Haupt.mn_O2offline.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("clsOriginal", "IsSave")))
            Assert.False(File.Exists(Original))
            Assert.True(File.Exists(Path.Combine(Haupt.Quanrantine_Path, Path.GetFileName(Original))))
            Assert.Contains("data_origin : ", Anzeige())
        Finally
            Schliessen(Haupt)
        End Try
    End Sub

    ''' <summary>No device answers: the search finds none and keeps the model; a read gets no data. No port set: the read says so.</summary>
    <Fact>
    Public Sub WithoutADeviceOrPortTheSearchAndTheReadSaySo()
        NewDataFolder()
        Dim Haupt As frmDataexport = StartMain()
        Try
            Einstellen(Haupt, frmDataexport.enumPhotometer.PF12, "COM32")
            Haupt.mnEinstellungen.PerformClick()
            Dim Einstellungen As frmEinstellungen = Haupt._EinstellungenFenster
            Einstellungen.lstPhotometer.SelectedItem = frmDataexport.enumPhotometer.D500
            Einstellungen.cmdSuchen.PerformClick()
            Assert.Equal(Haupt._lang.GetLangVal("frmEinstellungen", "NotFound"), Einstellungen.lblCheck2.Text)
            Assert.Equal(frmDataexport.enumPhotometer.PF12, Haupt.Last_Photometer)
            Assert.Equal("COM32", Haupt.Last_Com_Name)

            Dim Vorher() As String = Directory.GetFiles(Haupt.Original_Save_Path)
            Dim KeineDaten As String = Haupt._lang.GetLangVal("frmDataexport", "NoData")
            Einstellen(Haupt, frmDataexport.enumPhotometer.PF3, "COM32")
            Haupt.btnLesen.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(KeineDaten))

            Dialogs.Clear()
            Einstellen(Haupt, frmDataexport.enumPhotometer.PF3, "")
            Haupt.btnLesen.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("General", "NoPortName")))
            Assert.Contains(Dialogs, Function(d) d.Contains(KeineDaten))
            Assert.Equal(Vorher, Directory.GetFiles(Haupt.Original_Save_Path))
        Finally
            Schliessen(Haupt)
        End Try
    End Sub
End Class
