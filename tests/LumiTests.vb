''' <summary>
''' The BioTox / Lumi window (cmdNeu). The expected numbers are worked out by hand from the
''' window's simulation series: gamma = inhibition / (100 - inhibition), rounded to 4 places; rows
''' with a gamma below 0.009 are not used ("-"); a straight line log10 C = A x log10 G + B through
''' the used rows by least squares; EC50 = 10^B (gamma 1), EC20 = 10^(A x log10 0.25 + B) (gamma 0.25).
''' </summary>
Public Class LumiTests

    Private Shared Function OpenWindow(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.cmdNeu
        Haupt.mnBioTox.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of SelmeVo.cmdNeu).Single()
    End Function

    ''' <summary>Chooses the method, loads its simulation series and (unless told not to) calculates it.</summary>
    Private Shared Sub Simulation(ByVal L As SelmeVo.cmdNeu, ByVal Verfahren As Integer, Optional ByVal Berechnen As Boolean = True)
        L.lstVerfahren.SelectedIndex = Verfahren
        L.chkSimulation.Checked = True
        If Berechnen Then L.cmdBerechnen.PerformClick()
        Pump(100)
    End Sub

    ''' <summary>RLU: a click into the status column of the first rows marks them as controls (NUL).</summary>
    Private Shared Sub Kontrollen(ByVal L As SelmeVo.cmdNeu, ByVal Anzahl As Integer)
        Dim Klick As Reflection.MethodInfo = GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Zeile As Integer = 0 To Anzahl - 1
            Klick.Invoke(L.Grid1, New Object() {New DataGridViewCellEventArgs(2, Zeile)})
        Next
    End Sub

    Private Shared Function Spalte(ByVal L As SelmeVo.cmdNeu, ByVal Name As String) As String()
        Return L.Grid1.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(Name).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    Private Shared Function Sichtbar(ByVal L As SelmeVo.cmdNeu) As String()
        Return L.Grid1.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.Name & "=" & String.Join(";", Spalte(L, c.Name))).ToArray()
    End Function

    ''' <summary>A result the window keeps for the protocol only (EC20, correction factor).</summary>
    Private Shared Function Ergebnis(ByVal L As SelmeVo.cmdNeu, ByVal Feld As String) As Double
        Return CDbl(GetType(SelmeVo.cmdNeu).GetField(Feld, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(L))
    End Function

    Private Shared Function Pixel(ByVal Bild As Image, ByVal Farbe As Color) As Integer
        Dim b As Bitmap = CType(Bild, Bitmap)
        Dim n As Integer = 0
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                If b.GetPixel(x, y).ToArgb = Farbe.ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub BioToxSeriesGivesTheHandWorkedEC50AndEC20DrawsBothChartsAndPrintsTheProtocol()
        NewDataFolder()
        Dim Haupt = StartMain()
        Try
            Dim L = OpenWindow(Haupt)
            Dim Kreise As Integer = Pixel(L.Picture2.Image, Color.Cyan)

            ' Dilution acc. EN: 16 rows, the first (0.3539 % -> gamma 0.0036) is not used: 15 pairs.
            Simulation(L, 0)
            Assert.Equal("-", Spalte(L, SelmeVo.My.Resources.Status)(0))
            Assert.Equal({"0.0036", "1.8885"}, {Spalte(L, SelmeVo.My.Resources.Gamma_30)(0), Spalte(L, SelmeVo.My.Resources.Gamma_30)(15)})
            Assert.Equal("LOG C = 1.087 x LOG G + 1.274", L.lblErgebnis_1.Text)
            Assert.Equal("EC(50) = 18.777 %", L.lblErgebnis_2.Text)
            Assert.Equal(4.163, Ergebnis(L, "EC_20"), 3)
            ' Against the dilution, the share of the sample in % (the protocol's value) is the dilution itself.
            Assert.Equal(18.777, Ergebnis(L, "EC_50_Pro"), 3)
            ' So the confidence range in % (the protocol's) is the window's.
            Assert.Equal(Ergebnis(L, "conf_factor_50"), Ergebnis(L, "conf_factor_50_Pro"), 9)
            Assert.Equal(15, L.N2)
            ' Both charts: the fitted line (blue) and the 30-minute points (cyan circles).
            Assert.True(Pixel(L.Picture1.Image, Color.Blue) > 0)
            Assert.True(Pixel(L.Picture2.Image, Color.Cyan) > Kreise)

            L.PrintDocument1.PrintController = New Printing.PreviewPrintController
            L.cmdPrint.PerformClick()
            Assert.Single(CType(L.PrintDocument1.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo())
            L.chkPrintValues.Checked = True
            L.cmdPrint.PerformClick()
            Assert.Equal(2, CType(L.PrintDocument1.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo().Length)

            ' Concentration: the same series in mg/l (x 1.23, initial value 123 mg/l).
            Simulation(L, 2)
            Assert.Equal("EC(50) = 23.095 mg/l", L.lblErgebnis_2.Text)
            Assert.Equal(5.12, Ergebnis(L, "EC_20"), 3)
            ' In % of the initial value (the concentrations are rounded to 4 places, so not quite 18.777).
            Assert.Equal(18.776, Ergebnis(L, "EC_50_Pro"), 3)
            ' A new initial value of 246 mg/l doubles the concentrations once, with Enter pressed twice.
            GetType(Control).GetMethod("OnEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(L.txtInitial, New Object() {EventArgs.Empty})
            L.txtInitial.Text = "246"
            For Each Mal As Integer In {1, 2}
                GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(L.txtInitial, New Object() {New KeyEventArgs(Keys.Enter)})
            Next
            L.cmdBerechnen.PerformClick()
            Assert.Equal("EC(50) = 46.19 mg/l", L.lblErgebnis_2.Text)
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    ''' <summary>
    ''' RLU: correction factor K = mean of RLU30 / RLU0 over the controls (NUL), inhibition =
    ''' 100 x (1 - RLU30 / (RLU0 x K)). A first fit over 15 rows; row S 3 (gamma 0.0218 at 0.7813 %)
    ''' lies 2.458-fold off it (more than 2.35), is dropped, and the fit over 14 rows gives the result.
    ''' </summary>
    <Fact>
    Public Sub AtpSeriesNeedsControlsAndGivesTheHandWorkedEC50WithTheOutlierDropped()
        NewDataFolder()
        Dim Haupt = StartMain()
        Try
            Dim L = OpenWindow(Haupt)
            Simulation(L, 1)
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmLumi", "NoZeroValues")))
            Assert.Equal(String.Empty, L.lblErgebnis_2.Text)

            Kontrollen(L, 4)
            L.cmdBerechnen.PerformClick()
            Assert.Equal(0.8506, Ergebnis(L, "K_Faktor_30"), 4)
            Assert.Equal({"NUL", "NUL", "NUL", "NUL", "-", "#", "D"}, Spalte(L, SelmeVo.My.Resources.Status).Take(7))
            Assert.Equal({"NUL 1", "S 1"}, {Spalte(L, SelmeVo.My.Resources.Sample)(0), Spalte(L, SelmeVo.My.Resources.Sample)(4)})
            Assert.Equal({"0.8219", "0.0035"}, {Spalte(L, SelmeVo.My.Resources.Gamma_30)(0), Spalte(L, SelmeVo.My.Resources.Gamma_30)(4)})
            Assert.Equal("5.793", Spalte(L, SelmeVo.My.Resources.Inhibition_30)(5))
            Assert.Equal("False", Spalte(L, SelmeVo.My.Resources.Deleted)(6))
            Assert.Equal("LOG C = 1.226 x LOG G + 1.304", L.lblErgebnis_1.Text)
            Assert.Equal("EC(50) = 20.125 %", L.lblErgebnis_2.Text)
            Assert.Equal(3.676, Ergebnis(L, "EC_20"), 3)

            ' With 5 and 30 Min. checked the fit is on the 5-minute readings (here those of 30 minutes),
            ' and so is the outlier check: row S 5, far off at 30 minutes only, stays in.
            For Each r As DataGridViewRow In L.Grid1.Rows
                r.Cells(SelmeVo.My.Resources.RLU_5).Value = r.Cells(SelmeVo.My.Resources.RLU_30).Value
            Next
            L.Grid1.Rows(8).Cells(SelmeVo.My.Resources.RLU_30).Value = 100
            L.chkMin5.Checked = True
            L.cmdBerechnen.PerformClick()
            Assert.Equal("True", Spalte(L, SelmeVo.My.Resources.Deleted)(8))
            Assert.Equal("EC(50) = 20.125 %", L.lblErgebnis_2.Text)
            Assert.Equal(14, L.N2)
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub MeasurementIsSavedAsOriginalAndLoadedBackIntoAFreshWindow()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Try
            Dim L = OpenWindow(Haupt)
            Simulation(L, 1, False)
            Kontrollen(L, 4)
            L.txtProbe.Text = "Abwasser Zulauf"
            L.cmdBerechnen.PerformClick()
            Dim Vorher = Sichtbar(L)
            Dim EC50 As String = L.lblErgebnis_2.Text

            Dim Datei As String = Path.Combine(Daten, "zulauf.nc")
            Files.Enqueue(Datei)
            L.cmdSave.PerformClick()
            Assert.True(File.Exists(Datei))
            Assert.DoesNotContain("Abwasser", File.ReadAllText(Datei, Text.Encoding.GetEncoding(1252)))
            L.Close()
            Pump()

            ' A new window has 10 rows and the first method; the file brings its own.
            L = OpenWindow(Haupt)
            Files.Enqueue(Datei)
            L.cmdLoad.PerformClick()
            Pump(100)
            Assert.Equal({"1", "20", "Abwasser Zulauf", "456789"}, {L.lstVerfahren.SelectedIndex.ToString, L.lstAnzahl.Text, L.txtProbe.Text, L.txtLOT.Text})
            L.cmdBerechnen.PerformClick()
            Assert.Equal(EC50, L.lblErgebnis_2.Text)
            Assert.Equal(Vorher, Sichtbar(L))
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    ''' <summary>
    ''' stubs/lumi/memory.txt holds an ATP series (2 x 10) and then a BioTox series (3 x 8, the first
    ''' value a stimulation). The program lists the series found, the last first; the BioTox series
    ''' is taken and split by exposure time.
    ''' </summary>
    <Fact>
    Public Sub MemoryReadFromTheLuminometerIsSplitIntoItsSeries()
        NewDataFolder()
        Dim Geraet As Process = StartDevice("COM17", "python3", Path.Combine(RepoRoot, "stubs", "lumi", "lumi.py"), "--memory", Path.Combine(RepoRoot, "stubs", "lumi", "memory.txt"))
        Dim Haupt As SelmeVo.frmDataexport = Nothing
        Try
            Haupt = StartMain()
            Haupt.Last_Photometer = SelmeVo.frmDataexport.enumPhotometer.Lumi
            Haupt.Last_Com_Name = "COM17"
            Haupt.CreateNewCom()
            Dim L = OpenWindow(Haupt)
            ' The list of the series found: its rows and the columns shown; the first is taken.
            Dim Liste As String = String.Empty
            Handlers("frmShowLumiFinds") = Sub(f)
                                               Dim Raster As DataGridView = CType(f.Controls.Find("Grid1", True)(0), DataGridView)
                                               Pump(100)
                                               Liste = Raster.Rows.Count & " x " & Raster.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Visible)
                                               CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                                           End Sub
            ' Without a method the read does not start, and the button stays usable.
            Dim Verfahren As Integer = L.lstVerfahren.SelectedIndex
            L.lstVerfahren.SelectedIndex = -1
            L.cmdLesen.PerformClick()
            Assert.True(L.cmdLesen.Enabled)
            L.lstVerfahren.SelectedIndex = Verfahren
            Answers.Enqueue(DialogResult.Yes)
            ' The read runs until the user stops it.
            SpäterKlicken(L.cmdAbbrechen, 100)
            L.cmdLesen.PerformClick()
            Pump(100)

            ' 47 lines came; the last 24 (the BioTox series) are offered and split into 3 x 8.
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmLumi", "DatenGefunden").Replace("X6", "47")) AndAlso
                                                 d.Contains(Haupt._lang.GetLangVal("frmLumi", "DieLetztenImportieren").Replace("X6", "24")))
            Assert.Equal("2 x 5", Liste)
            Assert.Contains(Dialogs, Function(d) d.Contains("Rows = 24"))
            Assert.Equal({True, True, True}, {L.chkMin5.Checked, L.chkMin15.Checked, L.chkMin30.Checked})
            Assert.Equal(0, L.lstVerfahren.SelectedIndex)
            Assert.Equal({"-3", "4", "8", "13", "21", "33", "48", "63"}, Spalte(L, SelmeVo.My.Resources.Inhibition_5))
            Assert.Equal({"2", "5", "10", "16", "26", "39", "55", "70"}, Spalte(L, SelmeVo.My.Resources.Inhibition_15))
            Assert.Equal({"4", "7", "12", "19", "30", "44", "60", "76"}, Spalte(L, SelmeVo.My.Resources.Inhibition_30))
            Assert.True(L.cmdLesen.Enabled)
        Finally
            If Haupt IsNot Nothing Then Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>
    ''' With the Lumi-10 the online window holds the 13 columns of its memory; an online original of
    ''' stubs/lumi/memory.txt restored there goes into BioTox through the window's BioTox button.
    ''' </summary>
    <Fact>
    Public Sub RowsOfTheOnlineWindowAreImportedIntoBioTox()
        NewDataFolder()
        Dim Haupt = StartMain()
        Try
            Haupt.Last_Photometer = SelmeVo.frmDataexport.enumPhotometer.Lumi
            Dim Originalordner As String = Directory.CreateDirectory(Haupt.Original_Save_Path).FullName
            Dim Vorher() As String = Directory.GetFiles(Originalordner, "online_*.nc")
            ' The memory as the device sends it, each line ended by CR LF.
            Haupt.SaveOriginal(File.ReadAllText(Path.Combine(RepoRoot, "stubs", "lumi", "memory.txt")).Replace(vbLf, vbCrLf), SelmeVo.frmDataexport.enumOriginalType.Online)
            Files.Enqueue(Directory.GetFiles(Originalordner, "online_*.nc").Except(Vorher).Single())
            Haupt.mn_O2online.PerformClick()
            Pump()
            Dim w = Haupt.MdiChildren.OfType(Of SelmeVo.frmOnline).Single()
            Assert.Equal(13, w.Get_Table.Columns.Count)
            Assert.True(w.btnBioTox.Visible)
            Handlers("frmShowLumiFinds") = Sub(f) CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
            Answers.Enqueue(DialogResult.Yes)
            w.btnBioTox.PerformClick()
            Pump(100)

            Dim L = Haupt.MdiChildren.OfType(Of SelmeVo.cmdNeu).Single()
            Assert.Equal({"4", "7", "12", "19", "30", "44", "60", "76"}, Spalte(L, SelmeVo.My.Resources.Inhibition_30))
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub CalculatingNeedsDilutionsInRangeASampleNameAndALot()
        NewDataFolder()
        Dim Haupt = StartMain()
        Try
            Dim L = OpenWindow(Haupt)
            Simulation(L, 0, False)
            Dim Verdünnung As String = SelmeVo.My.Resources.Dilution
            Dim Fehlt As String = Haupt._lang.GetLangVal("frmLumi", "NoConcentrationValues")

            ' Against the dilution 0 to 50 % are allowed; a missing value gets the same message.
            L.Grid1.Rows(2).Cells(Verdünnung).Value = 60
            L.cmdBerechnen.PerformClick()
            Assert.Single(Dialogs.Where(Function(d) d.Contains(Fehlt) AndAlso d.Contains("Row = 2")))
            L.Grid1.Rows(2).Cells(Verdünnung).Value = DBNull.Value
            L.cmdBerechnen.PerformClick()
            Assert.Equal(2, Dialogs.Where(Function(d) d.Contains(Fehlt) AndAlso d.Contains("Row = 2")).Count)
            L.Grid1.Rows(2).Cells(Verdünnung).Value = 0.7813

            L.txtProbe.Text = String.Empty
            L.cmdBerechnen.PerformClick()
            Assert.Equal(Color.Red, L.txtProbe.BackColor)
            L.txtProbe.Text = "Probe 1"
            L.txtLOT.Text = String.Empty
            L.cmdBerechnen.PerformClick()
            Assert.Equal(Color.Red, L.txtLOT.BackColor)
            Assert.Equal(String.Empty, L.lblErgebnis_2.Text)

            L.txtLOT.Text = "LOT 7"
            L.cmdBerechnen.PerformClick()
            Assert.Equal(SystemColors.Window, L.txtProbe.BackColor)
            Assert.Equal("EC(50) = 18.777 %", L.lblErgebnis_2.Text)
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub
End Class
