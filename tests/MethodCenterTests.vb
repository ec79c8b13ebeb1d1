''' <summary>
''' Job 6: the Method Center (frmMethodCenter) between the PC method database and the methods of a
''' PF3 or PF12+ stand-in (stubs/photometer), and the customer methods export and import.
''' </summary>
Public Class MethodCenterTests
    ''' <summary>A port the search walks first (the highest /dev/ttyS number).</summary>
    Private Const Port As String = "/dev/ttyS91"
    Private Const PF3 As SelmeVo.frmDataexport.enumPhotometer = SelmeVo.frmDataexport.enumPhotometer.PF3
    Private Const PF12P As SelmeVo.frmDataexport.enumPhotometer = SelmeVo.frmDataexport.enumPhotometer.PF12P

    ''' <summary>Methods the photometer holds from before, as the calibration window sends them (no STX/ETX).</summary>
    Private Const Nitrat As String = "PNT;2001;Nitrat;1" & vbLf & "WTN;2001;0;Nitrat" & vbLf & "WTB;2001;3;1;0;1;30;1;0;0;0;-1;1" & vbLf &
        "WTP;2001;2;0;3;1;2;0.05;0;0;0.5;12.5;0.1;0" & vbLf & "SNT;2001"
    Private Const Phosphat As String = "SUM;Phosphat;31;2;0;5;0;0;0.2;1.5;0.01;0;4;PO4;2"
    ''' <summary>A method of the PF12+ itself (number 100): outside the numbers 0-49 the Method Center lists.</summary>
    Private Const Werksmethode As String = "SUM;CSB;1001;1;0;150;0;0;0;80;0;0;3;O2;0"

    ''' <summary>Starts the stand-in of the model with the methods given; Log collects what it was sent.</summary>
    Private Shared Function Photometer(ByVal Modell As String, ByVal Methoden As String, ByRef Log As String) As Process
        Dim Ordner As String = Path.GetDirectoryName(NewDataFolder())
        Log = Path.Combine(Ordner, "photometer.log")
        File.WriteAllText(Path.Combine(Ordner, "methods.txt"), Methoden)
        Return StartDevice(Port, "python3", Path.Combine(RepoRoot, "stubs", "photometer", "photometer.py"), "--model", Modell,
                           "--methods", Path.Combine(Ordner, "methods.txt"), "--log", Log)
    End Function

    ''' <summary>The Method Center from the menu; with no photometer found yet, its reload button searches.</summary>
    Private Shared Function Öffnen(ByVal Haupt As SelmeVo.frmDataexport, Optional ByVal Modell As SelmeVo.frmDataexport.enumPhotometer = PF3) As SelmeVo.frmMethodCenter
        If Haupt.Last_Photometer <> Modell Then Haupt.Last_Photometer = Modell
        Haupt.mnMethodCenter.PerformClick()
        Pump()
        Dim w = Haupt.MdiChildren.OfType(Of SelmeVo.frmMethodCenter).Single()
        If w.cmdReload.Visible Then w.cmdReload.PerformClick()
        Pump()
        Return w
    End Function

    ''' <summary>Selects a row and clicks it as a user does (the window loads the method behind it).</summary>
    Private Shared Sub Wählen(ByVal Grid As DataGridView, ParamArray Zeilen() As Integer)
        Grid.ClearSelection()
        For Each z As Integer In Zeilen
            Grid.Rows(z).Selected = True
        Next
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    Private Shared Function Zeile(ByVal Grid As DataGridView, ByVal z As Integer, ParamArray Spalten() As String) As String()
        Return Spalten.Select(Function(s) Convert.ToString(Grid.Rows(z).Cells(s).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    <Fact>
    Public Sub APf3MethodGoesFromTheDatabaseToThePhotometerAndBack()
        Dim Log As String = Nothing
        Dim Geraet As Process = Photometer("PF3", Nitrat, Log)
        Dim Haupt = StartMain()
        Try
            Dim w = Öffnen(Haupt)
            Assert.False(w.cmdReload.Visible)
            Assert.Equal({"2001", "Nitrat", "3", "True"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME", "UNIT_INDEX", "USE_20_80"))
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            Answers.Enqueue(DialogResult.Yes)
            Wählen(w.DataGrid2, 0)
            w.cmdDeletePhotometerRow.PerformClick()
            Assert.Contains("<STX>DTN;2001<ETX>", File.ReadAllLines(Log))
            Assert.Equal(0, w.DataGrid2.Rows.Count)

            ' The database method goes to the photometer and shows in its list.
            Wählen(w.DataGrid1, 0)
            w.cmdMethodeSpeichern.PerformClick()
            Assert.Contains("<STX>SNT;2001<ETX>", File.ReadAllLines(Log))
            Assert.Equal({"2001", "Nitrat"}, Zeile(w.DataGrid2, 0, "METHOD_NUMBER", "METHOD_NAME"))
            Dim Pfad As String = Haupt.Spezial_PF3_Methoden_Path
            w.Close()
            Pump()
            Assert.DoesNotContain("Nitrat", File.ReadAllText(Pfad))

            ' Read back from the photometer into the database, it equals the method sent.
            w = Öffnen(Haupt)
            Wählen(w.DataGrid2, 0)
            w.cmdCopyToDatabase.PerformClick()
            Dim Spalten() As String = {"METHOD_NUMBER", "METHOD_NAME", "UNIT_INDEX", "USE_20_80", "LED", "DIGITS", "E0", "X0", "X1", "X2", "REAKTION_TIME", "NEED_ZERO", "SHOW_IN_MENUE", "FOLLOWING_TEST_NUMBER"}
            Assert.Equal(2, w.DataGrid1.Rows.Count)
            Assert.Equal(Zeile(w.DataGrid1, 0, Spalten), Zeile(w.DataGrid1, 1, Spalten))
        Finally
            If File.Exists(Haupt._Writer.Error_Log_Path) Then Console.WriteLine("DEBUGLOG " & File.ReadAllText(Haupt._Writer.Error_Log_Path))
            Haupt.Close()
            Pump()
            StopDevice(Geraet)
        End Try
    End Sub

End Class
