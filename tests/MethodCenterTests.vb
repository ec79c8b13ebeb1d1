''' <summary>
''' The Method Center (frmMethodCenter) between the PC method database and the methods of a
''' PF3 or PF12+ stand-in (stubs/photometer), and the customer methods export and import.
''' </summary>
Public Class MethodCenterTests
    ''' <summary>A port the search walks first (a /dev/ttyS number above those of the other tests), of this run only.</summary>
    Private Shared ReadOnly Port As String = "/dev/ttyS" & (99000 + Process.GetCurrentProcess().Id Mod 999).ToString(Globalization.CultureInfo.InvariantCulture)
    ''' <summary>
    ''' PF3 and PF12P are constants, not read-only fields, so that PF3 can be the default of
    ''' Öffnen's optional parameter, which VB allows only for compile-time constants.
    ''' </summary>
    Private Const PF3 As SelmeVo.frmDataexport.enumPhotometer = SelmeVo.frmDataexport.enumPhotometer.PF3
    Private Const PF12P As SelmeVo.frmDataexport.enumPhotometer = SelmeVo.frmDataexport.enumPhotometer.PF12P

    ''' <summary>Methods the photometer holds from before, as the calibration window sends them (no STX/ETX).</summary>
    Private Const Nitrat As String = "PNT;2001;Nitrat;1" & vbLf & "WTN;2001;0;Nitrat" & vbLf & "WTB;2001;3;1;0;1;30;1;0;0;0;-1;1" & vbLf &
        "WTP;2001;2;0;3;1;2;0.05;0;0;0.5;12.5;0.1;0" & vbLf & "SNT;2001"
    ''' <summary>
    ''' The first test also sends a copy of Nitrit renumbered by text replacement. Replacing "2002"
    ''' with "2003" changes every line, because the number appears nowhere else in these fields.
    ''' </summary>
    Private Const Nitrit As String = "PNT;2002;Nitrit;1" & vbLf & "WTN;2002;0;Nitrit" & vbLf & "WTB;2002;3;1;0;1;0;1;0;0;0;-1;1" & vbLf &
        "WTP;2002;1;0;1;2;3;0;0;0;0;0.8;0;0" & vbLf & "SNT;2002"
    ''' <summary>
    ''' The photometer is addressed with the third field, 31. The PF12+ test sends DUM;31 for it,
    ''' while the window lists it as number 3.
    ''' </summary>
    Private Const Phosphat As String = "SUM;Phosphat;31;2;0;5;0;0;0.2;1.5;0.01;0;4;PO4;2"
    ''' <summary>A method of the PF12+ itself (number 100): outside the numbers 0-49 the Method Center lists.</summary>
    Private Const Werksmethode As String = "SUM;CSB;1001;1;0;150;0;0;0;80;0;0;3;O2;0"
    ''' <summary>The database columns a PF3 method keeps through the photometer and back.</summary>
    Private Shared ReadOnly SpaltenPF3() As String = {"METHOD_NUMBER", "METHOD_NAME", "UNIT_INDEX", "USE_20_80", "MINVAL", "MAXVAL", "LED", "DIGITS", "E0", "X0", "X1", "X2", "REAKTION_TIME", "NEED_ZERO", "SHOW_IN_MENUE", "FOLLOWING_TEST_NUMBER"}

    ''' <summary>Starts the stand-in of the model with the methods given (after NewDataFolder); Log collects what it was sent.</summary>
    Private Shared Function Photometer(ByVal Modell As String, ByVal Methoden As String, ByRef Log As String) As Process
        ' The method file and the log go into the folder NewDataFolder made for this test. Called
        ' before it, they would land wherever the variable pointed.
        Dim Ordner As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        Log = Path.Combine(Ordner, "photometer.log")
        File.WriteAllText(Path.Combine(Ordner, "methods.txt"), Methoden)
        Return StartDevice(Port, "python3", Path.Combine(RepoRoot, "stubs", "photometer", "photometer.py"), "--model", Modell,
                           "--methods", Path.Combine(Ordner, "methods.txt"), "--log", Log)
    End Function

    ''' <summary>The Method Center from the menu; with no photometer found yet, its reload button searches.</summary>
    Private Shared Function Öffnen(ByVal Haupt As SelmeVo.frmDataexport, Optional ByVal Modell As SelmeVo.frmDataexport.enumPhotometer = PF3) As SelmeVo.frmMethodCenter
        ' The model is set before the menu click so the window opens for that model.
        If Haupt.Last_Photometer <> Modell Then Haupt.Last_Photometer = Modell
        Haupt.mnMethodCenter.PerformClick()
        Pump()
        Dim w = Haupt.MdiChildren.OfType(Of SelmeVo.frmMethodCenter).Single()
        ' cmdReload is visible only while no photometer has been found. Clicking it runs the
        ' search now, so DataGrid2 is filled before the caller asserts on it.
        If w.cmdReload.Visible Then w.cmdReload.PerformClick()
        Return w
    End Function

    ''' <summary>Selects a row and clicks into it as a user does (the window loads the method behind it).</summary>
    Private Shared Sub Wählen(ByVal Grid As DataGridView, ByVal z As Integer)
        ' Clearing first leaves only row z selected. A caller that needs more rows selects them
        ' afterwards, as the double delete does with row 2.
        Grid.ClearSelection()
        Grid.Rows(z).Selected = True
        ' The point lies 5 pixels inside column 0's displayed cell, so the grid's hit test lands
        ' on row z. For a row scrolled out of view, GetCellDisplayRectangle returns an empty
        ' rectangle and the point misses.
        Dim Zelle As Rectangle = Grid.GetCellDisplayRectangle(0, z, False)
        ' The protected On* methods are reached through reflection in the order down, up, click.
        ' That way the grid's own selection logic and the window's mouse handlers both see one
        ' complete click.
        For Each Ereignis As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            GetType(Control).GetMethod(Ereignis, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, New Object() {New MouseEventArgs(MouseButtons.Left, 1, Zelle.X + 5, Zelle.Y + 5, 0)})
        Next
    End Sub

    Private Shared Function Zeile(ByVal Grid As DataGridView, ByVal z As Integer, ParamArray Spalten() As String) As String()
        ' Invariant culture keeps numbers as "0.05" on any locale. Nothing and DBNull both become
        ' an empty string.
        Return Spalten.Select(Function(s) Convert.ToString(Grid.Rows(z).Cells(s).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    <Fact>
    Public Sub APf3MethodGoesFromTheDatabaseToThePhotometerAndBack()
        NewDataFolder()
        Dim Log As String = Nothing
        ' Three methods, 2001, 2002 and 2003, joined by LF as the lines within each method are.
        Dim Geraet As Process = Photometer("PF3", Nitrat & vbLf & Nitrit & vbLf & Nitrit.Replace("2002", "2003"), Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt)
            Assert.Equal({"2001", "Nitrat", "3", "True"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME", "UNIT_INDEX", "USE_20_80"))
            Wählen(w.DataGrid2, 0)
            Assert.Equal(3, w.DataGrid2.Rows.Count)
            w.cmdCopyToDatabase.PerformClick()
            ' Two methods selected and deleted at once: each is sent DTN once, and the table behind
            ' the list keeps only the other.
            Answers.Enqueue(DialogResult.Yes)
            ' Row 1 is clicked, and row 2 is then added to the selection without clearing, so one
            ' delete covers two methods.
            Wählen(w.DataGrid2, 1)
            w.DataGrid2.Rows(2).Selected = True
            w.cmdDeletePhotometerRow.PerformClick()
            ' Assert.Single on the exact line proves DTN;2002 went out once, not once per selected
            ' row.
            Assert.Single(File.ReadAllLines(Log), "<STX>DTN;2002<ETX>")
            Assert.Single(File.ReadAllLines(Log), "<STX>DTN;2003<ETX>")
            ' The check runs on the DataTable behind the grid, so a deleted row still left in the
            ' data source would fail it.
            Assert.Equal({2001}, CType(w.DataGrid2.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
            Answers.Enqueue(DialogResult.Yes)
            Wählen(w.DataGrid2, 0)
            w.DataGrid2.SelectAll()
            ' With only 2001 left, SelectAll deletes it. The next line checks that this second
            ' delete did not send DTN;2002 again.
            w.cmdDeletePhotometerRow.PerformClick()
            Assert.Single(File.ReadAllLines(Log), "<STX>DTN;2002<ETX>")
            Assert.Equal(0, w.DataGrid2.Rows.Count)

            ' The database method goes to the photometer and shows in its list; printed and copied as text.
            Wählen(w.DataGrid1, 0)
            w.cmdMethodeSpeichern.PerformClick()
            ' The log wraps each message in STX/ETX. SNT is the last line of a PF3 method, so
            ' seeing it means the whole method was sent.
            Assert.Contains("<STX>SNT;2001<ETX>", File.ReadAllLines(Log))
            Assert.Equal({"2001", "Nitrat"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME"))
            Wählen(w.DataGrid1, 0)
            w.cmdCopyLeft.PerformClick()
            ' These checks read the clipboard text, not the grid, so they cover the text the
            ' window builds for copying.
            Assert.Contains("Nitrat", Clipboard.GetText())
            Assert.Contains("525 nm", Clipboard.GetText())
            ' A PreviewPrintController renders pages in memory, so GetPreviewPageInfo can count
            ' them without a printer. It is set on the main window's PrintDocument2, through which
            ' the right list is printed here.
            Haupt.PrintDocument2.PrintController = New Printing.PreviewPrintController
            Wählen(w.DataGrid2, 0)
            w.cmdPrintRight.PerformClick()
            Assert.Single(CType(Haupt.PrintDocument2.PrintController, Printing.PreviewPrintController).GetPreviewPageInfo())
            w.Close()
            ' Pump lets the close finish before the file is read.
            Pump()
            Assert.DoesNotContain("Nitrat", File.ReadAllText(Haupt.Spezial_PF3_Methoden_Path))

            ' Read back from the photometer into the database, it equals the method sent.
            w = Öffnen(Haupt)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            ' Row 0 was copied from the photometer before, row 1 after the round trip. Only
            ' SpaltenPF3 are compared, so other database columns may differ.
            Assert.Equal(Zeile(w.DataGrid1, 0, SpaltenPF3), Zeile(w.DataGrid1, 1, SpaltenPF3))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>A photometer that the settings' search found stays found after their OK.</summary>
    <Fact>
    Public Sub ThePhotometerFoundInTheSettingsListsItsMethodsAfterOk()
        NewDataFolder()
        Dim Log As String = Nothing
        Dim Geraet As Process = Photometer("PF3", Nitrat, Log)
        Dim Haupt = StartMain()
        Try
            Haupt.mnEinstellungen.PerformClick()
            Haupt._EinstellungenFenster.lstPhotometer.SelectedItem = PF3
            ' The search runs inside the settings window with PF3 chosen, and OK closes it. No
            ' reload is clicked afterwards, unlike in Öffnen.
            Haupt._EinstellungenFenster.cmdSuchen.PerformClick()
            Haupt._EinstellungenFenster.cmdOK.PerformClick()
            Haupt.mnMethodCenter.PerformClick()
            Pump()
            Dim w = Haupt.MdiChildren.OfType(Of SelmeVo.frmMethodCenter).Single()
            ' A hidden cmdReload shows the Method Center already had the photometer from the
            ' settings.
            Assert.False(w.cmdReload.Visible)
            Assert.Equal({"2001", "Nitrat"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME"))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    <Fact>
    Public Sub APf12PlusMethodMovedIntoTheDatabaseGoesBackToThePhotometer()
        NewDataFolder()
        Dim Log As String = Nothing
        ' The factory method comes first and Phosphat second. The single row expected below shows
        ' the out-of-range method is left out.
        Dim Geraet As Process = Photometer("PF12+", Werksmethode & vbLf & Phosphat, Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt, PF12P)
            Assert.Equal(1, w.DataGrid2.Rows.Count)
            Assert.Equal({"3", "Phosphat", "4", "PO4"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME", "UNIT_INDEX", "FORM"))
            ' Moved: into the database, off the photometer.
            Answers.Enqueue(DialogResult.Yes)
            Wählen(w.DataGrid2, 0)
            ' Unlike cmdDeletePhotometerRow, this button leaves the method in the database list,
            ' as the asserts after DUM;31 show.
            w.cmdMethodeLöschen.PerformClick()
            Assert.Contains("<STX>DUM;31<ETX>", File.ReadAllLines(Log))
            Assert.Equal(0, w.DataGrid2.Rows.Count)
            Assert.Equal({"3", "Phosphat"}, Zeile(w.DataGrid1, 0, "METHOD_NUMBER", "METHOD_NAME"))

            Wählen(w.DataGrid1, 0)
            w.cmdMethodeSpeichern.PerformClick()
            ' The whole log line is compared, including the CR LF before ETX, so the resent SUM
            ' line must match the original field for field.
            Assert.Contains("<STX>SUM;Phosphat;31;2;0;5;0;0;0.2;1.5;0.01;0;4;PO4;2<CR><LF><ETX>", File.ReadAllLines(Log))
            Assert.Equal({"3", "Phosphat"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME"))
            w.Close()
            Pump()

            w = Öffnen(Haupt, PF12P)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            ' PF12+ methods keep a different set of columns from SpaltenPF3, among them FORM,
            ' FILTER and the X coefficients.
            Dim Spalten() As String = {"METHOD_NUMBER", "METHOD_NAME", "FORM", "FILTER", "MINVAL", "MAXVAL", "DIGITS", "UNIT_INDEX", "X0", "X1", "X2", "X3", "X4", "XLN"}
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            ' Row 0 is the moved method and row 1 its copy read back, so equality shows no
            ' compared field changed on the way.
            Assert.Equal(Zeile(w.DataGrid1, 0, Spalten), Zeile(w.DataGrid1, 1, Spalten))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    <Fact>
    Public Sub SoftDeletedMethodsStayInTheDatabaseFileAndAreRestored()
        NewDataFolder()
        Dim Log As String = Nothing
        Dim Geraet As Process = Photometer("PF3", Nitrat & vbLf & Nitrit, Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt)
            ' cmdAlle2 selects all photometer rows, so one copy brings both methods into the
            ' database.
            w.cmdAlle2.PerformClick()
            w.cmdCopyToDatabase.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)

            ' In high security mode only an administrator deletes.
            Haupt.Is_Save = True
            Haupt._MNUser.Is_Administrator = False
            Wählen(w.DataGrid1, 0)
            w.cmdDeleteDatabaseRow.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal(SelmeVo.My.Resources.General, "NoRights")))
            Haupt.Is_Save = False
            Haupt._MNUser.Is_Administrator = True

            Answers.Enqueue(DialogResult.Yes)
            Wählen(w.DataGrid1, 0)
            w.cmdDeleteDatabaseRow.PerformClick()
            ' The confirmation is matched on literal English text, not on a language-file entry.
            Assert.Contains(Dialogs, Function(d) d.Contains("method 2001 deleted"))
            Assert.Equal({"2002"}, Zeile(w.DataGrid1, 0, "METHOD_NUMBER"))
            Assert.Equal(1, w.DataGrid1.Rows.Count)
            w.Close()
            Pump()
            w = Öffnen(Haupt)
            ' One row after reopening shows the delete was written to the file. Restoring it is
            ' possible only because the row stayed there.
            Assert.Equal(1, w.DataGrid1.Rows.Count)
            w.cmRestoreDeleted.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)

            ' The whole database deleted and restored: the list shows both again, in its four columns.
            w.DataGrid1.ClearSelection()
            Answers.Enqueue(DialogResult.Yes)
            w.cmdDatenBankLöschen.PerformClick()
            Assert.Equal(0, w.DataGrid1.Rows.Count)
            w.cmRestoreDeleted.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            Assert.Equal(4, w.DataGrid1.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Visible))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    ''' <summary>Recovering the database from a backup keeps the files before as generations: .old the current one, .old.old the former .old, ...</summary>
    <Fact>
    Public Sub RecoveringTheDatabaseShiftsTheEarlierGenerations()
        NewDataFolder()
        Dim Log As String = Nothing
        Dim Geraet As Process = Photometer("PF3", Nitrat, Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            Dim Db As String = Haupt.Spezial_PF3_Methoden_Path
            Dim Sicherung As String = Path.Combine(Haupt.Customer_Data_Path, "sicherung.xml")
            ' The backup is a copy of the database holding Nitrat, so after a recovery the current
            ' file equals it.
            File.Copy(Db, Sicherung)
            ' The older generations get short known texts so each shift can be traced by content.
            File.WriteAllText(Db & ".old", "eins")
            File.WriteAllText(Db & ".old.old", "zwei")
            Dim Vorher As String = File.ReadAllText(Db)
            ' Four files are read each time. File.ReadAllText throws on a missing file, so the
            ' check also needs .old.old.old to exist.
            Dim Generationen As Func(Of String()) = Function() {"", ".old", ".old.old", ".old.old.old"}.Select(Function(s) File.ReadAllText(Db & s)).ToArray()
            Files.Enqueue(Sicherung)
            w.cmRecover.PerformClick()
            ' Before: current = Vorher, .old = eins, .old.old = zwei. After one recovery: current
            ' = backup, .old = Vorher, .old.old = eins, .old.old.old = zwei.
            Assert.Equal({File.ReadAllText(Sicherung), Vorher, "eins", "zwei"}, Generationen())
            ' Once more: the oldest generation gives way.
            Files.Enqueue(Sicherung)
            w.cmRecover.PerformClick()
            ' After the second recovery: current = backup, .old = the first recovery's backup,
            ' .old.old = Vorher, .old.old.old = eins. zwei is no longer among the four read.
            Assert.Equal({File.ReadAllText(Sicherung), File.ReadAllText(Sicherung), Vorher, "eins"}, Generationen())
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    <Fact>
    Public Sub ExportedCustomerMethodsOpenInTheMethodCenterAndStayOutOfTheOwnDatabase()
        NewDataFolder()
        Dim Log As String = Nothing
        Dim Geraet As Process = Photometer("PF3", Nitrat, Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            w.Close()
            Pump()
            Dim Datei As String = Path.Combine(Haupt.Customer_Data_Path, "kunde.xml")
            Files.Enqueue(Datei)
            ' The export writes to the path queued in Files, in the customer data folder.
            Haupt.mnExportMethods.PerformClick()
            Pump()
            Assert.Contains("Nitrat", File.ReadAllText(Datei))

            Files.Enqueue(Datei)
            Haupt.mnImportMethods.PerformClick()
            Pump()
            ' The import itself opens the Method Center, with the imported methods in DataGrid1.
            w = Haupt.MdiChildren.OfType(Of SelmeVo.frmMethodCenter).Single()
            Assert.Equal({"2001", "Nitrat"}, Zeile(w.DataGrid1, 0, "METHOD_NUMBER", "METHOD_NAME"))
            ' What is copied into the customer's methods is not saved into the PC database.
            Dim Datenbank As String = File.ReadAllText(Haupt.Spezial_PF3_Methoden_Path)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            Assert.Equal(Datenbank, File.ReadAllText(Haupt.Spezial_PF3_Methoden_Path))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutAPhotometerTheSearchIsRepeatedAndATakenNumberIsOverwrittenOrRenumbered()
        NewDataFolder()
        Dim Log As String = Nothing
        Dim Haupt = StartMain()
        Dim Geraet As Process = Nothing
        Try
            Dim w = Öffnen(Haupt)
            Assert.True(w.cmdReload.Visible AndAlso w.cmdReload.Enabled)
            Assert.False(w.cmdMethodeSpeichern.Enabled)
            Geraet = Photometer("PF3", Nitrat, Log)
            w.cmdReload.PerformClick()
            Assert.False(w.cmdReload.Visible)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()

            ' 2001 is taken: an administrator overwrites it after asking ...
            Answers.Enqueue(DialogResult.Yes)
            Wählen(w.DataGrid1, 0)
            w.cmdMethodeSpeichern.PerformClick()
            ' The filter keeps every DTN and PNT line. Exactly these two, in this order, show the
            ' overwrite deletes the old 2001 before sending the new one.
            Assert.Equal({"<STX>DTN;2001<ETX>", "<STX>PNT;2001;Nitrat;1<ETX>"}, File.ReadAllLines(Log).Where(Function(l) l.Contains("DTN;") OrElse l.Contains("PNT;")))
            ' Still one row: the overwritten 2001 replaced the old entry instead of adding one.
            Assert.Equal(1, w.DataGrid2.Rows.Count)
            ' ... any other user may send it under another number; the database keeps its own.
            Haupt._MNUser.Is_Administrator = False
            ' The Yes confirms, and the queued input supplies the new number 2005 that the
            ' non-administrator sends under.
            Answers.Enqueue(DialogResult.Yes)
            Inputs.Enqueue("2005")
            Wählen(w.DataGrid1, 0)
            w.cmdMethodeSpeichern.PerformClick()
            Assert.Contains("<STX>PNT;2005;Nitrat;1<ETX>", File.ReadAllLines(Log))
            ' Cells(0) holds the method number in the photometer list, which now shows both the
            ' old 2001 and the renumbered copy.
            Assert.Equal({"2001", "2005"}, w.DataGrid2.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
            Assert.Equal({"2001"}, Zeile(w.DataGrid1, 0, "METHOD_NUMBER"))
        Finally
            Haupt.Close()
            Pump()
            If Geraet IsNot Nothing Then StopDevice(Geraet)
        End Try
    End Sub
End Class
