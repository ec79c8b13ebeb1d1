' Imports luminometer readings from tab-separated text into the toxicity table dtTox, and supplies
' helpers that read that table, manage per-row status flags and scale the plots. LumiTrennen
' cleans the text, splits it into lines and scans backwards for runs of consecutive sample
' numbers, collecting candidates in testdt. When there are several candidates, the user picks one
' in frmShowLumiFinds. MakeLumiRows copies the chosen line range into LumiRows, padding gaps in
' the sample numbering, and after confirmation LumiZeilenTrennen sets the 5/15/30-minute
' checkboxes from the series count. It then writes each block of rows through Write_BioTox_Dataset
' or Write_RLU_Dataset, which pick their target column from the checkbox state, so the checkboxes
' must be set before any value is written.
Imports System.Globalization
Imports System.Management
Imports System.Text

Partial Friend Class cmdNeu

    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Grafik"
#End Region

#Region "Lumi teilweise übernehmen"

    Private Sub LumiTrennen(Eingang As String)

        Try

            ' Empfangen is class state and keeps the text with its trailing CRLF removed;
            ' Substring(Length - 2) throws for input shorter than two characters, and the Catch
            ' logs that.
            Empfangen = Eingang
            If Empfangen.Substring(Empfangen.Length - 2) = vbCrLf Then
                Empfangen = Empfangen.Substring(0, Empfangen.Length - 2)
            End If

            ' Splitting on the CR character alone leaves the LF at the start of each following
            ' line; the loop below strips it.
            Dim Zeilen() As String = Empfangen.Split(vbCrLf(0))

            ' Fewer than three lines is reported, but processing still continues.
            If Zeilen.Length < 3 Then

                Dim txt As String = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "ToLessValues")
                MyParent.My_Error(txt)

            End If

            For i As Integer = 0 To Zeilen.GetUpperBound(0)
                Dim clean As String = Zeilen(i).Trim.ToLower(CI)
                ' Lines whose test system reads biotox?rlu or biotox?b have every ? replaced by -,
                ' giving the hyphenated system names.
                If clean.IndexOf("biotox?rlu") > -1 OrElse clean.IndexOf("biotox?b") > -1 Then Zeilen(i) = Zeilen(i).Replace("?", "-")
                Zeilen(i) = Zeilen(i).Replace(vbLf, String.Empty)
                Zeilen(i) = Zeilen(i).Replace("Biotox?B", "Biotox-B")
                Zeilen(i) = Zeilen(i).Replace("Bioto?RLU", "Biotox-RLU").Trim

            Next

            Dim Name As String = String.Empty
            Dim probeNr As Integer = -99 'Nummer der letzten Probe
            ' testdt collects one row per candidate series: the first line's date, time, name and
            ' place, the number of lines, the line range in Zeilen and whether the system is ATP.
            testdt = New DataTable("Lumi") With {.Locale = CI}
            testdt.Columns.Add("Date", Type.GetType(My.Resources.SysStr))
            testdt.Columns.Add("Time", Type.GetType(My.Resources.SysStr))
            testdt.Columns.Add("Name", Type.GetType(My.Resources.SysStr))
            testdt.Columns.Add("Place", Type.GetType(My.Resources.SysStr))
            testdt.Columns.Add("Values", Type.GetType(My.Resources.SysInt32)) 'Anzahl der gefundenen Tests
            testdt.Columns.Add("FirstRow", Type.GetType(My.Resources.SysInt32))
            testdt.Columns.Add("LastRow", Type.GetType(My.Resources.SysInt32))
            testdt.Columns.Add("IsATP", Type.GetType(My.Resources.SysBool))

            If (Zeilen.Length < 1) Then
                Dim txt As String = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "MessageBox NoData")
                MyParent.My_Error(txt)
                Exit Sub
            End If

            ' LetzteZeile is the upper end of the window still to be searched; it moves downward
            ' until fewer than three lines remain above it.
            Dim LetzteZeile As Integer = Zeilen.GetUpperBound(0)
            Dim FirstRow As Integer = -99
            Dim LastRow As Integer = -99

            'Die Grundregeln sind eigentlich ganz einfach:
            'Eine neue Serie ist immer, wenn Name, lumi oder die probe nummer abweichen.
            'Ergo muss ein neuer Datensatz erstellt werden und von da an geht alles wie das letzte mal.

            Do
                FirstRow = -99
                LastRow = -99
                Dim Found As Boolean = False
                ' Scans backwards for the newest line with 10 or 13 tab fields whose test system
                ' (field 2) contains biotox or atp and whose sample number (field 7) is at least
                ' 6; that line ends the candidate series. CInt on a non-numeric field throws and
                ' ends the whole import through the Catch.
                For n As Integer = LetzteZeile To 0 Step -1
                    Dim Line() As String = Zeilen(n).Split(vbTab)
                    If Line.Length = 10 OrElse Line.Length = 13 Then
                        Dim Testsystem As String = Line(2).Trim().ToLower(CI)

                        If (Testsystem.Contains("biotox") OrElse Testsystem.Contains("atp")) AndAlso
                            CInt(Line(7)) >= 6 Then
                            Name = Line(2)
                            probeNr = CInt(Line(7))
                            LastRow = n
                            If Testsystem.IndexOf("atp", System.StringComparison.CurrentCulture) > -1 Then
                                IstATP = True
                            Else
                                IstATP = False
                            End If

                            Found = True
                            Exit For
                        End If
                    End If
                Next n

                If LastRow > 2 Then

                    For Line As Integer = LastRow - 1 To 0 Step -1
                        Dim csvLine() As String = Zeilen(Line).Split(vbTab)
                        If csvLine.Length = 10 OrElse csvLine.Length = 13 Then
                            If Name <> csvLine(2) Then
                                FirstRow = Line + 1
                                Exit For
                            Else
                                'Abbruchbedingung:
                                'Wenn probeNr inkrementiert wird gibt verglichen mit dem aktuellen Line-Wert ein Wert von -1

                                If (probeNr <> CInt(csvLine(7)) + 1) Then
                                    FirstRow = Line + 1
                                    Exit For
                                ElseIf Line = 0 Then
                                    FirstRow = 0
                                End If
                                probeNr = CInt(csvLine(7))
                            End If
                        End If
                    Next Line

                    ' A series is recorded only when its start was found, and the window then
                    ' continues just above it, so recorded series never overlap.
                    If FirstRow > -99 Then
                        Dim FirstLine() As String = Zeilen(FirstRow).Split(vbTab)
                        Dim Row As DataRow = testdt.NewRow()
                        Row("Date") = FirstLine(0)
                        Row("Time") = FirstLine(1)
                        Row("Name") = FirstLine(2)
                        Row("Place") = FirstLine(6).ToString
                        Row("Values") = LastRow - FirstRow + 1
                        Row("FirstRow") = FirstRow
                        Row("LastRow") = LastRow
                        Row("IsATP") = IstATP
                        testdt.Rows.Add(Row)

                        LetzteZeile = FirstRow - 1

                    End If

                End If
                ' With no complete series found, the search window shrinks by one line per pass.
                If Found = False OrElse FirstRow = -99 Then LetzteZeile -= 1
            Loop Until LetzteZeile < 3

            ' No series is an error, one series is imported directly, and several are filtered and
            ' offered to the user.
            Select Case testdt.Rows.Count

                Case 0
                    Dim txt As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "ToLessValues")
                    MyParent.My_Error(txt)
                    Exit Sub
                Case 1
                    LastRow = CInt(testdt.Rows(0)("LastRow"))
                    FirstRow = CInt(testdt.Rows(0)("FirstRow"))

                    MakeLumiRows(LastRow, FirstRow, Zeilen)

                Case Is > 1

                    ' Löschen is indexed like the testdt rows, so the deletions below run from the
                    ' end backwards to keep those indexes valid.
                    Dim Löschen(testdt.Rows.Count - 1) As Boolean

                    For i As Integer = 0 To testdt.Rows.Count - 1
                        Dim row As DataRow = testdt.Rows(i)
                        Dim a As Integer = CInt(row(5))
                        Dim b As Integer = CInt(row(6))
                        Dim c As Integer = b - a + 1
                        Löschen(i) = False
                        ' Series with fewer than 6 lines are dropped. Any other series whose line
                        ' count is not in ProbenListe loses its last line, repeatedly, until the
                        ' count is one listed there, with LastRow and Values updated together.
                        ' Example: count 11 with ProbenListe holding 10 but not 11 gives LastRow
                        ' one lower and Values 10.
                        If c < 6 Then
                            Löschen(i) = True
                        End If
                        If ProbenListe.Contains(c) = False AndAlso Löschen(i) = False Then

                            Do
                                row(6) = b - 1
                                a = CInt(row(5))
                                b = CInt(row(6))
                                c = b - a + 1
                                row(4) = c
                            Loop Until ProbenListe.Contains(c)

                        End If
                    Next i

                    For i As Integer = testdt.Rows.Count - 1 To 0 Step -1
                        Dim Row As DataRow = testdt.Rows(i)
                        If Löschen(i) Then
                            testdt.Rows.Remove(Row)
                        End If
                    Next i
                    ' AcceptChanges commits the removals before the table is handed to the dialog.
                    testdt.AcceptChanges()

                    Dim BioForm As New frmShowLumiFinds
                    BioForm.Set_My_Parent = MyParent
                    BioForm.Get_Data_Table = testdt
                    ' The chosen range and ATP flag are read back even when the dialog is
                    ' cancelled, but rows are built only on OK.
                    Using f As frmShowLumiFinds = BioForm
                        Dim result As DialogResult = f.ShowDialog
                        LastRow = f.End_Row
                        FirstRow = f.Start_Row
                        IstATP = f.Is_ATP

                        If (result = DialogResult.OK) Then
                            MakeLumiRows(LastRow, FirstRow, Zeilen)
                        End If

                    End Using

            End Select

        Catch ex As Exception
            WriteError("Sub LumiTrennen", ex)
        End Try

    End Sub

    ''' <summary>
    ''' EndRow and StartRow are inclusive indexes into Zeilen; a StartRow of -99 means no series,
    ''' and nothing is done.
    ''' </summary>
    Private Sub MakeLumiRows(EndRow As Integer, StartRow As Integer, ByRef Zeilen() As String)
        Dim Separator As String = vbTab

        Try
            Dim AnzahlZahlen As Integer = Zeilen.Length
            If StartRow > -99 Then

                ' LumiRows gets one slot per line in the range, EndRow - StartRow + 1.
                ReDim LumiRows(EndRow - StartRow)
                Dim Probewerte() As String = Zeilen(StartRow).Split(Separator)
                ' The first line's sample number sets the expected numbering; Val turns
                ' non-numeric text into 0 instead of throwing.
                Dim probeNr As Integer = CInt(Val(Probewerte(7)))
                Dim LumiRow As Integer = 0

                For Line As Integer = StartRow To EndRow

                    Dim filler As String = "0"

                    Dim Probe() As String = Zeilen(Line).Split(Separator)

                    If CInt(Val(Probe(7))) = probeNr Then
                        'Test noch nicht fertig!!!!!!!!!!!!!!!!!!!!!!

                        LumiRows(LumiRow) = Zeilen(Line)
                        LumiRow += 1
                        probeNr += 1
                    Else
                        'Modification: Replace after XXX measurement with filler row
                        LumiRows(LumiRow) = Probe(0) & Separator & Probe(1) & Separator & Probe(2) & Separator & Probe(3) & Separator & Probe(4) & Separator & Probe(5) &
                                            Separator & Probe(6) & Separator & probeNr.ToString(CI) & Separator & filler & Separator & Probe(9)

                        LumiRow += 1
                        probeNr += 1
                        LumiRows(LumiRow) = Zeilen(Line)
                        LumiRow += 1
                        probeNr += 1

                    End If

                Next Line

                ' AnzahlZahlen counts every input line and AnzahlRows only the imported ones; each
                ' language text has My.Resources.x6 replaced with one of these counts.
                Dim AnzahlRows As Integer = LumiRows.Length
                Dim sb As New StringBuilder(1000)
                Dim txt As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "DatenGefunden")
                sb.Append(txt.Replace(My.Resources.x6, AnzahlZahlen.ToString(CI)) & vbCrLf)

                If AnzahlZahlen <> AnzahlRows Then
                    txt = MyParent._lang.GetLangVal(My.Resources.frmLumi, "DieLetzten")
                    sb.Append(txt.Replace(My.Resources.x6, AnzahlRows.ToString(CI)) & vbCrLf)
                    txt = MyParent._lang.GetLangVal(My.Resources.frmLumi, "DieLetztenImportieren")
                    sb.Append(txt.Replace(My.Resources.x6, AnzahlRows.ToString(CI)) & vbCrLf)
                Else
                    txt = MyParent._lang.GetLangVal(My.Resources.frmLumi, "AlleImportieren")
                    sb.Append(txt.Replace(My.Resources.x6, AnzahlRows.ToString(CI)) & vbCrLf)
                End If

                ' Values are written only after the user answers Yes.
                Dim Antw As Integer = MyParent.My_Question_YesNo(sb.ToString)
                If Antw = DialogResult.Yes Then

                    LumiZeilenTrennen(IstATP)

                End If

            End If

        Catch ex As Exception
            WriteError("Sub MakeLumiRows, EndRow = " & EndRow.ToString(CI) & ", StartRow = " & StartRow.ToString(CI), ex)
        End Try

    End Sub

    Private Sub LumiZeilenTrennen(IstATP2 As Boolean)

        Try

            Dim TxtKonz As String = String.Empty
            ' Asks GetSeriesCount how many series LumiRows holds; TxtKonz is passed along and
            ' later used in the wrong-method message.
            Dim Serien As Integer = GetSeriesCount(LumiRows.Length, IstATP2, TxtKonz)

            ' An ATP import carries one more series than checkboxes because its first series goes
            ' to RLU_0: 2, 3 and 4 series tick 30, then 15 and 30, then all three, and a single
            ' series stops. A Biotox import maps 1 to 3 series onto the same checkbox sets and
            ' stops at 4. Any other count leaves the checkboxes unchanged and continues.
            If IstATP2 Then
                Select Case Serien

                    Case 1
                        Exit Sub
                    Case 2

                        chkMin5.Checked = False
                        chkMin15.Checked = False
                        chkMin30.Checked = True
                    Case 3

                        chkMin5.Checked = False
                        chkMin15.Checked = True
                        chkMin30.Checked = True
                    Case 4

                        chkMin5.Checked = True
                        chkMin15.Checked = True
                        chkMin30.Checked = True
                End Select
            Else
                Select Case Serien

                    Case 1

                        chkMin5.Checked = False
                        chkMin15.Checked = False
                        chkMin30.Checked = True
                    Case 2

                        chkMin5.Checked = False
                        chkMin15.Checked = True
                        chkMin30.Checked = True
                    Case 3

                        chkMin5.Checked = True
                        chkMin15.Checked = True
                        chkMin30.Checked = True
                    Case 4
                        Exit Sub
                End Select
            End If

            ' Rows per series; the division is floating-point and CInt rounds to the nearest
            ' integer, e.g. 27 rows in 3 series gives 9.
            Dim Anzahl As Integer = CInt(LumiRows.Length / Serien)
            ' More rows per series than lstAnzahl's item count plus 4 ends the import without a
            ' message, and fewer than 4 reports a wrong method naming TxtKonz without " samples".
            If Anzahl > lstAnzahl.Items.Count + 4 Then
                Exit Sub
            Else
                Dim res As Integer = Anzahl - 4
                If res < 0 Then
                    Dim txt As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "WrongMethod")
                    TxtKonz = TxtKonz.Replace(" samples", String.Empty)
                    MyParent.My_Error(txt.Replace(My.Resources.x6, TxtKonz))
                    Exit Sub
                End If

                ' The grid is sized for Anzahl rows, passing 1 for ATP and 0 for Biotox.
                If IstATP2 Then
                    SetGridSettings(Anzahl, 1)
                Else
                    SetGridSettings(Anzahl, 0)
                End If

            End If

            ' Series k occupies LumiRows k*Anzahl through (k+1)*Anzahl - 1, and its n-th line is
            ' written to dtTox row n; field 8 is the reading and field 9 the measurement type.
            For Exposure As Integer = 0 To Serien - 1

                Dim KonzCounter As Integer = 0
                Dim Von As Integer = Exposure * Anzahl
                Dim Bis As Integer = (Exposure + 1) * Anzahl - 1

                For Line As Integer = Von To Bis
                    Dim values() As String = LumiRows(Line).Split(vbTab)

                    If IstATP2 Then
                        Write_RLU_Dataset(Exposure + 1, KonzCounter, values(8))
                    Else
                        Write_BioTox_Dataset(Exposure + 1, KonzCounter, values(8), values(9))
                    End If

                    KonzCounter += 1

                Next Line

            Next Exposure

            ' After the import, every dtTox row gets its Deleted column set to True.
            For Line As Integer = 0 To dtTox.Rows.Count - 1
                dtTox.Rows(Line)(My.Resources.Deleted) = True
            Next Line

        Catch ex As Exception
            WriteError("Sub LumiZeilenTrennen, Anzahl Zeilen = " & LumiRows.Length.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Experiment is the 1-based series number and selects which checked inhibition column receives
    ''' the value.
    ''' </summary>
    Private Sub Write_BioTox_Dataset(Experiment As Integer, RowIndex As Integer, Messwert As String, MType As String)

        Try

            ' The percent sign is stripped before conversion, and readings whose type contains
            ' "Stim" are stored negated, e.g. "12%" with Stim becomes -12.
            Dim Imp As Integer = CInt(Messwert.Replace("%", String.Empty))
            If MType.IndexOf("Stim", System.StringComparison.CurrentCulture) > -1 Then Imp = Imp * -1
            Dim Feld As String = String.Empty
            ' Series 1 goes to the first checked of 5, 15 and 30 minutes, series 2 to the second
            ' checked one, and series 3 always to 30 minutes. Example: with 15 and 30 checked,
            ' series 2 goes to Inhibition_30. If nothing matches, Feld stays empty, the row
            ' indexer throws and the Catch logs it.
            Select Case Experiment
                Case 1

                    If chkMin5.Checked Then
                        Feld = My.Resources.Inhibition_5
                    Else
                        If chkMin15.Checked Then
                            Feld = My.Resources.Inhibition_15
                        Else
                            If chkMin30.Checked Then
                                Feld = My.Resources.Inhibition_30
                            End If
                        End If
                    End If

                Case 2
                    If chkMin5.Checked AndAlso chkMin15.Checked Then Feld = My.Resources.Inhibition_15
                    If chkMin5.Checked AndAlso chkMin30.Checked AndAlso Not chkMin15.Checked Then Feld = My.Resources.Inhibition_30
                    If chkMin15.Checked AndAlso chkMin30.Checked AndAlso Not chkMin5.Checked Then Feld = My.Resources.Inhibition_30
                Case 3
                    Feld = My.Resources.Inhibition_30
            End Select
            dtTox.Rows(RowIndex)(Feld) = Imp
            dtTox.Rows(RowIndex)(Feld) = Imp

        Catch ex As Exception
            WriteError("Sub Write_BioTox_Dataset, Experiment = " & Experiment.ToString(CI) &
                       ",  RowIndex = " & RowIndex.ToString(CI) & ", Messwert= " & Messwert, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Series 1 is always RLU_0, series 2 and 3 go to the first and second checked time column, and
    ''' series 4 to RLU_30. Example: with 5 and 30 checked, series 2 goes to RLU_5 and series 3 to
    ''' RLU_30.
    ''' </summary>
    Private Sub Write_RLU_Dataset(Experiment As Integer, RowIndex As Integer, Messwert As String)

        Try

            Dim Imp As Integer = CInt(Messwert)
            Dim Feld As String = String.Empty
            Select Case Experiment
                Case 1
                    Feld = My.Resources.RLU_0
                Case 2

                    If chkMin5.Checked Then Feld = My.Resources.RLU_5
                    If chkMin15.Checked AndAlso Not chkMin5.Checked Then Feld = My.Resources.RLU_15
                    If chkMin30.Checked AndAlso Not chkMin5.Checked AndAlso Not chkMin15.Checked Then Feld = My.Resources.RLU_30

                Case 3
                    If chkMin5.Checked AndAlso chkMin15.Checked Then Feld = My.Resources.RLU_15
                    If chkMin5.Checked AndAlso chkMin30.Checked AndAlso Not chkMin15.Checked Then Feld = My.Resources.RLU_30
                    If chkMin15.Checked AndAlso chkMin30.Checked AndAlso Not chkMin5.Checked Then Feld = My.Resources.RLU_30

                Case 4
                    Feld = My.Resources.RLU_30
            End Select

            dtTox.Rows(RowIndex)(Feld) = Imp

        Catch ex As Exception
            WriteError("Sub Write_RLU_Dataset, Experiment = " & Experiment.ToString(CI) &
                       ",  RowIndex = " & RowIndex.ToString(CI) & ", Messwert = " & Messwert, ex)

        End Try

    End Sub

#End Region

#Region "nur Hilfsfunktionen"

    ''' <summary>
    ''' The readers in this region convert a dtTox cell to Double; any failure is logged and
    ''' answered with the class value Gamma instead.
    ''' </summary>
    Private Function GetTabGamma(RowIndex As Integer, ColumnName As String) As Double

        Try
            Return CDbl(dtTox.Rows(RowIndex)(ColumnName))
        Catch ex As Exception
            WriteError("Function GetTabGamma, RowIndex = " & RowIndex.ToString(CI) & ", ColumnName = " & ColumnName, ex)
            Return Gamma
        End Try

    End Function

    Private Function GetTabKonz(RowIndex As Integer) As Double

        Try
            Return CDbl(dtTox.Rows(RowIndex)(My.Resources.Dilution))
        Catch ex As Exception
            WriteError("Function GetTabKonz, RowIndex = " & RowIndex.ToString(CI), ex)
            Return Gamma
        End Try

    End Function

    Private Function GetTabEffekt(RowIndex As Integer, ColumnName As String) As Double

        Try
            Return CDbl(dtTox.Rows(RowIndex)(ColumnName))
        Catch ex As Exception
            WriteError("Function GetTabEffekt, RowIndex = " & RowIndex.ToString(CI) & ", ColumnName = " & ColumnName, ex)
            Return Gamma
        End Try

    End Function

    ''' <summary>
    ''' Base-10 logarithm computed as ln(x)/ln(10), e.g. 100 gives 2. Math.Log returns negative
    ''' infinity for zero and NaN for negative values without throwing, so those reach the caller
    ''' rather than the Gamma fallback.
    ''' </summary>
    Private Function GetLogGamma(RowIndex As Integer, ColumnName As String) As Double

        Try
            Dim Num As Double = Math.Log(CDbl(dtTox.Rows(RowIndex)(ColumnName)))
            Dim Log10 As Double = Math.Log(10.0)
            Return Num / Log10
        Catch ex As Exception
            WriteError("Function GetLogGamma, RowIndex = " & RowIndex.ToString(CI) & ", ColumnName = " & ColumnName, ex)
            Return Gamma
        End Try

    End Function

    Private Function GetLogKonz(RowIndex As Integer) As Double

        Try
            Dim Num As Double = Math.Log(CDbl(dtTox.Rows(RowIndex)(My.Resources.Dilution)))
            Dim Log10 As Double = Math.Log(10.0)
            Return Num / Log10
        Catch ex As Exception
            WriteError("Function GetLogKonz, RowIndex = " & RowIndex.ToString(CI), ex)
            Return Gamma
        End Try

    End Function

    Private Function GetLogKonz(Concentration As Double) As Double

        Try
            Dim Num As Double = Math.Log(Concentration)
            Dim Log10 As Double = Math.Log(10.0)
            Return Num / Log10
        Catch ex As Exception
            WriteError("Function GetLogKonz, Concentration = " & Concentration.ToString(CI), ex)
            Return Gamma
        End Try

    End Function

    ''' <summary>
    ''' Dilution as a percentage of InitialValue, e.g. dilution 25 with InitialValue 50 gives 50; a
    ''' zero InitialValue yields infinity or NaN, not the fallback.
    ''' </summary>
    Private Function GetProzentKonz(RowIndex As Integer) As Double

        Try
            Dim Verduennung As Double = CDbl(dtTox.Rows(RowIndex)(My.Resources.Dilution))
            Dim pProz As Double = 100.0 * Verduennung
            Return pProz / InitialValue
        Catch ex As Exception
            WriteError("Function GetProzentKonz, RowIndex = " & RowIndex.ToString(CI), ex)
            Return Gamma
        End Try

    End Function

    ''' <summary>
    ''' Splits the trimmed Status text into single characters, one flag per used time column; an
    ''' empty status yields a single "-".
    ''' </summary>
    Private Function GetCalcFlag(RowIndex As Integer) As String()
        Try
            Dim s As String = dtTox.Rows(RowIndex)(My.Resources.Status).ToString().Trim
            Dim A() As String
            If s.Length = 0 Then
                ReDim A(0)
                A(0) = "-"
                Return A
            Else
                ReDim A(s.Length - 1)
                For i As Integer = 0 To A.GetUpperBound(0)
                    A(i) = s.Substring(i, 1)
                Next
            End If
            Return A
        Catch ex As Exception
            WriteError("Function GetCalcFlag, RowIndex = " & RowIndex.ToString(CI), ex)
            Dim A() As String
            ReDim A(0)
            A(0) = "-"
            Return A
        End Try
    End Function

    ''' <summary>
    ''' Replaces the flag at pos, keeping the first UsedColumns characters, and resets a status
    ''' shorter than UsedColumns to all "-" first. Example: UsedColumns 3, status "+-", Flag "x" at
    ''' pos 1 gives "-x-". UsedColumns must be current and pos below it; otherwise the Catch logs
    ''' the failure.
    ''' </summary>
    Private Sub SetCalcFlag(Flag As String, RowIndex As Integer, pos As Integer)

        Try
            Dim A(UsedColumns - 1) As String
            A.Initialize()
            Dim s As String = dtTox.Rows(RowIndex)(My.Resources.Status).ToString().Trim
            If s.Length < A.Length Then
                For i As Integer = 0 To UsedColumns - 1
                    A(i) = "-"
                Next
            Else
                For i As Integer = 0 To A.GetUpperBound(0)
                    A(i) = s.Substring(i, 1)
                Next
            End If
            A(pos) = Flag
            s = String.Empty
            For i As Integer = 0 To UsedColumns - 1
                s += A(i).Trim
            Next
            dtTox.Rows(RowIndex)(My.Resources.Status) = s
        Catch ex As Exception
            WriteError("Sub SetCalcFlag, RowIndex = " & RowIndex.ToString(CI) & ", pos = " & pos.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' UsedColumns is the number of checked time columns, and therefore the length of each status
    ''' string SetCalcFlag writes.
    ''' </summary>
    Private Sub SetUsedColumns()

        UsedColumns = 0
        If chkMin5.Checked = True Then UsedColumns += 1
        If chkMin15.Checked = True Then UsedColumns += 1
        If chkMin30.Checked = True Then UsedColumns += 1

    End Sub

    Private Function GetDeleteFlag(RowIndex As Integer) As Boolean
        Try
            Return CBool(dtTox.Rows(RowIndex)(My.Resources.Deleted))
        Catch ex As Exception
            WriteError("Function GetDeleteFlag, RowIndex = " & RowIndex.ToString(CI), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a gamma column to its flag index by counting the checked time columns before it.
    ''' Example: with 5 unchecked and 15 and 30 checked, Gamma_15 gives 0 and Gamma_30 gives 1;
    ''' unknown names give 2.
    ''' </summary>
    Private Function GetFlagPosition(ColumnName As String) As Integer

        Select Case ColumnName
            Case My.Resources.Gamma_5
                Return 0
            Case My.Resources.Gamma_15
                If chkMin5.Checked Then
                    Return 1
                Else
                    Return 0
                End If
            Case My.Resources.Gamma_30
                If chkMin5.Checked AndAlso chkMin15.Checked Then
                    Return 2
                ElseIf Not chkMin5.Checked AndAlso Not chkMin15.Checked Then
                    Return 0
                ElseIf chkMin5.Checked AndAlso Not chkMin15.Checked Then
                    Return 1
                ElseIf chkMin15.Checked AndAlso Not chkMin5.Checked Then
                    Return 1
                Else
                    Return 2
                End If
            Case Else
                Return 2
        End Select

    End Function

#End Region

#Region "Bildmalen"

    ''' <summary>
    ''' Each picture box gets a 10-pixel margin on every side, and the factors convert world units
    ''' to pixels. Example: Picture1 at 260 pixels wide gives Breite_1 240 over a range of 120, so a
    ''' factor of 2.
    ''' </summary>
    Private Sub SetImageScale(PicBox As Integer)

        Try

            ClearImage(PicBox)

            ' Box 1 covers x from -10 to 110 and y from -3 to 11; any other box number covers x
            ' from -5 to 55 and y from -30 to 110.
            If PicBox = 1 Then

                Breite_1 = Picture1.Width - 20
                Höhe_1 = Picture1.Height - 20
                Xmin_1 = -10.0
                Xmax_1 = 110.0
                Ymin_1 = -3.0
                Ymax_1 = 11.0
                FaktorX_1 = Breite_1 / (Xmax_1 - Xmin_1)
                FaktorY_1 = Höhe_1 / (Ymax_1 - Ymin_1)

            Else

                Breite_2 = Picture2.Width - 20
                Höhe_2 = Picture2.Height - 20
                Xmin_2 = -5.0
                Xmax_2 = 55.0
                Ymin_2 = -30.0
                Ymax_2 = 110.0
                FaktorX_2 = Breite_2 / (Xmax_2 - Xmin_2)
                FaktorY_2 = Höhe_2 / (Ymax_2 - Ymin_2)

            End If

        Catch ex As Exception
            WriteError("Sub SetImageScale", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a world X to a pixel column by shifting from Xmin, scaling and adding the margin, e.g.
    ''' box 1 with factor 2 maps 0 to 30. After a logged exception the function returns 0, the
    ''' default Single.
    ''' </summary>
    Private Function Xstr(X As Double, PicBox As Integer) As Single
        Dim Y As Double

        Try
            If PicBox = 1 Then
                Y = (X - Xmin_1) * FaktorX_1
                Return CSng(Y + 10)
            Else
                Y = (X - Xmin_2) * FaktorX_2
                Return CSng(Y + 10)
            End If

        Catch ex As Exception
            WriteError("Function Xstr, X = " & X.ToString(CI) & " , F = " & FaktorX_2.ToString(CI) &
                       ", PicBox = " & PicBox.ToString(CI), ex)
        End Try

    End Function

#End Region

End Class
