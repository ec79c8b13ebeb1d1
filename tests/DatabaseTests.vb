Imports System.Data.Odbc
Imports SelmeVo

''' <summary>
''' The database settings window and the online window's export to a database, through ODBC
''' against the MariaDB server that .ci/run starts (database and user selmevo, see README.md).
''' </summary>
Public Class DatabaseTests
    ''' <summary>
    ''' The settings window must build exactly this string from the MariaDB template once user,
    ''' password and database are filled in, and Abfrage uses it directly to read rows back.
    ''' </summary>
    Private Const Verbindung As String = "Driver={MariaDB Unicode};Server=localhost;Database=selmevo;User=selmevo;Password=selmevo;"
    ''' <summary>
    ''' Records as the photometer stub sends them. Satz1 has ten fields with an empty remark. Satz2
    ''' has sixteen: remark "Probe B", digits 2, absorption 0.125 in field 12 and dilution 10 in
    ''' field 14.
    ''' </summary>
    Private Const Satz1 As String = "1;Nitrat;Brunnen 1;15.12.2026;10:00:00;1;12.5;mg/l;;1"
    Private Const Satz2 As String = "2;Nitrit;Brunnen 2;15.12.2026;10:05:00;2;0.25;mg/l;Probe B;2;7;0;0.125;0.3;10;0.01"

    ''' <summary>The table of the window's recommended schema (README.md), new and empty; no field mapping file.</summary>
    Public Sub New()
        ' Without db_def.ini the window starts from its default field mapping, so a mapping
        ' written by an earlier test cannot change which columns are written.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ini", "db_def.ini"))
        ' Dropping and recreating leaves the table empty and restarts `index` at 1, which the
        ' ORDER BY `index` and Single() checks rely on.
        Abfrage("DROP TABLE IF EXISTS measurements")
        Abfrage("CREATE TABLE measurements (`index` INT NOT NULL AUTO_INCREMENT PRIMARY KEY, test_number NVARCHAR(10), " &
                "test_name NVARCHAR(100) NOT NULL, measuring_place NVARCHAR(100) NOT NULL, measuring_date NVARCHAR(20) NOT NULL, " &
                "measuring_time NVARCHAR(20) NOT NULL, measuring_counter INT, measuring_value DOUBLE NOT NULL, unit NVARCHAR(40) NOT NULL, " &
                "remark NVARCHAR(100), dilution INT, operator NVARCHAR(100) NOT NULL, serial_number NVARCHAR(20) NOT NULL, digits INT, " &
                "send BIT NOT NULL, std_conc DOUBLE, std_conc_de DOUBLE, lot_test NVARCHAR(20), lot_std NVARCHAR(20), iqc_m_counter INT, " &
                "iqc_d_counter INT, absorption DOUBLE)")
    End Sub

    ''' <summary>Runs one statement on the test database; the rows of a query as text.</summary>
    Private Shared Function Abfrage(ByVal Sql As String) As List(Of String)
        Dim Zeilen As New List(Of String)
        ' Each call opens and disposes its own connection. DDL statements also go through
        ' ExecuteReader; Read then returns nothing and the list stays empty.
        Using Verb As New OdbcConnection(Verbindung), Befehl As New OdbcCommand(Sql, Verb)
            Verb.Open()
            Using Leser As OdbcDataReader = Befehl.ExecuteReader()
                Do While Leser.Read()
                    ' The fields of a row are joined with "|" and converted with the invariant
                    ' culture, so 12.5 keeps its dot. A NULL field becomes an empty string.
                    Zeilen.Add(String.Join("|", Enumerable.Range(0, Leser.FieldCount).Select(Function(i) Convert.ToString(Leser(i), Globalization.CultureInfo.InvariantCulture))))
                Loop
            End Using
        End Using
        Return Zeilen
    End Function

    ''' <summary>The database settings window, opened from the settings window as a user does.</summary>
    Private Shared Function OpenDatabaseWindow(ByVal Haupt As frmDataexport) As frmDatabaseSettings
        Haupt.mnEinstellungen.PerformClick()
        ' Pumping after each click lets the MDI child be created before it is looked up. Single()
        ' throws if the window did not open or opened twice.
        Pump()
        Haupt.MdiChildren.OfType(Of frmEinstellungen).Single().cmdDatenbank.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of frmDatabaseSettings).Single()
    End Function

    ''' <summary>Export on, ODBC, the MariaDB template with its placeholders filled in, table measurements.</summary>
    Private Shared Function SetUpOdbc(ByVal Haupt As frmDataexport) As frmDatabaseSettings
        Dim w = OpenDatabaseWindow(Haupt)
        ' The order matters: the template is chosen first, and each button press then writes the
        ' typed value into the template's placeholder in txtConnection.
        w.CheckBox1.Checked = True
        w.rbtODBC.Checked = True
        w.lstConnection.SelectedIndex = 0
        w.txtUser.Text = "selmevo"
        w.cmdUser_Name.PerformClick()
        w.txtPassword.Text = "selmevo"
        w.cmdPassword.PerformClick()
        w.txtDatabase.Text = "selmevo"
        w.cmdDB_Name.PerformClick()
        w.txtTable.Text = "measurements"
        Return w
    End Function

    Private Shared Function OpenOnline(ByVal Haupt As frmDataexport) As frmOnline
        Haupt.mnOnline.PerformClick()
        Pump()
        Return Haupt.MdiChildren.OfType(Of frmOnline).Single()
    End Function

    <Fact>
    Public Sub ANewUserSetsTheOdbcConnectionAndTwoMeasuredRowsStandInTheTable()
        Dim Daten As String = NewDataFolder()
        Dim Sätze As String = Path.Combine(Path.GetDirectoryName(Daten), "records.txt")
        ' The stub listens on COM47 and sends each record appended later to records.txt.
        Dim Geraet As Process = StartDevice("COM47", "python3", Path.Combine(RepoRoot, "stubs", "photometer", "sender.py"), "--records", Sätze)
        ' A connection file that ends with a line break, as editors leave it, keeps the files after it read.
        Dim SqlServer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ini", "sqlserver_connections.ini")
        Dim Vorher As String = File.ReadAllText(SqlServer)
        ' The original content is kept in Vorher and written back in Finally, so the added line
        ' break does not outlast the test.
        File.AppendAllText(SqlServer, vbCrLf)
        Dim Haupt = StartMain()
        Try
            ' Points measuring at the stub's port.
            Haupt.Last_Com_Name = "COM47"
            Dim w = SetUpOdbc(Haupt)
            Assert.Equal(Verbindung, w.txtConnection.Text)
            w.cmdCheckConnection.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains("ODBC database connection to selmevo was checked successfully!"))
            w.cmdCopySchema.PerformClick()
            Assert.Contains("absorption as float", Clipboard.GetText())
            w.cmdOK.PerformClick()
            Assert.True(w.IsDisposed)
            ' After OK the main window holds the connection type, string, table and the export
            ' switch.
            Assert.Equal({"3", Verbindung, "measurements", "True"}, {Haupt.Connection_Type.ToString, Haupt.Connection_String, Haupt.Table_Name, Haupt.Save_To_DB.ToString})

            Dim o = OpenOnline(Haupt)
            o.btnMessen.PerformClick()
            File.AppendAllText(Sätze, Satz1 & vbCrLf & Satz2 & vbCrLf)
            ' Rows arrive from the serial stub while messages are pumped, so the loop polls for up
            ' to 30 seconds instead of waiting once.
            Dim Ende As Date = Now.AddSeconds(30)
            Do While o.Get_Table.Rows.Count < 2 AndAlso Now < Ende
                Pump(100)
            Loop
            o.btnStop.PerformClick()
            o.btnDB.PerformClick()
            Assert.Contains(Dialogs, Function(d) d.Contains("Data table saved in ODBC database!"))
            Dim Nutzer As String = Haupt._MNUser.User_Name
            ' Satz1 has no remark, dilution or absorption, and these are stored as "---", -99 and
            ' -99. Satz2 gives remark "Probe B", dilution 10 and absorption 0.125.
            Assert.Equal({"1|Nitrat|Brunnen 1|12.5|mg/l|---|-99|" & Nutzer & "|1|True|-99",
                          "2|Nitrit|Brunnen 2|0.25|mg/l|Probe B|10|" & Nutzer & "|2|True|0.125"},
                         Abfrage("SELECT test_number, test_name, measuring_place, measuring_value, unit, remark, dilution, operator, digits, send, absorption FROM measurements ORDER BY `index`"))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
            File.WriteAllText(SqlServer, Vorher)
        End Try
        ' This check runs after Finally, so the error log is checked only once the window and stub
        ' have ended.
        Assert.False(File.Exists(Path.Combine(Daten, "errorlog", "error.crp")))
    End Sub

    ''' <summary>
    ''' OK keeps the settings (ini.xml) and the grid's mapping (ini\db_def.ini) over a restart; the mapping
    ''' comes back into the window and decides what clsDB writes.
    ''' </summary>
    <Fact>
    Public Sub TheSettingsAndTheFieldMappingAreReadBackAndDecideTheColumnsWritten()
        NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = SetUpOdbc(Haupt)
        ' Grid row i maps table column i, counting `index` as row 0, so row 9 is remark. Cell 6
        ' False leaves remark out of what is written.
        w.DataGrid.Rows(9).Cells(6).Value = False
        w.cmdOK.PerformClick()
        Haupt.Close()
        Pump()

        Haupt = StartMain()
        w = OpenDatabaseWindow(Haupt)
        ' 22 rows: one for each column of the table, `index` included.
        Assert.Equal(22, w.DataGrid.Rows.Count)
        Assert.Equal({"remark", "False", "absorption", "double"},
                     {w.DataGrid.Rows(9).Cells(3).Value, w.DataGrid.Rows(9).Cells(6).Value.ToString, w.DataGrid.Rows(21).Cells(3).Value, w.DataGrid.Rows(21).Cells(4).Value})
        Assert.True(w.rbtODBC.Checked AndAlso w.CheckBox1.Checked)
        Assert.Equal({Verbindung, "measurements"}, {w.txtConnection.Text, w.txtTable.Text})
        w.Close()

        Dim o = OpenOnline(Haupt)
        ' Loads a record into the grid without a device.
        o.SetOriginalData(Satz2 & vbCrLf)
        o.btnDB.PerformClick()
        ' The grid still shows "Probe B", but remark was excluded from the mapping, so the stored
        ' row is NULL then 0.125, which reads as "|0.125".
        Assert.Equal({"Probe B", "|0.125"}, {o.Get_Table.Rows(0)(8).ToString, Abfrage("SELECT remark, absorption FROM measurements").Single()})
        Haupt.Close()
        Pump()
    End Sub

    ''' <summary>
    ''' A connection that fails in the check and in the export, the export switched off, and a table of
    ''' other width than the mapping.
    ''' </summary>
    <Fact>
    Public Sub AWrongConnectionStringTheExportSwitchedOffAndAWrongColumnCountAreReported()
        NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = SetUpOdbc(Haupt)
        ' Only the password differs, so the failure comes from authentication and not from the
        ' driver or server name.
        w.txtConnection.Text = Verbindung.Replace("Password=selmevo", "Password=falsch")
        w.cmdCheckConnection.PerformClick()
        Assert.Contains(Dialogs, Function(d) d.Contains("Unable to connect to ODBC database with present connection string"))
        ' With the export off, btnDB shows the localized ExportError text instead of trying the
        ' database.
        w.CheckBox1.Checked = False
        w.cmdOK.PerformClick()

        Dim o = OpenOnline(Haupt)
        o.SetOriginalData(Satz1 & vbCrLf)
        o.btnDB.PerformClick()
        Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmOnline", "ExportError")))
        ' Setting Save_To_DB directly turns the export back on while the wrong password is still
        ' in Connection_String, so the next export fails to connect.
        Haupt.Save_To_DB = True
        o.btnDB.PerformClick()
        Assert.Contains(Dialogs, Function(d) d.Contains("Data table not saved in ODBC database"))
        Haupt.Connection_String = Verbindung
        Using DB As New clsDB With {.Set_My_Parent = Haupt}
            Assert.Equal("The number of table columns does not correspond to the defined column numbers!", DB.Save_ODBC_Row(o.Get_Table))
        End Using
        Assert.Empty(Abfrage("SELECT * FROM measurements"))
        Haupt.Close()
        Pump()
    End Sub
End Class
