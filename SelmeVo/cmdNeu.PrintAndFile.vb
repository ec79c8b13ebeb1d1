' Prints a measurement report and saves or loads a measurement as semicolon-separated text.
' PrintPage1 draws the first page: header lines, two scaled images, the regression line, fit
' statistics and the EC(50) and EC(20) results. If chkPrintValues is checked it sets HasMorePages
' so PrintPage2 can print the table page; otherwise it ends with a signature line. Both page
' methods take X and Y by reference as a shared drawing cursor. SaveMeasurement serializes the
' form with ConvertTableToString and hands the text to the parent's writer. LoadMeasurement reads
' the text back through the same writer and ConvertStringToTable restores the controls and rows.
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text

Partial Friend Class cmdNeu
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Member Deklarations PART 1"

#End Region

#Region "Member Deklarations PART 2"

#End Region

#Region "Gelbes Blatt printing"

    ''' <summary>
    ''' X and Y are a running cursor handed back to the caller by reference. Zeile10 is passed by
    ''' value and recomputed below, so the caller's value is never used. Every row step in this
    ''' method is a multiple of that recomputed height.
    ''' </summary>
    Private Sub PrintPage1(ByRef X As Single, ByRef Y As Single, ByRef e As PrintPageEventArgs,
                    ByVal Zeile10 As Single, ByVal Zeile12 As Single, ByRef MyPinsel As SolidBrush)

        'Drucken des gelben Blattes
        Dim sTemp As String = String.Empty

        ' The page starts at the left edge 60, one Zeile12 below the incoming Y.
        X = 60
        Y += Zeile12
        Using ArialBold10 As Font = New Font(My.Resources.Arial, 10, FontStyle.Regular)

            ' The height of the measured sample text in this font becomes the base row height for
            ' all the spacing that follows.
            Zeile10 = e.Graphics.MeasureString(My.Resources.TEST, ArialBold10).Height

            '------------------------------------
            'Drucken des Data Grids mit den ToxWerten

            'Kopfdaten :
            sTemp = "Photometer : Lumi-10"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'Operator
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal("PR", "Operator") & " " & Ersteller.Name
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'Verfahren
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Protocol") & " : " & lstVerfahren.Text & "  "
            ' Indexes 0 and 1 pick one wording and higher indexes the other. The same split (> 1)
            ' later decides whether the concentration-unit EC values are printed.
            If lstVerfahren.SelectedIndex > 1 Then
                sTemp &= MyParent._lang.GetLangVal(My.Resources.frmLumi, "Versus1")
            Else
                sTemp &= MyParent._lang.GetLangVal(My.Resources.frmLumi, "Versus2")
            End If
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'values for N2 pairs
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, "ValuesFor") & " "
            ' N2 is formatted with the form's CI culture.
            sTemp &= MyParent._lang.GetLangVal(My.Resources.frmLumi, "DataPairs") & " " & N2.ToString(Me.CI)
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'Code
            Y += CSng(Zeile10 * 1.2)

            sTemp = MyParent._lang.GetLangVal(My.Resources.General, "ProbenBez") & " " & txtProbe.Text
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'Lot
            Y += CSng(Zeile10 * 1.4)
            sTemp = "Test-LOT : " & txtLOT.Text
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'File
            Y += CSng(Zeile10 * 1.4)
            sTemp = "Data file name : " & FileName
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            Y += CSng(Zeile10 * 1.4)
            Dim R1 As Rectangle
            ' Both images are drawn at 80% of their pixel size. For example, a 500 x 300 image
            ' gives a 400 x 240 rectangle. The second image starts at 70 + BildBreite, which
            ' leaves a gap of 10 after the first one, drawn from 60.
            Dim BildBreite As Integer = CInt(Picture1.Image.Width * 0.8)
            Dim BildHoehe As Integer = CInt(Picture1.Image.Height * 0.8)
            R1 = New Rectangle(60, CInt(Y), BildBreite, BildHoehe)
            Call MyParent.ScaleImage(e.Graphics, Picture1.Image, R1)

            R1 = New Rectangle(70 + BildBreite, CInt(Y), BildBreite, BildHoehe)
            Call MyParent.ScaleImage(e.Graphics, Picture2.Image, R1)

            ' Both rectangles have the same height, so Y moves down to 1.2 times that height below
            ' the top of the images.
            Y += CSng(R1.Height * 1.2)

            Using ArialBold14 As Font = New Font(My.Resources.Arial, 14, FontStyle.Italic Or FontStyle.Bold)
                ' The regression coefficients are shown with three decimals; "#0" keeps at least
                ' one integer digit.
                sTemp = "LOG C = " & Format(A_Konz, "#0.000") & " x LOG G + " & Format(B_Konz, "#0.000")
                e.Graphics.DrawString(sTemp, ArialBold14, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 2.2)
                ' This value is always replaced at the end of the method, where chkPrintValues
                ' decides whether another page follows.
                e.HasMorePages = True
            End Using

            '------------------------------------
            'Footbereich
            'Slope and R-Squared

            X = 60
            ' OldY is kept so that the right column at X = 300 starts level with the slope and R²
            ' lines. After the right column, Y is left at the end of that column, which is at
            ' least as low as the two left lines.
            Dim OldY As Single = Y
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Slope") & " " & Format(Slope, "##0.000")
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = "R^2 = " & Format(Rquadrat, "0.000")
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y = OldY

            X = 300

            'Variation coefficients
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, "MethodVariation") & " " & Format(MethodVariation, "0.000")
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, "VariationCoefficient") & " " & Format(VariationCoefficient, "0.000") & " %"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            'Korrekturfaktoren
            If lstVerfahren.SelectedIndex = 1 OrElse lstVerfahren.SelectedIndex = 3 Then
                If chkMin5.Checked = True Then
                    Y += CSng(Zeile10 * 1.2)
                    sTemp = "Correction Factor (T=5 min) : " & Format(K_Faktor_5, "0.0000")
                    e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                End If

                If chkMin15.Checked = True Then
                    Y += CSng(Zeile10 * 1.2)
                    sTemp = "Correction Factor (T=15 min) : " & Format(K_Faktor_15, "0.0000")
                    e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                End If

                If chkMin30.Checked = True Then
                    Y += CSng(Zeile10 * 1.2)
                    sTemp = "Correction Factor (T=30 min) : " & Format(K_Faktor_30, "0.0000")
                    e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                End If
            End If


            ' Two row steps of blank space separate the statistics block from the result columns.
            Y += CSng(Zeile10 * 1.2)

            Y += CSng(Zeile10 * 1.2)
            X = 60

            'linke ToxResults Spalte
            'Concentrations

            OldY = Y

            ' The unit-based EC(50) block is printed only for indexes above 1. The percentage
            ' block after it is printed in every case, so this column is either six or three lines
            ' long.
            If lstVerfahren.SelectedIndex > 1 Then
                sTemp = "EC(50) = " & Format(EC_50, My.Resources.LFormat) & " " & lstUnit.Text
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
                sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CFactor) & " " & Format(conf_factor_50, My.Resources.LFormat) & " [" & lstUnit.Text & "]"
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
                sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CRange) & " " & Format(conf_50_min, My.Resources.LFormat) & " - " & Format(conf_50_max, My.Resources.LFormat) & " [" & lstUnit.Text & "]"
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
            End If

            sTemp = "EC(50) = " & Format(EC_50_Pro, My.Resources.LFormat) & " %"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CFactor) & " " & Format(conf_factor_50_Pro, My.Resources.LFormat) & " [%]"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CRange) & " " & Format(conf_50_min_Pro, My.Resources.LFormat) & " - " & Format(conf_50_max_Pro, My.Resources.LFormat) & " [%]"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)

            ' Y returns to the top of the result block so that the EC(20) column at X = 420 lines
            ' up with the EC(50) column.
            Y = OldY

            'mittlere ToxResults Spalte
            'Concentrations

            X = 420
            If lstVerfahren.SelectedIndex > 1 Then
                sTemp = "EC(20) = " & Format(EC_20, My.Resources.LFormat) & " " & lstUnit.Text
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
                sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CFactor) & " " & Format(conf_factor_20, My.Resources.LFormat) & " [" & lstUnit.Text & "]"
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
                sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CRange) & " " & Format(conf_20_min, My.Resources.LFormat) & " - " & Format(conf_20_max, My.Resources.LFormat) & " [" & lstUnit.Text & "]"
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
            End If

            sTemp = "EC(20) = " & Format(EC_20_Pro, My.Resources.LFormat) & " %"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CFactor) & " " & Format(conf_factor_20_Pro, My.Resources.LFormat) & " [%]"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.CRange) & " " & Format(conf_20_min_Pro, My.Resources.LFormat) & " - " & Format(conf_20_max_Pro, My.Resources.LFormat) & " [%]"
            e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)

            ' If chkPrintValues is checked, the table page follows. Otherwise the signature is
            ' placed eight rows above the bottom margin, independent of the current Y, and the
            ' print job ends with this page.
            If chkPrintValues.Checked = True Then

                'weiter zum Grüenen Blatt
                e.HasMorePages = True
            Else

                'we print the signature on the right side

                Y = e.MarginBounds.Bottom - Zeile10 * 8
                ' The signature uses the same X as the EC(20) column, so it sits on the right
                ' side.
                X = 420
                sTemp = "__________________________"
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                Y += CSng(Zeile10 * 1.2)
                sTemp = MyParent._lang.GetLangVal("PR", My.Resources.Signature)
                e.Graphics.DrawString(sTemp, ArialBold10, MyPinsel, X, Y)
                e.HasMorePages = False
            End If

        End Using

    End Sub

    ' Gruene Ergebnisseite

    Private Sub PrintPage2(ByRef X As Single, ByRef Y As Single, ByRef e As PrintPageEventArgs,
                    ByVal Zeile10 As Single, ByVal Zeile12 As Single, ByRef MyPinsel As SolidBrush)

        Dim sTemp As String = String.Empty

        ' The table page starts at X = 60, one Zeile12 below the incoming Y. Unlike PrintPage1,
        ' this method uses the Zeile10 value passed in by the caller.
        X = 60
        Y += Zeile12

        Using LittlerArial10 As Font = New Font(My.Resources.Arial, 10, FontStyle.Regular)

            ' The loop counts visible grid columns and skips the last grid column. It starts from
            ' -1, so i ends as count - 1 and playout gets exactly one slot per printed column.
            Dim i As Integer = -1
            Dim cl As Integer
            For cl = 0 To Grid1.Columns.Count - 2
                If Grid1.Columns(cl).Visible = True Then i += 1
            Next
            Dim playout(i) As Single
            i = 0
            playout(i) = X

            Dim ntitle As Integer = 0

            ' Header positions are built left to right: each next column starts at the current x
            ' plus the measured header width plus 10. Grid column 2 is sized from the NUL resource
            ' text instead of its own header. The guard stops the loop from writing past the last
            ' slot.
            For ntitle = 0 To Grid1.Columns.Count - 2
                Using ArialBold101 As Font = New Font(My.Resources.Arial, 10, FontStyle.Bold)
                    If Grid1.Columns(ntitle).Visible = True Then
                        sTemp = Grid1.Columns(ntitle).HeaderText
                        e.Graphics.DrawString(sTemp, ArialBold101, MyPinsel, playout(i), Y)
                        If i <= playout.GetUpperBound(0) - 1 Then
                            If ntitle = 2 Then
                                playout(i + 1) = playout(i) + e.Graphics.MeasureString(My.Resources.NUL, ArialBold101).Width + 10
                            Else
                                playout(i + 1) = playout(i) + e.Graphics.MeasureString(sTemp, ArialBold101).Width + 10
                            End If
                        End If
                        i += 1
                    End If
                End Using
            Next

            Y += CSng(Zeile10 * 1.1)

            Dim nrow As Integer = 0, ncol As Integer = 0

            ' Row cells are read from dtTox by the same column index as Grid1. This relies on the
            ' table's column order matching the grid's, and the last column is skipped in both
            ' cases.
            For nrow = 0 To dtTox.Rows.Count - 1 'Row
                i = 0
                For ncol = 0 To Grid1.Columns.Count - 2

                    If Grid1.Columns(ncol).Visible = True Then
                        sTemp = dtTox.Rows(nrow)(ncol).ToString()
                        ' For column 2, the printed value becomes "D" whenever the row's Deleted
                        ' field converts to False; otherwise the stored value is printed.
                        If ncol = 2 AndAlso CBool(dtTox.Rows(nrow)(My.Resources.Deleted)) = False Then
                            sTemp = "D"
                        End If


                        e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, playout(i), Y)
                        i += 1
                    End If
                Next
                ' Each data row advances the cursor by 1.1 rows, the same spacing as after the
                ' header.
                Y += CSng(Zeile10 * 1.1)
            Next

            Y += CSng(Zeile10)
            X = 60

            ' The legend text is drawn in the regular font, but the spacing between entries is
            ' measured with this bold font plus 10. This makes the gaps slightly wider than the
            ' drawn text.
            Using ArialBold10 As Font = New Font(My.Resources.Arial, 10, FontStyle.Bold)
                sTemp = "S :  # " & MyParent._lang.GetLangVal(My.Resources.frmLumi, "UsedIn")
                e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)
                X += e.Graphics.MeasureString(sTemp, ArialBold10).Width + 10

                sTemp = "- : " & MyParent._lang.GetLangVal(My.Resources.frmLumi, "Rejected")
                e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)
                X += e.Graphics.MeasureString(sTemp, ArialBold10).Width + 10

                sTemp = "D : " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.Deleted)
                e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)
                X += e.Graphics.MeasureString(sTemp, ArialBold10).Width + 10

                sTemp = "NUL : " & MyParent._lang.GetLangVal(My.Resources.frmLumi, "Control")
                e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)
                X = 60

                Y += CSng(Zeile10 * 3)

            End Using

            'we print the signature on the right side

            Y = e.MarginBounds.Bottom - Zeile10 * 8
            X = 420
            sTemp = "__________________________"
            e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)
            Y += CSng(Zeile10 * 1.2)
            sTemp = MyParent._lang.GetLangVal("PR", My.Resources.Signature)
            e.Graphics.DrawString(sTemp, LittlerArial10, MyPinsel, X, Y)

        End Using

        ' Clearing HasMorePages makes this page the last one of the print job.
        e.HasMorePages = False

    End Sub

#End Region

#Region "Lesen / Schreiben der File"

    'Versuch eine Messung aus einer Datei zu laden
    Private Sub LoadMeasurement()

        ' Any failure in the dialog, file reading or parsing is passed to WriteError, and the form
        ' keeps whatever state it had reached.
        Try
            Dim sAll As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "AllFiles")
            Dim sBio As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "File")
            Dim Result As DialogResult = DialogResult.None
            Dim sPath As String = String.Empty
            Dim sText As String = String.Empty

            Using FD As OpenFileDialog = New OpenFileDialog
                ' The filter text comes from a resource template: the X6 and Y6 placeholders are
                ' replaced by the localized names for the file type and for all files.
                FD.Filter = My.Resources.DialogFilterNC.Replace(My.Resources.X6, sBio).Replace(My.Resources.Y6, sAll)
                FD.FilterIndex = 0
                FD.DefaultExt = My.Resources.ExtNC
                FD.InitialDirectory = MyParent.Export_Data_Path
                FD.Title = My.Resources.OpenBioTox
                ' The file name is read before the dialog is disposed. It is only used when the
                ' result is OK.
                Result = FD.ShowDialog
                sPath = FD.FileName
            End Using

            If Result = DialogResult.OK Then
                If IO.File.Exists(sPath) Then
                    ' The writer's type and path are set first, because GetOriginalString reads
                    ' using both.
                    Me.MyParent._OriginalWriter.Original_Type = frmDataexport.enumOriginalType.Lumi
                    Me.MyParent._OriginalWriter.SetFilePath = sPath
                    sText = Me.MyParent._OriginalWriter.GetOriginalString
                    ' Texts of 10 characters or fewer are ignored, and the table and controls are
                    ' left unchanged.
                    If sText.Length > 10 Then
                        Call ConvertStringToTable(sText)
                    End If
                End If

            End If

        Catch ex As Exception
            Call WriteError("Sub LoadMeasurement", ex)
        End Try

    End Sub

    'Versuch die Messung in die Datei zu schreiben
    Private Sub SaveMeasurement()

        Try
            Dim Result As DialogResult = DialogResult.None
            ' FileName is cleared first and then takes the dialog's file name. The first printed
            ' page shows this name as the data file.
            Me.FileName = String.Empty
            Dim sAll As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "AllFiles")
            Dim sBio As String = MyParent._lang.GetLangVal(My.Resources.frmLumi, "File")

            Using FD As SaveFileDialog = New SaveFileDialog

                FD.OverwritePrompt = True
                FD.DefaultExt = My.Resources.ExtNC
                FD.Filter = My.Resources.DialogFilterNC.Replace(My.Resources.X6, sBio).Replace(My.Resources.Y6, sAll)
                FD.FilterIndex = 0
                FD.InitialDirectory = MyParent.Export_Data_Path
                FD.Title = My.Resources.SaveBioTox
                Result = FD.ShowDialog
                Me.FileName = FD.FileName
            End Using

            If Result = DialogResult.OK Then
                ' The writer is given the Lumi type before the text is assigned to the indexed
                ' SetOriginalString property for the chosen path.
                Dim sText As String = Me.ConvertTableToString
                MyParent._OriginalWriter.Original_Type = frmDataexport.enumOriginalType.Lumi
                MyParent._OriginalWriter.SetOriginalString(Me.FileName) = sText
                ' Printing becomes available only after a save that went through the OK path.
                Me.cmdPrint.Enabled = True
            End If

        Catch ex As Exception
            Call WriteError("Sub SaveMeasurement", ex)
        End Try

    End Sub

    Private Function ConvertTableToString() As String
        Try
            ' The first text line holds 10 fields in a fixed order: three list indexes, four
            ' checkbox states as True/False, then three trimmed texts. ConvertStringToTable reads
            ' them back by position 0 to 9, so the order here must stay the same.
            Dim sbText As StringBuilder = New StringBuilder(2000)

            'comboboxes and checkboxes go first
            sbText.Append(Me.lstAnzahl.SelectedIndex.ToString(Me.CI) & ";")
            sbText.Append(Me.lstUnit.SelectedIndex.ToString(Me.CI) & ";")
            sbText.Append(Me.lstVerfahren.SelectedIndex.ToString(Me.CI) & ";")
            sbText.Append(Me.chkMin5.Checked.ToString & ";")
            sbText.Append(Me.chkMin15.Checked.ToString & ";")
            sbText.Append(Me.chkMin30.Checked.ToString & ";")
            sbText.Append(Me.chkSimulation.Checked.ToString & ";")
            sbText.Append(Me.txtInitial.Text.Trim & ";")
            sbText.Append(Me.txtProbe.Text.Trim & ";")
            sbText.Append(Me.txtLOT.Text.Trim & vbNewLine)

            'table content goes next
            Dim rRow As DataRow = Nothing
            Dim z As Integer
            Dim nCol As Integer
            Dim dt As DataTable = Me.dtTox
            ' Each row becomes one line with all column values separated by ";" and no separator
            ' after the last one. The reader accepts only lines with exactly 14 fields, which
            ' matches a dtTox with 14 columns.
            For z = 0 To dt.Rows.Count - 1
                rRow = dt.Rows(z)
                For nCol = 0 To dt.Columns.Count - 2
                    sbText.Append(rRow(nCol).ToString & ";")
                Next
                sbText.Append(rRow(dt.Columns.Count - 1).ToString & vbNewLine)
            Next
            dt = Nothing

            Return sbText.ToString
        Catch ex As Exception
            Call WriteError("Function ConvertTableToString", ex)
        End Try
        ' This is reached only after an exception; SaveMeasurement then still passes the empty
        ' string to the writer.
        Return String.Empty
    End Function

    'Konvertierung eines Strings in die Tabelle
    Private Sub ConvertStringToTable(ByRef T As String)

        Try
            Dim dt As DataTable = Me.dtTox
            If T.Length > 0 Then
                Dim Felder() As String = Nothing

                ' The lines are split on CR alone. Lines written with vbNewLine (CR LF) therefore
                ' keep a leading LF in their first field, which the Trim on field 0 removes. The
                ' lone LF left after the final line break forms a one-field line, which the
                ' 14-field check skips.
                Dim Zeilen As String() = T.Split(ControlChars.Cr)
                ' Split always returns at least one element, so this block runs for any non-empty
                ' text.
                If Zeilen.GetUpperBound(0) > -1 Then

                    Felder = Zeilen(0).Split(";"c)
                    ' The indexes are applied to the list boxes before any rows are loaded. A
                    ' header with fewer than 10 fields throws here, and the Catch reports the
                    ' error.
                    Me.lstAnzahl.SelectedIndex = CInt(Felder(0))
                    Me.lstUnit.SelectedIndex = CInt(Felder(1))
                    Me.lstVerfahren.SelectedIndex = CInt(Felder(2))

                    ' The checkbox states are held in locals that shadow the controls. The time
                    ' boxes are applied only after the rows are added, so the table is already
                    ' filled when they change. Simulation comes first: switching it swaps or
                    ' refills the table and the texts, which the file then overwrites.
                    Dim chkMin5 As Boolean = CBool(Felder(3))
                    Dim chkMin15 As Boolean = CBool(Felder(4))
                    Dim chkMin30 As Boolean = CBool(Felder(5))
                    Dim chkSimulation As Boolean = CBool(Felder(6))
                    Me.chkSimulation.Checked = chkSimulation

                    Me.txtInitial.Text = Felder(7)
                    Me.txtProbe.Text = Felder(8)
                    Me.txtLOT.Text = Felder(9)
                    ' The list boxes above may have built a new table (InitializeGrid): the rows
                    ' go into the one the grid shows now.
                    dt = Me.dtTox
                    dt.Rows.Clear()
                    Dim i As Integer
                    For i = 1 To Zeilen.GetUpperBound(0)

                        Felder = Zeilen(i).Split(";"c)
                        ' Lines with any field count other than 14 are skipped without notice.
                        If Felder.Length = 14 Then

                            ' Blank numeric fields (1 and 3 to 12) become "0". Text fields 0 and 2
                            ' and the flag in field 13 are kept as they are.
                            If Felder(1).Trim = String.Empty Then Felder(1) = "0"
                            If Felder(3).Trim = String.Empty Then Felder(3) = "0"
                            If Felder(4).Trim = String.Empty Then Felder(4) = "0"
                            If Felder(5).Trim = String.Empty Then Felder(5) = "0"
                            If Felder(6).Trim = String.Empty Then Felder(6) = "0"
                            If Felder(7).Trim = String.Empty Then Felder(7) = "0"
                            If Felder(8).Trim = String.Empty Then Felder(8) = "0"
                            If Felder(9).Trim = String.Empty Then Felder(9) = "0"
                            If Felder(10).Trim = String.Empty Then Felder(10) = "0"
                            If Felder(11).Trim = String.Empty Then Felder(11) = "0"
                            If Felder(12).Trim = String.Empty Then Felder(12) = "0"


                            ' Val only accepts "." as the decimal point, whatever the culture. For
                            ' example, "1,5" becomes "1.5" and Val gives 1.5; without the
                            ' replacement Val("1,5") would give 1.
                            Felder(1) = Felder(1).Replace(",", ".")
                            Felder(7) = Felder(7).Replace(",", ".")
                            Felder(8) = Felder(8).Replace(",", ".")
                            Felder(9) = Felder(9).Replace(",", ".")
                            Felder(10) = Felder(10).Replace(",", ".")
                            Felder(11) = Felder(11).Replace(",", ".")
                            Felder(12) = Felder(12).Replace(",", ".")

                            Dim rnew As DataRow = dt.NewRow
                            rnew(0) = Felder(0).Trim
                            rnew(1) = Val(Felder(1).Trim)
                            rnew(2) = Felder(2).Trim
                            ' Fields 3 to 6 are stored as integers. CInt rounds half to even, so
                            ' "2.5" becomes 2.
                            rnew(3) = CInt(Val(Felder(3).Trim))
                            rnew(4) = CInt(Val(Felder(4).Trim))
                            rnew(5) = CInt(Val(Felder(5).Trim))
                            rnew(6) = CInt(Val(Felder(6).Trim))
                            rnew(7) = Val(Felder(7).Trim)
                            rnew(8) = Val(Felder(8).Trim)
                            rnew(9) = Val(Felder(9).Trim)
                            rnew(10) = Val(Felder(10).Trim)
                            rnew(11) = Val(Felder(11).Trim)
                            rnew(12) = Val(Felder(12).Trim)
                            ' Field 13 is written only if the current table has a column for it.
                            ' Lines that reach this point always have 14 fields, so the second
                            ' condition always holds here.
                            If dtTox.Columns.Count > 13 AndAlso Felder.GetUpperBound(0) > 12 Then
                                rnew(13) = CBool(Felder(13).Trim)
                            End If
                            dt.Rows.Add(rnew)

                        End If

                    Next

                    Me.chkMin5.Checked = chkMin5
                    Me.chkMin15.Checked = chkMin15
                    Me.chkMin30.Checked = chkMin30


                End If

            End If

            dt = Nothing
            ' AcceptChanges marks the loaded rows as unchanged, and Refresh redraws the grid. Both
            ' run even when T is empty.
            dtTox.AcceptChanges()
            Me.Grid1.Refresh()

        Catch ex As Exception
            Call WriteError("Sub ConvertStringToTable", ex)
        End Try

    End Sub

#End Region

End Class
