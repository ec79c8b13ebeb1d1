Imports SelmeVo

''' <summary>
''' Jobs 2 and 3: the settings window and the search for the photometer, reading its memory into an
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
        Return "/dev/ttyS" & (9000 + Process.GetCurrentProcess().Id Mod 1000).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The text of the display window (the main window makes it at its start, so it is not an MDI child).</summary>
    Private Shared Function Anzeige() As String
        Return Application.OpenForms.OfType(Of frmAnzeige)().Single().txtAnzeige.Text
    End Function

    <Fact>
    Public Sub TheSearchFindsThePhotometerAndItsMemoryBecomesAnOriginalThatOpensWithTheSameText()
        Dim Daten As String = NewDataFolder()
        Dim Speicher As String = Path.Combine(Daten, "..", "speicher.txt")
        File.WriteAllText(Speicher, Speichertext, Text.Encoding.GetEncoding(1252))
        Dim Port As String = SuchPort()
        Dim Geraet As Process = StartDevice(Port, "python3", Photometer, "--model", "PF3", "--serial", "4711", "--memory", Speicher)
        Dim Haupt As frmDataexport = Nothing
        Try
            Haupt = StartMain()
            Haupt.mnEinstellungen.PerformClick()
            Dim Einstellungen As frmEinstellungen = Haupt._EinstellungenFenster
            Einstellungen.lstPhotometer.SelectedItem = frmDataexport.enumPhotometer.PF3
            Einstellungen.cmdSuchen.PerformClick()
            Assert.Contains("NPF3A4711 - " & Port, Einstellungen.lblCheck2.Text)
            Einstellungen.cmdOK.PerformClick()
            Assert.Equal(Port, Haupt.Last_Com_Name)

            Dim Vorher() As String = Directory.GetFiles(Haupt.Original_Save_Path)
            Haupt.btnLesen.PerformClick()
            Assert.Equal(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Dim Original As String = Directory.GetFiles(Haupt.Original_Save_Path).Except(Vorher).Single()
            Assert.StartsWith("offline_", Path.GetFileName(Original))

            Files.Enqueue(Original)
            Haupt.mn_Ooffline.PerformClick()
            Assert.Contains("data_origin : ", Anzeige())
            Assert.EndsWith(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Files.Enqueue(Original)
            Haupt.mn_O2offline.PerformClick()
            Assert.Equal(Speichertext.Trim(Rahmen), Anzeige().Trim(Rahmen))
            Haupt.Close()
            Pump()

            Haupt = StartMain()
            Assert.Equal(Port, Haupt.Last_Com_Name)
            Assert.Equal(frmDataexport.enumPhotometer.PF3, Haupt.Last_Photometer)
        Finally
            Schliessen(Haupt)
            StopDevice(Geraet)
        End Try
    End Sub

    Private Shared Sub Schliessen(ByVal Haupt As frmDataexport)
        If Haupt IsNot Nothing AndAlso Not Haupt.IsDisposed Then Haupt.Close()
        Pump()
    End Sub
End Class
