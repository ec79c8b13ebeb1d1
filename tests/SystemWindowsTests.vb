''' <summary>
''' The windows of the System menu (addresses and letterhead, log files,
''' sample places, GUID register, company name, rights report), copying the graphic and the Internet
''' button, each through its menu item or button.
''' </summary>
Public Class SystemWindowsTests

    ''' <summary>
    ''' Fenster clicks the menu item, pumps the messages so that its handler can show the window,
    ''' and then expects exactly one open MDI child of type T. Single fails when there is none or
    ''' more than one, so a window of the same type must be closed (by cmdOK or cmdClose) before the
    ''' same item is clicked again.
    ''' </summary>
    Private Shared Function Fenster(Of T As Form)(ByVal Haupt As SelmeVo.frmDataexport, ByVal Menü As ToolStripItem) As T
        Menü.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of T).Single()
    End Function

    ''' <summary>
    ''' Fehlerlog returns an empty text when the program has written no error log, so the
    ''' DoesNotContain("Exception") checks pass on a run without errors.
    ''' </summary>
    Private Shared Function Fehlerlog(ByVal Daten As String) As String
        Dim Log As String = Path.Combine(Daten, "errorlog", "error.log")
        Return If(File.Exists(Log), File.ReadAllText(Log), String.Empty)
    End Function

    <Fact>
    Public Sub AnAddressWithItsLogoIsTheLetterheadAfterARestartAndPrints()
        Dim Daten As String = NewDataFolder()
        ' Daten is the SelmeVo folder under XDG_DATA_HOME, so GetDirectoryName puts the logo
        ' beside it, outside the program's own data.
        Dim Logo As String = Path.Combine(Path.GetDirectoryName(Daten), "logo.png")
        ' The logo is red throughout, so the pixel test on the printed page can pick any point
        ' inside it.
        Using b As New Bitmap(200, 50)
            Graphics.FromImage(b).Clear(Color.Red)
            b.Save(Logo, Imaging.ImageFormat.Png)
        End Using
        Dim Haupt = StartMain()
        Dim w = Fenster(Of SelmeVo.frmAdressverwaltung)(Haupt, Haupt.mnAdressen)
        w.cmdNewAddress.PerformClick()
        w.lstZ1L.Text = "Labor Süd"
        w.txtZ1R.Text = "Hauptstraße 2, 12345 Beispielstadt"
        w.txtZ2.Text = "Telefon 0123 456"
        w.txtZ3.Text = "www.labor-sued.example"
        ' The path is queued before the click, and the Watcher timer types it into the open-file
        ' dialog during the following Pump.
        Files.Enqueue(Logo)
        w.cmdOpenImage.PerformClick()
        Pump()
        Assert.Equal(Logo, w.txtImage.Text)
        ' The save stores the address first, so the edit below is the only change that closing can
        ' drop.
        w.cmdSaveAddress.PerformClick()
        ' Edited again after the save, closing asks whether to drop the edit; Yes drops it.
        w.cmdBearbeiten.PerformClick()
        w.txtZ2.Text = "Telefon 0123 457"
        ' Yes answers the question about the unsaved change, which drops the second phone number.
        Answers.Enqueue(DialogResult.Yes)
        w.cmdClose.PerformClick()
        Pump()
        ' The expected text comes from the language resource, so the check holds for whichever
        ' language the program loaded.
        Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal(SelmeVo.My.Resources.frmAdressverwaltung, "Geändert")))
        Assert.True(w.IsDisposed)
        Assert.Equal("Labor Süd", Haupt._Customer.Z1L)
        Haupt.Close()
        Pump()

        ' The new start reads from the same data folder, because XDG_DATA_HOME still points at it.
        Haupt = StartMain()
        ' Z2 shows "0123 456" and not "0123 457", so the dropped edit never reached the stored
        ' address.
        Assert.Equal({"Labor Süd", "Telefon 0123 456", Logo}, {Haupt._Customer.Z1L, Haupt._Customer.Z2, Haupt._Customer.Image_Name})
        ' A width of 200 shows that the image itself was loaded from the file after the restart,
        ' and not only its name.
        Assert.Equal(200, Haupt._Customer.Image.Width)
        w = Fenster(Of SelmeVo.frmAdressverwaltung)(Haupt, Haupt.mnAdressen)
        Assert.Equal({"Labor Süd", "Hauptstraße 2, 12345 Beispielstadt", Logo}, {w.lstZ1L.Text, w.txtZ1R.Text, w.txtImage.Text})
        Assert.Equal(2, w.lstZ1L.Items.Count)
        ' The test print: one page, the red logo on it.
        Haupt.PrintDocument2.PrintController = New Printing.PreviewPrintController
        w.cmdTestPrint.PerformClick()
        Dim Seiten = CType(Haupt.PrintDocument2.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo()
        Assert.Single(Seiten)
        Dim Seite As New Bitmap(Seiten(0).Image)
        ' The pixel in the horizontal middle, 5 pixels below the top edge of the page image, must
        ' be the logo's red, so the logo must sit across the top centre.
        Assert.Equal(Color.Red.ToArgb, Seite.GetPixel(Seite.Width \ 2, 5).ToArgb)
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        w.cmdClose.PerformClick()
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheLogsAreShownAndSearched()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = Fenster(Of SelmeVo.frmLOG)(Haupt, Haupt.mnLOGFiles)
        ' "startup language" is among the lines the start writes to the system log.
        w.cmdSYS.PerformClick()
        Assert.Contains("startup language", w.txtLOG.Text)
        ' The search text differs in case from the log, so the search must ignore case, while the
        ' selection keeps the log's own spelling.
        w.txtSuche.Text = "STARTUP language"
        w.cmdSuche.PerformClick()
        Assert.Equal("startup language", w.txtLOG.SelectedText)
        w.cmdCopy.PerformClick()
        ' The copy puts the current selection, and not the whole log, on the clipboard.
        Assert.Equal("startup language", Clipboard.GetText())
        Dim Erster As Integer = w.txtLOG.SelectionStart
        w.txtSuche.Text = "message no"
        w.cmdSuche.PerformClick()
        Dim Zweiter As Integer = w.txtLOG.SelectionStart
        ' The second click on the same text continues after the current match, so the selection
        ' moves forward. For this the log needs at least two lines containing "message no".
        w.cmdSuche.PerformClick()
        Assert.True(w.txtLOG.SelectionStart > Zweiter)
        ' The environment log of the start, then the rights of user and process.
        w.cmdEnv.PerformClick()
        Assert.Contains("User : " & Environment.UserDomainName & "\" & Environment.UserName, w.txtLOG.Text)
        Assert.Contains("Process Integrity Level", w.txtLOG.Text)
        ' No error log yet: the window says so and keeps its text.
        Dim Vorher As String = w.txtLOG.Text
        w.cmdError.PerformClick()
        Assert.Equal(Vorher, w.txtLOG.Text)
        Assert.Contains(Dialogs, Function(d) d.Contains("The file was not found."))
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        w.cmdOK.PerformClick()
        Haupt.Close()
        Pump()
        ' The close keeps the logs encrypted only; the next start decrypts them for the window.
        Assert.False(File.Exists(Path.Combine(Daten, "syslog", "sys.log")))
        Haupt = StartMain()
        w = Fenster(Of SelmeVo.frmLOG)(Haupt, Haupt.mnLOGFiles)
        w.cmdSYS.PerformClick()
        ' "program closed" is written during the close, so it is visible only if the close's own
        ' entries reached the kept log.
        Assert.Contains("program closed", w.txtLOG.Text)
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub ASamplePlaceIsEditedAndKeptCancelDropsTheEdit()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        ' The item stays disabled until Last_Photometer is PF3 and the System menu is clicked,
        ' which is where its enabled state is worked out again.
        Assert.False(Haupt.mnProbeorte.Enabled)
        Haupt.Last_Photometer = SelmeVo.frmDataexport.enumPhotometer.PF3
        Haupt.mnSystem.PerformClick()
        Assert.True(Haupt.mnProbeorte.Enabled)
        Dim w = Fenster(Of SelmeVo.frmProbenorte)(Haupt, Haupt.mnProbeorte)
        Assert.Equal(99, w.Grid1.Rows.Count)
        ' Cell 2 of a row holds the place name. Row index 2 is numbered "3" in cell 1, as the
        ' check after the restart shows.
        w.Grid1.Rows(2).Cells(2).Value = "Brunnen 3"
        w.cmdOK.PerformClick()
        w = Fenster(Of SelmeVo.frmProbenorte)(Haupt, Haupt.mnProbeorte)
        w.Grid1.Rows(2).Cells(2).Value = "verworfen"
        ' Cancel drops "verworfen", so the program's table still holds "Brunnen 3".
        w.cmdAbbrechen.PerformClick()
        Assert.Equal("Brunnen 3", Haupt.Get_Sample_Place_Table.Rows(2)(2))
        Haupt.Close()
        Pump()
        ' The name is not in the saved file as plain text, yet the next start shows it, so the
        ' file holds it in another form.
        Assert.DoesNotContain("Brunnen 3", File.ReadAllText(Path.Combine(Daten, "places", "sampleplace_db.xml")))

        Haupt = StartMain()
        ' Unlike at the first start, the item is enabled straight away, so the setting that
        ' enabled it outlived the restart.
        Assert.True(Haupt.mnProbeorte.Enabled)
        w = Fenster(Of SelmeVo.frmProbenorte)(Haupt, Haupt.mnProbeorte)
        Assert.Equal({"3", "Brunnen 3"}, {w.Grid1.Rows(2).Cells(1).Value.ToString, w.Grid1.Rows(2).Cells(2).Value.ToString})
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheRightsReportIsShownSavedAndItsCopyGetsADocumentIdTheGuidWindowFinds()
        Dim Daten As String = NewDataFolder()
        ' The first start asks for the company name in an input box, and the Watcher timer answers
        ' it with this text, which the report shows as "Company : Labor Ost".
        Inputs.Enqueue("Labor Ost")
        Dim Haupt = StartMain()
        ' Use_GUID is set so that the print and the copy below register documents, which the GUID
        ' window lists after the restart.
        Haupt.Use_GUID = True
        Dim a = Fenster(Of SelmeVo.frmAnzeige)(Haupt, Haupt.mnRechte)
        Dim Bericht As String = a.txtAnzeige.Text
        Assert.Contains("User : " & Environment.UserDomainName & "\" & Environment.UserName, Bericht)
        Assert.Contains("Company : Labor Ost", Bericht)
        Assert.Contains("Administrator : ", Bericht)
        Assert.Contains("Process Integrity Level : ", Bericht)
        ' Printed: lines end in CR LF, where the print breaks them.
        Assert.Contains("Computer : " & Environment.MachineName & vbCrLf, Bericht)
        Haupt.PrintDocument2.PrintController = New Printing.PreviewPrintController
        a.cmdPrint.PerformClick()
        Assert.Single(CType(Haupt.PrintDocument2.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo())
        Dim Datei As String = Path.Combine(Path.GetDirectoryName(Daten), "rechte.txt")
        Files.Enqueue(Datei)
        a.cmdSaveReport.PerformClick()
        Pump()
        ' The file is read with code page 1252, so it matches only if the report was written in
        ' that encoding.
        Assert.Equal(Bericht, File.ReadAllText(Datei, Text.Encoding.GetEncoding(1252)))
        ' A file that exists is not overwritten.
        Files.Enqueue(Datei)
        a.cmdSaveReport.PerformClick()
        Pump()
        ' The refusal shows up only as a dialog; the existing file is left as it was.
        Assert.Contains(Dialogs, Function(d) d.Contains("The file already exists."))
        ' A name typed without an extension gets ".txt".
        Files.Enqueue(Path.Combine(Path.GetDirectoryName(Daten), "rechte2"))
        a.cmdSaveReport.PerformClick()
        Pump()
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Daten), "rechte2.txt")))
        a.cmdCopy.PerformClick()
        Dim Kopie As String = Clipboard.GetText()
        ' The copy is the report with a document ID added after it.
        Assert.StartsWith(Bericht, Kopie)
        ' LastIndexOf finds the last ID line, and 14 is the length of "Document ID : ", so Id is
        ' the rest of the copy. The grid check below matches it only if nothing follows the ID.
        Dim Id As String = Kopie.Substring(Kopie.LastIndexOf("Document ID : ", StringComparison.Ordinal) + 14)
        Haupt.Close()
        Pump()

        Haupt = StartMain()
        Dim g = Fenster(Of SelmeVo.frmGUID)(Haupt, Haupt.mnGUID)
        ' The print and the copy each registered their document.
        Assert.Equal(2, g.DataGrid2.Rows.Count)
        ' The upper-case ID selects no row with that ID, so the search compares letter case
        ' exactly.
        g.txtGUID.Text = Id.ToUpperInvariant
        g.cmdOK.PerformClick()
        Assert.Empty(g.DataGrid2.SelectedRows.Cast(Of DataGridViewRow).Where(Function(r) r.Cells(6).Value.ToString = Id))
        g.txtGUID.Text = Id
        g.cmdOK.PerformClick()
        ' Cell 1 holds the name of the function that registered the document, and cell 6 holds its
        ' ID.
        Assert.Equal({"ViewWindowToClipboard", Id}, {g.DataGrid2.SelectedRows(0).Cells(1).Value.ToString, g.DataGrid2.SelectedRows(0).Cells(6).Value.ToString})
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheCompanyNameIsChangedAndKeptAnEmptyOneIsRefused()
        Dim Daten As String = NewDataFolder()
        ' The input box at the first start sets the company name that the window then shows.
        Inputs.Enqueue("Labor Nord")
        Dim Haupt = StartMain()
        Dim w = Fenster(Of SelmeVo.frmCompany)(Haupt, Haupt.mnCompanyName2)
        Assert.Equal("Labor Nord", w.txtFirma.Text)
        ' A name of spaces only is refused: the window stays open and the stored name is
        ' unchanged.
        w.txtFirma.Text = "   "
        w.cmdOK.PerformClick()
        Assert.False(w.IsDisposed)
        Assert.Equal("Labor Nord", Haupt._MNUser.Company_Name)
        ' The trailing space is trimmed, as the name read after the restart shows.
        w.txtFirma.Text = "Labor West "
        w.cmdOK.PerformClick()
        Assert.True(w.IsDisposed)
        Haupt.Close()
        Pump()

        ' Dialogs is emptied so the check below sees only the second start's dialogs, where no
        ' input box asks for the name again.
        Dialogs.Clear()
        Haupt = StartMain()
        Assert.Equal("Labor West", Haupt._MNUser.Company_Name)
        Assert.Empty(Dialogs)
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheCalibrationGraphicIsCopiedToTheClipboard()
        NewDataFolder()
        Dim Haupt = StartMain()
        ' The item is disabled until the statistics window has drawn a graphic.
        Assert.False(Haupt.mnCopyGraphic.Enabled)
        Dim s = Fenster(Of SelmeVo.frmStatistik)(Haupt, Haupt.mnMethode)
        s.chkSimulation.Checked = True
        s.cmdDIN.PerformClick()
        Pump()
        ' Text is put on the clipboard first, so ContainsText being False proves that the copy
        ' replaced it.
        Clipboard.SetText("vorher")
        Haupt.mnCopyGraphic.PerformClick()
        ' Mono's X11 clipboard takes the image and offers it (PIXMAP, BITMAP) but hands out no image
        ' data, neither to this process (GetImage is Nothing) nor to others: only its kind is seen.
        Assert.True(Clipboard.ContainsImage())
        Assert.False(Clipboard.ContainsText())
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheInternetButtonOpensTheMakersSiteInTheBrowser()
        Dim Daten As String = NewDataFolder()
        Dim Log As String = Path.Combine(Path.GetDirectoryName(Daten), "xdg-open.log")
        ' The test expects the file named in XDG_OPEN_LOG to appear, holding the opened address,
        ' once the browser is started.
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", Log)
        Dim Haupt = StartMain()
        Haupt.btnInternet.PerformClick()
        ' The browser is started outside the click, so the test polls every 100 ms for up to 30
        ' seconds. If the file never appears, ReadAllLines throws.
        Dim Ende As Date = Now.AddSeconds(30)
        Do While Not File.Exists(Log) AndAlso Now < Ende
            Pump(100)
        Loop
        Assert.Equal({"http://www.vendor.example"}, File.ReadAllLines(Log))
        Assert.DoesNotContain("Exception", Fehlerlog(Daten))
        Haupt.Close()
        Pump()
    End Sub
End Class
