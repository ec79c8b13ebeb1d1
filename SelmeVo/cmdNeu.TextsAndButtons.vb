' Builds and runs the Lumi-10 biotoxicity form: it sets the localized captions, fills a lookup
' table, builds the result grid and handles the toolbar buttons. The grid is bound to dtTox inside
' dsTox, and InitializeGrid recreates both, so InitializeValues must set AnzahlWerte first. The
' method selected in lstVerfahren steers the form: indexes 1 and 3 show the RLU columns and are
' computed by BerechneLRU, and the others by BerechneInhibition. Indexes 0 and 1 accept dilutions
' from 0 to 50 with a fixed initial value. Most methods wrap their work in Try blocks that log
' through WriteError.
Imports System.Configuration.ConfigurationManager
Imports PF3TesteDLL3
Imports System.Text

Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form

    Implements IMN_Form

    ''' <summary>
    ''' Sets every caption and tooltip from the parent's language table. All lookups share one Try,
    ''' so if one lookup throws, the controls after it keep their previous text.
    ''' </summary>
    Private Sub _SetText()
        Try
            Me.Text = My.Resources.MyName & " - Lumi-10 Biotoxicity"
            chkPrintValues.Text = _
                MyParent._lang.GetLangVal(My.Resources.frmLumi, "chkPrintValues")
            ToolTip1.SetToolTip(cmdClear, _
                MyParent._lang.GetLangVal(My.Resources.frmLumi, "Loeschen"))
            ToolTip1.SetToolTip(cmdBerechnen, _
                MyParent._lang.GetLangVal(My.Resources.frmLumi, "Berechnen"))
            ToolTip1.SetToolTip(cmdPrint, _
                MyParent._lang.GetLangVal(My.Resources.General, "PrintProtocol"))
            ToolTip1.SetToolTip(cmdLesen, _
                MyParent._lang.GetLangVal(My.Resources.frmLumi, "LumiLesen"))
            ToolTip1.SetToolTip(cmdAbbrechen, _
                MyParent._lang.GetLangVal(My.Resources.General, "Abbrechen"))
            ToolTip1.SetToolTip(cmdSave, _
                MyParent._lang.GetLangVal(My.Resources.frmStatistik, "SaveToFile"))
            ToolTip1.SetToolTip(cmdLoad, _
                MyParent._lang.GetLangVal(My.Resources.frmStatistik, "LoadFromFile"))
            ToolTip1.SetToolTip(chkPrintValues, _
                MyParent._lang.GetLangVal(My.Resources.frmLumi, "chkPrintValues2"))
            lstUnit.Text = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, _
                "Einheit")
            lstAnzahl.Text = MyParent._lang.GetLangVal(My.Resources.PrintSM, "Anzahl")
            lstVerfahren.Text = MyParent._lang.GetLangVal(My.Resources.frmLumi, _
                "Methode")
            ' Clears the three result labels so that no earlier result is shown under the new
            ' captions.
            lblErgebnis_1.Text = String.Empty
            lblErgebnis_2.Text = String.Empty
            lblErgebnis_3.Text = String.Empty
            ' These legend labels pair each status symbol used in the grid with its localized
            ' meaning.
            lblMinus.Text = "- : " & MyParent._lang.GetLangVal("frmLumi", "Rejected")
            lblD.Text = "D : " & MyParent._lang.GetLangVal("frmLumi", "Deleted")
            lblOK.Text = "# : " & MyParent._lang.GetLangVal("frmLumi", "UsedIn")
            lblNull.Text = "NUL : " & MyParent._lang.GetLangVal(My.Resources.frmLumi, _
                "Control")
            lblProbe.Text = MyParent._lang.GetLangVal(My.Resources.General, "Probe") _
                                & " : "
            Frame1.Text = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Ergebnis")
            gbEinstellungen.Text = MyParent._lang.GetLangVal(My.Resources.frmLumi, _
                "Settings")
            rbtGamma.Text = "Gamma vs " & MyParent._lang.GetLangVal(My.Resources.frmLumi, _
                "Konzentration")

            rbtHemmung.Text = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Hemmung") _
                & " vs " & MyParent._lang.GetLangVal(My.Resources.frmLumi, "Konzentration")
        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fills TTest for indexes 2 through 35, sets the digit count and derives the row count. It
    ''' must run before InitializeGrid, which reads AnzahlWerte.
    ''' </summary>
    Private Sub InitializeValues()
        Try
            ' Index 0 and index 1 are never assigned here. Indexes 31 to 35 all get the same
            ' value, 2.04, so any lookup above 30 gets that value.
            TTest(2) = 4.303
            TTest(3) = 3.182
            TTest(4) = 2.776
            TTest(5) = 2.517
            TTest(6) = 2.447
            TTest(7) = 2.365
            TTest(8) = 2.306
            TTest(9) = 2.262
            TTest(10) = 2.228
            TTest(11) = 2.204
            TTest(12) = 2.179
            TTest(13) = 2.162
            TTest(14) = 2.145
            TTest(15) = 2.133
            TTest(16) = 2.12
            TTest(17) = 2.111
            TTest(18) = 2.101
            TTest(19) = 2.094
            TTest(20) = 2.086
            TTest(21) = 2.08
            TTest(22) = 2.074
            TTest(23) = 2.069
            TTest(24) = 2.064
            TTest(25) = 2.06
            TTest(26) = 2.056
            TTest(27) = 2.052
            TTest(28) = 2.048
            TTest(29) = 2.045
            TTest(30) = 2.042
            TTest(31) = 2.04
            TTest(32) = 2.04
            TTest(33) = 2.04
            TTest(34) = 2.04
            TTest(35) = 2.04
            NumberOfDigits = 3
            ' The row count is offset by 4 from the list index. Index 0 gives 4 rows, index 2
            ' gives 6 rows, and no selection (-1) gives 3 rows.
            AnzahlWerte = lstAnzahl.SelectedIndex + 4
        Catch ex As Exception
            WriteError("Sub InitializeValues", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Discards any previous data by creating a new DataSet and DataTable, then binds the grid to
    ''' them. cmdClear_Click uses this to reset the form. It then sets captions, formats, widths,
    ''' editability and visibility, in that order.
    ''' </summary>
    Private Sub InitializeGrid()
        Try
            ' AnzahlWerte below 1 leaves the existing table and grid untouched.
            If AnzahlWerte < 1 Then _
                Return
            dsTox = New DataSet() With {.Locale = CI}
            dtTox = New DataTable(My.Resources.Equitox) With {.Locale = CI}
            ' Column types come from type names stored as resources and are resolved through
            ' Type.GetType. The column names are resource strings as well, and later code uses
            ' those same strings to look up the columns.
            dtTox.Columns.Add(My.Resources.Sample, Type.GetType(My.Resources.SysStr))
            dtTox.Columns.Add(My.Resources.Dilution, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Status, Type.GetType(My.Resources.SysStr))
            dtTox.Columns.Add(My.Resources.RLU_0, Type.GetType(My.Resources.SysInt32))
            dtTox.Columns.Add(My.Resources.RLU_5, Type.GetType(My.Resources.SysInt32))
            dtTox.Columns.Add(My.Resources.RLU_15, _
                Type.GetType(My.Resources.SysInt32))
            dtTox.Columns.Add(My.Resources.RLU_30, _
                Type.GetType(My.Resources.SysInt32))
            dtTox.Columns.Add(My.Resources.Inhibition_5, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Inhibition_15, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Inhibition_30, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Gamma_5, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Gamma_15, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Gamma_30, _
                Type.GetType(My.Resources.SysDbl))
            dtTox.Columns.Add(My.Resources.Deleted, _
                Type.GetType(My.Resources.SysBool))
            dsTox.Tables.Add(dtTox)
            ' Creates one row per sample. Column 0 (Sample) is numbered 1 to AnzahlWerte, and all
            ' the other cells stay DBNull until they are read or entered.
            For i As Integer = 1 To AnzahlWerte
                Dim row As DataRow = dtTox.NewRow()
                row(0) = i
                dtTox.Rows.Add(row)
            Next

            Grid1.AllowUserToAddRows = False
            Grid1.AllowUserToDeleteRows = False
            Grid1.AllowUserToOrderColumns = False
            Grid1.AllowUserToResizeColumns = True
            Grid1.AllowUserToResizeRows = True

            ' Binding must come before the column settings below, because the grid creates its
            ' columns from the bound table.
            Grid1.DataSource = dsTox.Tables(My.Resources.Equitox)
            Grid1.Columns(My.Resources.Sample).HeaderText = _
                MyParent._lang.GetLangVal(My.Resources.General, "Probe")
            Grid1.Columns(My.Resources.Status).HeaderText = "S"
            Grid1.Columns(My.Resources.Deleted).HeaderText = "OK"
            Grid1.Columns(My.Resources.RLU_0).HeaderText = "RLU t=0"
            Grid1.Columns(My.Resources.RLU_5).HeaderText = "RLU t=5"
            Grid1.Columns(My.Resources.RLU_15).HeaderText = "RLU t=15"
            Grid1.Columns(My.Resources.RLU_30).HeaderText = "RLU t=30"
            Grid1.Columns(My.Resources.Gamma_5).HeaderText = "G t=5"
            Grid1.Columns(My.Resources.Gamma_15).HeaderText = "G t=15"
            Grid1.Columns(My.Resources.Gamma_30).HeaderText = "G t=30"
            Grid1.Columns(My.Resources.Inhibition_5).HeaderText = "Effect t=5"
            Grid1.Columns(My.Resources.Inhibition_15).HeaderText = "Effect t=15"
            Grid1.Columns(My.Resources.Inhibition_30).HeaderText = "Effect t=30"

            Grid1.Columns(My.Resources.RLU_0).DefaultCellStyle.Format = My.Resources.FK7
            Grid1.Columns(My.Resources.RLU_5).DefaultCellStyle.Format = My.Resources.FK7
            Grid1.Columns(My.Resources.RLU_15).DefaultCellStyle.Format = My.Resources.FK7
            Grid1.Columns(My.Resources.RLU_30).DefaultCellStyle.Format = My.Resources.FK7
            Grid1.Columns(My.Resources.Dilution).DefaultCellStyle.Format = "####0.000"
            Grid1.Columns(My.Resources.Gamma_5).DefaultCellStyle.Format = My.Resources.F40
            Grid1.Columns(My.Resources.Gamma_15).DefaultCellStyle.Format = My.Resources.F40
            Grid1.Columns(My.Resources.Gamma_30).DefaultCellStyle.Format = My.Resources.F40

            Grid1.Columns(My.Resources.Sample).Width = 100
            Grid1.Columns(My.Resources.Dilution).Width = 70
            Grid1.Columns(My.Resources.Status).Width = 40
            Grid1.Columns(My.Resources.Deleted).Width = 45
            Grid1.Columns(My.Resources.RLU_0).Width = 77
            Grid1.Columns(My.Resources.RLU_5).Width = 77
            Grid1.Columns(My.Resources.RLU_15).Width = 77
            Grid1.Columns(My.Resources.RLU_30).Width = 77
            Grid1.Columns(My.Resources.Inhibition_5).Width = 80
            Grid1.Columns(My.Resources.Inhibition_15).Width = 80
            Grid1.Columns(My.Resources.Inhibition_30).Width = 80
            Grid1.Columns(My.Resources.Gamma_5).Width = 65
            Grid1.Columns(My.Resources.Gamma_15).Width = 65
            Grid1.Columns(My.Resources.Gamma_30).Width = 65
            ' Editability and visibility depend on chkSimulation, lstVerfahren and the minute
            ' check boxes, so they are applied only after the columns exist.
            SetGridReadOnly()
            HideGridColumns()
            ' Resets NULLStandards and disables printing, since the new table holds no results
            ' yet.
            NULLStandards = 0
            cmdPrint.Enabled = False

        Catch ex As Exception
            WriteError("Sub InitializeGrid", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the four RLU columns only for methods 1 and 3. The Check*Min calls that follow then
    ''' override the 5, 15 and 30 minute columns by their check boxes, so only RLU t=0 depends on
    ''' the method alone.
    ''' </summary>
    Private Sub HideGridColumns()
        'Nur bei LRU Ansatz
        Try
            If (lstVerfahren.SelectedIndex = 1) _
                OrElse (lstVerfahren.SelectedIndex = 3) _
                Then
                Grid1.Columns(My.Resources.RLU_0).Visible = True
                Grid1.Columns(My.Resources.RLU_5).Visible = True
                Grid1.Columns(My.Resources.RLU_15).Visible = True
                Grid1.Columns(My.Resources.RLU_30).Visible = True
            Else
                Grid1.Columns(My.Resources.RLU_0).Visible = False
                Grid1.Columns(My.Resources.RLU_5).Visible = False
                Grid1.Columns(My.Resources.RLU_15).Visible = False
                Grid1.Columns(My.Resources.RLU_30).Visible = False

            End If
            Check5Min()
            Check15Min()
            Check30Min()
        Catch ex As Exception
            WriteError("Sub HideGridColumns", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stamps Ersteller with the current user and the current date and time, formatted with the
    ''' parent's date and time formats.
    ''' </summary>
    Private Sub SetErsteller()
        With Ersteller
            .Name = MyParent._MNUser.User_Name
            .CreationDate = Format(Date.Now, MyParent.Date_Format)
            .CreationTime = Format(Date.Now, MyParent.Time_Format)
        End With
    End Sub

    ''' <summary>
    ''' When chkMin5 is checked, shows the 5-minute effect and gamma columns, and the RLU t=5 column
    ''' only for methods 1 and 3. When it is unchecked, all three are hidden whatever the method is.
    ''' Check15Min and Check30Min follow the same pattern for their own columns.
    ''' </summary>
    Private Sub Check5Min()
        Try
            If chkMin5.Checked Then
                Grid1.Columns(My.Resources.Inhibition_5).Visible = True
                If (lstVerfahren.SelectedIndex = 1) _
                    OrElse (lstVerfahren.SelectedIndex = 3) _
                    Then Grid1.Columns(My.Resources.RLU_5).Visible = True
                Grid1.Columns(My.Resources.Gamma_5).Visible = True
            Else
                Grid1.Columns(My.Resources.Inhibition_5).Visible = False
                Grid1.Columns(My.Resources.RLU_5).Visible = False
                Grid1.Columns(My.Resources.Gamma_5).Visible = False
            End If
        Catch ex As Exception
            WriteError("Sub Check5Min", ex)
        End Try
    End Sub

    Private Sub Check15Min()
        Try
            If chkMin15.Checked Then
                Grid1.Columns(My.Resources.Inhibition_15).Visible = True
                If (lstVerfahren.SelectedIndex = 1) _
                    OrElse (lstVerfahren.SelectedIndex = 3) _
                    Then Grid1.Columns(My.Resources.RLU_15).Visible = True
                Grid1.Columns(My.Resources.Gamma_15).Visible = True
            Else
                Grid1.Columns(My.Resources.Inhibition_15).Visible = False
                Grid1.Columns(My.Resources.RLU_15).Visible = False
                Grid1.Columns(My.Resources.Gamma_15).Visible = False
            End If
        Catch ex As Exception
            WriteError("Sub Check15Min", ex)
        End Try
    End Sub

    Private Sub Check30Min()
        Try
            If chkMin30.Checked Then
                Grid1.Columns(My.Resources.Inhibition_30).Visible = True
                If (lstVerfahren.SelectedIndex = 1) _
                    OrElse (lstVerfahren.SelectedIndex = 3) _
                    Then Grid1.Columns(My.Resources.RLU_30).Visible = True
                Grid1.Columns(My.Resources.Gamma_30).Visible = True
            Else
                Grid1.Columns(My.Resources.Inhibition_30).Visible = False
                Grid1.Columns(My.Resources.RLU_30).Visible = False
                Grid1.Columns(My.Resources.Gamma_30).Visible = False
            End If
        Catch ex As Exception
            WriteError("Sub Check30Min", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Normally only Sample, Dilution and the OK (Deleted) column are editable.
    ''' </summary>
    Private Sub SetGridReadOnly()
        Try
            Grid1.Columns(My.Resources.Sample).ReadOnly = False
            Grid1.Columns(My.Resources.Dilution).ReadOnly = False
            Grid1.Columns(My.Resources.Status).ReadOnly = True
            Grid1.Columns(My.Resources.RLU_0).ReadOnly = True
            Grid1.Columns(My.Resources.RLU_5).ReadOnly = True
            Grid1.Columns(My.Resources.RLU_15).ReadOnly = True
            Grid1.Columns(My.Resources.RLU_30).ReadOnly = True
            Grid1.Columns(My.Resources.Inhibition_5).ReadOnly = True
            Grid1.Columns(My.Resources.Inhibition_15).ReadOnly = True
            Grid1.Columns(My.Resources.Inhibition_30).ReadOnly = True
            Grid1.Columns(My.Resources.Gamma_5).ReadOnly = True
            Grid1.Columns(My.Resources.Gamma_15).ReadOnly = True
            Grid1.Columns(My.Resources.Gamma_30).ReadOnly = True
            Grid1.Columns(My.Resources.Deleted).ReadOnly = False
            ' In simulation mode the RLU and effect columns also become editable so values can be
            ' typed in. The gamma columns stay read-only in every mode.
            If chkSimulation.Checked Then
                Grid1.Columns(My.Resources.RLU_0).ReadOnly = False
                Grid1.Columns(My.Resources.RLU_5).ReadOnly = False
                Grid1.Columns(My.Resources.RLU_15).ReadOnly = False
                Grid1.Columns(My.Resources.RLU_30).ReadOnly = False
                Grid1.Columns(My.Resources.Inhibition_5).ReadOnly = False
                Grid1.Columns(My.Resources.Inhibition_15).ReadOnly = False
                Grid1.Columns(My.Resources.Inhibition_30).ReadOnly = False
            End If

        Catch ex As Exception
            WriteError("Sub SetGridReadOnly", ex)
        End Try
    End Sub

#Region "Kopfzeile-Button"

    ''' <summary>
    ''' Only sets the parent's Break flag. The button is visible only while cmdLesen_Click is
    ''' reading from the instrument.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbbrechen.Click
        MyParent.Break = True
    End Sub

#End Region

    ''' <summary>
    ''' Reads the instrument memory through the parent's communication object and hands the answer
    ''' to LumiTrennen. A method must be selected first; otherwise the list is marked red and
    ''' nothing is read.
    ''' </summary>
    Private Sub cmdLesen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLesen.Click
        Try
            If Me.IsDisposed OrElse MyParent Is Nothing Then _
                Return
            If lstVerfahren.SelectedIndex < 0 Then
                MyParent.SetControlRed(lstVerfahren, String.Empty)
                Return
            End If
            ' Disables the read button during the transfer so the handler cannot start a second
            ' read, and shows the cancel button for that time.
            cmdLesen.Enabled = False
            Dim strAnswer As StringBuilder
            cmdAbbrechen.Visible = True
            strAnswer = New StringBuilder(10000)
            ' Registers this form with the communication object for the duration of the read. The
            ' reset after the Try block clears that reference even when the read threw.
            MyParent._Com1.Set_My_Parent_Form = Me
            strAnswer.Append(MyParent._Com1.GetLinusMem())
            ' Answers of 15 characters or fewer are ignored and not parsed.
            If strAnswer.Length > 15 Then _
                LumiTrennen(strAnswer.ToString())
            cmdAbbrechen.Visible = False
            cmdLesen.Enabled = True
        Catch ex As Exception
            WriteError("Sub cmdLesen_Click", ex)
        End Try
        If Not MyParent Is Nothing Then _
            MyParent._Com1.Set_My_Parent_Form = Nothing
    End Sub


    Private Sub cmdClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClear.Click
        InitializeGrid()
    End Sub

#Region "Calculate & Chart"
    ''' <summary>
    ''' Checks the inputs in a fixed order and stops at the first failure. That order is: method
    ''' selected, table present, every dilution filled and in range, sample name, LOT, then the
    ''' initial value. After that it dispatches to the LRU or the inhibition calculation.
    ''' </summary>
    Private Sub cmdBerechnen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBerechnen.Click
        Try
            If lstVerfahren.SelectedIndex = -1 Then
                Return
            End If
            If dtTox Is Nothing Then _
                Return
            ' Val reads only a dot as the decimal separator and stops at the first character it
            ' cannot use. For example, "1,5" would give 1, while the replaced "1.5" gives 1.5.
            txtInitial.Text = txtInitial.Text.Replace(",", ".").Trim
            InitialValue = Val(txtInitial.Text)
            ' The dilution methods (0 and 1) hide the initial value: their dilution already is the
            ' share of the sample in percent.
            If lstVerfahren.SelectedIndex < 2 Then InitialValue = 100

            If dtTox Is Nothing Then
                Return
            End If
            If dtTox.Rows.Count < 1 Then
                Return
            End If
            Dim i As Integer
            ' -99 marks that no faulty row was found. The row number reported to the user is the
            ' zero-based table index, so the first grid row shows as "Row = 0".
            Dim iRow As Integer = -99
            For i = 0 To dtTox.Rows.Count - 1
                If dtTox.Rows(i)(My.Resources.Dilution) Is DBNull.Value Then
                    iRow = i
                    Exit For
                End If
            Next i
            Dim strLog As String
            If iRow > -99 Then
                strLog = String.Concat(MyParent._lang.GetLangVal(My.Resources.frmLumi, "NoConcentrationValues"), _
                                       vbNewLine, vbNewLine, " Row = ", _
                                       iRow.ToString(CI))
                MyParent.My_Error(strLog)
                Return
            End If
            ' check values ok
            iRow = -99
            For i = 0 To dtTox.Rows.Count - 1
                ' CDbl is reached only after the loop above has rejected DBNull dilutions, so
                ' every cell here holds a value.
                Dim d As Double = CDbl(dtTox.Rows(i)(My.Resources.Dilution))

                ' Methods 2 and 3 accept 0 to 10000. Methods 0 and 1 accept only 0 to 50. For
                ' example, a dilution of 80 passes for method 2 but stops method 0 at that row.
                If (lstVerfahren.SelectedIndex > 1) Then
                    If d < 0 OrElse d > 10000 Then
                        iRow = i
                        Exit For
                    End If
                Else
                    If d > 50 OrElse d < 0 Then
                        iRow = i
                        Exit For
                    End If
                End If
            Next i
            If iRow > -99 Then
                strLog = String.Concat(MyParent._lang.GetLangVal(My.Resources.frmLumi, "NoConcentrationValues"), _
                                       vbNewLine, vbNewLine, " Row = ", _
                                       iRow.ToString(CI))
                MyParent.My_Error(strLog)
                Return
            End If

            ' Missing Value Check
            If txtProbe.Text.Trim = String.Empty Then
                MyParent.SetControlRed(txtProbe, String.Empty, False)
                Return
            End If
            If txtLOT.Text.Trim = String.Empty Then
                MyParent.SetControlRed(txtLOT, String.Empty, False)
                Return
            End If
            ' The initial value is required only when a unit is selected and the field is visible.
            ' Methods 0 and 1 have already set it to 100, which passes this check.
            If (lstUnit.SelectedIndex > -1) AndAlso (InitialValue <= 0) _
                AndAlso txtInitial.Visible Then
                MyParent.SetControlRed(txtInitial, String.Empty, False)
                Return
            End If

            ' Methods 1 and 3 are the RLU-based ones, matching the columns shown by
            ' HideGridColumns. LRUCounter is reset to 0 before every LRU calculation.
            If lstVerfahren.SelectedIndex = 1 OrElse lstVerfahren.SelectedIndex = 3 Then
                LRUCounter = 0
                BerechneLRU()
            Else
                BerechneInhibition()
            End If
        Catch ex As Exception
            WriteError("Sub cmdBerechnen_Click", ex)
        End Try
    End Sub
#End Region

#Region "Print"
    ''' <summary>
    ''' Holding Ctrl while clicking opens a print preview; otherwise the print dialog opens. If the
    ''' dialog returns Cancel, nothing is printed. In both cases the document is then printed with
    ''' PrintDocument1.Print, so the preview path also prints once it is closed without Cancel.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Try
            Dim result As DialogResult
            If (Control.ModifierKeys = Keys.Control) Then
                DoPrint = True
                Using printPreviewDialog1 As New PrintPreviewDialog()
                    printPreviewDialog1.Document = PrintDocument1
                    result = printPreviewDialog1.ShowDialog()
                    If result = System.Windows.Forms.DialogResult.Cancel Then
                        Return
                    End If
                End Using
            Else
                DoPrint = True
                Using printDialog1 As New PrintDialog()
                    printDialog1.Document = PrintDocument1
                    result = printDialog1.ShowDialog()
                    If result = System.Windows.Forms.DialogResult.Cancel Then
                        Return
                    End If
                End Using
            End If
            ' Seite is reset to 0 before each Print call, so every print run starts from the same
            ' value.
            Seite = 0
            PrintDocument1.Print()
        Catch ex As Exception
            WriteError("Sub cmdPrint_Click", ex)
        End Try
    End Sub

#End Region

    Private Sub cmdBeenden_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBeenden.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The load and save buttons only delegate to LoadMeasurement and SaveMeasurement. Any error
    ''' handling has to happen inside those methods.
    ''' </summary>
    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoad.Click
        LoadMeasurement()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        SaveMeasurement()
    End Sub
End Class
