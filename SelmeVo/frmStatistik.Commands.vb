' Drives a calibration-table form that collects pairs of measured values, fits a regression to
' them and hands the resulting factors on, either to a save-method dialog or to an XML file, or
' sends them to the printer. Values reach the grid in one of three ways: from a connected
' photometer in cmdMessen_Click, from the fixed sample sets in Fill_DIN_Values and
' lblNewCuvette_Click, or by typing. NeuBerechnen then computes the fit. The flags IsCalculated,
' TableIsFilled, IstAbbruch and MyParent.Break are shared across the handlers and fix their order.
' Saving is refused until a measurement run sets IsCalculated, and a cancel sets Break, which
' cmdMessen_Click checks once the measuring call returns. Löschen resets all of this state
' together.
Imports PF3TesteFramework2DLL.clsPF12P
Imports System.Xml
Imports System.IO


Imports Microsoft.Office.Interop

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Events"
    Private Sub cmdBeenden_Click(sender As System.Object, e As System.EventArgs) Handles cmdBeenden.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks for confirmation before clearing, because Anzeigen is passed as True.
    ''' </summary>
    Private Sub cmdLöschen_Click(sender As System.Object, e As System.EventArgs) Handles cmdLöschen.Click
        Löschen(True)
    End Sub


    ''' <summary>
    ''' Returns True only when the grid and all state were reset. It returns False when the user
    ''' declines, when the first row is already empty (unless a cancel set IstAbbruch) or when
    ''' clearing the grid throws.
    ''' </summary>
    Private Function Löschen(Anzeigen As Boolean) As Boolean
        'Alle Werte in der Tabelle löschen, zurücksetzen

        If IstAbbruch = False Then
            ' The first row counts as "filled" if either its column 1 or its column 2 has text. An
            ' empty first row means there is nothing to clear, so the method returns early.
            If Grid1.Rows(0).Cells(1).Value.ToString <> String.Empty OrElse Grid1.Rows(0).Cells(2).Value.ToString <> String.Empty Then
                If Anzeigen = True Then
                    Dim MyResult As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Daten Loeschen"))
                    If MyResult = DialogResult.No Then
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        End If

        ' The inner Try returns False if a grid cell cannot be written, and it does so before any
        ' of the state flags below are reset.
        Try
            Try
                Grid1.Columns(1).ReadOnly = False
                Grid1.Columns(2).ReadOnly = False

                Grid1.Columns(3).ReadOnly = False ' *20150605

                Grid1.Columns(4).ReadOnly = False

                Grid1.Rows(0).Cells(2).Value = String.Empty

                Grid1.Select()
                Grid1.Rows(0).Cells(2).Selected = True
                cmdMessen.Enabled = False
                dt.Columns(1).ReadOnly = False
                Dim r As Integer
                ' The visible row count is lstAnzahl.SelectedIndex + 5. For example, index 5
                ' clears rows 0 to 9, which are the ten rows Fill_DIN_Values fills.
                For r = 0 To lstAnzahl.SelectedIndex + 4
                    Grid1.Rows(r).Cells(1).Value = String.Empty
                    Grid1.Rows(r).Cells(2).Value = String.Empty
                    Grid1.Rows(r).Cells(3).Value = True
                    Grid1.Rows(r).Cells(4).Value = 1
                Next r

                ' SetTableWriteMode makes column 3 editable, so the next line but one sets column
                ' 3 back to read-only. Swapping these two steps would leave column 3 editable
                ' after a clear.
                SetTableWriteMode() ' *20150605
                Grid1.Rows(0).Cells(2).Selected = True
                Grid1.Columns(3).ReadOnly = True ' *20150605
            Catch ex As Exception
                Return False
            End Try

            TableIsFilled = False
            TableIsFixed = False
            FirstValue = -99999
            SecondValue = -99999
            IsCalculated = False
            Seite = 0

            ClearImage()
            Application.UseWaitCursor = False
            ' Setting Break makes any measurement still in progress stop at its Break check in
            ' cmdMessen_Click.
            MyParent.Break = True
            Application.UseWaitCursor = False
            optWater.Enabled = True
            optBlind.Enabled = True
            lstAnzahl.Enabled = True
            lstKüvette.Enabled = True
            lstWellenlänge.Enabled = True
            cmdAbbrechen.Enabled = False
            If Grid1.Enabled = False Then
                Grid1.CausesValidation = True
                Grid1.Enabled = True
            End If
            ClearLabels()
            txtBemerkung.Text = String.Empty
            txtMethodenname.Text = String.Empty
            Return True
        Catch ex As Exception
            WriteError("Sub Löschen", ex)
            Return False
        End Try
    End Function


    Private Sub cmdSuchen_Click(sender As System.Object, e As System.EventArgs) Handles cmdSuchen.Click
        'Look for the connected Photometer
        'if a PF3 is found, set the values list

        Try
            ' The search button stays disabled after a successful PF3 search and is re-enabled
            ' only when no PF3 was found.
            cmdSuchen.Enabled = False
            Application.UseWaitCursor = True
            MyParent.LookForPhotometer(Me.Name, frmDataexport.enumPhotometer.NotInitialized, Nothing)

            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                FillWavelengthList()
                ' With a PF3 the cuvette choice is fixed at index 1 and locked. For other devices
                ' it is cleared and left for the user to pick.
                lstKüvette.SelectedIndex = 1
                lstKüvette.Enabled = False
            Else
                cmdSuchen.Enabled = True
                lstKüvette.SelectedIndex = -1
                lstKüvette.Enabled = True
            End If

            ' ReadUnits runs whatever the search found, including when no device answered.
            ReadUnits()

        Catch ex As Exception
            WriteError("Sub cmdSuchen_Click", ex)
        End Try
        Application.UseWaitCursor = False
    End Sub

    Private Sub cmdSpeichern_Click(sender As System.Object, e As System.EventArgs) Handles cmdSpeichern.Click

        Try
            ' Saving needs a completed calculation, a wavelength and a method name. Each missing
            ' item plays a sound and returns, focusing the relevant control where there is one.
            If IsCalculated = False Then
                System.Media.SystemSounds.Hand.Play()
                Exit Sub
            End If

            If lstWellenlänge.Text.Trim = String.Empty Then
                System.Media.SystemSounds.Hand.Play()
                lstWellenlänge.Focus()
                Exit Sub
            End If

            If txtMethodenname.Text.Trim = String.Empty Then
                System.Media.SystemSounds.Hand.Play()
                txtMethodenname.Focus()
                Exit Sub
            End If

            Dim Factors(4) As Single
            Dim MessVon As Double
            Dim MessBis As Double

            Using F As New frmSaveMethod
                With F
                    .Set_My_Parent_Form = Me
                    .Set_My_Parent = MyParent
                    .TopMost = True
                    Dim i As Integer
                    For i = 0 To 4
                        ' Takes the five factors of the regression chosen in lstReg and rounds
                        ' them to 4 decimals. CheckFactors then cuts the decimals further for
                        ' large values.
                        Factors(i) = CSng(FFaktor(lstReg.SelectedIndex)(i))
                        Factors(i) = System.Math.Round((Factors(i)), 4)
                    Next
                    Call CheckFactors(Factors)

                    If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                        .Set_PF12P = MyParent._Com1.MyPF12P
                    Else

                        .Set_PF3 = MyParent._Com1.MyPF3

                        ' Only the first three wavelength entries map to an LED value (1, 2 or 4).
                        ' Any other index leaves SetLED unassigned.
                        Select Case lstWellenlänge.SelectedIndex
                            Case 0
                                .SetLED = 1
                            Case 1
                                .SetLED = 2
                            Case 2
                                .SetLED = 4
                        End Select

                        ' Takes the fifth character of the serial number and subtracts 64 from its
                        ' character code, so "A" gives 1 and "C" gives 3.
                        Dim i1 As String = MyParent._Com1.MyPF3.SerialNumber.Substring(4, 1)
                        Dim i2 As Integer = AscW(i1)
                        i2 = i2 - 64
                        .SetBlock = i2

                    End If

                    .SetFactors = Factors
                    .lblKV.Text = "14 mm"
                    .txtTitel.Text = txtMethodenname.Text
                    .lblWL.Text = lstWellenlänge.Text
                    .lblEinheit.Text = lstEinheit.Text
                    .lblF0.Text = "F0 = " & Factors(0)
                    .lblF1.Text = "F1 = " & Factors(1)
                    .lblF2.Text = "F2 = " & Factors(2)
                    .lblF3.Text = "F3 = " & Factors(3)
                    .lblF4.Text = "F4 = " & Factors(4)

                    .lstDezimalen.SelectedIndex = 1

                    ' Val only reads a dot as the decimal separator, so commas are replaced first.
                    ' For example, "1,5" becomes 1.5, whereas unreplaced it would stop at 1. The
                    ' range runs from the first grid row to the last grid row.
                    Dim tst As String = Grid1.Rows(0).Cells(2).Value.ToString
                    tst = tst.Replace(",", ".")
                    MessVon = Val(tst)

                    tst = Grid1.Rows(Grid1.Rows.Count - 1).Cells(2).Value.ToString
                    tst = tst.Replace(",", ".")
                    MessBis = Val(tst)

                    .txtVon.Text = MessVon.ToString(CI).Trim
                    .txtBis.Text = MessBis.ToString(CI).Trim

                    .StartPosition = FormStartPosition.CenterScreen
                    .ShowDialog()
                End With
            End Using

        Catch ex As Exception
            WriteError("cmdSpeichern_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The three tests cascade, so the strictest rounding wins. A value above 99999 in magnitude
    ''' keeps 1 decimal, above 9999 keeps 2, and above 999 keeps 3. Smaller values keep the 4
    ''' decimals set by the caller. For example, 12345.6789 becomes 12345.68, and exactly 999 is
    ''' left unchanged.
    ''' </summary>
    Private Sub CheckFactors(ByRef Factors() As Single)
        Try
            Dim i As Integer
            For i = 0 To Factors.GetUpperBound(0)
                If Factors(i) > 99999 Or Factors(i) < -99999 Then
                    Factors(i) = Math.Round(Factors(i), 1)
                End If

                If Factors(i) > 9999 Or Factors(i) < -9999 Then
                    Factors(i) = Math.Round(Factors(i), 2)
                End If

                If Factors(i) > 999 Or Factors(i) < -999 Then
                    Factors(i) = Math.Round(Factors(i), 3)
                End If
            Next
        Catch ex As Exception
            WriteError("Sub CheckFactors", ex)
        End Try
    End Sub

    Private Sub cmdMessen_Click(sender As System.Object, e As System.EventArgs) Handles cmdMessen.Click
        'Messwerte einlesen und Regressionsfunktion berechnen

        Dim Readed As Boolean = False
        Dim counter As Integer = 0

        ' Validates the inputs in order: method name, wavelength text, the "XXX" marker set by
        ' lstWellenlänge_TextChanged, then the selections in the wavelength, unit, regression and
        ' cuvette lists. Each failure stops with its own message.
        If txtMethodenname.Text.Trim = String.Empty Then
            System.Media.SystemSounds.Exclamation.Play()
            MyParent.SetControlRed(txtMethodenname, String.Empty, False)
            txtMethodenname.Focus()
            Exit Sub
        End If

        'only measure if one of the known Wavelengths is selected. Else print an error message and request to enter a known wavelength value
        If lstWellenlänge.Text = String.Empty Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongWL1"))
            Exit Sub
        End If

        If lstWellenlänge.Text = "XXX" Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongWL2"))
            Exit Sub
        End If


        If lstWellenlänge.SelectedIndex < 0 Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongWL1"))
            lstWellenlänge.Focus()
            Exit Sub
        End If

        If lstEinheit.SelectedIndex < 0 Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongUnit"))
            lstEinheit.Focus()
            Exit Sub
        End If

        If lstReg.SelectedIndex < 0 Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongRegression"))
            lstReg.Focus()
            Exit Sub
        End If

        If lstKüvette.SelectedIndex < 0 Then
            frmDataexport.StopMeasurement()
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "WrongCell"))
            lstKüvette.Focus()
            Exit Sub
        End If

        ' Reads from the device only when the first row is empty. Otherwise the typed table is
        ' used if IsTableComplete accepts it.
        If IsFirstRowEmpty() = True Then
            MyParent.StartMeasurement()

            Try
                ' Cuvette index 3 is accepted only for the D500.
                If lstKüvette.SelectedIndex = 3 AndAlso MyParent._Photometer.PhotometerType <> frmDataexport.enumPhotometer.D500 Then ' *20160221 
                    frmDataexport.StopMeasurement()
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "No40mm"))
                    Exit Sub
                End If

                ' X holds the selected row and Y the selected column. With nothing selected,
                ' SelectedCells(0) throws, and the Catch stops the measurement.
                Dim _test As New Point ' *20150520
                MyParent.Out_Of_Range = False
                _test.X = Grid1.SelectedCells(0).RowIndex ' *20150520
                _test.Y = Grid1.SelectedCells(0).ColumnIndex ' *20150520

                Grid1.CausesValidation = True
                ' Moves the current cell to a different row while CausesValidation is on, so a
                ' cell still being edited is committed and validated before measuring starts.
                If _test.X = 0 Then ' *20150520
                    Grid1.CurrentCell = Grid1.Rows(1).Cells(2)
                Else
                    Grid1.CurrentCell = Grid1.Rows(0).Cells(2)
                End If


                Grid1.CausesValidation = False
            Catch ex As Exception
                Grid1.CausesValidation = False

                frmDataexport.StopMeasurement()


                Exit Sub
            End Try

            'Check values on measurement index 5: if the value is 0,Water or Blind, do not allow measuring this value
            If CheckValues() = False Then
                frmDataexport.StopMeasurement()
                Exit Sub
            End If

            Try
                IstAbbruch = False
                MyParent._Com1.Reset()
                ClearLabels()
                lblR2.ForeColor = Color.Black
                ' Colours the R² label from K(0) as it stands before this run. A magnitude of 0.9
                ' or less is red, up to 0.97 is orange, and 0.97 or more is dark green. For
                ' example, 0.95 shows orange.
                If Math.Abs(K(0)) <= 0.9 Then lblR2.ForeColor = Color.Red
                If Math.Abs(K(0)) > 0.9 AndAlso Math.Abs(K(0)) < 0.97 Then lblR2.ForeColor = Color.Orange
                If Math.Abs(K(0)) >= 0.97 Then lblR2.ForeColor = Color.DarkGreen
                optWater.Enabled = False
                optBlind.Enabled = False
                cmdMessen.Enabled = False
                cmdAbbrechen.Enabled = True
                cmdDrucken.Enabled = False
                Dim Red As String = String.Empty
                Application.UseWaitCursor = True

                ' If the port status is not OK, the controls disabled just above are re-enabled
                ' before exiting.
                If MyParent._Com1.Status = False Then
                    frmDataexport.StopMeasurement()
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError"))
                    optWater.Enabled = True
                    optBlind.Enabled = True
                    cmdMessen.Enabled = True
                    cmdAbbrechen.Enabled = False
                    cmdDrucken.Enabled = True
                    Exit Sub
                End If
                MyParent.MN_Message.Hide()
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 OrElse MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    If MeasureNewPhotometer(counter) Then
                        cmdSpeichern.Enabled = True
                    End If
                Else
                    If MeasurePhotometer(counter, Red) Then ' Wird von den Tests verwendet
                        cmdSpeichern.Enabled = False
                    End If
                End If

                Grid1.ClearSelection()

                ' A cancel during measurement clears the table through cmdLöschen_Click. Because
                ' cmdAbbrechen_Click set IstAbbruch, no confirmation is asked.
                If MyParent.Break = True Then
                    ClearVariables()
                    cmdLöschen_Click(sender, e)
                    optWater.Enabled = True
                    optBlind.Enabled = True
                    cmdMessen.Enabled = True
                    cmdAbbrechen.Enabled = False
                    cmdDrucken.Enabled = True
                    Exit Sub
                End If
                Readed = True

            Catch ex As Exception
                WriteError("Sub cmdMessen_Click (I)", ex)
                StopMeasurement()
            End Try

        Else
            ' In this branch counter stays 0, so the row recolouring below affects no rows.
            If IsTableComplete() = True Then Readed = True
        End If

        Try
            If Readed = True Then
                ' The regression list is always reset to its first entry before recalculating.
                lstReg.SelectedIndex = 0
                NeuBerechnen()

                ' An "Err" status stops here before IsCalculated is set, so saving stays
                ' blocked.
                If RegRechner.Status.IndexOf("ERR", StringComparison.OrdinalIgnoreCase) > -1 Then
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "RegRechner.rminante"))
                    optWater.Enabled = True
                    optBlind.Enabled = True
                    cmdMessen.Enabled = True
                    cmdAbbrechen.Enabled = False
                    cmdDrucken.Enabled = True
                    Exit Sub
                End If

                IsCalculated = True
                If optBlind.Checked = True Then lblF0.Text = "F0 = 0"
                optWater.Enabled = True
                optBlind.Enabled = True
                cmdAbbrechen.Enabled = False
                cmdDrucken.Enabled = True
                cmdSaveToFile.Enabled = True

                ' Resets the background of the first counter rows of column 1, which the measuring
                ' call sets.
                For i As Integer = 0 To counter - 1
                    Grid1.Rows(i).Cells(1).Style.BackColor = Color.White
                Next

                SetErsteller()
                MyParent.EndMeasurement()
            End If
        Catch ex As Exception
            WriteError("Sub cmdMessen_Click (II)", ex)
            StopMeasurement()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the idle state of the buttons and then calls the shared StopMeasurement of
    ''' frmDataexport.
    ''' </summary>
    Private Sub StopMeasurement()
        optWater.Enabled = True
        optBlind.Enabled = True
        cmdMessen.Enabled = True
        cmdAbbrechen.Enabled = False
        cmdDrucken.Enabled = True
        frmDataexport.StopMeasurement()
    End Sub

    ''' <summary>
    ''' Fills five rows with a fixed sample set and recalculates. It leaves lstAnzahl and the table
    ''' flags untouched.
    ''' </summary>
    Private Sub lblNewCuvette_Click(sender As Object, e As EventArgs) Handles lblNewCuvette.Click ' *20150605
        Grid1.Rows(0).Cells(1).Value = "0.120"
        Grid1.Rows(1).Cells(1).Value = "0.240"
        Grid1.Rows(2).Cells(1).Value = "0.440"
        Grid1.Rows(3).Cells(1).Value = "0.880"
        Grid1.Rows(4).Cells(1).Value = "1.100"
        Grid1.Rows(0).Cells(2).Value = "4300"
        Grid1.Rows(1).Cells(2).Value = "9000"
        Grid1.Rows(2).Cells(2).Value = "14000"
        Grid1.Rows(3).Cells(2).Value = "23000"
        Grid1.Rows(4).Cells(2).Value = "39000"

        NeuBerechnen()
    End Sub

    Private Sub chkSimulation_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSimulation.CheckedChanged
        Try
            ' Ignores changes made before the form is activated.
            If IsActivated = False Then Exit Sub
            If chkSimulation.Checked = True Then
                cmdDIN.Visible = True
                chkSimulation.ForeColor = Drawing.Color.Red
                chkSimulation.Font = New Font(My.Resources.Arial, 10, FontStyle.Bold)
            Else
                cmdDIN.Visible = False
                chkSimulation.ForeColor = Drawing.Color.Black
                chkSimulation.Font = New Font(My.Resources.Arial, 10, FontStyle.Regular)
                ' Leaving simulation clears the table without asking, since Anzeigen is False.
                Call Löschen(False)
            End If

            SetTableWriteMode()
        Catch ex As Exception
            WriteError("Sub chkSimulation_CheckedChanged, chkSimulation_Checked = " & chkSimulation.Checked.ToString, ex)
        End Try
    End Sub

    Private Sub cmdDIN_Click(sender As System.Object, e As System.EventArgs) Handles cmdDIN.Click
        ' ModifierKeys is compared for equality, so Control switches to the second value set only
        ' when it is pressed with no other modifier.
        If System.Windows.Forms.Control.ModifierKeys = Keys.Control OrElse System.Windows.Forms.Control.ModifierKeys = Keys.ControlKey Then
            Call Fill_DIN_Values(True)
        Else
            Call Fill_DIN_Values(False)
        End If
    End Sub

    ''' <summary>
    ''' Writes one of two fixed ten-value series into column 1 of the data table and writes 0.05 ×
    ''' (row + 1) into column 2, giving 0.05 up to 0.50. Both columns are then locked and the
    ''' regression is recalculated.
    ''' </summary>
    Private Sub Fill_DIN_Values(ByVal UseAsAbsorption As Boolean)
        Try
            '0.306 0.352 0.371 0.428 0.506 0.551 0.57 0.621 0.716 0.718
            Dim no As Integer = 0
            Dim Methodenname As String = "DIN 32645:2008"
            Dim Bemerkung As String = " " & Methodenname & "-11, p.21" & vbNewLine & "'9.2.2 Kalibriergeradenmethode (Messwerte)'"
            txtMethodenname.Text = Methodenname
            If UseAsAbsorption = True Then ' *20180410
                no = 1
                IsDINMethod = 2 ' Set this value, to read the DIN factors from Table not from SaveMethod
                txtBemerkung.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "InAnlehnung") & Bemerkung & " ( x 0.001)"
            Else
                txtBemerkung.Text = MyParent._lang.GetLangVal("frmFarbe", "CIE According") & Bemerkung
                IsDINMethod = 1
            End If

            ' A jagged array with two series of ten values each. The variable no picks series 0 or
            ' series 1.
            Dim MessungWerte()() As Double
            ReDim MessungWerte(1)
            ReDim MessungWerte(0)(9)
            ReDim MessungWerte(1)(9)

            MessungWerte(0)(0) = 3060
            MessungWerte(0)(1) = 3522
            MessungWerte(0)(2) = 3707
            MessungWerte(0)(3) = 4280
            MessungWerte(0)(4) = 5058
            MessungWerte(0)(5) = 5510
            MessungWerte(0)(6) = 5703
            MessungWerte(0)(7) = 6205
            MessungWerte(0)(8) = 7156
            MessungWerte(0)(9) = 7178

            MessungWerte(1)(0) = 0.306
            MessungWerte(1)(1) = 0.352
            MessungWerte(1)(2) = 0.371
            MessungWerte(1)(3) = 0.428
            MessungWerte(1)(4) = 0.506
            MessungWerte(1)(5) = 0.551
            MessungWerte(1)(6) = 0.57
            MessungWerte(1)(7) = 0.621
            MessungWerte(1)(8) = 0.716
            MessungWerte(1)(9) = 0.718

            lstAlpha.SelectedIndex = 2
            ' Index 5 selects ten rows, which matches the loop over rows 0 to 9 below.
            lstAnzahl.SelectedIndex = 5
            lstReg.SelectedIndex = 0


            Dim r As Integer
            For r = 0 To 9
                dt.Rows(r).Item(1) = MessungWerte(no)(r)
                dt.Rows(r).Item(2) = 0.05 * (r + 1)
            Next
            ' Accepting the changes marks the filled rows as unchanged in the DataTable.
            dt.AcceptChanges()
            Grid1.Columns(1).ReadOnly = True
            Grid1.Columns(2).ReadOnly = True
            Grid1.Refresh()
            LoadIsReady = True
            TableIsFilled = True
            NeuBerechnen()
        Catch ex As Exception
            WriteError("Sub Fill_DIN_Values, UseAsAbsorption = " & UseAsAbsorption.ToString(CI), ex)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Column 0 is always read-only, and columns 2 and 3 are always editable. Column 1 can be
    ''' edited only in simulation mode.
    ''' </summary>
    Private Sub SetTableWriteMode()
        'Block writing N and A in the table

        Try
            Grid1.Columns(0).ReadOnly = True
            Grid1.Columns(3).ReadOnly = False ' *20150605
            Grid1.Columns(2).ReadOnly = False

            If chkSimulation.Checked = True Then
                Grid1.Columns(1).ReadOnly = False
            Else
                Grid1.Columns(1).ReadOnly = True
            End If
        Catch ex As Exception
            WriteError("Sub SetTableWriteMode", ex)
        End Try

    End Sub

    Private Sub lstWellenlänge_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstWellenlänge.SelectedIndexChanged '*20160229
        ' The list accepts free text only at the slot for a typed wavelength: index 7 for PF12P
        ' and index 10 for D500. Every other selection returns it to DropDownList.
        lstWellenlänge.DropDownStyle = ComboBoxStyle.DropDownList
        Select Case MyParent.Present_Photometer
            Case frmDataexport.enumPhotometer.PF12P
                If lstWellenlänge.SelectedIndex = 7 Then lstWellenlänge.DropDownStyle = ComboBoxStyle.DropDown
            Case frmDataexport.enumPhotometer.D500
                If lstWellenlänge.SelectedIndex = 10 Then lstWellenlänge.DropDownStyle = ComboBoxStyle.DropDown
        End Select
        lstWellenlänge.Refresh()

    End Sub

    Private Sub lstWellenlänge_TextChanged(sender As Object, e As EventArgs) Handles lstWellenlänge.TextChanged
        ' Acts only on typed text, which is the case when no list item is selected, and only once
        ' exactly three characters are present.
        If lstWellenlänge.SelectedIndex > -1 Then Exit Sub
        If lstWellenlänge.Text.Trim.Length = 3 Then
            Dim i As Integer = CInt(Val(lstWellenlänge.Text.Trim))
            ' A typed value outside 345 to 860 becomes "XXX", which cmdMessen_Click rejects. For
            ' example, "900" turns into "XXX", while "520" is written into the list.
            If i < 345 OrElse i > 860 Then
                lstWellenlänge.Text = "XXX"
            Else
                Call SetListValue(i)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only D400, D500 and PF12 take a typed wavelength. It is written into slot 10, or slot 7 for
    ''' PF12, and then selected.
    ''' </summary>
    Private Sub SetListValue(g As Integer)
        Dim photometer As New List(Of frmDataexport.enumPhotometer) From {frmDataexport.enumPhotometer.D400, frmDataexport.enumPhotometer.D500, frmDataexport.enumPhotometer.PF12}
        If photometer.Contains(MyParent._Photometer.PhotometerType) = False Then
            Exit Sub
        End If
        Dim x As Integer = 10
        If MyParent._Photometer.PhotometerType = frmDataexport.enumPhotometer.PF12 Then x = 7
        lstWellenlänge.Items(x) = g.ToString(CI).Trim
        lstWellenlänge.SelectedIndex = x
        ' Selecting the slot runs the SelectedIndexChanged handler, which may switch to DropDown,
        ' so setting the style here leaves the list as DropDownList in the end.
        lstWellenlänge.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Serielle Port Kommunikation
        If MyParent._Com1.Com1.IsOpen Then
            ' Polls the serial port on each tick and collects any waiting text into Eingang.
            Eingang = If(MyParent._Com1.Com1.BytesToRead > 0, MyParent._Com1.Com1.ReadExisting, String.Empty)
            If Eingang <> String.Empty Then
                ReadOnline()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer while waiting, so ticks do not read the port at the same time. If an
    ''' exception occurs, the timer stays disabled.
    ''' </summary>
    Private Sub ReadOnline()
        Try
            Timer1.Enabled = False
            clsRemoteControl.Sleep(0.1)
            Eingang = Eingang & If(MyParent._Com1.Com1.BytesToRead > 0, MyParent._Com1.Com1.ReadExisting, String.Empty)
            ' CChar of vbCrLf yields only its first character, the carriage return, so a second
            ' short wait happens only when no CR has arrived yet.
            If Eingang.IndexOf(CChar(vbCrLf)) = -1 Then
                clsRemoteControl.Sleep(0.05)
                Eingang = Eingang & If(MyParent._Com1.Com1.BytesToRead > 0, MyParent._Com1.Com1.ReadExisting, String.Empty)
            End If
            Timer1.Enabled = True
        Catch ex As Exception
            WriteError("Sub ReadOnline", ex)
        End Try

    End Sub

    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        MyParent.Break = True
        ' IstAbbruch makes Löschen skip its empty-row check and confirmation, and Break stops the
        ' measurement running in cmdMessen_Click.
        IstAbbruch = True
        Application.UseWaitCursor = False
        optWater.Enabled = True
        optBlind.Enabled = True
        cmdAbbrechen.Enabled = False
        cmdLöschen_Click(sender, e)

    End Sub

    Private Sub cmdDrucken_Click(sender As Object, e As EventArgs) Handles cmdDrucken.Click
        Try
            If lstWellenlänge.Text.Trim = String.Empty Then
                System.Media.SystemSounds.Hand.Play()
                lstWellenlänge.Focus()
                Exit Sub
            End If
            Dim m As DialogResult

            ' Holding Control shows a print preview instead of the printer dialog. Unless the
            ' dialog is cancelled, PrintDocument1.Print runs afterwards in both cases.
            If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
                Using R As New PrintPreviewDialog()
                    With R
                        .Document = PrintDocument1
                        m = R.ShowDialog()
                        If m = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    End With
                End Using
            Else
                Using R As New PrintDialog()
                    With R
                        .Document = PrintDocument1
                        m = R.ShowDialog()
                        If m = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    End With
                End Using
            End If

            ' The page counters are reset before printing and Seite again afterwards, so the next
            ' print starts from the first page.
            StartIndex = 0
            Seite = 0
            PrintDocument1.Print()
            Seite = 0

        Catch ex As Exception
            WriteError("Sub cmdDrucken_Click", ex)
        End Try
    End Sub

    Private Sub cmdSaveToFile_Click(sender As Object, e As EventArgs) Handles cmdSaveToFile.Click
        ' *20191203
        Try
            Dim Temp As String
            Dim SL As String = String.Empty
            Using m As New SaveFileDialog

                If lstWellenlänge.Text.Trim = String.Empty Then
                    Beep()
                    lstWellenlänge.Focus()
                    Exit Sub
                End If

                m.FileName = String.Empty
                ' The overwrite prompt is switched off because existing files are refused after
                ' the dialog closes instead.
                m.OverwritePrompt = False
                m.AddExtension = False
                m.CheckFileExists = False
                m.CheckPathExists = False
                m.ValidateNames = True

                m.InitialDirectory = MyParent.Statistik_Save_Path
                m.Title = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "SaveFileDialog Save Method")
                m.Filter = My.Resources.DialogFilterXML
                m.FilterIndex = 0
                Dim r As DialogResult = m.ShowDialog()
                If r = Windows.Forms.DialogResult.Abort OrElse r = Windows.Forms.DialogResult.Cancel Then
                    Beep()
                    Exit Sub ' Kein Name eingegeben
                Else
                    Temp = m.FileName
                    SL = Temp
                    ' Appends ".xml" unless the last four characters already match it, ignoring
                    ' case. For example, "Methode" becomes "Methode.xml", while "a.XML" is kept.
                    If LCase(Temp.Substring(Temp.Length - 4)) <> ".xml" Then
                        SL = SL & ".xml"
                    End If
                End If

            End Using
            If IO.File.Exists(SL) Then
                Beep()
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "FileExists"))
                Exit Sub
            End If
            Call SaveXMLMethod(SL)

            ' Remembers the folder of the saved file for the next dialog. For example,
            ' "C:\Daten\m.xml" stores "C:\Daten".
            Dim lastbs As Integer = SL.LastIndexOfAny({"\"c, "/"c})
            MyParent.Statistik_Save_Path = SL.Substring(0, lastbs)
        Catch ex As Exception
            WriteError("Sub cmdSaveToFile_Click", ex)
        End Try
    End Sub

End Class
