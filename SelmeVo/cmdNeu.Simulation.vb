' Fills the form with fixed demonstration inputs when simulation mode is checked, and turns the
' parent form's grid data into tab-separated text for parsing. LoadSimulation chooses the row
' count and the value series from the selected procedure index, then writes each series with
' FillTabColumn and finally marks every dtTox row as deleted. ReadData takes the parent grid's
' DataTable, flattens it with GetStringFromTable and passes the text to LumiTrennen.
Imports System.Text
Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    Private Structure Erstellt
        Public Name As String
        Public CreationDate As String
        Public CreationTime As String
    End Structure


    ''' <summary>
    ''' Returns at once unless the simulation checkbox is set; any exception is logged through
    ''' WriteError instead of propagating.
    ''' </summary>
    Private Sub LoadSimulation()
        Try
            If chkSimulation.Checked = False Then
                Exit Sub
            End If

            'Checkboxes
            chkMin5.Checked = False
            chkMin15.Checked = False
            chkMin30.Checked = True

            'certified value
            txtProbe.Text = "Bariumsulfat 123 mg/l"

            'LOT
            txtLOT.Text = "456789"

            'Volumen
            'Array für Volumen deklarieren
            Dim dVolumen() As Double

            ' Indexes 0 and 2 set lstAnzahl to 12 and use 16-value series; any other index,
            ' including no selection, sets 16 and uses 20-value series whose first four volumes
            ' are zero.
            If lstVerfahren.SelectedIndex = 0 OrElse lstVerfahren.SelectedIndex = 2 Then
                lstAnzahl.SelectedIndex = 12
                ' In this branch only index 2 passes, getting the initial value 123; each pair of
                ' volumes doubles the previous pair, for example 61.5 / 128 = 0.48047 gives
                ' 0.4805, while 50 / 128 gives 0.3906.
                If lstVerfahren.SelectedIndex > 1 Then
                    txtInitial.Text = "123"
                    dVolumen = New Double() {0.4805, 0.4805, 0.9609, 0.9609, 1.9219, 1.9219, 3.8438, 3.8438, 7.6875, 7.6875, 15.375, 15.375, 30.75, 30.75, 61.5, 61.5}
                    Me.FillTabColumn(1, dVolumen)
                Else
                    dVolumen = New Double() {0.3906, 0.3906, 0.7813, 0.7813, 1.563, 1.563, 3.125, 3.125, 6.25, 6.25, 12.5, 12.5, 25.0, 25.0, 50.0, 50.0}
                    Me.FillTabColumn(1, dVolumen)
                End If

                dVolumen = New Double() {0.3539, 5.798, 2.133, 5.015, 11.55, 11.05, 16.65, 16.74, 27.48, 27.16, 40.93, 38.7, 55.42, 55.73, 70.19, 65.38}
                Me.FillTabColumn(9, dVolumen)
            Else
                lstAnzahl.SelectedIndex = 16
                ' Here only indexes 3 and above pass this test; index 1 or no selection takes the
                ' other series.
                If lstVerfahren.SelectedIndex > 1 Then
                    txtInitial.Text = "123"
                    dVolumen = New Double() {0.0, 0.0, 0.0, 0.0, 0.4805, 0.4805, 0.9609, 0.9609, 1.9219, 1.9219, 3.8438, 3.8438, 7.6875, 7.6875, 15.375, 15.375, 30.75, 30.75, 61.5, 61.5}
                    Me.FillTabColumn(1, dVolumen)
                Else
                    dVolumen = New Double() {0.0, 0.0, 0.0, 0.0, 0.3906, 0.3906, 0.7813, 0.7813, 1.563, 1.563, 3.125, 3.125, 6.25, 6.25, 12.5, 12.5, 25.0, 25.0, 50.0, 50.0}
                    Me.FillTabColumn(1, dVolumen)
                End If

                'Dunkelbestimmung
                'Array für Trübung deklarieren
                dVolumen = New Double() {9500, 9224, 8792, 8914, 8860, 9226, 8716, 8869, 8857, 9064, 9206, 9453, 9182, 9661, 9642, 9295, 9235, 9717, 9166, 9913}
                ' Column 3 gets the first set of readings and column 6 the second, twenty values
                ' each, matching the volume rows.
                Me.FillTabColumn(3, dVolumen)

                dVolumen = New Double() {7808, 7800, 7725, 7634, 7510, 7393, 7256, 7166, 6664, 6858, 6527, 6695, 5664, 5986, 4845, 4847, 3502, 3659, 2324, 2919}
                Me.FillTabColumn(6, dVolumen)
            End If

            ' Runs after all columns are filled and flags each dtTox row through the column whose
            ' name comes from the resources.
            For i As Integer = 0 To dtTox.Rows.Count - 1
                dtTox.Rows(i)(My.Resources.Deleted) = True
            Next
        Catch ex As Exception
            WriteError("Sub lblProbe_DoubleClick", ex)
        End Try
    End Sub


    Friend Sub ReadData()
        Dim myDt As DataTable = Me.MyParentForm.DataGrid.DataSource
        Dim sData As String = Me.GetStringFromTable(myDt)
        Me.LumiTrennen(sData)
    End Sub

    ''' <summary>
    ''' Builds one line per row, joining cells with a tab and ending each line with CR LF; every
    ''' cell is trimmed and its commas become dots, so " 1,5 " is written as 1.5.
    ''' </summary>
    Private Function GetStringFromTable(ByRef myDt As DataTable) As String
        Dim myString As New StringBuilder(3000)
        For row As Integer = 0 To myDt.Rows.Count - 1
            For col As Integer = 0 To myDt.Columns.Count - 1
                If col > 0 Then
                    myString.Append(Chr(9))
                End If
                Dim mysubString As String = myDt.Rows(row)(col).ToString.Trim()
                mysubString = mysubString.Replace(",", ".")
                myString.Append(mysubString)
            Next
            myString.Append(Chr(13) + Chr(10))
        Next
        Return myString.ToString()
    End Function
End Class
