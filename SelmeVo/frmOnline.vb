''' <summary>
''' Online messen: das Raster DataGrid hält die Messzeilen in einer DataTable mit den Spalten der
''' XML-Namen (clsMessageWriter.Initialize_XML_Names; Spalte 10 "send" = Zeile wird exportiert). Die
''' Photometer senden jede Messung selbst, sie wird von der Schnittstelle mitgelesen. Jede Messung
''' wird als Online-Original gespeichert.
''' Die Exporte (Text, XML, Excel, Calc) nehmen das Raster; weitere Export-Knöpfe kommen in pnlExport.
''' </summary>
Partial Friend Class frmOnline
    Implements IMN_Form

    Private MyParent As frmDataexport = Nothing
    Private ReadOnly CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    ''' <summary>Die Tabelle hinter DataGrid, ihre Spalten in der Reihenfolge des Rasters.</summary>
    Private dt As DataTable = Nothing
    Private Eingang As String = String.Empty
    ''' <summary>Die Tabelle hat die 13 Spalten des Lumi-10; festgelegt, wenn sie angelegt wird.</summary>
    Private IstLumi As Boolean = False
    ''' <summary>Keine Sortierspalte: die Exporte schreiben alle markierten Zeilen in ein Blatt.</summary>
    Private ReadOnly Sortierung() As Integer = {-1, -1, -1}
    Private ReadOnly Spaltentypen() As String = {My.Resources.SysStr, My.Resources.SysStr, My.Resources.SysStr, My.Resources.SysStr, My.Resources.SysStr,
                                                 My.Resources.SysInt32, My.Resources.SysDbl, My.Resources.SysStr, My.Resources.SysStr, My.Resources.SysInt32,
                                                 My.Resources.SysBool, My.Resources.SysStr, My.Resources.SysStr, My.Resources.SysInt32, My.Resources.SysInt32,
                                                 My.Resources.SysDbl, My.Resources.SysDbl, My.Resources.SysInt32, My.Resources.SysDbl}

    ''' <summary>Legt die Tabelle des Rasters an; vor Show zu setzen.</summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            MakeTable()
        End Set
    End Property

    ''' <summary>Die Tabelle hinter dem Raster (alle Zeilen).</summary>
    Friend ReadOnly Property Get_Table As DataTable
        Get
            Return dt
        End Get
    End Property

    Friend Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
    End Sub

    Private Sub frmOnline_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _SetText()
        Catch ex As Exception
            WriteError("Sub frmOnline_Load", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmOnline, "Me.Text")
            For Each Knopf As ToolStripItem In New ToolStripItem() {btnMessen, btnStop, btnText, btnXML, btnExcel, btnCalc, btnAnhaengen, btnDB, btnBioTox}
                Knopf.Text = MyParent._lang.GetLangVal(My.Resources.frmOnline, Knopf.Name)
            Next
            mnExcelTabelle.Text = MyParent._lang.GetLangVal(My.Resources.frmOnline, "mnTabelle")
            mnCalcTabelle.Text = mnExcelTabelle.Text
            mnExcelDatensatz.Text = MyParent._lang.GetLangVal(My.Resources.frmOnline, "mnDatensatz")
            mnCalcDatensatz.Text = mnExcelDatensatz.Text
            Dim Namen() As String = Spaltennamen()
            For i As Integer = 0 To DataGrid.Columns.Count - 1
                DataGrid.Columns(i).HeaderText = Namen(i)
            Next
        Catch ex As Exception
            WriteError("Sub _SetText", ex)
        End Try
    End Sub

#Region "Raster"

    Private Sub MakeTable()
        Try
            IstLumi = MyParent.Last_Photometer = frmDataexport.enumPhotometer.Lumi
            Dim Namen() As String = Spaltennamen()
            dt = New DataTable("Online") With {.Locale = CI}
            For i As Integer = 0 To Namen.GetUpperBound(0)
                dt.Columns.Add(Namen(i), If(IstLumi AndAlso i <> 10, GetType(String), Type.GetType(Spaltentypen(i))))
            Next
            btnBioTox.Visible = IstLumi
            dt.Columns(10).DefaultValue = True
            DataGrid.DataSource = dt
        Catch ex As Exception
            WriteError("Sub MakeTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Beim Lumi-10 die 13 Spalten seines Speichers (Datum ... Einheit, send, Anwender, Computer), wie
    ''' clsCopyExcel sie als Kopf schreibt; sonst die der XML-Namen.
    ''' </summary>
    Private Function Spaltennamen() As String()
        Dim Namen() As String = Nothing
        If IstLumi Then
            MyParent._Writer.Initialize_Lumi_XML_Names(Namen, MyParent._lang.Sprache)
        Else
            MyParent._Writer.Initialize_XML_Names(Namen, MyParent._lang.Sprache)
        End If
        Return Namen
    End Function

    ''' <summary>
    ''' Ein Satz des Photometers, Felder durch dessen Separator getrennt: die Felder 0-9 gehen in die
    ''' Spalten 0-9, die Felder ab 10 in die Spalten ab 13 (TYPE, STAT, A, NTU, Verdünnung, EST). send,
    ''' Anwender und Computer setzt das Programm. Leere Felder bleiben leer (DBNull).
    ''' </summary>
    Private Sub AddRecord(ByVal Satz As String)
        Dim Felder() As String = Split(Satz, MyParent._Photometer.Separator)
        Dim dr As DataRow = dt.NewRow()
        For f As Integer = 0 To Felder.GetUpperBound(0)
            Dim c As Integer = If(f < 10, f, f + 3)
            If c > dt.Columns.Count - 1 Then Exit For
            Dim Wert As String = Felder(f).Trim
            If Wert = String.Empty Then Continue For
            If dt.Columns(c).DataType Is GetType(String) Then
                dr(c) = Wert
            ElseIf dt.Columns(c).DataType Is GetType(Integer) Then
                dr(c) = CInt(Val(Wert.Replace(",", ".")))
            Else
                dr(c) = Val(Wert.Replace(",", "."))
            End If
        Next
        dr(10) = True
        dr(11) = MyParent._MNUser.User_Name
        dr(12) = MyParent._MNUser.Computer_Name
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>Eine Messung: als Online-Original speichern und als Zeile anfügen.</summary>
    Private Sub Messung(ByVal Satz As String)
        MyParent.SaveOriginal(Satz, frmDataexport.enumOriginalType.Online)
        AddRecord(Satz)
    End Sub

    ''' <summary>Text eines Online-Originals (mn_O2online): jede Zeile wird eine Messzeile.</summary>
    Friend Sub SetOriginalData(ByVal Daten As String)
        Try
            For Each Zeile As String In Daten.Split(ControlChars.Cr)
                Zeile = Zeile.Replace(ControlChars.Lf, String.Empty).Trim
                If Zeile <> String.Empty Then AddRecord(Zeile)
            Next
        Catch ex As Exception
            WriteError("Sub SetOriginalData", ex)
        End Try
    End Sub

    ''' <summary>Die markierten Zeilen (send = True) als eigene Tabelle mit den Spalten des Rasters.</summary>
    Friend Function Get_Marked_Rows() As DataTable
        EndGridEdit()
        Dim Markiert As DataTable = dt.Clone()
        For Each dr As DataRow In dt.Rows
            If dr.RowState <> DataRowState.Deleted AndAlso CBool(dr(10)) Then Markiert.ImportRow(dr)
        Next
        Return Markiert
    End Function

    ''' <summary>
    ''' Eine Änderung im Raster kommt erst beim Wechsel der Zeile in die Tabelle; ein Export nimmt sie
    ''' schon vorher mit.
    ''' </summary>
    Private Sub EndGridEdit()
        DataGrid.EndEdit()
        Me.BindingContext(dt).EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' Unter Mono hat eine Zelle den Typ Object, wenn die Vorlage ihrer Spalte keinen nennt;
    ''' clsCopyExcel schreibt eine Zelle nach ihrem ValueType.
    ''' </summary>
    Private Sub DataGrid_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGrid.ColumnAdded
        e.Column.CellTemplate.ValueType = e.Column.ValueType
    End Sub

    ''' <summary>Ein Häkchen in send gilt gleich, nicht erst beim Verlassen der Zelle.</summary>
    Private Sub DataGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGrid.CurrentCellDirtyStateChanged
        If DataGrid.IsCurrentCellDirty Then DataGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

#End Region

#Region "Messen"

    ''' <summary>Die Schnittstelle wird geöffnet und mitgelesen, bis Stopp.</summary>
    Private Sub btnMessen_Click(sender As Object, e As EventArgs) Handles btnMessen.Click
        If Not MyParent._Photometer.AllowOnlineMeasurement Then Return
        Try
            If Not MyParent._Com1.Com1.IsOpen Then
                MyParent._Com1.SetPortSettings()
                MyParent._Com1.Com1.Open()
            End If
            MyParent._Com1.Com1.DiscardInBuffer()
            Eingang = String.Empty
            Timer1.Enabled = True
            btnMessen.Enabled = False
            btnStop.Enabled = True
        Catch ex As Exception
            WriteError("Sub btnMessen_Click", ex)
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmOnline, "PortError") & " " & MyParent.Last_Com_Name)
        End Try
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        StopListening()
    End Sub

    Private Sub StopListening()
        Try
            Timer1.Enabled = False
            btnMessen.Enabled = True
            btnStop.Enabled = False
            If MyParent._Com1.Com1.IsOpen Then MyParent._Com1.Com1.Close()
        Catch ex As Exception
            WriteError("Sub StopListening", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Jeder mit CR abgeschlossene Satz ist eine Messung. Gelesen wird nur, was schon da ist: unter
    ''' Mono wartet ReadExisting ohne Daten auf das nächste Zeichen.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            If Not MyParent._Com1.Com1.IsOpen OrElse MyParent._Com1.Com1.BytesToRead = 0 Then Return
            Eingang &= MyParent._Com1.Com1.ReadExisting()
            Dim Ende As Integer = Eingang.IndexOf(ControlChars.Cr)
            Do While Ende > -1
                Dim Satz As String = Eingang.Substring(0, Ende).Replace(ControlChars.Lf, String.Empty).Trim
                Eingang = Eingang.Substring(Ende + 1)
                If Satz <> String.Empty Then Messung(Satz)
                Ende = Eingang.IndexOf(ControlChars.Cr)
            Loop
        Catch ex As Exception
            WriteError("Sub Timer1_Tick", ex)
        End Try
    End Sub

#End Region

#Region "Export"

    ''' <summary>Die Zeilen des Rasters gehen in das BioTox-Fenster (cmdNeu.ReadData).</summary>
    Private Sub btnBioTox_Click(sender As Object, e As EventArgs) Handles btnBioTox.Click
        Try
            EndGridEdit()
            With MyParent.ShowBioTox()
                .Set_My_Parent_Form = Me
                .ReadData()
            End With
        Catch ex As Exception
            WriteError("Sub btnBioTox_Click", ex)
        End Try
    End Sub

    ''' <summary>Pfad aus dem Speichern-Dialog im Exportordner; leer bei Abbruch.</summary>
    Private Function GetExportPath(ByVal Titel As String, ByVal Filter As String, ByVal Endung As String, ByVal FilterIndex As Integer) As String
        Dim Ergebnis As frmDataexport.OpenPathResult = MyParent._Writer.GetSavePath(Titel, Filter, Endung, MyParent.Export_Data_Path, String.Empty, FilterIndex, True)
        If Ergebnis.Result <> DialogResult.OK Then Return String.Empty
        Return Ergebnis.Path
    End Function

    Private Sub ExportEnde(ByVal Ok As Boolean, ByVal Pfad As String)
        If Ok Then
            MyParent._Writer.Save_Message = "   - online data exported to " & Pfad
        Else
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmOnline, "ExportError"))
        End If
    End Sub

    Private Sub btnText_Click(sender As Object, e As EventArgs) Handles btnText.Click
        Try
            EndGridEdit()
            Dim Pfad As String = GetExportPath(MyParent._lang.GetLangVal(My.Resources.frmOnline, "FileDialog TXT"), My.Resources.DialogFilterTXT, My.Resources.ExtTXT, 1)
            If Pfad = String.Empty Then Return
            Dim Ok As Boolean
            Using Export As New clsCopySemikolon With {.Set_My_Parent = MyParent, .Save_To_File = Pfad, .Append_Text = btnAnhaengen.Checked, .Inverse_Rows = False}
                Ok = Export.Set_Export_Table(dt)
            End Using
            ExportEnde(Ok, Pfad)
        Catch ex As Exception
            WriteError("Sub btnText_Click", ex)
        End Try
    End Sub

    ''' <summary>Eine vorhandene XML-Datei wird nicht überschrieben.</summary>
    Private Sub btnXML_Click(sender As Object, e As EventArgs) Handles btnXML.Click
        Try
            EndGridEdit()
            Dim Pfad As String = GetExportPath(MyParent._lang.GetLangVal(My.Resources.frmOnline, "FileDialog XML"), My.Resources.DialogFilterXML, My.Resources.ExtXML, 1)
            If Pfad = String.Empty Then Return
            If IO.File.Exists(Pfad) Then
                Beep()
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmOnline, "MessageBox XMLFileExists"))
                Return
            End If
            Dim Ok As Boolean
            Using Export As New clsCopyXML(My.Resources.EncWindows1252)
                Export.Set_My_Parent = MyParent
                Export.Get_Online_Data_Grid(Sortierung, False) = DataGrid
                Export.Get_Ref_Table_Definition = dt
                Ok = Export.CopyGridToXML(Pfad)
            End Using
            ExportEnde(Ok, Pfad)
        Catch ex As Exception
            WriteError("Sub btnXML_Click", ex)
        End Try
    End Sub

    ''' <summary>clsCopyExcel fragt selbst nach der Datei; mit Anhängen wird an eine vorhandene Mappe angefügt.</summary>
    Private Sub mnExcelTabelle_Click(sender As Object, e As EventArgs) Handles mnExcelTabelle.Click
        Try
            EndGridEdit()
            Dim Ok As Boolean
            Using Export As New clsCopyExcel(False)
                Export.Set_My_Parent = MyParent
                Export.Get_Online_Data_Grid(Sortierung, False) = DataGrid
                Ok = Export.CopyGridToEXCEL(String.Empty, btnAnhaengen.Checked)
            End Using
            ExportEnde(Ok, MyParent.Last_File_Path)
        Catch ex As Exception
            WriteError("Sub mnExcelTabelle_Click", ex)
        End Try
    End Sub

    Private Sub mnCalcTabelle_Click(sender As Object, e As EventArgs) Handles mnCalcTabelle.Click
        Try
            EndGridEdit()
            Dim Pfad As String = GetExportPath(MyParent._lang.GetLangVal(My.Resources.frmOnline, "FileDialog ODS"), My.Resources.DialogFilterODS, My.Resources.ExtODS, 1)
            If Pfad = String.Empty Then Return
            Dim Ok As Boolean
            Using Export As New clsCopyOpenOffice()
                Export.Set_My_Parent = MyParent
                Export.Get_Online_Data_Grid(Sortierung, False) = DataGrid
                Ok = Export.CopyGridToOpenOffice(Pfad, btnAnhaengen.Checked AndAlso IO.File.Exists(Pfad))
            End Using
            ExportEnde(Ok, Pfad)
        Catch ex As Exception
            WriteError("Sub mnCalcTabelle_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Die markierten Zeilen als DataSet mit einer Tabelle (Blattname = Datum). Ein leerer Zahlwert
    ''' wird -999999, den CopyToExcel und CopyToOpenOffice als leere Zelle schreiben.
    ''' </summary>
    Private Function GetExportDataSet() As DataSet
        Dim Tabelle As DataTable = Get_Marked_Rows()
        Tabelle.TableName = MyParent.CheckTabname(MyParent.Get_Date_String)
        For Each dr As DataRow In Tabelle.Rows
            For c As Integer = 0 To Tabelle.Columns.Count - 1
                If dr(c) Is DBNull.Value AndAlso Tabelle.Columns(c).DataType IsNot GetType(String) Then dr(c) = -999999
            Next
        Next
        Dim ds As New DataSet With {.Locale = CI}
        ds.Tables.Add(Tabelle)
        Return ds
    End Function

    Private Sub mnExcelDatensatz_Click(sender As Object, e As EventArgs) Handles mnExcelDatensatz.Click
        Try
            Dim ds As DataSet = GetExportDataSet()
            If ds.Tables(0).Rows.Count = 0 Then
                ExportEnde(False, String.Empty)
                Return
            End If
            Dim Pfad As String = GetExportPath(MyParent._lang.GetLangVal(My.Resources.frmOnline, "FileDialog EXCEL"), My.Resources.DialogFilterXLSX, MyParent.GetEXCELExtension(),
                                               If(MyParent.GetEXCELExtension() = My.Resources.ExtXLSX, 2, 1))
            If Pfad = String.Empty Then Return
            Dim Ok As Boolean
            Using Export As New clsCopyExcel(False)
                Export.Set_My_Parent = MyParent
                Export.Save_To_File = Pfad
                Ok = Export.CopyToExcel(ds)
            End Using
            ExportEnde(Ok, Pfad)
        Catch ex As Exception
            WriteError("Sub mnExcelDatensatz_Click", ex)
        End Try
    End Sub

    Private Sub mnCalcDatensatz_Click(sender As Object, e As EventArgs) Handles mnCalcDatensatz.Click
        Try
            Dim ds As DataSet = GetExportDataSet()
            If ds.Tables(0).Rows.Count = 0 Then
                ExportEnde(False, String.Empty)
                Return
            End If
            Dim Pfad As String = GetExportPath(MyParent._lang.GetLangVal(My.Resources.frmOnline, "FileDialog ODS"), My.Resources.DialogFilterODS, My.Resources.ExtODS, 1)
            If Pfad = String.Empty Then Return
            Dim Ok As Boolean
            Using Export As New clsCopyOpenOffice()
                Export.Set_My_Parent = MyParent
                Export.Save_To_File = Pfad
                Ok = Export.CopyToOpenOffice(ds)
            End Using
            ExportEnde(Ok, Pfad)
        Catch ex As Exception
            WriteError("Sub mnCalcDatensatz_Click", ex)
        End Try
    End Sub

#End Region

    Private Sub frmOnline_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Timer1.Enabled Then StopListening()
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        Timer1.Enabled = False
        DataGrid.DataSource = Nothing
        If dt IsNot Nothing Then dt.Dispose()
        dt = Nothing
        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

End Class
