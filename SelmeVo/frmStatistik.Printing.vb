' Prints the statistics report of this form as a multi-page document through the PrintPage event,
' which is raised once per page for as long as the handler leaves HasMorePages set to True. Two
' form fields carry state from one call to the next: Seite decides whether the summary page or a
' table page is drawn, and StartIndex tells a table page at which measurement row to begin. The
' first page lays out the settings, the regression figures and the graph image. Later pages list
' the data rows, and the second page also holds the limit values, the regression equation, the
' factors and the remarks. Text lookups go through the parent's language object, which is switched
' to the protocol language before drawing and back to the form language afterwards.
Imports System.Drawing.Printing

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    ''' <summary>
    ''' Each call draws exactly one page at fixed absolute coordinates. Vertical positions are kept
    ''' in Y0 (main column) and GraphY (right-hand column on page 2) and are moved down in multiples
    ''' of measured font heights after each line is drawn.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' The picture currently shown in Picture1; only page 1 draws it, scaled into a square
        ' beside the figures.
        Dim g As Image = Me.Picture1.Image
        Dim Rec As New Rectangle
        Dim Einheit As String = String.Empty

        ' Receives the start position returned by PreparePrintA; element 0 is used as the X and
        ' element 1 as the Y coordinate below.
        Dim StartXY As Double()
        ' Becomes True only when the row loop stops early at row index 24; on table pages it alone
        ' decides whether another page is requested.
        Dim TabelleGehtWeiter As Boolean = False
        Dim x As Integer = 0
        Dim c1 As String = String.Empty
        Dim c2 As String = String.Empty
        Dim c3 As String = String.Empty
        Dim Y0, X0, LineH, BodyH As Single
        Dim GraphY As Single
        Dim sNumb As String = String.Empty
        Dim GY As Single

        Try
            With Me.PrintDocument1

                ' These document and page settings are applied again on every page call, with
                ' margins, orientation and the localized document title.
                .DocumentName = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Title")

                .DefaultPageSettings.Margins.Top = 0
                .DefaultPageSettings.Margins.Left = 0
                .DefaultPageSettings.Margins.Right = 725

                .DefaultPageSettings.Landscape = False
                .PrinterSettings.DefaultPageSettings.Landscape = False

            End With

            ' Switches the parent's lookups to the protocol language so every GetLangVal call on
            ' this page returns protocol text; SetFormLanguage after the Try block switches back.
            MyParent.SetProtocolLanguage()
            Einheit = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ShortExt")

            ' Page total passed to the header. One table page holds at most 25 rows (indices up to
            ' 24), so 24 or fewer points give 2 pages (summary plus one table page) and more give
            ' 3; for example 30 points give 3 pages.
            Dim AnzahlSeiten As Integer = 2
            If Me.Messpunkte > 24 Then
                AnzahlSeiten = 3
            End If

            ' The fonts are created only to measure heights and are disposed at once. LineH and
            ' BodyH are used for spacing on page 1, while GY, the height of the 10-point font, is
            ' the unit for nearly every vertical step.
            Using aFontHeader As New Font(My.Resources.Arial, 16, FontStyle.Bold)
                LineH = e.Graphics.MeasureString("TEST", aFontHeader).Height
            End Using
            Using aFontLabel As New Font(My.Resources.Arial, 12, FontStyle.Regular)
                BodyH = e.Graphics.MeasureString("TEST", aFontLabel).Height
            End Using

            Using fonrblack As New SolidBrush(Color.Black)
                Using nFont As New Font(My.Resources.Arial, 10, FontStyle.Regular)
                    GY = e.Graphics.MeasureString("TEST", nFont).Height

                    Using nBoldFont As New Font(My.Resources.Arial, 10, FontStyle.Bold)
                        Using nBoldFont_12 As New Font(My.Resources.Arial, 12, FontStyle.Bold)

                            ' Incremented before branching, so the first call of a job sees 1.
                            ' Neither Seite nor StartIndex is reset in this method, so each print
                            ' job relies on both holding their starting values when printing
                            ' begins.
                            Me.Seite += 1
                            If Me.Seite = 1 Then

                                ' Use_GUID chooses between two PreparePrintA call forms. Both get
                                ' the current page number and the page total so the header can
                                ' show them, and both return the position where this page's
                                ' content may start.
                                If Me.MyParent.Use_GUID Then
                                    StartXY = Me.MyParent.PreparePrintA(Me.PrintDocument1, e, "Standard Test", String.Empty, Me.Seite, AnzahlSeiten, Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Title"), True)
                                Else
                                    StartXY = Me.MyParent.PreparePrintA(Me.PrintDocument1, e, String.Empty, Me.Seite, AnzahlSeiten, Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Title"), True, False)
                                End If

                                X0 = StartXY(0)
                                Y0 = StartXY(1)
                                ' The creation date and time are placed at a fixed X of 560 on the
                                ' header's Y, replacing StartXY(0). After that the left column
                                ' starts at X 60, and Y0 moves down by one header height plus one
                                ' body height.
                                X0 = 560
                                Using at As New Font(My.Resources.Arial, 9, FontStyle.Regular)
                                    sNumb = Me.Ersteller.CreationDate & "   " & Me.Ersteller.CreationTime
                                    e.Graphics.DrawString(sNumb, at, fonrblack, X0, Y0)

                                    X0 = 60
                                    Y0 = Y0 + LineH + BodyH
                                End Using

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.Photometer, "Name") & " : "
                                sNumb = sNumb & " " & Me.txtMethodenname.Text
                                e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, Y0)
                                Y0 = Y0 + 2 * GY

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "GroupBox2") & " : "
                                ' The serial number is preferred when its trimmed text is longer
                                ' than three characters; " A12 " trims to "A12", which is exactly
                                ' three characters, so the Photometer value is printed instead.
                                If Me.MyParent._Photometer.Seriennummer.Trim.Length > 3 Then
                                    sNumb = sNumb & " " & Me.MyParent._Photometer.Seriennummer
                                Else
                                    sNumb = sNumb & " " & Me.MyParent._Photometer.Photometer
                                End If
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                ' The settings block is laid out as two columns on a shared Y:
                                ' left entries at X 350's partner X 60, right entries at X 350,
                                ' and Y0 moves down 1.3 GY after each pair.
                                X0 = 350
                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.General, "Operator") & " : "
                                sNumb = sNumb & " " & Environment.UserName
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                Y0 = Y0 + 1.3 * GY
                                X0 = 60
                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Anzahl")
                                sNumb = sNumb & " " & Me.GetAllPoints.ToString(CI)
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                X0 = 350
                                sNumb = Me.MyParent._lang.GetLangVal("frmCreateMethod", "WL") & " : "
                                sNumb = sNumb & " " & Me.lstWellenlänge.Text & " nm"
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                Y0 = Y0 + 1.3 * GY
                                X0 = 60
                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Unit")
                                sNumb = sNumb & " " & Me.lstEinheit.Text
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                X0 = 350
                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Reg")
                                sNumb = sNumb & " " & Me.lstReg.Text
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.3 * GY
                                X0 = 60

                                ' The simulation notice is drawn in the 12-point bold font, so the
                                ' step after it is based on BodyH rather than GY.
                                If Me.chkSimulation.Checked Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "SimulationMode")
                                    e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.3 * BodyH
                                End If

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Typ") & " "
                                If Me.optWater.Checked Then
                                    sNumb = sNumb & Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Blind1")
                                Else
                                    sNumb = sNumb & Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Blind2")
                                End If
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                X0 = 350
                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmScandaten, "Label2")
                                ' If nothing is selected in lstKüvette, SelectedItem is Nothing
                                ' and ToString throws; the Catch then logs the error and ends the
                                ' print job.
                                sNumb = sNumb & " : " & Me.lstKüvette.SelectedItem.ToString & " mm"
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)

                                X0 = 60
                                ' With chkNull checked, the note line takes 1.3 GY and is followed
                                ' by 4.7 GY, which is 6 GY in all; without it the gap is 5 GY, so
                                ' the title below sits one GY lower when the note is printed.
                                If Me.chkNull.Checked Then

                                    Y0 = Y0 + 1.3 * GY
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "chkNull2")
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 4.7 * GY
                                Else
                                    Y0 = Y0 + 5 * GY
                                End If

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Title2")
                                e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, Y0)
                                Y0 = Y0 + 2 * GY

                                ' The graph goes into a 295 by 295 square at X 412, starting at
                                ' the line after the title, so it stands to the right of the
                                ' figures printed at X 60; ScaleImage on the parent draws it into
                                ' that rectangle.
                                Rec = New Rectangle(412, CInt(Y0), 295, 295)
                                Me.MyParent.ScaleImage(e.Graphics, g, Rec)

                                sNumb = " "
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 2 * GY

                                ' Threshold pattern used for V, Sy0, SF0, SF1, verfSt and
                                ' verfVarKo: below 0.0001 the label reads "<", otherwise "=", and
                                ' the value is still formatted to four decimals. For example
                                ' 0.00003 prints "Va < 0.0000" and 0.01234 prints "Va = 0.0123";
                                ' negative values also take "<". The arrays are indexed by
                                ' lstReg.SelectedIndex, and an index of -1 throws, which ends the
                                ' job through the Catch.
                                If Me.V(Me.lstReg.SelectedIndex) < 0.0001 Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Varianz") & " Va < "
                                Else
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Varianz") & " Va = "
                                End If
                                sNumb = sNumb & Format(Me.V(Me.lstReg.SelectedIndex), "0.0000")
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "R") & " R^2 = "
                                sNumb = sNumb & " " & Format(Me.K(Me.lstReg.SelectedIndex), "0.0000")
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                If Me.Sy0(Me.lstReg.SelectedIndex) < 0.0001 Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Restst") & " Sy,x < "
                                Else
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Restst") & " Sy,x = "
                                End If
                                sNumb = sNumb & " " & Format(Me.Sy0(Me.lstReg.SelectedIndex), "0.0000") & " " & Einheit
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                ' When IsDINMethod is above 0, a comparison line with fixed
                                ' figures is added. For the value 1 the figure is written as a
                                ' literal string; for other positive values the decimal literal is
                                ' parsed with Val, which always reads a period as the decimal
                                ' point, and is then formatted with CI, so its separator follows
                                ' CI.
                                If Me.IsDINMethod > 0 Then
                                    If Me.IsDINMethod = 1 Then
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Restst") & " Sy,x(DIN) = 192"
                                    Else
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Restst") & " Sy,x(DIN) = " & Val("0.0192").ToString(CI).Trim
                                    End If
                                    sNumb = sNumb & " " & Einheit
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.4 * GY
                                End If

                                ' S(F0) and S(F1) are printed only when index 0 is selected, and
                                ' they always read element 0 of SF0 and SF1.
                                If Me.lstReg.SelectedIndex = 0 Then
                                    If Me.SF0(0) < 0.0001 Then
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Stv") & " a S(F0) < "
                                    Else
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Stv") & " a S(F0) = "
                                    End If
                                    sNumb = sNumb & " " & Format(Me.SF0(0), "0.0000") & Einheit
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.4 * GY

                                    If Me.SF1(0) < 0.0001 Then
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Stv") & " b S(F1) < "
                                    Else
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Stv") & " b S(F1) = "
                                    End If
                                    ' The unit printed for S(F1) is Einheit divided by the trimmed
                                    ' lstEinheit text.
                                    sNumb = sNumb & " " & Format(Me.SF1(0), "0.0000") & " " & Einheit & "/" & Me.lstEinheit.Text.Trim
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.4 * GY
                                End If

                                If Me.verfSt(Me.lstReg.SelectedIndex) < 0.0001 Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "VerfSt") & " s(x0) < "
                                Else
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "VerfSt") & " s(x0) = "
                                End If
                                sNumb = sNumb & " " & Format(Me.verfSt(Me.lstReg.SelectedIndex), "0.0000") & " " & Me.lstEinheit.Text.Trim
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                If Me.IsDINMethod > 0 Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "VerfSt") & " s(x0),(DIN) = " & Val("0.0199").ToString(CI).Trim
                                    sNumb = sNumb & " " & Me.lstEinheit.Text.Trim
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.4 * GY
                                End If


                                If Me.verfVarKo(Me.lstReg.SelectedIndex) < 0.0001 Then
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "VerfVar") & " V(x0) < "
                                Else
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "VerfVar") & " V(x0) = "
                                End If
                                sNumb = sNumb & " " & Format(Me.verfVarKo(Me.lstReg.SelectedIndex), "0.0000") & " %"
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                sNumb = "Sx = "
                                sNumb = sNumb & Format(Me.Sx(Me.lstReg.SelectedIndex), "0.0000") & " " & Me.lstEinheit.Text.Trim
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                sNumb = "Sy = "
                                sNumb = sNumb & Format(Me.Sy(Me.lstReg.SelectedIndex), "0.0000") & " " & Einheit
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                sNumb = "Sxy = "
                                sNumb = sNumb & Format(Me.Sxy(Me.lstReg.SelectedIndex), "0.0000")
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "KritischerWert") & " = "
                                ' The critical Y value comes from RegRechner.Get_Borders and is
                                ' formatted to four decimals with Einheit as its unit.
                                sNumb = sNumb & Format(Me.RegRechner.Get_Borders.KritischerY_Wert, "0.0000") & " " & Einheit
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.4 * GY

                                If Me.IsDINMethod > 0 Then
                                    If Me.IsDINMethod = 1 Then
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "KritischerWert") & " = 3154"
                                    Else
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "KritischerWert") & " = " & Val("0.3154").ToString(CI).Trim
                                    End If
                                    sNumb = sNumb & " " & Einheit
                                    e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.4 * GY
                                End If

                                ' Page 1 always asks for another page, because at least one table
                                ' page follows the summary.
                                e.HasMorePages = True

                            End If


                            ' A separate If, not an ElseIf; once page 1 has been drawn Seite is at
                            ' least 2 on the next call, so this block serves every later page.
                            If Me.Seite > 1 Then
                                TabelleGehtWeiter = False

                                If Me.MyParent.Use_GUID Then
                                    ' Later pages pass "@@@@@" as the title argument where page 1
                                    ' passes the localized title.
                                    StartXY = Me.MyParent.PreparePrintA(Me.PrintDocument1, e, "Standard Test", String.Empty, Me.Seite, AnzahlSeiten, "@@@@@", True)
                                Else
                                    StartXY = Me.MyParent.PreparePrintA(Me.PrintDocument1, e, String.Empty, Me.Seite, AnzahlSeiten, "@@@@@", True, False)
                                End If

                                ' X comes from the header start, but Y is fixed at 150 on every
                                ' table page instead of using StartXY(1).
                                X0 = StartXY(0)
                                Y0 = 150
                                Dim sScreeningValue As String = String.Empty
                                ' Maps the lstAlpha index to the percentage text used in the limit
                                ' lines and in the legend. Any index outside 0 to 5, such as -1
                                ' when nothing is selected, leaves the text empty.
                                Select Case Me.lstAlpha.SelectedIndex
                                    Case Is = 0
                                        sScreeningValue = "90%"
                                    Case Is = 1
                                        sScreeningValue = "95%"
                                    Case Is = 2
                                        sScreeningValue = "99%"
                                    Case Is = 3
                                        sScreeningValue = "99.5%"
                                    Case Is = 4
                                        sScreeningValue = "99.9%"
                                    Case Is = 5
                                        sScreeningValue = "95%"
                                End Select

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.Photometer, "Name") & " : "
                                sNumb = sNumb & " " & Me.txtMethodenname.Text
                                e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.3 * GY

                                ' Only page 2 gets this block: the three limit values and VB1 for
                                ' index 0, and VB2 for index 2; page 3 goes straight to the table.
                                If Me.Seite = 2 Then
                                    If Me.lstReg.SelectedIndex = 0 Then
                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Nachweisgrenze") & " (DIN 32645, "
                                        sNumb = sNumb & "P: " & sScreeningValue & ") = "
                                        ' Each limit comes from RegRechner.Get_Borders, is
                                        ' formatted to four decimals with the lstEinheit unit,
                                        ' and, when IsDINMethod is above 0, is followed by a fixed
                                        ' comparison figure in parentheses formatted the same way
                                        ' as above.
                                        sNumb = sNumb & " " & Format(Me.RegRechner.Get_Borders.Nachweisgrenze, "0.0000") & " " & Me.lstEinheit.Text.Trim
                                        If IsDINMethod > 0 Then
                                            sNumb = sNumb & "   (DIN = " & Val("0.070").ToString(CI).Trim
                                            sNumb = sNumb & " " & Me.lstEinheit.Text.Trim & ")"
                                        End If
                                        e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                        Y0 = Y0 + 1.3 * GY

                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Erfassungsgrenze") & " (DIN 32645, "
                                        sNumb = sNumb & "P: " & sScreeningValue & ") = "
                                        sNumb = sNumb & " " & Format(Me.RegRechner.Get_Borders.Erfassungsgrenze, "0.0000") & " " & Me.lstEinheit.Text.Trim
                                        If IsDINMethod > 0 Then
                                            sNumb = sNumb & "   (DIN = " & Val("0.13").ToString(CI).Trim
                                            sNumb = sNumb & " " & Me.lstEinheit.Text.Trim & ")"
                                        End If
                                        e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                        Y0 = Y0 + 1.3 * GY

                                        sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Bestimmungsgrenze") & " (DIN 32645, "
                                        sNumb = sNumb & "P: " & sScreeningValue & ", k=3) = "
                                        sNumb = sNumb & " " & Format(Me.RegRechner.Get_Borders.Bestimmungsgrenze, "0.0000") & " " & Me.lstEinheit.Text.Trim
                                        If IsDINMethod > 0 Then
                                            sNumb = sNumb & "   (DIN = " & Val("0.21").ToString(CI).Trim
                                            sNumb = sNumb & " " & Me.lstEinheit.Text.Trim & ")"
                                        End If
                                        e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                        Y0 = Y0 + 1.3 * GY

                                        sNumb = "VB(1/2) ="
                                        ' VB1 is formatted to three decimals with a ± sign. A 4 GY
                                        ' gap follows, leaving room before the table heading.
                                        sNumb = sNumb & " ±" & Format(Me.VB1, "0.000") & " " & Me.lstEinheit.Text
                                        e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                        Y0 = Y0 + 4 * GY
                                    End If

                                    If Me.lstReg.SelectedIndex = 2 Then
                                        sNumb = "VB(1/2) ="
                                        sNumb = sNumb & " ±" & Format(Me.VB2, "0.000") & " " & Me.lstEinheit.Text
                                        e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0)
                                        Y0 = Y0 + 4 * GY
                                    End If
                                End If

                                sNumb = Me.MyParent._lang.GetLangVal(My.Resources.General, "Werte")
                                ' GraphY keeps the Y of the table heading so that the right-hand
                                ' column at X 400 starts level with the table.
                                GraphY = Y0
                                e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, Y0)
                                Y0 = Y0 + 2.3 * GY
                                ' Column layout: the row number is at X 90, Item(1) is at X 210
                                ' under the Einheit heading, Item(2) is at X 280 under the
                                ' lstEinheit heading, and the status symbol is at X 350.
                                X0 = 90
                                e.Graphics.DrawString(Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Standard"), nBoldFont, fonrblack, X0, Y0)
                                X0 = 210
                                e.Graphics.DrawString(Einheit, nBoldFont, fonrblack, X0, Y0)
                                X0 = 280
                                e.Graphics.DrawString(Me.lstEinheit.Text, nBoldFont, fonrblack, X0, Y0)
                                Y0 = Y0 + 1.2 * GY

                                x = 0
                                c1 = String.Empty
                                c2 = String.Empty
                                TabelleGehtWeiter = False
                                ' Rows run from StartIndex to Messpunkte - 1 and are numbered from
                                ' 1 as x + 1. With 30 points, page 2 prints indices 0 to 24
                                ' (numbers 1 to 25) and breaks at 24; page 3 prints 25 to 29,
                                ' where the x = 24 test cannot fire because the loop starts at 25.
                                For x = Me.StartIndex To Me.Messpunkte - 1
                                    c1 = Me.dt.Rows(x).Item(1).ToString
                                    c2 = Me.dt.Rows(x).Item(2).ToString
                                    ' Status symbol: a row whose Item(3) is True gets "x" when
                                    ' Outlier(x) is set and "*" otherwise, and a False row gets
                                    ' "-". A DBNull in Item(3) makes CBool throw, which ends the
                                    ' job through the Catch.
                                    If CBool(Me.dt.Rows(x).Item(3)) Then
                                        If Me.Outlier(x) Then c3 = "x" Else c3 = "*"
                                    Else
                                        c3 = "-"
                                    End If
                                    X0 = 90
                                    e.Graphics.DrawString((x + 1).ToString(CI), nFont, fonrblack, X0, Y0)
                                    X0 = 210
                                    e.Graphics.DrawString(c1, nFont, fonrblack, X0, Y0)
                                    X0 = 280
                                    e.Graphics.DrawString(c2, nFont, fonrblack, X0, Y0)
                                    X0 = 350
                                    e.Graphics.DrawString(c3, nFont, fonrblack, X0, Y0)
                                    Y0 = Y0 + 1.1 * GY

                                    ' Stops after the 25th row, sets StartIndex to 25 for the next
                                    ' call and flags the continuation. Because StartIndex is set
                                    ' to a fixed 25, at most one such break happens in a job.
                                    If x = 24 Then
                                        Me.StartIndex = 25
                                        TabelleGehtWeiter = True
                                        Exit For
                                    End If
                                Next
                                X0 = 60
                                sNumb = "* : OK, - : " & Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Entfernt")
                                sNumb = sNumb & ", x : " & Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "InvalidValue")
                                sNumb = sNumb & " (" & sScreeningValue & ")"
                                ' The legend is drawn 0.4 GY below the last row. It explains the
                                ' three status symbols and ends with the selected percentage in
                                ' parentheses.
                                e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, Y0 + 0.4 * GY)

                                ' The equation, factors and remarks column is drawn only on page
                                ' 2, to the right of the table.
                                If Me.Seite = 2 Then
                                    X0 = 400
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Gleichung")
                                    e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, GraphY)
                                    GraphY = GraphY + 2 * GY
                                    ' Index i of lstReg reads element i of the coefficient arrays
                                    ' A to E. Only index 0 adds units and fixed comparison
                                    ' figures; the other cases print bare values rounded to four
                                    ' digits.
                                    Select Case Me.lstReg.SelectedIndex
                                        Case Is = 0
                                            sNumb = "Y = B * x + A"
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "A = " & Math.Round(Me.A(0), 4).ToString(CI) & "        " & Einheit
                                            If IsDINMethod > 0 Then
                                                If IsDINMethod = 1 Then
                                                    sNumb = sNumb & "   (DIN = 2481 " & Einheit & ")"
                                                Else
                                                    sNumb = sNumb & "   (DIN = " & Val("0.2481").ToString(CI).Trim & " " & Einheit & ")"
                                                End If
                                            End If
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "B = " & Math.Round(Me.B(0), 4).ToString(CI) & "        " & Einheit & "/" & Me.lstEinheit.Text
                                            If IsDINMethod > 0 Then
                                                If IsDINMethod = 1 Then
                                                    sNumb = sNumb & "   (DIN = 9662 " & Einheit & "/" & Me.lstEinheit.Text & ")"
                                                Else
                                                    sNumb = sNumb & "   (DIN = " & Val("0.9662").ToString(CI).Trim & " " & Einheit & "/" & Me.lstEinheit.Text & ")"
                                                End If
                                            End If
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 2 * GY
                                            If Not Me.A(0) = 0 Then
                                                ' Prints |A| * 100 / Ymax rounded to three digits;
                                                ' for example A(0) = -0.05 and Ymax = 2.5 give 2 %.
                                                ' The line is skipped when A is exactly zero.
                                                sNumb = "A * 100 / Y(max) = " & Math.Round(100 * Math.Abs(Me.A(0)) / Me.Ymax, 3).ToString(CI) & " %"
                                                e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                                Y0 = GraphY + 1.2 * GY
                                            End If

                                        Case Is = 1
                                            sNumb = "Y = C *x^2 + B1 * x + A"
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "A = " & Math.Round(Me.A(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "B = " & Math.Round(Me.B(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "C = " & Math.Round(Me.C(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 2 * GY
                                            If Not Me.A(1) = 0 Then
                                                sNumb = "A * 100 / Y(max) = " & Math.Round(100 * Math.Abs(Me.A(1)) / Me.Ymax, 3).ToString(CI) & " %"
                                                e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                                Y0 = GraphY + 1.2 * GY
                                            End If

                                        Case Is = 2
                                            sNumb = "Y = D * x^3 + C *x^2 + B * x + A"
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "A = " & Math.Round(Me.A(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "B = " & Math.Round(Me.B(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "C = " & Math.Round(Me.C(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "D = " & Math.Round(Me.D(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 2 * GY
                                            If Not Me.A(2) = 0 Then
                                                sNumb = "A * 100 / Y(max) = " & Math.Round(100 * Math.Abs(Me.A(2) / Me.Ymax), 3).ToString(CI) & " %"
                                                e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                                Y0 = GraphY + 1.2 * GY
                                            End If

                                        Case Is = 3
                                            sNumb = "Y = E * x^4 + D * x^3 + C *x^2 + B * x + A"
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "A = " & Math.Round(Me.A(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "B = " & Math.Round(Me.B(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "C = " & Math.Round(Me.C(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "D = " & Math.Round(Me.D(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "E = " & Math.Round(Me.[E](3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 2 * GY
                                            If Not Me.A(3) = 0 Then
                                                sNumb = "A * 100 / Y(max) = " & Math.Round(100 * Math.Abs(Me.A(3) / Me.Ymax), 3).ToString(CI) & " %"
                                                e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                                Y0 = GraphY + 1.2 * GY
                                            End If

                                    End Select
                                    ' The factors heading starts 4 GY below the point where the
                                    ' equation block ended.
                                    GraphY = GraphY + 4 * GY
                                    X0 = 400
                                    sNumb = Me.MyParent._lang.GetLangVal(My.Resources.PrintSM, "Faktoren")
                                    e.Graphics.DrawString(sNumb, nBoldFont_12, fonrblack, X0, GraphY)
                                    GraphY = GraphY + 2 * GY
                                    ' FFaktor is indexed first by the lstReg index and then by
                                    ' factor number; case i prints i + 2 factors, F0 to F(i+1).
                                    ' For example, case 3 prints F0 to F4, and only case 0 adds
                                    ' units.
                                    Select Case Me.lstReg.SelectedIndex
                                        Case Is = 0
                                            sNumb = "F0 = " & Math.Round(Me.FFaktor(0)(0), 4).ToString(CI) & "        " & Me.lstEinheit.Text
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F1 = " & Math.Round(Me.FFaktor(0)(1), 4).ToString(CI) & "        " & Me.lstEinheit.Text & "/" & Einheit
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)

                                        Case Is = 1
                                            sNumb = "F0 = " & Math.Round(Me.FFaktor(1)(0), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F1 = " & Math.Round(Me.FFaktor(1)(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F2 = " & Math.Round(Me.FFaktor(1)(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)

                                        Case Is = 2
                                            sNumb = "F0 = " & Math.Round(Me.FFaktor(2)(0), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F1 = " & Math.Round(Me.FFaktor(2)(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F2 = " & Math.Round(Me.FFaktor(2)(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F3 = " & Math.Round(Me.FFaktor(2)(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)

                                        Case Is = 3
                                            sNumb = "F0 = " & Math.Round(Me.FFaktor(3)(0), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F1 = " & Math.Round(Me.FFaktor(3)(1), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F2 = " & Math.Round(Me.FFaktor(3)(2), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F3 = " & Math.Round(Me.FFaktor(3)(3), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)
                                            GraphY = GraphY + 1.2 * GY
                                            sNumb = "F4 = " & Math.Round(Me.FFaktor(3)(4), 4).ToString(CI)
                                            e.Graphics.DrawString(sNumb, nBoldFont, fonrblack, X0, GraphY)

                                    End Select
                                    GraphY = GraphY + 3 * GY

                                    X0 = 400
                                    ' Remarks are printed only when the trimmed text is not empty.
                                    ' The text is split on vbCr and any vbLf is removed, so "a" &
                                    ' vbCrLf & "b" prints as two lines, "a" and "b", while "a" &
                                    ' vbLf & "b" has no vbCr and prints as the single line "ab".
                                    ' Each line moves down one GY.
                                    If Not Me.txtBemerkung.Text.Trim = String.Empty Then
                                        e.Graphics.DrawString(Me.MyParent._lang.GetLangVal(My.Resources.Photometer, "Bemerkung"), nBoldFont, fonrblack, X0, GraphY)
                                        GraphY += 1.5 * GY
                                        Dim quellearray As String() = Me.txtBemerkung.Text.Trim.Split(vbCr)
                                        For zeilenIndex As Integer = 0 To quellearray.GetUpperBound(0)
                                            sNumb = quellearray(zeilenIndex).Replace(vbLf, String.Empty)
                                            e.Graphics.DrawString(sNumb, nFont, fonrblack, X0, GraphY)
                                            GraphY += GY
                                        Next
                                    End If

                                End If

                                ' On table pages, only TabelleGehtWeiter decides whether another
                                ' page event follows.
                                If TabelleGehtWeiter Then e.HasMorePages = True Else e.HasMorePages = False

                            End If

                        End Using
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Any error while drawing is logged and the job ends, because no further page is
            ' requested.
            WriteError("Sub PrintDocument1_PrintPage", ex)
            e.HasMorePages = False
        Finally
            g = Nothing
            Rec = Nothing
            Einheit = String.Empty
            c1 = String.Empty
            c2 = String.Empty
            c3 = String.Empty
            sNumb = String.Empty

            Einheit = Nothing
            c1 = Nothing
            c2 = Nothing
            c3 = Nothing
            sNumb = Nothing

            StartXY = Nothing
            StartXY = Nothing
            TabelleGehtWeiter = Nothing
            x = Nothing
            Y0 = Nothing
            X0 = Nothing
            LineH = Nothing
            BodyH = Nothing
            GraphY = Nothing
            GY = Nothing
        End Try

        ' Placed after the Try block so that it also runs after a caught error. It switches the
        ' parent back from the protocol language set at the start of the page to the form
        ' language.
        MyParent.SetFormLanguage()

        MyParent.SetFormLanguage()
    End Sub

End Class
