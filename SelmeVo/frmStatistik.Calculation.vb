Imports System.Globalization
Imports System.Text

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Konstruktor, Load"

    ''' <summary>
    ''' Sets the ReadOnly fields: the value table, the pens, CI, the file terminator and the per-degree
    ''' arrays (four slots, one for each regression degree, index = lstReg index).
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        InitializeComponent()

        CI = CultureInfo.CurrentCulture
        Dezimalzeichen = CChar(CI.NumberFormat.NumberDecimalSeparator)
        ' Trennt die verschlüsselte Methode vom Hash dahinter. Base64 und der Hexadezimal-Hash
        ' enthalten kein Steuerzeichen, darum kommt ChrW(1) nur hier vor.
        Terminator = ChrW(1) & ChrW(1) & ChrW(1)
        ' Methoden ohne Küvettentest (-9999) nimmt nur die Programmversion 2.0 an.
        IstZweiNull = (My.Application.Info.Version.Major = 2 AndAlso My.Application.Info.Version.Minor = 0)

        ' Spalten: 0 Nummer, 1 Messwert, 2 Konzentration, 3 benutzt, 4 Anzahl (immer 1, verborgen)
        dt = New DataTable("Messwerte")
        dt.Locale = CI
        dt.Columns.Add("N", Type.GetType(My.Resources.SysInt32))
        dt.Columns.Add("A", Type.GetType(My.Resources.SysStr)).DefaultValue = String.Empty
        dt.Columns.Add("C", Type.GetType(My.Resources.SysStr)).DefaultValue = String.Empty
        dt.Columns.Add("OK", Type.GetType(My.Resources.SysBool)).DefaultValue = True
        dt.Columns.Add("M", Type.GetType(My.Resources.SysInt32)).DefaultValue = 1

        BStift = New Drawing.Pen(Color.Blue, 2.0!)          ' Regressionskurve
        GStift = New Drawing.Pen(Color.Green, 2.0!)         ' benutzte Punkte
        SStift = New Drawing.Pen(Color.Black, 1.0!)         ' Achsen
        R1Stift = New Drawing.Pen(Color.Red, 2.0!)          ' Ausreißer
        R2Stift = New Drawing.Pen(Color.Red, 1.0!)          ' kritischer Wert
        R2Stift.DashStyle = Drawing2D.DashStyle.Dash
        GreyStift = New Drawing.Pen(Color.LightGray, 1.0!)  ' Gitter, entfernte Punkte

        Sy0 = New Double(3) {}
        SF0 = New Double(3) {}
        SF1 = New Double(3) {}
        verfSt = New Double(3) {}
        verfVarKo = New Double(3) {}

        Daten = New StringBuilder
        Ersteller = New Erstellt
        FirstValue = -99999
        SecondValue = -99999
        OldListIndex = -1
        Call ClearVariables()
    End Sub

    ''' <summary>
    ''' Set_My_Parent must have run before, because the lists, units and wavelengths come through
    ''' MyParent.
    ''' </summary>
    Private Sub frmStatistik_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Grid1.DataSource = dt
            For Each Spalte As DataGridViewColumn In Grid1.Columns
                Spalte.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Grid1.Columns(0).Width = 40
            Grid1.Columns(4).Visible = False
            Grid1.AllowUserToResizeRows = False
            Grid1.RowHeadersVisible = False

            _SetText()

            For i As Integer = 5 To 30
                lstAnzahl.Items.Add(i.ToString(CI))
            Next
            For Each Alpha As String In New String() {"0.10", "0.05", "0.01", "0.005", "0.001", "0.025"}
                lstAlpha.Items.Add(Alpha)
            Next
            For Each Küvette As String In New String() {"10", "14", "20", "40"}
                lstKüvette.Items.Add(Küvette)
            Next
            ReadUnits()
            FillWavelengthList()
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                lstKüvette.SelectedIndex = 1
                lstKüvette.Enabled = False
            Else
                lstKüvette.SelectedIndex = -1
                lstKüvette.Enabled = True
            End If

            optWater.Checked = True
            lstAlpha.SelectedIndex = 1
            lstReg.SelectedIndex = 0
            ' Der Handler von lstAnzahl legt die Zeilen an: Index 5 gibt 10 Punkte.
            lstAnzahl.SelectedIndex = 5

            SetTableWriteMode()
            Grid1.Columns(3).ReadOnly = True
            cmdDIN.Visible = False
            cmdSpeichern.Enabled = False
            cmdAbbrechen.Enabled = False
            lblGerät.Text = MyParent._Photometer.Seriennummer
            ClearLabels()
            ClearImage()
            SetErsteller()

            MyParent.mnCopyGraphic.Enabled = True
            MyParent.mnSaveGraphic.Enabled = True
            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True
            MyParent.Break = False

            LoadIsReady = True
            IsActivated = True
        Catch ex As Exception
            WriteError("Sub frmStatistik_Load", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Me.Text")
            GroupBox1.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GroupBox1")
            GroupBox2.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GroupBox2")
            GroupBox3.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GroupBox3")
            GroupBox4.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GroupBox4")
            Label1.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Label1")
            lblMethodenName.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "lblMethodenName")
            lblBemerkung.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "lblBemerkung")
            lblNewCuvette.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "lblNewCuvette")
            chkGitter.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "chkGitter")
            chkSchnittpunkt.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "chkSchnittpunkt")
            chkNull.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "chkNull")
            chkSimulation.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "chkSimulation")
            optWater.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "optWater")
            optBlind.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "optBlind")
            cmdDIN.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "cmdDIN")

            ToolTip1.SetToolTip(cmdMessen, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipMessen"))
            ToolTip1.SetToolTip(cmdDrucken, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipDrucken"))
            ToolTip1.SetToolTip(cmdAbbrechen, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipAbbrechen"))
            ToolTip1.SetToolTip(cmdSpeichern, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipSpeichern"))
            ToolTip1.SetToolTip(cmdSaveToFile, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "SaveToFile"))
            ToolTip1.SetToolTip(cmdLoadFromFile, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "LoadFromFile"))
            ToolTip1.SetToolTip(cmdSuchen, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipSuchen"))
            ToolTip1.SetToolTip(cmdLöschen, MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ToolTipLoeschen"))
            ToolTip1.SetToolTip(cmdBeenden, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))

            If Grid1.Columns.Count > 3 Then
                Grid1.Columns(0).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GridN")
                Grid1.Columns(1).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ShortExt")
                Grid1.Columns(2).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GridC")
                Grid1.Columns(3).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "GridOK")
            End If

            ' Die Reihenfolge ist die des Grades: Index 0 linear bis Index 3 vierter Grad.
            Dim RegIndex As Integer = lstReg.SelectedIndex
            lstReg.Items.Clear()
            For i As Integer = 1 To 4
                lstReg.Items.Add(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Reg" & i.ToString(CI)))
            Next
            lstReg.SelectedIndex = RegIndex
        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub

#End Region

#Region "Tabelle"

    ''' <summary>
    ''' Brings dt to lstAnzahl.SelectedIndex + 5 rows. Neu = True starts with an empty table;
    ''' otherwise the rows that stay keep their values and new rows are appended empty.
    ''' </summary>
    Private Sub FillTable(Neu As Boolean)
        Try
            IsIntern = True
            Messpunkte = lstAnzahl.SelectedIndex + 5
            If Neu Then dt.Rows.Clear()
            Do While dt.Rows.Count > Messpunkte
                dt.Rows.RemoveAt(dt.Rows.Count - 1)
            Loop
            For Zeile As Integer = dt.Rows.Count To Messpunkte - 1
                dr = dt.NewRow
                dr(0) = Zeile + 1
                dr(1) = String.Empty
                dr(2) = String.Empty
                dr(3) = True
                dr(4) = 1
                dt.Rows.Add(dr)
            Next
            dt.AcceptChanges()
            OldListIndex = lstAnzahl.SelectedIndex
        Catch ex As Exception
            WriteError("Sub FillTable, Neu = " & Neu.ToString(CI), ex)
        End Try
        IsIntern = False
    End Sub

    ''' <summary>
    ''' Reads a table cell as a number. Point and comma are both taken as the decimal sign.
    ''' </summary>
    Private Shared Function GetZahl(Zelle As Object, ByRef Wert As Double) As Boolean
        If Zelle Is Nothing OrElse IsDBNull(Zelle) Then Return False
        Dim Text As String = Zelle.ToString.Trim.Replace(",", ".")
        If Text = String.Empty Then Return False
        Return Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, Wert)
    End Function

    ''' <summary>
    ''' True while the first measured value is missing, that is the values still have to be
    ''' measured.
    ''' </summary>
    Private Function IsFirstRowEmpty() As Boolean
        Try
            If dt.Rows.Count = 0 Then Return True
            Dim Wert As Double
            Return Not GetZahl(dt.Rows(0).Item(1), Wert)
        Catch ex As Exception
            WriteError("Function IsFirstRowEmpty", ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' True when every row holds a measured value and a concentration. Otherwise the first gap is
    ''' selected and False is returned.
    ''' </summary>
    Private Function IsTableComplete() As Boolean
        Try
            Dim Wert As Double
            For Zeile As Integer = 0 To dt.Rows.Count - 1
                For Spalte As Integer = 1 To 2
                    If Not GetZahl(dt.Rows(Zeile).Item(Spalte), Wert) Then
                        System.Media.SystemSounds.Hand.Play()
                        Grid1.CurrentCell = Grid1.Rows(Zeile).Cells(Spalte)
                        Return False
                    End If
                Next
            Next
            Return dt.Rows.Count > 0
        Catch ex As Exception
            WriteError("Function IsTableComplete", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Before measuring every standard needs a concentration above 0: the zero (water or blank) is
    ''' measured on its own and is no standard of the table.
    ''' </summary>
    Private Function CheckValues() As Boolean
        Try
            Dim Wert As Double
            For Zeile As Integer = 0 To dt.Rows.Count - 1
                If Not GetZahl(dt.Rows(Zeile).Item(2), Wert) OrElse Wert <= 0 Then
                    Grid1.CurrentCell = Grid1.Rows(Zeile).Cells(2)
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "CheckValues") & " " & (Zeile + 1).ToString(CI))
                    Return False
                End If
            Next
            Return dt.Rows.Count > 0
        Catch ex As Exception
            WriteError("Function CheckValues", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Number of rows that hold both a measured value and a concentration, used or not.
    ''' </summary>
    Private Function GetAllPoints() As Integer
        Dim Anzahl As Integer = 0
        Try
            Dim Wert As Double
            For Zeile As Integer = 0 To dt.Rows.Count - 1
                If GetZahl(dt.Rows(Zeile).Item(1), Wert) AndAlso GetZahl(dt.Rows(Zeile).Item(2), Wert) Then Anzahl += 1
            Next
        Catch ex As Exception
            WriteError("Function GetAllPoints", ex)
        End Try
        Return Anzahl
    End Function

#End Region

#Region "Listen, Beschriftungen"

    Private Sub ReadUnits()
        Try
            Using Einheiten As New clsUnits
                Einheiten.Set_My_Parent = MyParent
                Einheiten.FillList(lstEinheit)
            End Using
        Catch ex As Exception
            WriteError("Sub ReadUnits", ex)
        End Try
    End Sub

    ''' <summary>
    ''' PF3: the wavelengths of the three LEDs of the block (index 0-2 = LED 1, 2, 4). PF12+: filters
    ''' 0-6 and in slot 7 the special filter (free entry when there is none). Other photometers:
    ''' their filters and a free slot at index 10 (PF12: 7).
    ''' </summary>
    Private Sub FillWavelengthList()
        Try
            lstWellenlänge.Items.Clear()
            lstWellenlänge.DropDownStyle = ComboBoxStyle.DropDownList
            Select Case MyParent.Present_Photometer
                Case frmDataexport.enumPhotometer.PF3
                    With MyParent._Com1.MyPF3
                        lstWellenlänge.Items.Add(.WL1.ToString(CI))
                        lstWellenlänge.Items.Add(.WL2.ToString(CI))
                        lstWellenlänge.Items.Add(.WL3.ToString(CI))
                    End With
                Case frmDataexport.enumPhotometer.PF12P
                    For i As Integer = 0 To 6
                        lstWellenlänge.Items.Add(MyParent.GetPhotometerWavelength(i, False).Trim)
                    Next
                    If MyParent._Com1.MyPF12P IsNot Nothing AndAlso MyParent._Com1.MyPF12P.HasSpecialFilter Then
                        lstWellenlänge.Items.Add(MyParent._Com1.MyPF12P.SpecialFilterWL.ToString(CI))
                    Else
                        lstWellenlänge.Items.Add(String.Empty)
                    End If
                Case Else
                    Dim Filter As Integer = 10
                    If MyParent._Photometer.PhotometerType = frmDataexport.enumPhotometer.PF12 Then Filter = 7
                    For i As Integer = 0 To Filter - 1
                        lstWellenlänge.Items.Add(MyParent.GetPhotometerWavelength(i, False).Trim)
                    Next
                    lstWellenlänge.Items.Add(String.Empty)
            End Select
        Catch ex As Exception
            WriteError("Sub FillWavelengthList", ex)
        End Try
    End Sub

    Private Sub ClearLabels()
        Try
            lblF0.Text = "F0 = "
            lblF1.Text = "F1 = "
            lblF2.Text = "F2 = "
            lblF3.Text = "F3 = "
            lblF4.Text = "F4 = "
            lblVa.Text = "Va = "
            lblR2.Text = "R^2 = "
            lblR2.ForeColor = Color.Black
            txtFormel.Text = String.Empty
            txtF0.Text = String.Empty
            lblPos.Text = String.Empty
        Catch ex As Exception
            WriteError("Sub ClearLabels", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every result of the last calculation back to zero. The per-degree arrays keep four
    ''' slots, FFaktor five factors per degree.
    ''' </summary>
    Private Sub ClearVariables()
        Try
            ReDim A(3)
            ReDim B(3)
            ReDim C(3)
            ReDim D(3)
            ReDim E(3)
            ReDim K(3)
            ReDim Sx(3)
            ReDim Sy(3)
            ReDim Sxy(3)
            ReDim V(3)
            ReDim Correlation(3)
            ReDim FFaktor(3)
            For Grad As Integer = 0 To 3
                FFaktor(Grad) = New Double(4) {}
            Next
            Array.Clear(Sy0, 0, Sy0.Length)
            Array.Clear(SF0, 0, SF0.Length)
            Array.Clear(SF1, 0, SF1.Length)
            Array.Clear(verfSt, 0, verfSt.Length)
            Array.Clear(verfVarKo, 0, verfVarKo.Length)
            Y = New Double()() {}
            UseY = New Boolean() {}
            Outlier = New Boolean(Math.Max(dt.Rows.Count - 1, 0)) {}
            WahrePunkte = 0
            Bestimmungsgrenze = 0
            Nachweisgrenze = 0
            Erfassungsgrenze = 0
            VB1 = 0
            VB2 = 0
            Xmax = 0
            Xmin = 0
            Ymax = 0
            Ymin = 0
        Catch ex As Exception
            WriteError("Sub ClearVariables", ex)
        End Try
    End Sub

    Private Sub SetErsteller()
        With Ersteller
            .Name = MyParent._MNUser.User_Name
            .Photometer = MyParent._Photometer.Photometer
            .CreationDate = MyParent.Get_Date_String
            .CreationTime = MyParent.Get_Time_String
        End With
    End Sub

#End Region

#Region "Berechnen"

    ''' <summary>
    ''' Fits degrees 1 to 4 through the used points (x = concentration, y = measured value) and keeps
    ''' each degree's results in slot lstReg index. The photometer factors give the concentration
    ''' from the measured value: c = F0 + F1·y + F2·y² + ... For the linear fit they are the
    ''' inverse of y = A + B·x (F0 = -A/B, F1 = 1/B); for degree n + 1 (n = 1..3) they come from the
    ''' fit of x over y of that degree. Against a blank value F0 is 0. The selected degree is
    ''' calculated last, so RegRechner holds its state (Status, Get_Borders) afterwards. Then the
    ''' labels and the graph are renewed; a fit without error sets IsCalculated.
    ''' </summary>
    Private Sub NeuBerechnen()
        Try
            If Not LoadIsReady Then Exit Sub
            If lstReg.SelectedIndex < 0 Then Exit Sub
            Dim Grad As Integer = lstReg.SelectedIndex

            ClearVariables()
            ClearLabels()
            ClearImage()

            ' Punkte mit Messwert und Konzentration; Zeilen() merkt die Tabellenzeile dazu.
            Dim Zeilen As New List(Of Integer)
            Dim Punkte As New List(Of Double())
            Dim Benutzt As New List(Of Boolean)
            Dim x, yWert As Double
            Dim Erster As Boolean = True
            For Zeile As Integer = 0 To dt.Rows.Count - 1
                If GetZahl(dt.Rows(Zeile).Item(2), x) AndAlso GetZahl(dt.Rows(Zeile).Item(1), yWert) Then
                    Zeilen.Add(Zeile)
                    Punkte.Add(New Double() {x, yWert})
                    Dim Ok As Boolean = True
                    If Not IsDBNull(dt.Rows(Zeile).Item(3)) Then Ok = CBool(dt.Rows(Zeile).Item(3))
                    Benutzt.Add(Ok)
                    If Ok Then WahrePunkte += 1
                    If Erster Then
                        Xmin = x : Xmax = x : Ymin = yWert : Ymax = yWert
                        Erster = False
                    Else
                        Xmin = Math.Min(Xmin, x) : Xmax = Math.Max(Xmax, x)
                        Ymin = Math.Min(Ymin, yWert) : Ymax = Math.Max(Ymax, yWert)
                    End If
                End If
            Next
            Y = Punkte.ToArray
            UseY = Benutzt.ToArray

            ' With the origin forced, (0/0) counts as one more point.
            Dim ZTeiler As Integer = WahrePunkte
            If chkNull.Checked Then ZTeiler += 1
            If WahrePunkte < 3 Then
                RegRechner.Status = "Err"
                Call DrawGraph(Grad, Zeilen)
                Exit Sub
            End If

            Dim Umgekehrt(Y.GetUpperBound(0))() As Double
            For i As Integer = 0 To Y.GetUpperBound(0)
                Umgekehrt(i) = New Double() {Y(i)(1), Y(i)(0)}
            Next

            RegRechner.Force_Zero = chkNull.Checked
            RegRechner.Significance = GetSignificance()
            RegRechner.Fixed_Grad = Grad
            Using Umkehr As New clsRegression
                Umkehr.Set_My_Parent = MyParent
                Umkehr.Force_Zero = chkNull.Checked
                Umkehr.Significance = GetSignificance()
                ' Der Umkehr-Fit meldet keine Fehler selbst; er gehört zu keinem Grad der Liste.
                Umkehr.Fixed_Grad = -1
                For g As Integer = 0 To 3
                    If g <> Grad Then Call Rechne(g, ZTeiler, Umkehr, Umgekehrt)
                Next
                Call Rechne(Grad, ZTeiler, Umkehr, Umgekehrt)
            End Using

            If ZTeiler <= Grad + 2 Then
                ' Zu wenige Punkte für diesen Grad.
                RegRechner.Status = "Err"
            End If

            Correlation = CType(RegRechner.Correlation_Coefficient.Clone, Double())
            ' Ausreißer des gewählten Grades, zurück auf die Tabellenzeilen gelegt.
            Outlier = New Boolean(Math.Max(dt.Rows.Count - 1, 0)) {}
            If RegRechner.Get_Outliers IsNot Nothing Then
                For i As Integer = 0 To Math.Min(RegRechner.Get_Outliers.GetUpperBound(0), Zeilen.Count - 1)
                    Outlier(Zeilen(i)) = RegRechner.Get_Outliers(i)
                Next
            End If

            Call ShowResults(Grad)
            Call DrawGraph(Grad, Zeilen)
            ' Ein Fit ohne Fehler gibt das Speichern frei; gelöscht wird das Flag nur von Löschen.
            If RegRechner.Status = "OK" AndAlso (A(Grad) <> 0 OrElse B(Grad) <> 0) Then IsCalculated = True
        Catch ex As Exception
            WriteError("Sub NeuBerechnen", ex)
        End Try
    End Sub

    ''' <summary>
    ''' One fit of degree g + 1 through Y with the flags UseY, and the factors from it. Skipped when
    ''' there are not more than g + 2 points (no degree of freedom left); the slots then stay 0.
    ''' </summary>
    Private Sub Rechne(g As Integer, ZTeiler As Integer, Umkehr As clsRegression, Umgekehrt As Double()())
        Try
            If ZTeiler <= g + 2 Then Exit Sub
            ' Values zuerst: eine noch offene Regression darf damit starten; Used_Values und
            ' Regression danach starten den Fit mit den Flags dieses Aufrufs.
            With RegRechner
                .Values = Y
                .Used_Values = UseY
                .Regression = g + 1
                A(g) = .Get_Factors.A
                B(g) = .Get_Factors.B
                C(g) = .Get_Factors.C
                D(g) = .Get_Factors.D
                E(g) = .Get_Factors.E
                K(g) = .Correlation_Coefficient(g)
                V(g) = .Get_Sigmas.Varianz
                Sx(g) = .Get_Sigmas.SigmaX
                Sy(g) = .Get_Sigmas.SigmaY
                Sxy(g) = .Get_Sigmas.SigmaXY
                Sy0(g) = .Rest_Standard_Abweichung
                SF0(g) = .Standard_Abweichung_X0
                SF1(g) = .Standard_Abweichung_X1
                verfSt(g) = .Verfahrens_Standard_Abweichung
                verfVarKo(g) = .Verfahrens_Variations_Koeffizient
            End With

            If g = 0 Then
                With RegRechner.Get_Borders
                    Nachweisgrenze = .Nachweisgrenze
                    Erfassungsgrenze = .Erfassungsgrenze
                    Bestimmungsgrenze = .Bestimmungsgrenze
                End With
                If B(0) <> 0 Then
                    FFaktor(0)(0) = -A(0) / B(0)
                    FFaktor(0)(1) = 1 / B(0)
                End If
                ' Vertrauensbereich in der Mitte des Arbeitsbereichs (zweiseitig).
                VB1 = verfSt(0) * RegRechner.Calc_T(ZTeiler - 2, 2) * Math.Sqrt(1 + 1 / ZTeiler)
            Else
                With Umkehr
                    .Values = Umgekehrt
                    .Used_Values = UseY
                    .Regression = g + 1
                    FFaktor(g)(0) = .Get_Factors.A
                    FFaktor(g)(1) = .Get_Factors.B
                    FFaktor(g)(2) = .Get_Factors.C
                    FFaktor(g)(3) = .Get_Factors.D
                    FFaktor(g)(4) = .Get_Factors.E
                End With
                If g = 2 Then VB2 = verfSt(2) * RegRechner.Calc_T(ZTeiler - 4, 2) * Math.Sqrt(1 + 1 / ZTeiler)
            End If
            ' Gegen den Blindwert misst das Photometer schon ab dem Nullpunkt.
            If optBlind.Checked Then FFaktor(g)(0) = 0
        Catch ex As Exception
            WriteError("Sub Rechne, g = " & g.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' lstAlpha holds the significance levels as text, e.g. "0.01" for 99 %.
    ''' </summary>
    Private Function GetSignificance() As Double
        If lstAlpha.SelectedIndex < 0 Then Return 0.05
        Return Val(lstAlpha.Text)
    End Function

    Private Sub ShowResults(Grad As Integer)
        Try
            Dim Formel As String = "c = F0 + F1 * E"
            For i As Integer = 2 To Grad + 1
                Formel &= " + F" & i.ToString(CI) & " * E^" & i.ToString(CI)
            Next
            txtFormel.Text = Formel
            lblF0.Text = "F0 = " & Math.Round(FFaktor(Grad)(0), 4).ToString(CI)
            lblF1.Text = "F1 = " & Math.Round(FFaktor(Grad)(1), 4).ToString(CI)
            lblF2.Text = "F2 = " & Math.Round(FFaktor(Grad)(2), 4).ToString(CI)
            lblF3.Text = "F3 = " & Math.Round(FFaktor(Grad)(3), 4).ToString(CI)
            lblF4.Text = "F4 = " & Math.Round(FFaktor(Grad)(4), 4).ToString(CI)
            lblVa.Text = "Va = " & Format(V(Grad), "0.0000")
            lblR2.Text = "R^2 = " & Format(K(Grad), "0.0000")
            lblR2.ForeColor = Color.Black
            If Math.Abs(K(Grad)) <= 0.9 Then lblR2.ForeColor = Color.Red
            If Math.Abs(K(Grad)) > 0.9 AndAlso Math.Abs(K(Grad)) < 0.97 Then lblR2.ForeColor = Color.Orange
            If Math.Abs(K(Grad)) >= 0.97 Then lblR2.ForeColor = Color.DarkGreen
            If A(Grad) <> 0 AndAlso Ymax <> 0 Then
                txtF0.Text = "A * 100 / Y(max) = " & Math.Round(100 * Math.Abs(A(Grad)) / Ymax, 3).ToString(CI) & " %"
            End If
            ' Ausreißer werden mit ihrer Zeilennummer genannt.
            Dim Liste As String = String.Empty
            For Zeile As Integer = 0 To Outlier.GetUpperBound(0)
                If Outlier(Zeile) Then Liste &= " " & (Zeile + 1).ToString(CI)
            Next
            If Liste <> String.Empty Then lblPos.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "InvalidValue") & ":" & Liste
        Catch ex As Exception
            WriteError("Sub ShowResults", ex)
        End Try
    End Sub

#End Region

#Region "Grafik"

    ''' <summary>
    ''' A new white bitmap for Picture1; every drawing goes through btgr into it.
    ''' </summary>
    Private Sub ClearImage()
        Try
            Dim AltesBild As Bitmap = bmp
            Dim AlteGrafik As Graphics = btgr
            bmp = New Bitmap(Picture1.Width, Picture1.Height)
            btgr = Graphics.FromImage(bmp)
            btgr.Clear(Color.White)
            Picture1.Image = bmp
            frmDataexport.DisposeObject(AlteGrafik)
            frmDataexport.DisposeObject(AltesBild)
        Catch ex As Exception
            WriteError("Sub ClearImage", ex)
        End Try
    End Sub

    Private Function Xstr(Wert As Double) As Single
        Return CSng(MarginX + 45 + (Wert - bx) * FaktorX)
    End Function

    Private Function Ystr(Wert As Double) As Single
        Return CSng(MarginY + Höhe - (Wert - by) * FaktorY)
    End Function

    ''' <summary>
    ''' Tick step of 1, 2 or 5 times a power of ten, about five ticks over the span.
    ''' </summary>
    Private Shared Function GetStrich(Spanne As Double) As Double
        Dim Roh As Double = Spanne / 5
        Dim Potenz As Double = 10 ^ Math.Floor(Math.Log10(Roh))
        Dim m As Double = Roh / Potenz
        If m < 1.5 Then
            m = 1
        ElseIf m < 3 Then
            m = 2
        ElseIf m < 7 Then
            m = 5
        Else
            m = 10
        End If
        Return m * Potenz
    End Function

    ''' <summary>
    ''' Axes over the range of the points (with chkSchnittpunkt from the origin on), grid lines with
    ''' chkGitter, the curve of the selected degree, for the linear fit the critical value, then the
    ''' points: green used, grey removed, red outliers.
    ''' </summary>
    Private Sub DrawGraph(Grad As Integer, Zeilen As List(Of Integer))
        Try
            If Y Is Nothing OrElse Y.Length = 0 Then Exit Sub
            Dim Einheit As String = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "ShortExt")

            bx = Xmin : by = Ymin
            Dim Xende As Double = Xmax
            Dim Yende As Double = Ymax
            If chkSchnittpunkt.Checked Then
                bx = Math.Min(0, bx) : by = Math.Min(0, by)
                Xende = Math.Max(0, Xende) : Yende = Math.Max(0, Yende)
            End If
            DifX = Xende - bx
            DifY = Yende - by
            If DifX = 0 Then DifX = 1
            If DifY = 0 Then DifY = 1
            ' 5 % Rand, am Ursprung keiner.
            If Not (chkSchnittpunkt.Checked AndAlso bx = 0) Then bx -= DifX * 0.05
            If Not (chkSchnittpunkt.Checked AndAlso by = 0) Then by -= DifY * 0.05
            DifX = Xende + DifX * 0.05 - bx
            DifY = Yende + DifY * 0.05 - by

            Breite = Picture1.Width - 2 * MarginX - 45
            Höhe = Picture1.Height - 2 * MarginY - 20
            FaktorX = Breite / DifX
            FaktorY = Höhe / DifY

            D1 = GetStrich(DifX)
            Dim StrichY As Double = GetStrich(DifY)
            StrichabstandX = CInt(D1 * FaktorX)
            StrichabstandY = CInt(StrichY * FaktorY)
            RoundX = CInt(Math.Max(0, -Math.Floor(Math.Log10(D1))))
            Dim RoundY As Integer = CInt(Math.Max(0, -Math.Floor(Math.Log10(StrichY))))

            Using Schrift As New Font(My.Resources.Arial, 7, FontStyle.Regular)
                Using Pinsel As New SolidBrush(Color.Black)
                    Dim Wert As Double = Math.Ceiling(bx / D1) * D1
                    Do While Wert <= bx + DifX
                        If chkGitter.Checked Then btgr.DrawLine(GreyStift, Xstr(Wert), Ystr(by), Xstr(Wert), Ystr(by + DifY))
                        btgr.DrawLine(SStift, Xstr(Wert), Ystr(by), Xstr(Wert), Ystr(by) + 3)
                        btgr.DrawString(Math.Round(Wert, RoundX).ToString(CI), Schrift, Pinsel, Xstr(Wert) - 8, Ystr(by) + 4)
                        Wert += D1
                    Loop
                    Wert = Math.Ceiling(by / StrichY) * StrichY
                    Do While Wert <= by + DifY
                        If chkGitter.Checked Then btgr.DrawLine(GreyStift, Xstr(bx), Ystr(Wert), Xstr(bx + DifX), Ystr(Wert))
                        btgr.DrawLine(SStift, Xstr(bx) - 3, Ystr(Wert), Xstr(bx), Ystr(Wert))
                        btgr.DrawString(Math.Round(Wert, RoundY).ToString(CI), Schrift, Pinsel, MarginX - 8, Ystr(Wert) - 6)
                        Wert += StrichY
                    Loop
                    btgr.DrawLine(SStift, Xstr(bx), Ystr(by), Xstr(bx + DifX), Ystr(by))
                    btgr.DrawLine(SStift, Xstr(bx), Ystr(by), Xstr(bx), Ystr(by + DifY))
                    btgr.DrawString(Einheit, Schrift, Pinsel, Xstr(bx) + 4, MarginY - 8)
                    btgr.DrawString(lstEinheit.Text, Schrift, Pinsel, Xstr(bx + DifX) - 30, Ystr(by) - 12)
                End Using
            End Using

            btgr.SetClip(New RectangleF(Xstr(bx), Ystr(by + DifY), CSng(Breite), CSng(Höhe)))
            If WahrePunkte > 2 AndAlso (A(Grad) <> 0 OrElse B(Grad) <> 0) Then
                DeltaX = DifX / Breite
                Dim Kurve As New List(Of PointF)
                Dim xWert As Double = bx
                Do While xWert <= bx + DifX
                    Dim yWert As Double = A(Grad) + B(Grad) * xWert + C(Grad) * xWert ^ 2 + D(Grad) * xWert ^ 3 + E(Grad) * xWert ^ 4
                    Kurve.Add(New PointF(Xstr(xWert), Ystr(yWert)))
                    xWert += DeltaX
                Loop
                If Kurve.Count > 1 Then btgr.DrawLines(BStift, Kurve.ToArray)
                If Grad = 0 Then
                    Dim Kritisch As Double = RegRechner.Get_Borders.KritischerY_Wert
                    btgr.DrawLine(R2Stift, Xstr(bx), Ystr(Kritisch), Xstr(bx + DifX), Ystr(Kritisch))
                End If
            End If
            For i As Integer = 0 To Y.GetUpperBound(0)
                Dim Stift As Drawing.Pen = GStift
                If Not UseY(i) Then
                    Stift = GreyStift
                ElseIf Outlier(Zeilen(i)) Then
                    Stift = R1Stift
                End If
                btgr.DrawEllipse(Stift, Xstr(Y(i)(0)) - 3, Ystr(Y(i)(1)) - 3, 6, 6)
            Next
            btgr.ResetClip()
            Picture1.Image = bmp
            Picture1.Refresh()
        Catch ex As Exception
            WriteError("Sub DrawGraph", ex)
        End Try
    End Sub

#End Region

#Region "Messen"

    ''' <summary>
    ''' Photometers other than PF3/PF12+ send one record per measurement on their own (Timer1 and
    ''' ReadOnline collect it in Eingang). Each record ends with CR; its fields are split by the
    ''' photometer's separator, field 6 is the value (Wert, as in the online table). Row by row the
    ''' standard to be measured is shown in lblPos and the row is marked yellow. Red returns the
    ''' received records, AnzahlZeilen the number of measured rows. A Break (cmdAbbrechen) ends the
    ''' run with False.
    ''' </summary>
    Private Function MeasurePhotometer(ByRef AnzahlZeilen As Integer, ByRef Red As String) As Boolean
        Try
            MyParent.Break = False
            AnzahlZeilen = 0
            Red = String.Empty
            If MyParent._Com1.Com1.IsOpen = False Then
                MyParent._Com1.Com1.Open()
            End If
            MyParent._Com1.Com1.DiscardInBuffer()
            Eingang = String.Empty
            Timer1.Enabled = True

            For Zeile As Integer = 0 To Messpunkte - 1
                Grid1.CurrentCell = Grid1.Rows(Zeile).Cells(1)
                Grid1.Rows(Zeile).Cells(1).Style.BackColor = Color.Yellow
                lblPos.Text = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "InsertSample") & " " & (Zeile + 1).ToString(CI)
                Dim Felder() As String = Nothing
                Do
                    Application.DoEvents()
                    clsRemoteControl.Sleep(0.05)
                    If MyParent.Break Then
                        Timer1.Enabled = False
                        lblPos.Text = String.Empty
                        For i As Integer = 0 To Zeile
                            Grid1.Rows(i).Cells(1).Style.BackColor = Color.White
                        Next
                        frmDataexport.StopMeasurement()
                        Return False
                    End If
                    Dim Ende As Integer = Eingang.IndexOf(vbCr, StringComparison.Ordinal)
                    If Ende > -1 Then
                        Dim Satz As String = Eingang.Substring(0, Ende).Replace(vbLf, String.Empty).Trim
                        Eingang = String.Empty
                        Red &= Satz & vbCrLf
                        Felder = Split(Satz, MyParent._Photometer.Separator)
                    End If
                Loop Until Felder IsNot Nothing AndAlso Felder.GetUpperBound(0) >= 6

                Dim Wert As Double = Val(Felder(6).Trim.Replace(",", "."))
                ' Values beyond ±3.5 are stored as 0, as in MeasureNewPhotometer.
                If Math.Abs(Wert) > 3.5 Then
                    Wert = 0
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "Out_Of_Range"))
                    MyParent.Out_Of_Range = True
                End If
                dt.Rows(Zeile).Item(1) = Wert.ToString("#0.000", CI)
                dt.Rows(Zeile).Item(3) = True
                dt.Rows(Zeile).AcceptChanges()
                AnzahlZeilen += 1
                Beep()
            Next
            Timer1.Enabled = False
            lblPos.Text = String.Empty
            Return True
        Catch ex As Exception
            Timer1.Enabled = False
            WriteError("Function MeasurePhotometer", ex)
            Return False
        End Try
    End Function

#End Region

#Region "Ereignisse"

    ''' <summary>
    ''' A double click takes a point out of the regression or back in. The clicks on a writable OK
    ''' cell (column 3) have put it in edit mode: the edit is ended first, so leaving the cell later
    ''' does not write the clicked tick back over the change.
    ''' </summary>
    Private Sub Grid1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid1.CellDoubleClick
        Try
            If e.RowIndex < 0 OrElse e.RowIndex > dt.Rows.Count - 1 Then Exit Sub
            Grid1.EndEdit()
            IsIntern = True
            Dim Ok As Boolean = True
            If Not IsDBNull(dt.Rows(e.RowIndex).Item(3)) Then Ok = CBool(dt.Rows(e.RowIndex).Item(3))
            dt.Rows(e.RowIndex).Item(3) = Not Ok
            dt.Rows(e.RowIndex).AcceptChanges()
            IsIntern = False
            If TableIsFilled OrElse IsCalculated Then NeuBerechnen()
        Catch ex As Exception
            IsIntern = False
            WriteError("Sub Grid1_CellDoubleClick, RowIndex = " & e.RowIndex.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' A value the user edited (the current cell) refits a table that is already filled or
    ''' calculated, and makes Measure available again after Löschen disabled it (Measure checks the
    ''' table itself). Values written by code into other cells (Löschen, loading) do not.
    ''' </summary>
    Private Sub Grid1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Grid1.CellValueChanged
        Try
            If IsIntern OrElse Not LoadIsReady Then Exit Sub
            If e.RowIndex < 0 OrElse Grid1.CurrentCell Is Nothing Then Exit Sub
            If e.RowIndex <> Grid1.CurrentCell.RowIndex OrElse e.ColumnIndex <> Grid1.CurrentCell.ColumnIndex Then Exit Sub
            cmdMessen.Enabled = True
            If TableIsFilled OrElse IsCalculated Then NeuBerechnen()
        Catch ex As Exception
            WriteError("Sub Grid1_CellValueChanged", ex)
        End Try
    End Sub

    Private Sub Grid1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles Grid1.CurrentCellDirtyStateChanged
        Try
            If Grid1.IsCurrentCellDirty Then
                Grid1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Catch ex As Exception
            WriteError("Sub Grid1_CurrentCellDirtyStateChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The table takes numbers only: digits, decimal sign, minus and control keys.
    ''' </summary>
    Private Sub Grid1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid1.KeyPress
        If Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then Exit Sub
        If e.KeyChar = "."c OrElse e.KeyChar = ","c OrElse e.KeyChar = "-"c OrElse e.KeyChar = Dezimalzeichen Then Exit Sub
        e.Handled = True
    End Sub

    ''' <summary>
    ''' A value still being edited is taken over when the table is left.
    ''' </summary>
    Private Sub Grid1_Leave(sender As Object, e As EventArgs) Handles Grid1.Leave
        Try
            Grid1.EndEdit()
        Catch ex As Exception
            WriteError("Sub Grid1_Leave", ex)
        End Try
    End Sub

    Private Sub chkGitter_CheckedChanged(sender As Object, e As EventArgs) Handles chkGitter.CheckedChanged
        NeuBerechnen()
    End Sub

    Private Sub chkNull_CheckedChanged(sender As Object, e As EventArgs) Handles chkNull.CheckedChanged
        NullRechnen = chkNull.Checked
        If RegRechner IsNot Nothing Then RegRechner.Force_Zero = chkNull.Checked
        NeuBerechnen()
    End Sub

    Private Sub chkSchnittpunkt_CheckedChanged(sender As Object, e As EventArgs) Handles chkSchnittpunkt.CheckedChanged
        NeuBerechnen()
    End Sub

    Private Sub lstAlpha_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstAlpha.SelectedIndexChanged
        If RegRechner IsNot Nothing Then RegRechner.Significance = GetSignificance()
        NeuBerechnen()
    End Sub

    Private Sub lstAnzahl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstAnzahl.SelectedIndexChanged
        If lstAnzahl.SelectedIndex < 0 Then Exit Sub
        FillTable(False)
        NeuBerechnen()
    End Sub

    Private Sub lstKüvette_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstKüvette.SelectedIndexChanged
        NeuBerechnen()
    End Sub

    Private Sub lstReg_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstReg.SelectedIndexChanged
        NeuBerechnen()
    End Sub

    Private Sub optWater_CheckedChanged(sender As Object, e As EventArgs) Handles optWater.CheckedChanged
        NeuBerechnen()
    End Sub

#End Region

End Class
