Imports System.Text

''' <summary>The online window (frmOnline), its measurements and originals, the text and XML exports.</summary>
Public Class OnlineTests

    ''' <summary>Two records of the online test data: the second has the further fields TYPE ... EST.</summary>
    Friend Const Satz1 As String = "1;Nitrat;Brunnen 1;15.12.2026;10:00:00;1;12.5;mg/l;;1"
    ''' <summary>
    ''' Satz2 has 16 fields. From field 10 on, each field lands three columns further on: 7 goes to
    ''' column 13, 0 to 14, 0.125 to 15, 0.3 to 16, 10 to 17 and 0.01 to 18. Satz1 has only 10
    ''' fields, so it fills no column from 13 on.
    ''' </summary>
    Friend Const Satz2 As String = "2;Nitrit;Brunnen 2;15.12.2026;10:05:00;2;0.25;mg/l;Probe B;2;7;0;0.125;0.3;10;0.01"

    Friend Shared Function OpenOnline(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.frmOnline
        Haupt.mnOnline.PerformClick()
        Pump()
        ' Single throws if the menu click opened no online window or more than one, so every
        ' caller also checks that exactly one window exists.
        Return Haupt.MdiChildren.OfType(Of SelmeVo.frmOnline).Single()
    End Function

    ''' <summary>Three rows restored from an original's text; the middle one is taken out of the export as a user would.</summary>
    Friend Shared Function WindowWithThreeRows(ByVal Haupt As SelmeVo.frmDataexport) As SelmeVo.frmOnline
        Dim w = OpenOnline(Haupt)
        ' The third record is Satz1 with its number changed from 1 to 3. That lets the exports
        ' tell the first and third rows apart by their first field.
        w.SetOriginalData(Satz1 & vbCrLf & Satz2 & vbCrLf & Satz1.Replace("1;Nitrat", "3;Nitrat") & vbCrLf)
        w.DataGrid.CurrentCell = w.DataGrid.Rows(1).Cells(10)
        ' Column 10 is the send mark, which the measurement test finds True on new rows. Clearing
        ' it on row index 1 (the Satz2 row) leaves rows 1 and 3 to export.
        w.DataGrid.Rows(1).Cells(10).Value = False
        Return w
    End Function

    <Fact>
    Public Sub RecordsThePhotometerSendsBecomeRowsAndOriginalsThatRestoreIntoTheWindow()
        Dim Daten As String = NewDataFolder()
        Dim Sätze As String = Path.Combine(Path.GetDirectoryName(Daten), "records.txt")
        Dim Geraet As Process = StartDevice("COM46", "python3", Path.Combine(RepoRoot, "stubs", "photometer", "sender.py"), "--records", Sätze)
        Dim Haupt = StartMain()
        Try
            Haupt.Last_Com_Name = "COM46"
            Dim w = OpenOnline(Haupt)
            Dim Originalordner As String = Directory.CreateDirectory(Haupt.Original_Save_Path).FullName
            ' The originals present before measuring are kept, so only this run's new files are
            ' counted below.
            Dim Vorher() As String = Directory.GetFiles(Originalordner, "online_*.nc")
            w.btnMessen.PerformClick()
            File.AppendAllText(Sätze, Satz1 & vbCrLf)
            ' One 30-second deadline covers both waits. When it passes, the loops end and the row
            ' assertions fail instead of hanging.
            Dim Ende As Date = Now.AddSeconds(30)
            Do While w.Get_Table.Rows.Count < 1 AndAlso Now < Ende
                Pump(100)
            Loop
            ' The second record is sent only after the first row has arrived. This fixes the
            ' order: Rows(0) comes from Satz1 and Rows(1) from Satz2.
            File.AppendAllText(Sätze, Satz2 & vbCrLf)
            Do While w.Get_Table.Rows.Count < 2 AndAlso Now < Ende
                Pump(100)
            Loop
            w.btnStop.PerformClick()
            Assert.False(Haupt._Com1.Com1.IsOpen)

            Dim r1 As DataRow = w.Get_Table.Rows(0), r2 As DataRow = w.Get_Table.Rows(1)
            Assert.Equal({"Nitrat", "Brunnen 1", "10:00:00", "mg/l"}, {r1(1), r1(2), r1(4), r1(7)})
            Assert.Equal({12.5, 0.25}, {r1(6), r2(6)})
            Assert.True(CBool(r1(10)) AndAlso CBool(r2(10)))
            ' Column 11 is not taken from the record. It holds the logged-in user's name.
            Assert.Equal(Haupt._MNUser.User_Name, r1(11))
            Assert.True(IsDBNull(r1(13)))
            ' Fields 10 on go to TYPE, STAT, A, NTU, dilution, EST (columns 13 on).
            Assert.Equal({7, 0}, {r2(13), r2(14)})
            Assert.Equal({0.125, 0.3, 0.01}, {r2(15), r2(16), r2(18)})
            Assert.Equal(10, r2(17))

            ' Each measurement is an online original of its own; the newest restores into the window.
            Dim Originale() As String = Directory.GetFiles(Originalordner, "online_*.nc").Except(Vorher).ToArray()
            Assert.Equal(2, Originale.Length)
            w.Close()
            ' Max takes the name that sorts last among the two new originals.
            Files.Enqueue(Originale.Max())
            ' The first window is closed before the restore, so Single checks that the restore
            ' opens exactly one window.
            Haupt.mn_O2online.PerformClick()
            Pump()
            w = Haupt.MdiChildren.OfType(Of SelmeVo.frmOnline).Single()
            Assert.Equal(1, w.Get_Table.Rows.Count)
            ' Field 8 of Satz2 is "Probe B", while field 8 of Satz1 is empty. This shows the
            ' restored row came from the second measurement.
            Assert.Equal(Satz2.Split(";"c)(8), w.Get_Table.Rows(0)(8))
        Finally
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

    <Fact>
    Public Sub TextAndXmlExportsHoldTheMarkedRowsAndAnXmlFileIsNotOverwritten()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = WindowWithThreeRows(Haupt)
        Dim Txt As String = Path.Combine(Path.GetDirectoryName(Daten), "online.txt")
        Dim Xml As String = Path.Combine(Path.GetDirectoryName(Daten), "online.xml")
        ' A path is queued before each export, one per file choice, and the assertions read back
        ' the same path.
        Files.Enqueue(Txt)
        w.btnText.PerformClick()
        Files.Enqueue(Xml)
        w.btnXML.PerformClick()

        Dim Namen() As String = Nothing
        ' Namen is filled in place with the column names for the current language. They are
        ' expected as the text header and as the XML column names.
        Haupt._Writer.Initialize_XML_Names(Namen, Haupt._lang.Sprache)
        Dim Zeilen() As String = File.ReadAllLines(Txt, Encoding.GetEncoding(1252))
        ' Three lines: the header, then rows 1 and 3. The unmarked middle row is left out.
        Assert.Equal(3, Zeilen.Length)
        Assert.Equal(String.Join(";", Namen), Zeilen(0))
        ' A marked row is written as its record fields, then True, then the user name.
        Assert.StartsWith(Satz1 & ";True;" & Haupt._MNUser.User_Name & ";", Zeilen(1))
        Assert.StartsWith("3;Nitrat;", Zeilen(2))
        ' Each new export keeps the one before it as ".old".
        For Each Senden As Boolean In {True, False}
            w.DataGrid.CurrentCell = w.DataGrid.Rows(1).Cells(10)
            w.DataGrid.Rows(1).Cells(10).Value = Senden
            Files.Enqueue(Txt)
            w.btnText.PerformClick()
        Next
        Assert.Equal(4, File.ReadAllLines(Txt & ".old").Length)
        Assert.Equal(3, File.ReadAllLines(Txt).Length)

        Dim ds As New DataSet
        ds.ReadXml(Xml)
        ' The rows are gathered over every table the XML produced.
        Dim Zeilen2 = ds.Tables.Cast(Of DataTable).SelectMany(Function(t) t.Rows.Cast(Of DataRow)).ToList()
        Assert.Equal({"1", "3"}, Zeilen2.Select(Function(r) r(0).ToString))
        Assert.Equal(Namen(6), ds.Tables(0).Columns(6).ColumnName)
        ' CDbl is used because the XML values are read back as text.
        Assert.Equal(12.5, CDbl(Zeilen2(0)(6)))

        ' The write time is taken so the test can show that the refused third XML export left the
        ' file unchanged.
        Dim Vorher As Date = File.GetLastWriteTime(Xml)
        Files.Enqueue(Xml)
        w.btnXML.PerformClick()
        Assert.Contains(Dialogs, Function(d) d.Contains(Haupt._lang.GetLangVal("frmOnline", "MessageBox XMLFileExists")))
        Assert.Equal(Vorher, File.GetLastWriteTime(Xml))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub APhotometerThatMayNotMeasureOnlineOpensNoOnlineWindow()
        NewDataFolder()
        Dim Haupt = StartMain()
        Haupt.Last_Photometer = SelmeVo.frmDataexport.enumPhotometer.PF12
        Haupt.mnOnline.PerformClick()
        Haupt.btnMessen.PerformClick()
        Pump()
        Assert.Empty(Haupt.MdiChildren.OfType(Of SelmeVo.frmOnline))
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub AnEmptyGridExportsNothingAndSaysSo()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = OpenOnline(Haupt)
        Dim Txt As String = Path.Combine(Path.GetDirectoryName(Daten), "leer.txt")
        Dim Xml As String = Path.Combine(Path.GetDirectoryName(Daten), "leer.xml")
        Files.Enqueue(Txt)
        w.btnText.PerformClick()
        Files.Enqueue(Xml)
        w.btnXML.PerformClick()
        ' With no rows, neither export creates its file.
        Assert.False(File.Exists(Txt))
        Assert.False(File.Exists(Xml))
        Dim Meldung As String = Haupt._lang.GetLangVal("frmOnline", "ExportError")
        ' Two messages are expected, one for each export.
        Assert.Equal(2, Dialogs.Where(Function(d) d.Contains(Meldung)).Count())
        Haupt.Close()
        Pump()
    End Sub
End Class
