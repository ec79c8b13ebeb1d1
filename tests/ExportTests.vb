Imports System.Text

''' <summary>The Excel and LibreOffice Calc exports of the online window, read back from the stand-ins' files.</summary>
Public Class ExportTests

    ''' <summary>The sheets of a file the Excel or Calc stand-in wrote: name, then rows of cells (text without a leading ').</summary>
    Private Shared Function Blätter(ByVal Datei As String) As Dictionary(Of String, List(Of String()))
        Dim Ergebnis As New Dictionary(Of String, List(Of String()))
        Dim Blatt As List(Of String()) = Nothing
        For Each Zeile As String In File.ReadAllLines(Datei, Encoding.UTF8)
            If Zeile.StartsWith("[") AndAlso Zeile.EndsWith("]") Then
                Blatt = New List(Of String())
                Ergebnis.Add(Zeile.Substring(1, Zeile.Length - 2), Blatt)
            Else
                Blatt.Add(Zeile.Split(ControlChars.Tab).Select(Function(f) If(f.StartsWith("'"), f.Substring(1), f)).ToArray())
            End If
        Next
        Return Ergebnis
    End Function

    ''' <summary>The header the grid exports write: the XML names without column 10 (send).</summary>
    Private Shared Function Kopf(ByVal Haupt As SelmeVo.frmDataexport) As String()
        Dim Namen() As String = Nothing
        Haupt._Writer.Initialize_XML_Names(Namen, Haupt._lang.Sprache)
        Return Namen.Where(Function(n, i) i <> 10).ToArray()
    End Function

    <Fact>
    Public Sub ExcelAndCalcGetTheMarkedRowsUnderTheHeaderInOneSheetNamedByTheDate()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = OnlineTests.WindowWithThreeRows(Haupt)
        Dim Ordner As String = Path.GetDirectoryName(Daten)
        Files.Enqueue(Path.Combine(Ordner, "online.xls"))
        w.mnExcelTabelle.PerformClick()
        Files.Enqueue(Path.Combine(Ordner, "online.ods"))
        w.mnCalcTabelle.PerformClick()

        Dim Blatt As String = Haupt.CheckTabname(Haupt.Get_Date_String)
        ' Excel 12 and later: a new ".xls" is saved as ".xlsx".
        For Each Datei As String In {"online.xlsx", "online.ods"}
            Dim Mappe = Blätter(Path.Combine(Ordner, Datei))
            Assert.Equal(Blatt.Replace(".", "_"), Mappe.Keys.Single().Replace(".", "_"))
            Dim Zeilen = Mappe.Values.Single()
            Assert.Equal(Kopf(Haupt), Zeilen(0).Take(18))
            Assert.Equal(3, Zeilen.Count)
            Assert.Equal({"1", "Nitrat", "Brunnen 1", "12.5", "mg/l", Haupt._MNUser.User_Name}, {Zeilen(1)(0), Zeilen(1)(1), Zeilen(1)(2), Zeilen(1)(6), Zeilen(1)(7), Zeilen(1)(10)})
            Assert.Equal("3", Zeilen(2)(0))
        Next
        Haupt.Close()
        Pump()
    End Sub

    <Fact>
    Public Sub TheGridIsAppendedBelowTheRowsOfAnExistingWorkbook()
        Dim Daten As String = NewDataFolder()
        Dim Haupt = StartMain()
        Dim w = OnlineTests.WindowWithThreeRows(Haupt)
        Dim Mappe As String = Path.Combine(Path.GetDirectoryName(Daten), "mappe.xls")
        ' The workbook to append to: the data set form (column names, send included; no value = empty cell).
        Files.Enqueue(Mappe)
        w.mnExcelDatensatz.PerformClick()
        Dim Vorher = Blätter(Mappe).Values.First()
        Assert.Equal(w.Get_Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName), Vorher(0))
        Assert.Equal(3, Vorher.Count)
        Assert.Equal("TRUE", Vorher(1)(10))
        Assert.All(Vorher(1).Skip(13), Sub(f) Assert.Equal("", f))

        w.btnAnhaengen.Checked = True
        Files.Enqueue(Mappe)
        w.mnExcelTabelle.PerformClick()
        Dim Nachher = Blätter(Mappe).Values.First()
        Assert.Equal(Vorher.Select(Function(z) String.Join("|", z)), Nachher.Take(3).Select(Function(z) String.Join("|", z)))
        ' One empty row, then the two marked rows in the grid layout.
        Assert.Equal(6, Nachher.Count)
        Assert.Equal("", String.Join("", Nachher(3)))
        Assert.Equal({"1", "3"}, {Nachher(4)(0), Nachher(5)(0)})
        Assert.Equal(Haupt._MNUser.User_Name, Nachher(4)(10))
        Haupt.Close()
        Pump()
    End Sub
End Class
