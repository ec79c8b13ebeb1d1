' Handles the input controls of the test form and computes inhibition and gamma values into the
' DataTable dtTox, which is bound to Grid1. Choosing an entry in lstVerfahren switches the
' Dilution column between percent and concentration, using the initial value in txtInitial, and
' toggles the RLU mode that lets grid clicks mark zero-standard rows. Grid edits are committed at
' once, and a change in column 5 triggers a full recalculation through cmdBerechnen_Click.
' BerechneLRU derives correction factors from the leading zero-standard rows and computes
' inhibition and gamma for the remaining rows, while BerechneInhibition derives gamma from
' inhibition values already in the table. The handlers share form fields such as OldListIndex,
' OldInitial, IsRLU, NULLStandards and the K_Faktor values, so the order of events changes the
' results.
Imports System.Globalization
Imports System.Math
Imports SelmeVo.CLS_File

Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Controlhandling "

#Region " ComboBox-Handling "

    Private Sub lstVerfahren_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVerfahren.SelectedIndexChanged

        Dim index As Integer = lstVerfahren.SelectedIndex

        Try
            ' If simulation was on, unchecking it raises chkSimulation_CheckedChanged, which
            ' restores the table saved in dtTox2 before the new method is applied.
            chkSimulation.Checked = False

            ' An empty initial value becomes 123, so the later conversion and the visible text
            ' agree on the same nonzero value.
            If txtInitial.Text.Trim.Length = 0 Then
                txtInitial.Text = "123"
            End If

            ' Entries containing "EN" hide the unit and initial-value controls; the match is
            ' culture-aware and case-sensitive.
            If lstVerfahren.Text.IndexOf("EN", StringComparison.CurrentCulture) > -1 Then
                lstUnit.Visible = False
                txtInitial.Visible = False
                lblInitial.Visible = False
            Else
                lstUnit.Visible = True
                ' Resetting to the first unit raises lstUnit_SelectedIndexChanged whenever the
                ' index actually changes, which relabels lblInitial.
                lstUnit.SelectedIndex = 0
                txtInitial.Visible = True
                lblInitial.Visible = True
            End If

            ' IsRLU gates Grid1_CellDoubleClick, so zero-standard toggling only works for entries
            ' containing "RLU".
            If lstVerfahren.Text.IndexOf("RLU", StringComparison.CurrentCulture) > -1 Then
                IsRLU = True
            Else
                IsRLU = False
            End If

            ' Indices 0 and 1 are the percent modes; from index 2 on, the header shows the
            ' currently selected unit.
            If lstVerfahren.SelectedIndex < 2 Then
                Grid1.Columns(1).HeaderText = "Conc. [%]"
            Else
                Grid1.Columns(1).HeaderText = "Conc. [" & lstUnit.Text & "]"
            End If

            Draw_Scale_1()
            Draw_Scale_2()

            If Grid1.Rows.Count > 0 Then
                HideGridColumns()
            End If

            ' The Dilution column is converted only when the selection crosses between the percent
            ' group (0–1) and the unit group (2 and up). For example, 1 to 3 calls CalcConc, 3 to
            ' 0 calls CalcDil, and 2 to 4 converts nothing.
            If OldListIndex > -99 Then
                If OldListIndex < 2 AndAlso index > 1 Then CalcConc()
                If OldListIndex > 1 AndAlso index < 2 Then CalcDil()
            End If

            ' This is recorded after the conversion, so the next change compares against the index
            ' the grid values now match.
            OldListIndex = lstVerfahren.SelectedIndex

        Catch ex As Exception
            WriteError("Sub lstVerfahren_SelectedIndexChanged, lstVerfahren.SelectedIndex = " & lstVerfahren.SelectedIndex.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Converts every Dilution cell from percent to concentration as value × Initial / 100. For
    ''' example, 50 with initial 123 gives 61.5. An empty cell starts at 0, so it is written back as
    ''' 0.
    ''' </summary>
    Private Sub CalcConc()

        Try
            ' Decimal commas become periods because Val only reads a period; writing the text back
            ' also raises txtInitial_TextChanged.
            txtInitial.Text = txtInitial.Text.Replace(",", ".").Trim
            Dim Initial As Double = Val(txtInitial.Text.Trim())

            ' Val returns 0 for empty or non-numeric text, and the fallback keeps the product from
            ' wiping every row to 0.
            If Initial = 0.0F Then Initial = 123

            For row As Integer = 0 To Grid1.Rows.Count - 1
                Dim r As DataGridViewRow = Nothing
                r = Grid1.Rows(row)
                Dim Wert As Double = 0
                If r.Cells(My.Resources.Dilution).Value IsNot DBNull.Value Then Wert = CDbl(r.Cells(My.Resources.Dilution).Value)
                Dim Conc As Double = (Wert * Initial) / 100
                r.Cells(My.Resources.Dilution).Value = Conc
            Next
            Grid1.Invalidate()
            Grid1.Refresh()

        Catch ex As Exception
            WriteError("Sub calcConc", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Inverse of CalcConc: value × 100 / Initial turns concentration back into percent. For
    ''' example, 61.5 with initial 123 gives 50.
    ''' </summary>
    Private Sub CalcDil()

        Try
            txtInitial.Text = txtInitial.Text.Replace(",", ".").Trim
            Dim Initial As Double = Val(txtInitial.Text.Trim())

            If Initial = 0.0F Then Initial = 123

            For row As Integer = 0 To Grid1.Rows.Count - 1
                Dim r As DataGridViewRow = Nothing
                r = Grid1.Rows(row)
                Dim Wert As Double = 1
                If r.Cells(My.Resources.Dilution).Value IsNot DBNull.Value Then Wert = CDbl(r.Cells(My.Resources.Dilution).Value)
                Dim Dil As Double = 0
                If Initial > 0 Then Dil = (Wert * 100) / Initial
                r.Cells(My.Resources.Dilution).Value = Dil
            Next
            Grid1.Invalidate()
            Grid1.Refresh()

        Catch ex As Exception
            ' The error is both saved through MyParent._Writer and passed to WriteError.
            Dim errmsg As String = "frmLumi, Sub calcConc" & vbNewLine
            errmsg &= ex.ToString
            MyParent._Writer.Save_Error(errmsg)
            WriteError("Sub CalcDil", ex)
        End Try

    End Sub

    Private Sub lstAnzahl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAnzahl.SelectedIndexChanged

        Try
            If lstAnzahl.Text = "" Then Exit Sub
            ' Val reads only the leading number of the entry text. AnzahlWerte must be set before
            ' InitializeGrid runs.
            AnzahlWerte = CInt(Val(Trim(lstAnzahl.Text)))

            'Change the number of rows with respect to the combobox.
            InitializeGrid()

        Catch ex As Exception
            WriteError("Sub lstAnzahl_SelectedIndexChanged, lstAnzahl.SelectedIndex = " & lstAnzahl.SelectedIndex.ToString(CI), ex)
        End Try

    End Sub

    Private Sub lstUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUnit.SelectedIndexChanged

        Try
            If lstUnit.Text = "" Then Exit Sub

            ' The label combines the localized "InitialConcentration" text with the unit text.
            lblInitial.Text = MyParent._lang.GetLangVal(My.Resources.frmLumi, "InitialConcentration") & " " & lstUnit.Text

        Catch ex As Exception
            WriteError("Sub lstUnit_SelectedIndexChanged, lstUnit.SelectedIndex = " & lstUnit.SelectedIndex.ToString(CI), ex)
        End Try

    End Sub

#End Region

#Region " CheckBox-Handling "

    Private Sub chkSimulation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSimulation.CheckedChanged

        Try
            ' Checking saves a copy of the entered rows in dtTox2 before cmdClear_Click runs, so
            ' they survive whatever the clear does to dtTox, and then loads the simulation data.
            If chkSimulation.Checked Then

                If dtTox.Rows.Count > 0 Then
                    dtTox2 = dtTox.Copy()
                    cmdClear_Click(sender, e)
                End If
                LoadSimulation()
            Else

                ' Restoring happens only when a copy exists. Clearing dtTox2 afterwards means a
                ' second uncheck does not restore stale data.
                If dtTox2.Rows.Count > 0 Then
                    ' The DataSet is emptied first because adding a table whose name is already
                    ' present throws. The copy keeps the original TableName, so the grid can
                    ' rebind by the resource name.
                    dsTox.Tables.Clear()
                    dtTox = dtTox2.Copy()
                    dsTox.Tables.Add(dtTox)
                    dtTox.AcceptChanges()
                    Grid1.DataSource = dsTox.Tables(My.Resources.Equitox)
                    dtTox2.Rows.Clear()
                    Grid1.Refresh()
                End If
            End If

            ' Read-only state is reapplied in both branches because the grid may now be bound to a
            ' different table.
            SetGridReadOnly()

        Catch ex As Exception
            WriteError("Sub chkSimulation_CheckedChanged", ex)
        End Try

    End Sub

#End Region

#Region " RadioButtons zur Auswahl Hemmung oder Gamma "

    Private Sub rbtGamma_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtGamma.CheckedChanged

        ' CheckedChanged also fires on the radio button being unchecked, so only the checked one
        ' switches which picture box is shown.
        If rbtGamma.Checked Then
            Picture2.Visible = False
            Picture1.Visible = True
            Picture1.Refresh()
        End If

    End Sub

    Private Sub rbtHemmung_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtHemmung.CheckedChanged

        If rbtHemmung.Checked Then
            Picture2.Visible = True
            Picture1.Visible = False
            Picture2.Refresh()
        End If

    End Sub

#End Region

#Region " CheckBox-Handling "

    Private Sub chkMin5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMin5.CheckedChanged
        ' Each time checkbox delegates to its own routine; the same checkboxes decide which time
        ' columns the calculations below fill.
        Check5Min()
    End Sub

    Private Sub chkMin15_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMin15.CheckedChanged
        Check15Min()
    End Sub

    Private Sub chkMin30_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMin30.CheckedChanged
        Check30Min()
    End Sub

#End Region

#Region " TextBox-Handling "

    Private Sub txtInitial_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInitial.KeyUp

        ' Only a positive value on Enter scales the concentrations from the initial value they
        ' were converted with to the new one; Enter again leaves them alone.
        If e.KeyCode = Keys.Enter Then
            txtInitial.Text = txtInitial.Text.Replace(",", ".").Trim
            Dim Initial As Double = Val(txtInitial.Text)
            ' Rescales by the ratio of new to old initial value. For example, with old 123 and new
            ' 246, a cell holding 50 becomes 100. An old value of 0, such as an empty box on
            ' focus, disables the rescale, and empty cells are skipped.
            If Initial > 0 AndAlso OldInitial > 0 Then
                For Each r As DataGridViewRow In Grid1.Rows
                    If r.Cells(My.Resources.Dilution).Value IsNot DBNull.Value Then r.Cells(My.Resources.Dilution).Value = CDbl(r.Cells(My.Resources.Dilution).Value) * Initial / OldInitial
                Next
                ' Storing the applied value lets a second Enter compute the ratio 1.
                OldInitial = Initial
                Grid1.Refresh()
            End If
        End If

    End Sub

    ''' <summary>The initial value the concentrations in the grid were converted with, before the user changes it.</summary>
    Private Sub txtInitial_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInitial.Enter
        OldInitial = Val(txtInitial.Text.Replace(",", ".").Trim)
    End Sub

    Private Sub txtInitial_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInitial.TextChanged
        ' SetControlWindow is called only for non-empty text; clearing the box does not call it.
        If txtInitial.Text.Trim.Length > 0 Then MyParent.SetControlWindow(txtInitial)
    End Sub

    Private Sub txtProbe_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProbe.TextChanged
        If txtProbe.Text.Trim.Length > 0 Then MyParent.SetControlWindow(txtProbe)
    End Sub

    Private Sub txtLOT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLOT.TextChanged
        If txtLOT.Text.Trim.Length > 0 Then MyParent.SetControlWindow(txtLOT)
    End Sub

#End Region

#Region " Datagrid "

    ''' <summary>
    ''' Handles both single and double clicks. In RLU mode, a click in column 2 of rows 0 to 9
    ''' toggles the Status NUL mark that defines zero standards.
    ''' </summary>
    Private Sub Grid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid1.CellDoubleClick, Grid1.CellClick

        Try
            If Not IsRLU Then Exit Sub
            If e.ColumnIndex <> 2 Then Exit Sub
            ' Below the first row, a toggle needs a nonzero GetFirstNULLCount and a NUL mark on
            ' the row directly above.
            If e.RowIndex > 0 Then
                If GetFirstNULLCount() = 0 Then Exit Sub
            End If
            If e.RowIndex > 9 Then Exit Sub
            If e.RowIndex > 0 Then
                If Grid1.Rows(e.RowIndex - 1).Cells(My.Resources.Status).Value.ToString <> My.Resources.NUL Then Exit Sub
            End If
            Dim r As DataGridViewRow = Nothing
            r = Grid1.Rows(e.RowIndex)
            ' Marking NUL clears the gamma cells for the checked times. Unmarking clears Status
            ' and rebuilds gamma from the stored inhibition values.
            If r.Cells(My.Resources.Status).Value.ToString().Trim <> My.Resources.NUL Then
                r.Cells(My.Resources.Status).Value = My.Resources.NUL
                If chkMin5.Checked Then r.Cells(My.Resources.Gamma_5).Value = DBNull.Value
                If chkMin15.Checked Then r.Cells(My.Resources.Gamma_15).Value = DBNull.Value
                If chkMin30.Checked Then r.Cells(My.Resources.Gamma_30).Value = DBNull.Value
            Else
                r.Cells(My.Resources.Status).Value = DBNull.Value
                If r.Cells(3).Value IsNot DBNull.Value Then
                    GetGamma(CDbl(r.Cells(3).Value))
                End If
                If chkMin5.Checked Then
                    If r.Cells(My.Resources.Inhibition_5).Value IsNot DBNull.Value Then
                        r.Cells(My.Resources.Gamma_5).Value = GetGamma(CDbl(r.Cells(My.Resources.Inhibition_5).Value))
                    End If
                End If
                If chkMin15.Checked Then
                    If r.Cells(My.Resources.Inhibition_15).Value IsNot DBNull.Value Then
                        r.Cells(My.Resources.Gamma_15).Value = GetGamma(CDbl(r.Cells(My.Resources.Inhibition_15).Value))
                    End If
                End If
                If chkMin30.Checked Then
                    If r.Cells(My.Resources.Inhibition_30).Value IsNot DBNull.Value Then
                        r.Cells(My.Resources.Gamma_30).Value = GetGamma(CDbl(r.Cells(My.Resources.Inhibition_30).Value))
                    End If
                End If
            End If
            r = Nothing

            ' The standard count is refreshed after every toggle, so BerechneLRU and RenamSamples
            ' see the new split.
            NULLStandards = GetFirstNULLCount()

            RenamSamples()

        Catch ex As Exception
            WriteError("Sub Grid1_CellDoubleClick, RowIndex = " & e.RowIndex.ToString(CI) & ", ColumnIndex = " & e.ColumnIndex.ToString(CI), ex)
        End Try

    End Sub

    Private Sub Grid1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid1.CurrentCellDirtyStateChanged

        Try
            ' Committing as soon as the cell is dirty makes CellValueChanged fire immediately,
            ' rather than only when the cell loses focus.
            If Grid1.IsCurrentCellDirty Then
                Grid1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception
            WriteError("Sub Grid1_CurrentCellDirtyStateChanged", ex)
        End Try

    End Sub

    Private Sub Grid1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid1.CellValueChanged

        Try
            Grid1.Invalidate()
            ' DoEvents lets the invalidated grid repaint before a possibly long recalculation
            ' starts.
            Application.DoEvents()
            If e.ColumnIndex = 5 Then
                cmdBerechnen_Click(sender, New EventArgs)
                Exit Sub
            End If

        Catch ex As Exception
            WriteError("Sub Grid1_CellValueChanged", ex)
        End Try

    End Sub

#End Region

#End Region

#Region " Calculating "

    ''' <summary>
    ''' The first NULLStandards rows are zero standards. For each checked time, the factor K is the
    ''' mean of RLU_t / RLU_0 over the standards, rounded to 4 places. Sample inhibition is 100 × (1
    ''' − RLU_t / (RLU_0 × K)). For example, standards with ratios 0.90 and 0.80 give K = 0.85, and
    ''' a sample with RLU_0 1000 and RLU_5 600 gets 600/850 ≈ 0.7059, so inhibition is 29.41.
    ''' </summary>
    Private Function BerechneLRU() As Boolean

        Try
            Dim dt As DataTable

            NULLStandards = GetFirstNULLCount()

            dt = dtTox
            ' Without any zero standard, a localized message is shown and False is returned before
            ' the table is touched.
            If NULLStandards > 0 Then
                ' The factors are form fields kept between calls, so they must be reset before
                ' summing.
                K_Faktor_5 = 0.0F
                K_Faktor_15 = 0.0F
                K_Faktor_30 = 0.0F

                For i As Integer = 0 To NULLStandards - 1
                    If chkMin5.Checked Then
                        K_Faktor_5 += CDbl(dt.Rows(i).Item(My.Resources.RLU_5)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        ' Standards get no inhibition value; their gamma column receives their own
                        ' rounded ratio instead.
                        dt.Rows(i).Item(My.Resources.Inhibition_5) = DBNull.Value
                    End If

                    If chkMin15.Checked Then
                        K_Faktor_15 += CDbl(dt.Rows(i).Item(My.Resources.RLU_15)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        dt.Rows(i).Item(My.Resources.Inhibition_15) = DBNull.Value
                    End If

                    If chkMin30.Checked Then
                        K_Faktor_30 += CDbl(dt.Rows(i).Item(My.Resources.RLU_30)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        dt.Rows(i).Item(My.Resources.Inhibition_30) = DBNull.Value
                    End If
                Next

                ' Factors for unchecked times stay 0, since 0 divided by the count is 0.
                K_Faktor_5 /= NULLStandards
                K_Faktor_15 /= NULLStandards
                K_Faktor_30 /= NULLStandards
                K_Faktor_5 = Math.Round(K_Faktor_5, 4)
                K_Faktor_15 = Math.Round(K_Faktor_15, 4)
                K_Faktor_30 = Math.Round(K_Faktor_30, 4)

                For i As Integer = 0 To NULLStandards - 1
                    If chkMin5.Checked Then
                        dt.Rows(i).Item(My.Resources.Gamma_5) = Math.Round(CDbl(dt.Rows(i).Item(My.Resources.RLU_5)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0)), 4)
                    End If

                    If chkMin15.Checked Then
                        dt.Rows(i).Item(My.Resources.Gamma_15) = Math.Round(CDbl(dt.Rows(i).Item(My.Resources.RLU_15)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0)), 4)
                    End If

                    If chkMin30.Checked Then
                        dt.Rows(i).Item(My.Resources.Gamma_30) = Math.Round(CDbl(dt.Rows(i).Item(My.Resources.RLU_30)) / CDbl(dt.Rows(i).Item(My.Resources.RLU_0)), 4)
                    End If
                Next

                For i As Integer = NULLStandards To dt.Rows.Count - 1
                    Dim w1 As Double = 0.0F
                    Dim wgamma As Double = 0.0F
                    ' Status is cleared first, then each checked time appends its GetGammaTag,
                    ' giving tags in 5, 15, 30 order. An empty Status converts to "".
                    dt.Rows(i).Item(My.Resources.Status) = DBNull.Value
                    If chkMin5.Checked Then
                        w1 = CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        w1 *= K_Faktor_5
                        wgamma = CDbl(dt.Rows(i).Item(My.Resources.RLU_5)) / w1
                        wgamma = 100 * (1 - wgamma)
                        dt.Rows(i).Item(My.Resources.Inhibition_5) = RoundD(wgamma)
                        wgamma = GetGamma(wgamma)
                        Dim tag As String = dt.Rows(i).Item(My.Resources.Status).ToString
                        tag = tag & GetGammaTag(wgamma)
                        dt.Rows(i).Item(My.Resources.Gamma_5) = wgamma
                        dt.Rows(i).Item(My.Resources.Status) = tag
                    End If
                    If chkMin15.Checked Then
                        w1 = CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        w1 *= K_Faktor_15
                        wgamma = CDbl(dt.Rows(i).Item(My.Resources.RLU_15)) / w1
                        wgamma = 100 * (1 - wgamma)
                        dt.Rows(i).Item(My.Resources.Inhibition_15) = RoundD(wgamma)
                        wgamma = GetGamma(wgamma)
                        Dim tag As String = dt.Rows(i).Item(My.Resources.Status).ToString
                        tag = tag & GetGammaTag(wgamma)
                        dt.Rows(i).Item(My.Resources.Gamma_15) = wgamma
                        dt.Rows(i).Item(My.Resources.Status) = tag
                    End If
                    If chkMin30.Checked Then
                        w1 = CDbl(dt.Rows(i).Item(My.Resources.RLU_0))
                        w1 *= K_Faktor_30
                        wgamma = CDbl(dt.Rows(i).Item(My.Resources.RLU_30)) / w1
                        wgamma = 100 * (1 - wgamma)
                        dt.Rows(i).Item(My.Resources.Inhibition_30) = RoundD(wgamma)
                        wgamma = GetGamma(wgamma)
                        Dim tag As String = dt.Rows(i).Item(My.Resources.Status).ToString
                        tag = tag & GetGammaTag(wgamma)
                        dt.Rows(i).Item(My.Resources.Gamma_30) = wgamma
                        dt.Rows(i).Item(My.Resources.Status) = tag
                    End If
                Next

            Else
                Dim errmsg As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "NoZeroValues")
                MyParent.My_Error(errmsg)
                Return False
            End If
            dt = Nothing

            ' Accepting changes marks the computed values as unchanged rows in the bound table.
            dtTox.AcceptChanges()
            Grid1.Refresh()

            'Neu zeichnen
            Draw_Scale_1()
            Draw_Scale_2()

            ' When CheckStatistik fails and LRUCounter is below 4, the whole calculation runs
            ' again. The recursive result is not used, and this call returns True once
            ' SetStatistik has succeeded.
            If SetStatistik() Then
                If Not CheckStatistik() Then
                    If LRUCounter < 4 Then
                        BerechneLRU()
                    End If
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            WriteError("Function BerechneLRU", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Unlike BerechneLRU, this uses the inhibition values already in the table and no K factors.
    ''' It converts them to gamma and rebuilds Status for every row, including row 0.
    ''' </summary>
    Private Function BerechneInhibition() As Boolean

        Try
            ' For non-percent units, an initial value of 0 or below only marks txtInitial; the
            ' calculation still continues.
            If lstUnit.Text <> "%" Then
                If InitialValue <= 0 Then
                    MyParent.SetControlRed(Me.txtInitial, String.Empty, False)
                End If
            End If

            With dtTox
                If chkMin5.Checked Then
                    ' An empty inhibition in row 0 for any checked time returns False before any
                    ' row is changed.
                    If .Rows(0).Item(My.Resources.Inhibition_5) Is DBNull.Value Then
                        Return False
                    End If
                End If

                If chkMin15.Checked Then
                    If .Rows(0).Item(My.Resources.Inhibition_15) Is DBNull.Value Then
                        Return False
                    End If
                End If

                If chkMin30.Checked Then
                    If .Rows(0).Item(My.Resources.Inhibition_30) Is DBNull.Value Then
                        Return False
                    End If
                End If

                For i As Integer = 0 To .Rows.Count - 1

                    Dim Inhibition As Double = 0.0F
                    Dim Gamma As Double = 0.0F
                    Dim Tag As String = String.Empty

                    If chkMin5.Checked Then
                        ' An empty cell in a later row makes CDbl throw. The handler then logs the
                        ' error and returns False, after earlier rows have already been updated.
                        Inhibition = CDbl(.Rows(i).Item(My.Resources.Inhibition_5))
                        Gamma = GetGamma(Inhibition)
                        .Rows(i).Item(My.Resources.Gamma_5) = Gamma
                        Tag &= GetGammaTag(Gamma)
                    End If
                    If chkMin15.Checked Then
                        Inhibition = CDbl(.Rows(i).Item(My.Resources.Inhibition_15))
                        Gamma = GetGamma(Inhibition)
                        .Rows(i).Item(My.Resources.Gamma_15) = Gamma
                        Tag &= GetGammaTag(Gamma)
                    End If
                    If chkMin30.Checked Then
                        Inhibition = CDbl(.Rows(i).Item(My.Resources.Inhibition_30))
                        Gamma = GetGamma(Inhibition)
                        .Rows(i).Item(My.Resources.Gamma_30) = Gamma
                        Tag &= GetGammaTag(Gamma)
                    End If
                    ' Status is replaced rather than appended to, so tags from an earlier
                    ' calculation do not accumulate.
                    .Rows(i).Item(My.Resources.Status) = Tag
                Next
            End With

            dtTox.AcceptChanges()
            Grid1.Refresh()

            'Neu zeichnen
            Draw_Scale_1()
            Draw_Scale_2()

            ' The overall result depends on SetStatistik after the table and the scales have been
            ' updated.
            Return SetStatistik()

        Catch ex As Exception
            WriteError("Function BerechneInhibition", ex)
            Return False
        End Try

    End Function

#End Region


End Class
