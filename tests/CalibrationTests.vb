Imports System.Reflection
Imports SelmeVo

''' <summary>
''' A method by calibration (frmStatistik): the DIN 32645 example fitted and its report
''' printed, degree 2 and the fit through zero, the method saved to an encrypted file and loaded
''' back, and a method measured with the PF3 stand-in (stubs/photometer), sent to it through
''' frmSaveMethod and read back with GTD. The expected values are worked out by hand.
''' </summary>
Public Class CalibrationTests
    ''' <summary>DIN 32645 example: concentrations 0.05 ... 0.50 and their measured values.</summary>
    Private Shared ReadOnly X() As Double = Enumerable.Range(1, 10).Select(Function(i) 0.05 * i).ToArray()
    Private Shared ReadOnly Yw() As Double = {3060, 3522, 3707, 4280, 5058, 5510, 5703, 6205, 7156, 7178}

    Private Shared Function Öffnen(ByVal Haupt As frmDataexport) As frmStatistik
        Haupt.mnMethode.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of frmStatistik).Single(Function(f) Not f.IsDisposed)
    End Function

    ''' <summary>A result the window keeps for its report (a private field).</summary>
    Private Shared Function Feld(ByVal w As frmStatistik, ByVal Name As String) As Object
        Return GetType(frmStatistik).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w)
    End Function

    Private Shared Function Faktoren(ByVal w As frmStatistik, ByVal Grad As Integer) As Double()
        Return CType(Feld(w, "FFaktor"), Double()())(Grad)
    End Function

    Private Shared Function Fehlerlog(ByVal Daten As String) As String
        Dim Log As String = Path.Combine(Daten, "errorlog", "error.log")
        Return If(File.Exists(Log), File.ReadAllText(Log), String.Empty)
    End Function

    ''' <summary>Clicks a cell with the mouse of the test's display (xdotool), Anzahl times in a row (2: a double click).</summary>
    Private Shared Sub Klicken(ByVal Grid As DataGridView, ByVal s As Integer, ByVal z As Integer, ByVal Anzahl As Integer)
        Dim Zelle As Rectangle = Grid.GetCellDisplayRectangle(s, z, False)
        Dim p As Point = Grid.PointToScreen(New Point(Zelle.X + Zelle.Width \ 2, Zelle.Y + Zelle.Height \ 2))
        Process.Start("xdotool", String.Join(" ", "mousemove", p.X, p.Y, "click --repeat", Anzahl, "--delay 100 1")).WaitForExit()
        Pump(500)
    End Sub

    Private Shared Function Spalte(ByVal w As frmStatistik, ByVal s As Integer) As String()
        Return w.Grid1.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(s).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    ''' <summary>The DIN example in simulation mode, with a wavelength and a cuvette chosen.</summary>
    Private Shared Function DIN(ByVal Haupt As frmDataexport) As frmStatistik
        Dim w As frmStatistik = Öffnen(Haupt)
        w.chkSimulation.Checked = True
        w.cmdDIN.PerformClick()
        w.lstWellenlänge.SelectedIndex = 0
        w.lstKüvette.SelectedIndex = 0
        Return w
    End Function

    <Fact>
    Public Sub TheDinExampleGivesTheStandardsFitAndLimitsAndPrintsItsReport()
        Dim Daten As String = NewDataFolder()
        Dim Haupt As frmDataexport = StartMain()
        Try
            Dim w As frmStatistik = DIN(Haupt)
            ' By hand: Qx = 0.20625, Qxy = 1992.775, B = Qxy / Qx, A = mean(y) - B * mean(x);
            ' Sy,x = sqrt(sum of squared residuals / 8), s(x0) = Sy,x / B; alpha 0.01 (t 2.896 one-sided, 3.355 two-sided):
            ' NG = s(x0) t sqrt(1 + 1/10 + mean(x)^2 / Qx), EG = 2 NG, BG = 3 s(x0) t2 sqrt(1 + 1/10 + (3 NG - mean(x))^2 / Qx).
            Assert.Equal("DIN 32645:2008", w.txtMethodenname.Text)
            Assert.Equal(2480.87, CType(Feld(w, "A"), Double())(0), 2)
            Assert.Equal(9661.94, CType(Feld(w, "B"), Double())(0), 2)
            Assert.Equal(0.98487, CType(Feld(w, "K"), Double())(0), 5)
            Assert.Equal("R^2 = 0.9849", w.lblR2.Text)
            Assert.Equal(192.29, CType(Feld(w, "Sy0"), Double())(0), 2)
            Assert.Equal(0.0199, CType(Feld(w, "verfSt"), Double())(0), 4)
            Assert.Equal(0.0698, CDbl(Feld(w, "Nachweisgrenze")), 4)
            Assert.Equal(0.1396, CDbl(Feld(w, "Erfassungsgrenze")), 4)
            Assert.Equal(0.2121, CDbl(Feld(w, "Bestimmungsgrenze")), 4)
            ' The photometer's factors invert the line: c = -A/B + E/B.
            Assert.Equal(-0.25677, Faktoren(w, 0)(0), 5)
            Assert.Equal(0.000103499, Faktoren(w, 0)(1), 9)
            Assert.Equal("F0 = -0.2568", w.lblF0.Text)

            ' The report: page 1 the figures, page 2 the limits, the equation and the table of the 10 standards.
            w.PrintDocument1.PrintController = New Printing.PreviewPrintController
            w.cmdDrucken.PerformClick()
            Assert.Equal(2, CType(w.PrintDocument1.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo().Length)
            Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub DegreeTwoAndTheFitThroughZeroRefitTheTable()
        NewDataFolder()
        Dim Haupt As frmDataexport = StartMain()
        Try
            Dim w As frmStatistik = DIN(Haupt)
            ' Degree 2: R^2 of y = a + b x + c x^2 (normal equations by hand: 2535.12, 9119.44, 986.36) is
            ' 0.98503; the factors are the fit of x over y: x = -0.307059 + 1.262621E-4 y - 2.351188E-9 y^2.
            w.lstReg.SelectedIndex = 1
            Assert.Equal("c = F0 + F1 * E + F2 * E^2", w.txtFormel.Text)
            Assert.Equal(986.36, CType(Feld(w, "C"), Double())(1), 2)
            Assert.Equal(0.98503, CType(Feld(w, "K"), Double())(1), 5)
            Assert.Equal(-0.307059, Faktoren(w, 1)(0), 6)
            Assert.Equal(1.262621, Faktoren(w, 1)(1) * 10000.0, 6)
            Assert.Equal(-2.351188, Faktoren(w, 1)(2) * 1000000000.0, 6)

            ' Through zero, linear: B = sum(xy) / sum(x^2) = 1934.825 / 0.1155, A = 0, so F0 = 0, F1 = 1 / B.
            w.lstReg.SelectedIndex = 0
            w.chkNull.Checked = True
            Dim B As Double = X.Zip(Yw, Function(a, b2) a * b2).Sum() / X.Sum(Function(a) a * a)
            Assert.Equal(16750.13, B, 2)
            Assert.Equal(B, CType(Feld(w, "B"), Double())(0), 6)
            Assert.Equal(0.0, CType(Feld(w, "A"), Double())(0))
            Assert.Equal(0.0, Faktoren(w, 0)(0))
            Assert.Equal(1 / B, Faktoren(w, 0)(1), 12)
            ' Its slope deviation: sqrt(sum((y - B x)^2) / (10 - 1)) / sqrt(sum(x^2)).
            Dim Sy As Double = Math.Sqrt(X.Zip(Yw, Function(a, b2) (b2 - B * a) ^ 2).Sum() / 9)
            Assert.Equal(Sy / Math.Sqrt(X.Sum(Function(a) a * a)), CType(Feld(w, "SF1"), Double())(0), 6)
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub AMethodSavedToAFileLoadsBackWithItsTableAndDegree()
        Dim Daten As String = NewDataFolder()
        Dim Datei As String = Path.Combine(Daten, "..", "din")
        Dim Haupt As frmDataexport = StartMain()
        Try
            Dim w As frmStatistik = DIN(Haupt)
            ' Point 3 taken out by a double click on its OK cell stays out of the fit when another cell is clicked.
            Klicken(w.Grid1, 3, 2, 2)
            Klicken(w.Grid1, 2, 5, 1)
            Dim X9() As Double = X.Where(Function(c, i) i <> 2).ToArray(), Y9() As Double = Yw.Where(Function(c, i) i <> 2).ToArray()
            Dim B9 As Double = X9.Zip(Y9, Function(a, b2) (a - X9.Average) * (b2 - Y9.Average)).Sum() / X9.Sum(Function(a) (a - X9.Average) ^ 2)
            Assert.Equal(B9, CType(Feld(w, "B"), Double())(0), 6)
            w.lstReg.SelectedIndex = 1
            w.lstEinheit.SelectedIndex = 1
            Dim Einheit As String = w.lstEinheit.Text
            Dim Gemessen() As String = Spalte(w, 1)
            Dim F() As Double = Faktoren(w, 1).ToArray()
            Files.Enqueue(Datei)
            w.cmdSaveToFile.PerformClick()
            ' Stored encrypted with ".xml" added; nothing of the method is readable in it.
            Dim Inhalt As String = File.ReadAllText(Datei & ".xml", Text.Encoding.GetEncoding(1252))
            Assert.DoesNotContain("DIN", Inhalt)
            Assert.DoesNotContain("_VALUES", Inhalt)
            ' Loading over measured values asks first; No keeps them.
            Answers.Enqueue(DialogResult.No)
            Files.Enqueue(Datei & ".xml")
            w.cmdLoadFromFile.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmStatistik", "Daten Loeschen")))
            Assert.Equal(Gemessen, Spalte(w, 1))
            w.Close()
            Pump()

            w = Öffnen(Haupt)
            Files.Enqueue(Datei & ".xml")
            w.cmdLoadFromFile.PerformClick()
            Assert.Equal("DIN 32645:2008", w.txtMethodenname.Text)
            Assert.Equal(1, w.lstReg.SelectedIndex)
            Assert.Equal(Einheit, w.lstEinheit.Text)
            Assert.Equal(Gemessen.Select(Function(s) CDbl(s).ToString("0.000", Globalization.CultureInfo.InvariantCulture)), Spalte(w, 1))
            Assert.Equal(X.Select(Function(c) c.ToString(Globalization.CultureInfo.InvariantCulture)), Spalte(w, 2))
            Assert.Equal("False", Spalte(w, 3)(2))
            Assert.Equal(F, Faktoren(w, 1))
            Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub AFitNeedsThreePointsAndOneMorePerDegree()
        NewDataFolder()
        Dim Haupt As frmDataexport = StartMain()
        Try
            Dim w As frmStatistik = Öffnen(Haupt)
            w.chkSimulation.Checked = True
            w.txtMethodenname.Text = "Wenig"
            w.lstWellenlänge.SelectedIndex = 0
            w.lstKüvette.SelectedIndex = 0
            w.lstAnzahl.SelectedIndex = 0
            For z As Integer = 0 To 4
                w.Grid1.Rows(z).Cells(1).Value = (0.1 * (z + 1) + 0.01 * (z Mod 2)).ToString(Globalization.CultureInfo.InvariantCulture)
                w.Grid1.Rows(z).Cells(2).Value = (z + 1).ToString(Globalization.CultureInfo.InvariantCulture)
            Next
            ' A double click takes a row out of the fit, another puts it back.
            Dim Doppelklick As Action(Of Integer) = Sub(z) GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w.Grid1, New Object() {New DataGridViewCellEventArgs(0, z)})
            ' Two of five points in use are too few: the fit is refused with a message.
            For z As Integer = 0 To 2
                Doppelklick(z)
            Next
            w.cmdMessen.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmStatistik", "RegRechner.rminante")))
            Assert.Equal("F1 = ", w.lblF1.Text)

            ' All five in use: degrees 1 to 3 are fitted; degree 4 needs 6 points and keeps no factors.
            For z As Integer = 0 To 2
                Doppelklick(z)
            Next
            w.lstReg.SelectedIndex = 3
            Assert.NotEqual(0.0, Faktoren(w, 2)(1))
            Assert.Equal(New Double(4) {}, Faktoren(w, 3))
        Finally
            Haupt.Close()
            Pump()
        End Try
    End Sub

    <Fact>
    Public Sub AMethodMeasuredWithThePf3GoesToItAndReadsBackWithGtd()
        NewDataFolder()
        Dim Ordner As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        Dim Log As String = Path.Combine(Ordner, "photometer.log")
        Dim Port As String = "/dev/ttyS" & (800 + Process.GetCurrentProcess().Id Mod 99).ToString(Globalization.CultureInfo.InvariantCulture)
        ' The zero cuvette, then the five standards 1 ... 5 (absorbances near 0.05 + 0.1 c).
        Dim Geraet As Process = StartDevice(Port, "python3", Path.Combine(RepoRoot, "stubs", "photometer", "photometer.py"), "--model", "PF3",
                                            "--absorbance", "0,0.148,0.252,0.35,0.449,0.551", "--log", Log)
        Dim Haupt As frmDataexport = StartMain()
        Try
            Haupt.Last_Photometer = frmDataexport.enumPhotometer.PF3
            Dim w As frmStatistik = Öffnen(Haupt)
            w.cmdSuchen.PerformClick()
            Haupt._EinstellungenFenster.cmdOK.PerformClick()
            Assert.Equal(frmDataexport.enumPhotometer.PF3, Haupt.Present_Photometer)
            Assert.Equal({"436", "525", "630"}, w.lstWellenlänge.Items.Cast(Of String))
            Assert.Equal("14", w.lstKüvette.Text)

            ' Without a method name nothing is measured.
            w.lstWellenlänge.SelectedIndex = 1
            w.lstAnzahl.SelectedIndex = 0
            ' The concentrations typed, cleared (which disables Measure) and typed again.
            Dim Tippen As Action = Sub()
                                       For z As Integer = 0 To 4
                                           w.Grid1.CurrentCell = w.Grid1.Rows(z).Cells(2)
                                           w.Grid1.BeginEdit(True)
                                           w.Grid1.EditingControl.Text = (z + 1).ToString(Globalization.CultureInfo.InvariantCulture)
                                           w.Grid1.EndEdit()
                                       Next
                                   End Sub
            Tippen()
            Answers.Enqueue(DialogResult.Yes)
            w.cmdLöschen.PerformClick()
            Tippen()
            w.cmdMessen.PerformClick()
            Assert.DoesNotContain("<STX>MEX<ETX>", File.ReadAllText(Log))
            w.txtMethodenname.Text = "Nitrat"
            For i As Integer = 0 To 5
                Answers.Enqueue(DialogResult.Yes)
            Next
            w.cmdMessen.PerformClick()
            Assert.Equal({"0.148", "0.252", "0.350", "0.449", "0.551"}, Spalte(w, 1))
            ' By hand: B = Qxy / Qx = 1.003 / 10, A = 0.35 - 3 B = 0.0491; F0 = -A/B, F1 = 1/B.
            Dim F() As Double = Faktoren(w, 0)
            Assert.Equal(-0.489531, F(0), 6)
            Assert.Equal(9.970090, F(1), 6)

            ' Sending needs the name too; the dialog refuses an empty title, then sends method 2000.
            w.txtMethodenname.Text = String.Empty
            Dim Gezeigt As Integer = Dialogs.Count
            w.cmdSpeichern.PerformClick()
            Assert.Equal(Gezeigt, Dialogs.Count)
            w.txtMethodenname.Text = "Nitrat"
            Dim Leer As Boolean
            Handlers("frmSaveMethod") = Sub(Dialog)
                                            Dialog.BeginInvoke(Sub()
                                                              Dim s As frmSaveMethod = CType(Dialog, frmSaveMethod)
                                                              s.txtTitel.Text = String.Empty
                                                              s.cmdSpeichern.PerformClick()
                                                              Leer = s.Visible AndAlso Not File.ReadAllText(Log).Contains("PNT")
                                                              s.txtTitel.Text = "Nitrat"
                                                              s.cmdSpeichern.PerformClick()
                                                          End Sub)
                                        End Sub
            w.cmdSpeichern.PerformClick()
            Assert.True(Leer)
            Assert.Contains("<STX>SNT;2000<ETX>", File.ReadAllLines(Log))
            Dim Methode As New clsPF3Method
            Assert.True(Haupt._Com1.GetPF3MethodByNumber(Methode, 2000))
            Assert.Equal("Nitrat", Methode.TestName(0))
            Assert.Equal(2, Methode.LED)
            Assert.Equal(Math.Round(CSng(F(0)), 4), Methode.X0)
            Assert.Equal(Math.Round(CSng(F(1)), 4), Methode.X1)
            Assert.Equal(1.0F, Methode.MinVal)
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>A D500 calibration (stubs/photometer/sender.py) cancelled while it waits for a standard frees the main window's menu and tool bar.</summary>
    <Fact>
    Public Sub CancellingAD500CalibrationEndsTheMeasurement()
        Dim Daten As String = NewDataFolder()
        Dim Geraet As Process = StartDevice("COM48", "python3", Path.Combine(RepoRoot, "stubs", "photometer", "sender.py"), "--records", Path.Combine(Daten, "records.txt"))
        Dim Haupt As frmDataexport = StartMain()
        Try
            PhotometerTests.Einstellen(Haupt, frmDataexport.enumPhotometer.D500, "COM48")
            Dim w As frmStatistik = Öffnen(Haupt)
            w.txtMethodenname.Text = "Nitrat"
            w.lstWellenlänge.SelectedIndex = 0
            w.lstKüvette.SelectedIndex = 0
            w.lstAnzahl.SelectedIndex = 0
            For z As Integer = 0 To 4
                w.Grid1.Rows(z).Cells(2).Value = (z + 1).ToString(Globalization.CultureInfo.InvariantCulture)
            Next
            SpäterKlicken(w.cmdAbbrechen, 1000)
            w.cmdMessen.PerformClick()
            Assert.True(Haupt.MenuStrip1.Enabled)
            Assert.True(Haupt.ToolStrip1.Enabled)
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub
End Class
