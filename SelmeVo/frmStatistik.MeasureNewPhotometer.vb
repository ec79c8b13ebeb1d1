' Runs a photometer measuring series and writes each result into the statistics table. The serial
' port is opened if needed, and the user is asked to insert a blank cuvette, which is read once as
' the reference value. Each measuring point is then prompted for, read at the selected wavelength,
' and converted to the base-10 log of reference over sample. That value is stored in the data
' table and its row is flagged. Two event handlers pass the method name text on to the parent and
' reset the page counter after printing.
Imports Microsoft.Office.Interop

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Deklarationen"

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns True only when every point from 0 to Messpunkte - 1 was measured. Cancel, No, a zero
    ''' reading or an exception returns False, and AnzahlZeilen stays -1.
    ''' </summary>
    Private Function MeasureNewPhotometer(ByRef AnzahlZeilen As Integer) As Boolean
        Try
            MyParent.MN_Message.Hide()
            Dim Differenz As Double = 0.0
            Dim Temp As Integer = 0

            MyParent.Break = False
            AnzahlZeilen = -1
            Dim MyReply As Integer

            ' COM-Port öffnen
            If MyParent._Com1.Com1.IsOpen = False Then
                MyParent._Com1.Com1.Open()
            End If

            Eingang = String.Empty

            MyReply = MyParent.My_Warn_Question_YesNoCancel(MyParent._lang.GetLangVal(My.Resources.frmDataexport, "MessageBox NullKuvette"))
            ' Any other answer, such as Yes, goes on to the reference reading.
            Select Case MyReply
                ' Cancel and No end the run before calibration.
                Case DialogResult.Cancel, DialogResult.No
                    frmDataexport.StopMeasurement()

                    Return False

                Case Else
                    ' Kalibrieren
                    If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                        PhotometerNullValue = MyParent._Com1.MeasurePF12P(lstWellenlänge.SelectedIndex)
                    Else
                        PhotometerNullValue = MyParent._Com1.MeasurePF3(lstWellenlänge.SelectedIndex)
                    End If

                    ' A zero reference reading aborts the run, because every later ratio would
                    ' otherwise be zero.
                    If PhotometerNullValue = 0 Then
                        frmDataexport.StopMeasurement()

                        Return False
                    End If
            End Select

            For Zeile As Integer = 0 To Messpunkte - 1
                ' Abfrage nach Kuvette stecken
                MyReply = MyParent.My_Warn_Question_YesNoCancel(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "InsertSample") & " " & (Zeile + 1).ToString(CI))

                Select Case MyReply
                    Case DialogResult.Cancel, DialogResult.No
                        frmDataexport.StopMeasurement()

                        Return False

                    Case Else
                        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                            Temp = MyParent._Com1.MeasurePF12P(lstWellenlänge.SelectedIndex)
                        Else
                            Temp = MyParent._Com1.MeasurePF3(lstWellenlänge.SelectedIndex)
                        End If

                        ' A zero sample reading aborts the run, which also keeps the division
                        ' below from dividing by zero.
                        If Temp = 0 Then
                            frmDataexport.StopMeasurement()

                            Return False
                        End If

                        ' For example, a reference of 1000 and a sample of 100 give a ratio of 10
                        ' and 1.000, while equal readings give 0.000.
                        Differenz = PhotometerNullValue / Temp
                        Differenz = Math.Log10(Differenz)
                        Differenz = Math.Round(Differenz, 3)

                        ' This assumes the grid has at least Zeile + 1 rows.
                        If Grid1.Rows.Count > 0 Then
                            Grid1.CurrentCell = Grid1.Rows(Zeile).Cells(1)
                        End If

                        ' A result beyond ±3.5 means a ratio above about 3162 or below about
                        ' 1/3162. Such a result is stored as 0 and sets the parent's Out_Of_Range
                        ' flag.
                        If Math.Abs(Differenz) > 3.5 Then
                            ' Messfehler
                            Differenz = 0
                            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "Out_Of_Range"))
                            MyParent.Out_Of_Range = True
                        End If

                        ' Datasource des neuen Datagridview
                        dt.Rows(Zeile).Item(1) = Differenz.ToString("#0.000", CI)
                        dt.Rows(Zeile).Item(3) = True
                        ' Once AcceptChanges has committed the new values, RejectChanges has
                        ' nothing left to undo, so the row keeps them in the Unchanged state.
                        dt.Rows(Zeile).AcceptChanges()
                        dt.Rows(Zeile).RejectChanges()
                        Beep()
                End Select
            Next

            Return True

        Catch ex As Exception
            WriteError("Sub MeasureNewPhotometer", ex)
            Return False
        End Try
    End Function
#End Region

#Region "Events"
    Private Sub txtMethodenname_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtMethodenname.TextChanged
        ' Only texts longer than one character are passed to the parent.
        If txtMethodenname.Text.Length > 1 Then
            MyParent.SetControlWindow(txtMethodenname)
        End If
    End Sub

    Private Sub PrintDocument1_EndPrint(sender As Object, e As Printing.PrintEventArgs) Handles PrintDocument1.EndPrint
        ' Resetting the page counter lets the next print job start counting from zero.
        Seite = 0
    End Sub
#End Region
End Class
