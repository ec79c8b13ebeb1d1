' Part of a Windows form that fits a concentration–effect line to the toxicity rows held in dtTox
' and shown in Grid1, and asks the user how the rows split into series. Rows before NULLStandards
' are standards and are skipped by the statistics; the rows after them are samples. SetStatistik
' picks a gamma column from the 5, 15 or 30 Min. check boxes and runs Statistik. Statistik
' regresses log concentration on log gamma over rows flagged "#", stores slope and intercept in
' A_Konz and B_Konz, derives EC50, EC20 and confidence ranges, draws markers and curve, and fills
' the result labels. CheckStatistik reads A_Konz and B_Konz, so it must follow a Statistik run.
' GetGamma, GetGammaTag and RoundD are standalone conversion and rounding helpers.
Partial Class cmdNeu
    Inherits System.Windows.Forms.Form

#Region "Series"

    ''' <summary>
    ''' Shows the frmT0 dialog so the user picks how many series the N rows hold, and passes the
    ''' dialog's Label1 text back through Antwort. Returns 1 to 4 from the checked radio button, or
    ''' -99 when none is checked or an error occurs.
    ''' </summary>
    Private Function GetSeriesCount(ByVal N As Double, ByVal IstATP2 As Boolean, ByRef Antwort As String) As Integer
        Dim ResultSeries As Integer = -99
        Dim Rest As Double
        Dim Rest2 As Double
        Try
            ' The dialog is disposed at End Using, after its results have been read.
            Using Dlg As New frmT0
                With Dlg
                    .Set_My_Parent = MyParent
                    .Row_Count = N
                    ' In IstATP2 mode every choice includes T = 0 Min. and button 4 offers all
                    ' four times, with button 1 hidden. Otherwise buttons 1 to 3 offer one to
                    ' three of the 5, 15 and 30 Min. times, and button 4 is hidden.
                    If IstATP2 Then
                        .RadioButton1.Checked = False
                        .RadioButton1.Enabled = False
                        .RadioButton1.Visible = False
                        .RadioButton2.Enabled = True
                        .RadioButton3.Enabled = True
                        .RadioButton4.Enabled = True
                        .RadioButton2.Text = "T = 0 Min. + T = 5 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton2.Text &= " T = 0 Min. + T = 15 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton2.Text &= " T = 0 Min. + T = 30 Min."
                        .RadioButton3.Text = "T = 0 Min. + T = 5 Min. + T = 15 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton3.Text &= " T = 0 Min. + T = 5 Min. + T = 30 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton3.Text &= " T = 0 Min. + T = 15 Min. + T = 30 Min."
                        .RadioButton4.Text = "T = 0 Min. & T = 5 Min. & T = 15 Min. & T = 30 Min."
                    Else
                        .RadioButton1.Enabled = True
                        .RadioButton2.Enabled = True
                        .RadioButton3.Enabled = True
                        .RadioButton4.Checked = False
                        .RadioButton4.Enabled = False
                        .RadioButton4.Visible = False

                        .RadioButton1.Text = "T = 5 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton1.Text &= " T = 15 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton1.Text &= " T = 30 Min."
                        .RadioButton2.Text = "T = 5 Min. + T = 15 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton2.Text &= " T = 5 Min. + T = 30 Min., " & MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.oder)
                        .RadioButton2.Text &= " T = 15 Min. + T = 30 Min."
                        .RadioButton3.Text = "T = 5 Min. + T = 15 Min. + T = 30 Min."
                        ' Counts the checked measuring times to preselect a button: one time gives
                        ' button 1, three give button 3, two give button 2. In this branch the
                        ' divisibility test below then checks button 1 or 2 again in every case,
                        ' so the later assignments decide.
                        Dim AnzahlSeries As Integer = 0
                        If chkMin5.Checked Then
                            AnzahlSeries = AnzahlSeries + 1
                        End If
                        If chkMin15.Checked Then
                            AnzahlSeries = AnzahlSeries + 1
                        End If
                        If chkMin30.Checked Then
                            AnzahlSeries = AnzahlSeries + 1
                        End If
                        If AnzahlSeries = 1 Then
                            .RadioButton1.Checked = True
                        ElseIf AnzahlSeries = 3 Then
                            .RadioButton3.Checked = True
                        Else
                            If chkMin5.Checked Then
                                If chkMin15.Checked Then
                                    .RadioButton2.Checked = True
                                End If
                            End If
                            If chkMin15.Checked Then
                                If chkMin30.Checked Then
                                    .RadioButton2.Checked = True
                                End If
                            End If
                        End If
                    End If

                    ' N divides evenly by k when N / k equals its integer part, e.g. 12 / 2 = 6 =
                    ' Int(6). The last matching test wins. N = 12 ends as 3 x 4, because 4 x 3
                    ' needs a quotient above 6. N = 28 ends as 4 x 7 with IstATP2 and as 2 x 14
                    ' without it.
                    Rest = N / 2
                    Rest2 = Int(N / 2)
                    If Rest = Rest2 Then
                        .RadioButton2.Checked = True
                        .Label1.Text = "2 x " & Rest.ToString(CI) & " samples"
                    Else
                        ' With IstATP2 and an odd N no button is checked here, since button 1 is
                        ' hidden in that mode.
                        If IstATP2 Then
                        Else
                            .RadioButton1.Checked = True
                            .Label1.Text = "1 x " & N.ToString(CI) & " samples"
                        End If

                    End If
                    Rest = N / 3
                    Rest2 = Int(N / 3)
                    If Rest = Rest2 Then
                        .RadioButton3.Checked = True
                        .Label1.Text = "3 x " & Rest.ToString(CI) & " samples"
                    End If
                    Rest = N / 4
                    Rest2 = Int(N / 4)
                    If Rest = Rest2 Then
                        If Rest > 6 Then
                            If IstATP2 Then
                                .RadioButton4.Checked = True
                                .Label1.Text = "4 x " & Rest.ToString(CI) & " samples"
                            End If
                        End If
                    End If
                    ' Results are read after the modal dialog closes. The buttons are tested in
                    ' order 1 to 4, so if several report checked, the highest number is returned.
                    .ShowDialog()
                    Antwort = .Label1.Text
                    If .RadioButton1.Checked Then
                        ResultSeries = 1
                    End If
                    If .RadioButton2.Checked Then
                        ResultSeries = 2
                    End If
                    If .RadioButton3.Checked Then
                        ResultSeries = 3
                    End If
                    If .RadioButton4.Checked Then
                        ResultSeries = 4
                    End If
                End With
            End Using
        Catch ex As Exception
            Call WriteError("Function GetSeriesCount, N = " & N.ToString(CI), ex)
        End Try
        Return ResultSeries
    End Function

#End Region

#Region "Statistik"

    ''' <summary>
    ''' Recomputes the used columns first, then fits the gamma column of the earliest checked time
    ''' (5, then 15, then 30 Min.), falling back to 30 Min. when none is checked. Returns
    ''' Statistik's success flag.
    ''' </summary>
    Private Function SetStatistik() As Boolean
        SetUsedColumns()

        If chkMin5.Checked Then
            Return Statistik(My.Resources.Gamma_5)
        ElseIf chkMin15.Checked Then
            Return Statistik(My.Resources.Gamma_15)
        ElseIf chkMin30.Checked Then
            Return Statistik(My.Resources.Gamma_30)
        Else
            Return Statistik(My.Resources.Gamma_30)
        End If

    End Function

    ''' <summary>
    ''' Re-examines rows whose Deleted cell is True against the line last fitted by Statistik
    ''' (A_Konz, B_Konz). Returns False when at least one row was changed, and True when none was or
    ''' when an error occurred. LRUCounter is incremented only when the loop finishes without error.
    ''' </summary>
    Private Function CheckStatistik() As Boolean
        Dim RowIndex As Integer
        Dim Deleted As Boolean

        Dim Gamma2 As Double
        Dim Konz As Double
        Dim Rg As Double

        Dim Gamma_Tag As String = String.Empty
        ' The same time as SetStatistik fitted: the first checked in the order 5, 15, 30 Min., and
        ' 30 Min. with none checked.
        If chkMin5.Checked Then
            Gamma_Tag = My.Resources.Gamma_5
        ElseIf chkMin15.Checked Then
            Gamma_Tag = My.Resources.Gamma_15
        Else
            Gamma_Tag = My.Resources.Gamma_30
        End If

        Dim CntDeleted As Integer

        Try
            RowIndex = dtTox.Rows.Count
            CntDeleted = 0
            ' Standard rows are skipped. Grid row i is read for table row i, so Grid1 must show
            ' the dtTox rows in the same order.
            For RowIndex = 0 + NULLStandards To dtTox.Rows.Count - 1
                With Grid1.Rows(RowIndex)
                    Deleted = CType(.Cells(My.Resources.Deleted).Value, Boolean)
                    If Deleted Then 'uncheck deleted code in case of Rg > 2.35
                        Konz = CType(.Cells(My.Resources.Dilution).Value, Double)
                        Gamma2 = CType(.Cells(Gamma_Tag).Value, Double)
                        ' Inverts the fit log C = A_Konz * log G + B_Konz to get the gamma
                        ' expected at this concentration. Example: A_Konz = 0.5, B_Konz = 1 and
                        ' concentration 10 give log G = 0 and an expected gamma of 1; a measured
                        ' gamma of 3 then gives Rg = 3.
                        Dim a As Double = Math.Log10(Konz)
                        Dim Gamma2_m As Double = (a - B_Konz) / A_Konz
                        Dim b As Double = Math.Pow(10, Gamma2_m)
                        Rg = Gamma2 / b
                        ' Folding Rg to at least 1 makes the test symmetric: measured 0.4 against
                        ' expected 1 gives 2.5, the same as a 2.5-fold excess, and both exceed
                        ' 2.35.
                        If Rg < 1 Then
                            Rg = 1 / Rg
                        End If

                        ' Rows off by more than a factor of 2.35 in either direction get their
                        ' Deleted cell cleared and are counted.
                        If Rg > 2.35 Then
                            .Cells(My.Resources.Deleted).Value = False
                            CntDeleted = CntDeleted + 1
                        End If
                    End If
                End With
            Next
            LRUCounter += 1
            If CntDeleted > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Call WriteError("Function CheckStatistik", ex)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Turns an inhibition percentage H into gamma = H / (100 - H), rounded to 4 decimals: 50%
    ''' gives 1, 20% gives 0.25 and 75% gives 3. Exactly 100% returns 0 instead of dividing by zero.
    ''' Gamma 1 and 0.25 are the levels Statistik evaluates for EC50 and EC20.
    ''' </summary>
    Private Shared Function GetGamma(ByVal Hemmung2 As Double) As Double
        Dim RV As Double = 0
        Try
            If Not Hemmung2 = 100 Then
                RV = Hemmung2 / (100 - Hemmung2)
            Else
                RV = 0
            End If
        Catch ex As Exception

        End Try
        Return Math.Round(RV, 4)
    End Function

    ''' <summary>
    ''' Returns "#" for gamma from 0.009 to 99 inclusive and "-" outside that range; "#" is the flag
    ''' value Statistik fits on. Through GetGamma, gamma 99 corresponds to 99% inhibition.
    ''' </summary>
    Private Shared Function GetGammaTag(ByVal Gamma2 As Double) As String
        '*** Gamma tag
        '*** c = # -> no toxicity detected
        '*** c < 0,009 = -
        If Gamma2 < 0.009 OrElse Gamma2 > 99 Then
            Return "-"
        Else
            Return "#"
        End If

    End Function

    ''' <summary>
    ''' Rounds by magnitude. Values below 1 get 4 decimals (0.123456 gives 0.1235), values from 1 to
    ''' under 10 get 3 (5.12345 gives 5.123), and values from 10 up get 2 (12.3456 gives 12.35).
    ''' Negative values take the first branch; only NaN, which fails every comparison, reaches the
    ''' innermost Else.
    ''' </summary>
    Private Shared Function RoundD(ByVal D As Double) As Double
        If D < 1 Then
            Return Math.Round(D, 4)
        Else
            If (D >= 1 AndAlso D < 10) Then
                Return Math.Round(D, 3)
            Else
                If D >= 10 Then
                    Return Math.Round(D, 2)
                Else
                    Return Math.Round(D, 2)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts rows among the first ten, or fewer if the table is shorter, whose Status text equals
    ''' the NUL resource. Matches need not be contiguous, and a missing or empty table gives 0.
    ''' </summary>
    Private Function GetFirstNULLCount() As Integer
        Dim RV As Integer
        Dim i As Integer
        If dtTox Is Nothing Then
            Return 0
        End If
        If dtTox.Rows.Count = 0 Then
            Return 0
        End If
        RV = 0
        For i = 0 To 9
            If i > dtTox.Rows.Count - 1 Then
                Exit For
            End If
            If dtTox.Rows(i)(My.Resources.Status).ToString() = My.Resources.NUL Then
                RV = RV + 1
            End If
        Next
        Return RV
    End Function

    ''' <summary>
    ''' Names the first NULLStandards rows "NUL 1", "NUL 2" and so on, and the remaining rows "S 1",
    ''' "S 2" and so on. When NULLStandards is 0 no row is renamed and only the grid is refreshed.
    ''' </summary>
    Private Sub RenamSamples()
        Try
            Dim row1 As DataRow = Nothing
            Dim MyCount As Integer = 0
            Dim CntSample As Integer = 1
            If NULLStandards > 0 Then
                For index As Integer = 0 To NULLStandards - 1
                    row1 = dtTox.Rows(index)
                    row1(My.Resources.Sample) = "NUL " & (index + 1).ToString(CI)
                Next
                For index As Integer = NULLStandards To dtTox.Rows.Count - 1
                    row1 = dtTox.Rows(index)
                    row1(My.Resources.Sample) = "S " & CntSample.ToString(CI)
                    CntSample += 1
                    MyCount += 1
                Next
            End If
            Grid1.Refresh()
        Catch ex As Exception
            Call WriteError("Sub RenamSamples", ex)
        End Try
    End Sub

    ''' <summary>
    ''' List positions use fixed offsets: a value count of 4 selects the first lstAnzahl entry and 5
    ''' the second. Method indices above 1 select the first unit, while 0 and 1 clear the unit,
    ''' matching Statistik, which shows "%" for those methods.
    ''' </summary>
    Private Sub SetGridSettings(ByVal AnzahlWerte2 As Integer, ByVal VerfahrenIndex2 As Integer)
        lstAnzahl.SelectedIndex = AnzahlWerte2 - 4
        lstVerfahren.SelectedIndex = VerfahrenIndex2
        If VerfahrenIndex2 > 1 Then
            lstUnit.SelectedIndex = 0
        Else
            lstUnit.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Writes r(i) into row i of the column at Index, starting at row 0, so standard rows are
    ''' included. If r has more entries than the table has rows, the write stops with a logged error
    ''' and the earlier rows stay written.
    ''' </summary>
    Private Sub FillTabColumn(ByVal Index As Integer, ByVal r() As Double)
        Try
            'Index=Spalte in der Gadget-Tabelle
            For i As Integer = 0 To r.GetUpperBound(0)
                dtTox.Rows(i)(Index) = r(i)
            Next

            Grid1.Refresh()
        Catch ex As Exception
            Call WriteError("Sub FillTabColumn, Index = " & Index.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the Index overload but addresses the column by name.
    ''' </summary>
    Private Sub FillTabColumn(ByVal ColumnName As String, ByVal r() As Double)
        Try
            'Index=Spalte in der Gadget-Tabelle
            For i As Integer = 0 To r.GetUpperBound(0)
                dtTox.Rows(i)(ColumnName) = r(i)
            Next

            Grid1.Refresh()
        Catch ex As Exception
            Call WriteError("Sub FillTabColumn, ColumnName = " & ColumnName.ToString(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fits log concentration against log gamma of ColumnName over sample rows whose calc flag for
    ''' that column is "#". It then sets the result fields, draws markers and curve, and writes the
    ''' labels. Returns True on success and False after logging an error; fields set before the
    ''' error keep their new values.
    ''' </summary>
    Private Function Statistik(ByVal ColumnName As String) As Boolean
        Dim RowIndex As Integer

        Dim Gamma_Log_MW As Double
        Dim Konz_Log_MW As Double
        Dim Konz_Pro_Log_MW As Double

        Dim Gamma_Temp As Double
        Dim Konz_Log_Temp As Double
        Dim Konz_Pro_Log_Temp As Double

        Dim ERROR_95_50 As Double
        Dim ERROR_95_20 As Double
        Dim ERROR_95_50_Pro As Double
        Dim ERROR_95_20_Pro As Double

        Dim K1 As Double
        Dim K2 As Double
        Dim K3 As Double
        Dim K4 As Double
        Dim K5 As Double
        Dim K6 As Double
        Dim K7 As Double
        Dim SUMxy As Double

        Dim SUMxy_Pro As Double

        Dim A_Konz_Pro As Double
        Dim B_Konz_Pro As Double

        Dim SD_Y_Gamma As Double
        Dim SD_B_Gamma As Double
        Dim SD_Y_Log_Prozent As Double
        Dim SD_B_Log_Prozent As Double
        Dim StartIndex As Integer
        Dim Calcflg() As String
        Dim Gamma_Index As Integer

        Try
            '*** Get Grid Index 
            RowIndex = dtTox.Rows.Count
            ' N2 starts at the sample count and is lowered once for each row excluded below, so it
            ' ends as the number of fitted rows.
            N2 = RowIndex - NULLStandards 'mit Nullproben

            '*** Get Position of Calcflag
            Gamma_Index = GetFlagPosition(ColumnName)

            '*** remove invalid Values
            '*** First mark Invalid Flag
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                Calcflg = GetCalcFlag(StartIndex)
                '*** 1. Check if Calc Flag = #
                If Not Calcflg(Gamma_Index) = "#" Then
                    N2 -= 1
                End If
            Next

            '*** Second Delete permanentley
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                ' Rows for which GetDeleteFlag is False but which are still flagged "#" are
                ' switched to "D", so later loops skip them. Each is subtracted from N2 once,
                ' because the first loop only counted rows already not flagged "#".
                If Not GetDeleteFlag(StartIndex) Then
                    Calcflg = GetCalcFlag(StartIndex)
                    If Calcflg(Gamma_Index) = "#" Then
                        SetCalcFlag("D", StartIndex, Gamma_Index)
                        N2 -= 1
                    End If
                End If
            Next

            '*** Draw invalid Items
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                '*** 2. Check weither Deleted is set
                If CType(dtTox.Rows(StartIndex)(My.Resources.Deleted), Boolean) Then
                    ' Marks each fitted row with a shape for its time: square for 5, triangle for
                    ' 15, circle for 30 Min. Each row is drawn on log-scaled percent concentration
                    ' against gamma and on percent concentration against inhibition, labelled with
                    ' its one-based row number.
                    Calcflg = GetCalcFlag(StartIndex)
                    '*** Draw Square
                    Select Case ColumnName
                        Case My.Resources.Gamma_5
                            If Calcflg(Gamma_Index) = "#" Then
                                Draw_Square(GetLogScale(GetProzentKonz(StartIndex), False), GetLogScale(GetTabGamma(StartIndex, ColumnName), True), 1, StartIndex + 1)
                                Draw_Square(GetProzentKonz(StartIndex), GetTabEffekt(StartIndex, My.Resources.Inhibition_5), 2, StartIndex + 1)
                            End If
                        Case My.Resources.Gamma_15
                            If Calcflg(Gamma_Index) = "#" Then
                                Draw_Triangle(GetLogScale(GetProzentKonz(StartIndex), False), GetLogScale(GetTabGamma(StartIndex, ColumnName), True), 1, StartIndex + 1)
                                Draw_Triangle(GetProzentKonz(StartIndex), GetTabEffekt(StartIndex, My.Resources.Inhibition_15), 2, StartIndex + 1)
                            End If
                        Case My.Resources.Gamma_30
                            If Calcflg(Gamma_Index) = "#" Then
                                Draw_Circle(GetLogScale(GetProzentKonz(StartIndex), False), GetLogScale(GetTabGamma(StartIndex, ColumnName), True), 1, StartIndex + 1)
                                Draw_Circle(GetProzentKonz(StartIndex), GetTabEffekt(StartIndex, My.Resources.Inhibition_30), 2, StartIndex + 1)
                            End If
                    End Select
                End If

            Next

            Gamma_Log_MW = 0
            Konz_Log_MW = 0
            Konz_Pro_Log_MW = 0

            '*** calculate LINEAR ONLY VALID VALUES WHERE CALCFLAG IS SET TO #!!!!
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                Calcflg = GetCalcFlag(StartIndex)
                '*** 1. Check if Calc Flag = #
                If Calcflg(Gamma_Index) = "#" Then
                    Gamma_Log_MW += GetLogGamma(StartIndex, ColumnName)
                    Konz_Log_MW += GetLogKonz(StartIndex)
                    Konz_Pro_Log_MW += GetLogKonz(GetProzentKonz(StartIndex))
                End If
            Next

            ' Means over the N2 fitted rows. With N2 = 0 the Double division yields NaN rather
            ' than throwing.
            Gamma_Log_MW = Gamma_Log_MW / N2
            Konz_Log_MW = Konz_Log_MW / N2
            Konz_Pro_Log_MW = Konz_Pro_Log_MW / N2

            K1 = 0             '*** K1
            K2 = 0             '*** K2
            K3 = 0             '*** K3

            K4 = 0        '*** K4
            K5 = 0        '*** K5

            K6 = 0        '*** K6
            K7 = 0        '*** K7

            '*** Calculate LINEAR
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                ' With x = log gamma and y = log concentration, K1 sums the squared x deviations.
                ' K2 and K3 sum the squared y deviations for the concentration and percent fits,
                ' and K4 and K5 their cross products. K6 and K7 sum the x deviation times the
                ' squared y deviation.
                Calcflg = GetCalcFlag(StartIndex)
                '*** 1. Check if Calc Flag = #
                If Calcflg(Gamma_Index) = "#" Then
                    Gamma_Temp = GetLogGamma(StartIndex, ColumnName)
                    Konz_Log_Temp = GetLogKonz(StartIndex)
                    Konz_Pro_Log_Temp = GetLogKonz(GetProzentKonz(StartIndex))

                    '*** K1
                    K1 = K1 + ((Gamma_Temp - Gamma_Log_MW) ^ 2)

                    '*** K2
                    K2 = K2 + ((Konz_Log_Temp - Konz_Log_MW) ^ 2)

                    '*** K3
                    K3 = K3 + ((Konz_Pro_Log_Temp - Konz_Pro_Log_MW) ^ 2)

                    '*** K4
                    K4 = K4 + ((Gamma_Temp - Gamma_Log_MW) * (Konz_Log_Temp - Konz_Log_MW))

                    '*** K5
                    K5 = K5 + ((Gamma_Temp - Gamma_Log_MW) * (Konz_Pro_Log_Temp - Konz_Pro_Log_MW))

                    '*** K6
                    K6 = K6 + ((Gamma_Temp - Gamma_Log_MW) * ((Konz_Log_Temp - Konz_Log_MW) ^ 2))

                    '*** K7
                    K7 = K7 + ((Gamma_Temp - Gamma_Log_MW) * ((Konz_Pro_Log_Temp - Konz_Pro_Log_MW) ^ 2))
                End If
            Next

            ' Residual-type terms are formed from K2, K3, K6, K7 and K1, and then each is divided
            ' by N2 - 2 degrees of freedom.
            SUMxy = K2 - (K6 / K1)
            SUMxy_Pro = K3 - (K7 / K1)

            SUMxy = SUMxy / (N2 - 2)           '??
            SUMxy_Pro = SUMxy_Pro / (N2 - 2)   '??

            '??
            SD_Y_Gamma = (SUMxy ^ 2) / N2 + ((1 - Gamma_Log_MW) ^ 2) / K1
            SD_B_Gamma = (SUMxy_Pro ^ 2) / N2 + ((1 - Gamma_Log_MW) ^ 2) / K1

            '??
            SD_Y_Log_Prozent = (SUMxy ^ 2) / N2 + ((0.25 - Gamma_Log_MW) ^ 2) / K1
            SD_B_Log_Prozent = (SUMxy_Pro ^ 2) / N2 + ((0.25 - Gamma_Log_MW) ^ 2) / K1

            '*** LINEAR
            ERROR_95_50 = Math.Sqrt(SD_Y_Gamma) * TTest(N2 - 2)
            ' Each half-width of a 95% range is the square root of its variance term times TTest
            ' for N2 - 2. The _Pro values use the percent-concentration fit.
            ERROR_95_50_Pro = Math.Sqrt(SD_B_Gamma) * TTest(N2 - 2)

            '*** 25%
            ERROR_95_20 = Math.Sqrt(SD_Y_Log_Prozent) * TTest(N2 - 2)
            ERROR_95_20_Pro = Math.Sqrt(SD_B_Log_Prozent) * TTest(N2 - 2)

            '*** LINEAR
            A_Konz = K4 / K1
            ' Least-squares line log C = A_Konz * log G + B_Konz, with slope K4 / K1 and intercept
            ' through the means. The percent fit below is built the same way.
            B_Konz = Konz_Log_MW - A_Konz * Gamma_Log_MW

            A_Konz_Pro = K5 / K1
            B_Konz_Pro = Konz_Pro_Log_MW - A_Konz_Pro * Gamma_Log_MW

            '**************************************************************
            '*** Slope --> 
            '*** Linear 1
            '**************************************************************
            Slope = 1 / A_Konz

            '*** LINEAR
            EC_50 = Math.Exp(B_Konz * Math.Log(10))
            ' Math.Exp(v * Math.Log(10)) is 10^v. At gamma 1 log G is 0, so EC_50 = 10^B_Konz, and
            ' EC_20 evaluates the line at gamma 0.25 (log10 is about -0.602). Example: A_Konz =
            ' 0.5 and B_Konz = 1 give EC_50 = 10 and EC_20 = 10^0.699, about 5.0.
            EC_20 = Math.Exp(((A_Konz * Math.Log(0.25)) / Math.Log(10) + B_Konz) * Math.Log(10))
            '*** PROZENT
            EC_50_Pro = Math.Exp(B_Konz_Pro * Math.Log(10))
            EC_20_Pro = Math.Exp(((A_Konz_Pro * Math.Log(0.25)) / Math.Log(10) + B_Konz_Pro) * Math.Log(10))

            '*** LINEAR
            conf_factor_50 = (EC_50 + ERROR_95_50) / EC_50
            ' Each factor is (EC + half-width) / EC; for example, EC 10 with half-width 2 gives
            ' 1.2.
            conf_factor_20 = (EC_20 + ERROR_95_20) / EC_20
            conf_factor_50_Pro = (EC_50_Pro + ERROR_95_50_Pro) / EC_50_Pro
            conf_factor_20_Pro = (EC_20_Pro + ERROR_95_20_Pro) / EC_20_Pro

            '*** LINEAR
            K1 = Math.Sqrt(K1 / (N2 - 1))
            ' From here on K1 to K5 hold sqrt(K / (N2 - 1)) instead of sums, and the variation
            ' coefficient and Rquadrat below use these rescaled values. Any new use of the raw
            ' sums must come before this point. K4 takes the absolute value because a
            ' cross-product sum can be negative.
            K2 = Math.Sqrt(K2 / (N2 - 1))
            K4 = Math.Sqrt(Math.Abs(K4) / (N2 - 1))
            K5 = Math.Sqrt(K5 / (N2 - 1))
            K3 = Math.Sqrt(Math.Abs(K3) / (N2 - 1))

            ' A unit text containing "%" draws the concentration fit; any other unit draws the
            ' percent fit.
            If lstUnit.Text.IndexOf("%", StringComparison.CurrentCulture) > -1 Then
                DrawCurve(A_Konz, B_Konz)
            Else
                DrawCurve(A_Konz_Pro, B_Konz_Pro)
            End If

            '*** Variation (Konzentration)
            MethodVariation = 0
            For StartIndex = 0 + NULLStandards To RowIndex - 1
                Calcflg = GetCalcFlag(StartIndex)
                '*** 1. Check if Calc Flag = #
                If Calcflg(Gamma_Index) = "#" Then
                    ' VariationCoefficient first serves as scratch for the log gamma predicted
                    ' from each row's log concentration by inverting the line. The squared
                    ' differences from the measured log gamma are summed.
                    VariationCoefficient = (GetLogKonz(StartIndex) / A_Konz) - (B_Konz / A_Konz)
                    MethodVariation += (GetLogGamma(StartIndex, ColumnName) - VariationCoefficient) ^ 2
                End If
            Next

            MethodVariation = Math.Sqrt(MethodVariation / (N2 - 2)) '*** ?
            ' Takes the residual standard deviation over N2 - 2 and expresses it as a percentage
            ' of the log-gamma spread now held in K1.
            VariationCoefficient = (MethodVariation / K1) * 100 '*** ?

            '*** Rquadrat --> A ist zulässig
            Rquadrat = K4 / (Math.Sqrt(K1 * K2))
            '*** LINEAR
            conf_50_min = EC_50 - ERROR_95_50
            ' Confidence bounds are EC minus and plus the half-width, symmetric on the
            ' concentration scale.
            conf_50_max = EC_50 + ERROR_95_50
            conf_20_min = EC_20 - ERROR_95_20
            conf_20_max = EC_20 + ERROR_95_20
            '*** PROZENT
            conf_50_min_Pro = EC_50_Pro - ERROR_95_50_Pro
            conf_50_max_Pro = EC_50_Pro + ERROR_95_50_Pro
            conf_20_min_Pro = EC_20_Pro - ERROR_95_20_Pro
            conf_20_max_Pro = EC_20_Pro + ERROR_95_20_Pro

            ' The labels show only the concentration fit: the equation to 3 decimals, and EC50 and
            ' its range with up to 3 decimals.
            lblErgebnis_1.Text = "LOG C = " & Format(A_Konz, "#0.000") & " x LOG G + " & Format(B_Konz, "#0.000")
            Dim Einheit As String = String.Empty
            ' Methods with an index above 1 show the selected unit and the others show "%", the
            ' same threshold SetGridSettings uses.
            If lstVerfahren.SelectedIndex > 1 Then
                Einheit = lstUnit.Text
            Else
                Einheit = "%"
            End If
            lblErgebnis_2.Text = "EC(50) = " & Format(EC_50, "##0.0##") & " " & Einheit
            lblErgebnis_3.Text = "Confidence range(95%) = " & Format(conf_50_min, "##0.0##") & " - " & Format(conf_50_max, "##0.0##") & " " & Einheit
            ' Save is enabled after any successful fit, and print only when chkSimulation is
            ' checked.
            cmdSave.Enabled = True
            If chkSimulation.Checked Then
                cmdPrint.Enabled = True
            End If

            Return True
        Catch ex As Exception
            Call WriteError("Function Statistik", ex)
            Return False
        End Try
    End Function

#End Region

End Class
