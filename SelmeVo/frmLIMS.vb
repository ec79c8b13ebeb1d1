''' <summary>
''' LIMS-Schnittstelle: die Einstellungen in clsLIMS_Set, nach denen clsSendToLIMS die Datensätze
''' baut und sendet (Datei, serielle Schnittstelle oder TCP/IP). OK speichert sie in ini\lims.xml.
''' Die Auswahllisten stehen in der Reihenfolge der Zahlen, die clsLIMS_Set hält und
''' clsSendToLIMS auswertet: der Index ist der gespeicherte Wert.
''' </summary>
Friend Class frmLIMS
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Names of the ASCII control codes 0 to 19, where the array index is the code value. Zeichen
    ''' wraps one of these names in angle brackets to build the entries of the record-character
    ''' lists.
    ''' </summary>
    Private ReadOnly Steuerzeichen() As String = {"NUL", "SOH", "STX", "ETX", "EOT", "ENQ", "ACK", "BEL", "BS", "HT",
        "LF", "VT", "FF", "CR", "SO", "SI", "DLE", "DC1", "DC2", "DC3"}

    ''' <summary>
    ''' The four cboTyp entries are stored as Type. frmOnline's LIMS button does nothing at all
    ''' while Type is 0.
    ''' </summary>
    Friend WithEvents lblTyp As New Label With {.Location = New Point(12, 15), .AutoSize = True}
    Friend WithEvents cboTyp As New ComboBox With {.Location = New Point(130, 12), .Width = 242, .DropDownStyle = ComboBoxStyle.DropDownList}

    Friend WithEvents grpDatei As New GroupBox With {.Location = New Point(12, 45), .Size = New Size(360, 100)}
    Friend WithEvents lblPfad As New Label With {.Location = New Point(10, 22), .AutoSize = True}
    Friend WithEvents txtPfad As New TextBox With {.Location = New Point(100, 19), .Width = 250}
    Friend WithEvents lblDatei As New Label With {.Location = New Point(10, 50), .AutoSize = True}
    Friend WithEvents txtDatei As New TextBox With {.Location = New Point(100, 47), .Width = 250}
    Friend WithEvents chkZaehler As New CheckBox With {.Location = New Point(10, 74), .AutoSize = True}

    Friend WithEvents grpTCP As New GroupBox With {.Location = New Point(12, 150), .Size = New Size(360, 55)}
    Friend WithEvents lblServer As New Label With {.Location = New Point(10, 24), .AutoSize = True}
    Friend WithEvents txtServer As New TextBox With {.Location = New Point(100, 21), .Width = 120}
    Friend WithEvents lblTCPPort As New Label With {.Location = New Point(230, 24), .AutoSize = True}
    ''' <summary>
    ''' A stored TCP_Port outside 1 to 65535 makes the assignment in Load throw. Load then stops at
    ''' that point, and the controls after it are not filled.
    ''' </summary>
    Friend WithEvents numTCPPort As New NumericUpDown With {.Location = New Point(280, 21), .Width = 70, .Minimum = 1, .Maximum = 65535}

    Friend WithEvents grpSeriell As New GroupBox With {.Location = New Point(12, 210), .Size = New Size(360, 170)}
    Friend WithEvents lblPort As New Label With {.Location = New Point(10, 24), .AutoSize = True}
    ''' <summary>
    ''' The entries are COM1 to COM32, so the stored COMPort is the port number minus one. For
    ''' example, COM3 is stored as 2.
    ''' </summary>
    Friend WithEvents cboPort As New ComboBox With {.Location = New Point(100, 21), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblBaud As New Label With {.Location = New Point(190, 24), .AutoSize = True}
    ''' <summary>
    ''' Baud is stored as an index from 0 to 5. For example, 9600 is index 3.
    ''' </summary>
    Friend WithEvents cboBaud As New ComboBox With {.Location = New Point(270, 21), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblDaten As New Label With {.Location = New Point(10, 54), .AutoSize = True}
    ''' <summary>
    ''' DBits 0 means 7 data bits and 1 means 8.
    ''' </summary>
    Friend WithEvents cboDaten As New ComboBox With {.Location = New Point(100, 51), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblStop As New Label With {.Location = New Point(190, 54), .AutoSize = True}
    Friend WithEvents cboStop As New ComboBox With {.Location = New Point(270, 51), .Width = 80, .DropDownWidth = 120, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblParitaet As New Label With {.Location = New Point(10, 84), .AutoSize = True}
    Friend WithEvents cboParitaet As New ComboBox With {.Location = New Point(100, 81), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblHandshake As New Label With {.Location = New Point(190, 84), .AutoSize = True}
    Friend WithEvents cboHandshake As New ComboBox With {.Location = New Point(270, 81), .Width = 80, .DropDownWidth = 170, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents chkDTR As New CheckBox With {.Location = New Point(10, 112), .AutoSize = True, .Text = "DTR"}
    Friend WithEvents chkRTS As New CheckBox With {.Location = New Point(100, 112), .AutoSize = True, .Text = "RTS"}
    Friend WithEvents chkBidirektional As New CheckBox With {.Location = New Point(10, 140), .AutoSize = True}

    Friend WithEvents grpSatz As New GroupBox With {.Location = New Point(385, 6), .Size = New Size(360, 171)}
    Friend WithEvents lblStart As New Label With {.Location = New Point(10, 24), .AutoSize = True}
    Friend WithEvents cboStart As New ComboBox With {.Location = New Point(130, 21), .Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblTrenner As New Label With {.Location = New Point(10, 54), .AutoSize = True}
    Friend WithEvents cboTrenner As New ComboBox With {.Location = New Point(130, 51), .Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblEnde As New Label With {.Location = New Point(10, 84), .AutoSize = True}
    Friend WithEvents cboEnde As New ComboBox With {.Location = New Point(130, 81), .Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblZeilenende As New Label With {.Location = New Point(10, 114), .AutoSize = True}
    Friend WithEvents cboZeilenende As New ComboBox With {.Location = New Point(130, 111), .Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblFelder As New Label With {.Location = New Point(235, 24), .AutoSize = True}
    ''' <summary>
    ''' FieldCount is limited to 1 to 99, and Load throws on a stored value outside that range, just
    ''' as it does for the TCP port.
    ''' </summary>
    Friend WithEvents numFelder As New NumericUpDown With {.Location = New Point(290, 21), .Width = 60, .Minimum = 1, .Maximum = 99}
    Friend WithEvents chkPruefsumme As New CheckBox With {.Location = New Point(10, 142), .AutoSize = True}
    ''' <summary>
    ''' Index 0 shows the text of key PruefsummeVor and index 1 shows PruefsummeNach. _SetText fills
    ''' both.
    ''' </summary>
    Friend WithEvents cboPruefsummePos As New ComboBox With {.Location = New Point(130, 140), .Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList}

    Friend WithEvents lblStandard As New Label With {.Location = New Point(385, 185), .AutoSize = True}
    ''' <summary>
    ''' This grid has exactly twelve fixed rows that the user cannot add or delete. Row i belongs to
    ''' StandardFieldPosition(i) and StandardFieldSize(i).
    ''' </summary>
    Friend WithEvents dgvFelder As New DataGridView With {.Location = New Point(385, 205), .Size = New Size(360, 305),
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False}
    Friend WithEvents lblZusatz As New Label With {.Location = New Point(12, 390), .AutoSize = True}
    ''' <summary>
    ''' The user may add and delete rows here, one per additional field. cmdOK_Click skips the empty
    ''' new row at the bottom.
    ''' </summary>
    Friend WithEvents dgvZusatz As New DataGridView With {.Location = New Point(12, 410), .Size = New Size(360, 100), .RowHeadersVisible = False}

    Friend WithEvents cmdOK As New Button With {.Location = New Point(589, 525), .Width = 75, .Text = "OK"}
    Friend WithEvents cmdAbbrechen As New Button With {.Location = New Point(670, 525), .Width = 75}

    ''' <summary>
    ''' This must be set before the form is shown. Load, _SetText, LIMSText, cmdOK_Click and
    ''' WriteError all reach the settings, the language object and the log through MyParent.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub New()
        Me.Name = "frmLIMS"
        Me.ClientSize = New Size(757, 560)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        ' Controls placed inside a group box take their Location relative to that group, not to
        ' the form.
        grpDatei.Controls.AddRange(New Control() {lblPfad, txtPfad, lblDatei, txtDatei, chkZaehler})
        grpTCP.Controls.AddRange(New Control() {lblServer, txtServer, lblTCPPort, numTCPPort})
        grpSeriell.Controls.AddRange(New Control() {lblPort, cboPort, lblBaud, cboBaud, lblDaten, cboDaten, lblStop, cboStop,
            lblParitaet, cboParitaet, lblHandshake, cboHandshake, chkDTR, chkRTS, chkBidirektional})
        grpSatz.Controls.AddRange(New Control() {lblStart, cboStart, lblTrenner, cboTrenner, lblEnde, cboEnde, lblZeilenende,
            cboZeilenende, lblFelder, numFelder, chkPruefsumme, cboPruefsummePos})
        Me.Controls.AddRange(New Control() {lblTyp, cboTyp, grpDatei, grpTCP, grpSeriell, grpSatz, lblStandard, dgvFelder,
            lblZusatz, dgvZusatz, cmdOK, cmdAbbrechen})
        ' Pressing Enter therefore runs cmdOK_Click, which saves the settings.
        Me.AcceptButton = cmdOK

        ' These are four empty placeholders that _SetText replaces by index 0 to 3. The number of
        ' entries here must match that loop.
        cboTyp.Items.AddRange(New Object() {"", "", "", ""})
        For i As Integer = 1 To 32
            cboPort.Items.Add("COM" & i.ToString)
        Next
        cboBaud.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "14400", "19200"})
        cboDaten.Items.AddRange(New Object() {"7", "8"})
        ' Stoppbits, Parität und Handshake wie clsSendToLIMS.InitializeSerialPort sie zählt; None gibt dort ein Stoppbit.
        cboStop.Items.AddRange(New Object() {"None", "One", "OnePointFive", "Two"})
        cboParitaet.Items.AddRange(New Object() {"Even", "Mark", "None", "Odd", "Space"})
        cboHandshake.Items.AddRange(New Object() {"None", "RequestToSend", "RequestToSendXOnXOff", "XOnXOff"})

        ' Zeichen wie clsSendToLIMS.CreateRecord sie aus dem Index macht.
        cboStart.Items.Add("")
        For i As Integer = 1 To 19
            cboStart.Items.Add(Zeichen(i))
        Next
        cboStart.Items.AddRange(New Object() {"@", "~", "#"})
        ' cboTrenner has no "none" entry. Index i holds control code i+1, so HT (code 9) is index
        ' 8. Indexes 19 to 23 are @, ~, #, comma and semicolon.
        For i As Integer = 0 To 18
            cboTrenner.Items.Add(Zeichen(i + 1))
        Next
        cboTrenner.Items.AddRange(New Object() {"@", "~", "#", ",", ";"})
        cboEnde.Items.Add("")
        cboZeilenende.Items.Add("")
        ' For cboEnde and cboZeilenende, index i holds control code i−1 after the "none" entry at
        ' index 0. ETX (code 3) is therefore index 4, and CR (code 13) is index 14.
        For i As Integer = 1 To 20
            cboEnde.Items.Add(Zeichen(i - 1))
            cboZeilenende.Items.Add(Zeichen(i - 1))
        Next
        ' cboEnde continues with @, ~ and # at indexes 21 to 23. cboZeilenende instead ends with
        ' <CR><LF> at index 21.
        cboEnde.Items.AddRange(New Object() {"@", "~", "#"})
        cboZeilenende.Items.Add("<CR><LF>")
        cboPruefsummePos.Items.AddRange(New Object() {"", ""})

        ' Column 0 holds the field name and is read-only. Columns 1 and 2 hold the position and
        ' the length that cmdOK_Click reads.
        dgvFelder.Columns.Add("colFeld", "")
        dgvFelder.Columns.Add("colPosition", "")
        dgvFelder.Columns.Add("colLaenge", "")
        dgvFelder.Columns(0).ReadOnly = True
        dgvFelder.Columns(0).Width = 150
        ' This creates the twelve rows that Load, _SetText and cmdOK_Click address through loops
        ' running from 0 to 11.
        dgvFelder.Rows.Add(12)
        dgvZusatz.Columns.Add("colName", "")
        dgvZusatz.Columns.Add("colZPosition", "")
        dgvZusatz.Columns.Add("colZLaenge", "")
        dgvZusatz.Columns(0).Width = 150
    End Sub

    ''' <summary>
    ''' Code must lie between 0 and 19, or the array access throws. The constructor only ever passes
    ''' values in that range.
    ''' </summary>
    Private Function Zeichen(ByVal Code As Integer) As String
        Return "<" & Steuerzeichen(Code) & ">"
    End Function

    ''' <summary>
    ''' _SetText runs first so that the placeholder list entries already have their texts when the
    ''' stored indexes select them. Any stored index beyond the end of its list throws, for example
    ''' StartChar 23 when cboStart only reaches 22. The Catch then logs the error and the remaining
    ''' controls stay empty. An index of -1 simply leaves a list without a selection.
    ''' </summary>
    Private Sub frmLIMS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _SetText()
            With MyParent._LIMS
                cboTyp.SelectedIndex = .Type
                txtPfad.Text = .FilePath
                txtDatei.Text = .FileName
                chkZaehler.Checked = .AddCounter
                txtServer.Text = .Server
                numTCPPort.Value = .TCP_Port
                cboPort.SelectedIndex = .COMPort
                cboBaud.SelectedIndex = .Baud
                cboDaten.SelectedIndex = .DBits
                cboStop.SelectedIndex = .SBits
                cboParitaet.SelectedIndex = .Parity
                cboHandshake.SelectedIndex = .HandShake
                chkDTR.Checked = .EnableDTR
                chkRTS.Checked = .EnableRTS
                chkBidirektional.Checked = .IsBidirectional
                cboStart.SelectedIndex = .StartChar
                cboTrenner.SelectedIndex = .SepChar
                cboEnde.SelectedIndex = .EndChar
                cboZeilenende.SelectedIndex = .LineEnd
                numFelder.Value = .FieldCount
                chkPruefsumme.Checked = .CheckSum
                cboPruefsummePos.SelectedIndex = .CheckSumPos
                ' The stored standard arrays must hold at least twelve entries.
                For i As Integer = 0 To 11
                    dgvFelder.Rows(i).Cells(1).Value = .StandardFieldPosition(i)
                    dgvFelder.Rows(i).Cells(2).Value = .StandardFieldSize(i)
                Next
                ' AdditionalFields is the count of stored additional fields. When it is 0 the loop
                ' never runs, and the three arrays are not read.
                For i As Integer = 0 To .AdditionalFields - 1
                    dgvZusatz.Rows.Add(.AdditionalFieldNames(i), .AdditionalFieldPosition(i), .AdditionalFieldSize(i))
                Next
            End With
        Catch ex As Exception
            WriteError("Sub frmLIMS_Load", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every caption and list text is looked up by key, so a missing key affects only the text of
    ''' its own control. List entries are replaced in place, which leaves their indexes and any
    ''' current selection unchanged.
    ''' </summary>
    Friend Sub _SetText()
        Try
            Me.Text = LIMSText("frmLIS")
            lblTyp.Text = LIMSText("lblTyp")
            grpDatei.Text = LIMSText("grpDatei")
            lblPfad.Text = LIMSText("lblPfad")
            lblDatei.Text = LIMSText("lblDatei")
            chkZaehler.Text = LIMSText("chkZaehler")
            grpTCP.Text = LIMSText("grpTCP")
            lblServer.Text = LIMSText("lblServer")
            lblTCPPort.Text = LIMSText("lblTCPPort")
            grpSeriell.Text = LIMSText("grpSeriell")
            lblPort.Text = LIMSText("lblPort")
            lblBaud.Text = LIMSText("lblBaud")
            lblDaten.Text = LIMSText("lblDaten")
            lblStop.Text = LIMSText("lblStop")
            lblParitaet.Text = LIMSText("lblParitaet")
            lblHandshake.Text = LIMSText("lblHandshake")
            chkBidirektional.Text = LIMSText("chkBidirektional")
            grpSatz.Text = LIMSText("grpSatz")
            lblStart.Text = LIMSText("lblStart")
            lblTrenner.Text = LIMSText("lblTrenner")
            lblEnde.Text = LIMSText("lblEnde")
            lblZeilenende.Text = LIMSText("lblZeilenende")
            lblFelder.Text = LIMSText("lblFelder")
            chkPruefsumme.Text = LIMSText("chkPruefsumme")
            lblStandard.Text = LIMSText("lblStandard")
            lblZusatz.Text = LIMSText("lblZusatz")
            For i As Integer = 0 To 3
                cboTyp.Items(i) = LIMSText("Typ" & i.ToString)
            Next
            cboPruefsummePos.Items(0) = LIMSText("PruefsummeVor")
            cboPruefsummePos.Items(1) = LIMSText("PruefsummeNach")
            ' The three lists that offer "none" share this text at index 0.
            cboStart.Items(0) = LIMSText("Keins")
            cboEnde.Items(0) = cboStart.Items(0)
            cboZeilenende.Items(0) = cboStart.Items(0)
            For i As Integer = 0 To 11
                dgvFelder.Rows(i).Cells(0).Value = LIMSText("Feld" & i.ToString)
            Next
            dgvFelder.Columns(0).HeaderText = LIMSText("colFeld")
            dgvFelder.Columns(1).HeaderText = LIMSText("colPosition")
            dgvFelder.Columns(2).HeaderText = LIMSText("colLaenge")
            dgvZusatz.Columns(0).HeaderText = LIMSText("colName")
            ' These headers are copied from dgvFelder, so dgvFelder's headers must be set first.
            dgvZusatz.Columns(1).HeaderText = dgvFelder.Columns(1).HeaderText
            dgvZusatz.Columns(2).HeaderText = dgvFelder.Columns(2).HeaderText
            ' This text comes from the General resource, not from frmLIS.
            cmdAbbrechen.Text = MyParent._lang.GetLangVal(My.Resources.General, "Abbrechen")
        Catch ex As Exception
            WriteError("Sub _SetText", ex)
        End Try
    End Sub

    Private Function LIMSText(ByVal Schluessel As String) As String
        Return MyParent._lang.GetLangVal(My.Resources.frmLIS, Schluessel)
    End Function

    ''' <summary>Übernimmt die Eingaben in clsLIMS_Set und speichert sie; Positionen und Längen sind ganze Zahlen (leer = 0).</summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            With MyParent._LIMS
                .Type = cboTyp.SelectedIndex
                .FilePath = txtPfad.Text.Trim
                .FileName = txtDatei.Text.Trim
                .AddCounter = chkZaehler.Checked
                .Server = txtServer.Text.Trim
                .TCP_Port = CInt(numTCPPort.Value)
                .COMPort = cboPort.SelectedIndex
                .Baud = cboBaud.SelectedIndex
                .DBits = cboDaten.SelectedIndex
                .SBits = cboStop.SelectedIndex
                .Parity = cboParitaet.SelectedIndex
                .HandShake = cboHandshake.SelectedIndex
                .EnableDTR = chkDTR.Checked
                .EnableRTS = chkRTS.Checked
                .IsBidirectional = chkBidirektional.Checked
                .StartChar = cboStart.SelectedIndex
                .SepChar = cboTrenner.SelectedIndex
                .EndChar = cboEnde.SelectedIndex
                .LineEnd = cboZeilenende.SelectedIndex
                .FieldCount = CInt(numFelder.Value)
                .CheckSum = chkPruefsumme.Checked
                .CheckSumPos = cboPruefsummePos.SelectedIndex
                For i As Integer = 0 To 11
                    .StandardFieldPosition(i) = CInt(Val(dgvFelder.Rows(i).Cells(1).Value))
                    .StandardFieldSize(i) = CInt(Val(dgvFelder.Rows(i).Cells(2).Value))
                Next
                ' Because dgvZusatz allows adding rows, the empty new row at the end would
                ' otherwise be counted and saved as a blank field.
                Dim Zeilen As List(Of DataGridViewRow) = dgvZusatz.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList
                .AdditionalFields = Zeilen.Count
                ' With no rows, the arrays are not resized and keep their earlier contents. Only
                ' the count of 0 tells Load to ignore them.
                If Zeilen.Count > 0 Then
                    ' ReDim without Preserve discards all earlier names, positions and sizes, so
                    ' the arrays match the grid exactly.
                    ReDim .AdditionalFieldNames(Zeilen.Count - 1)
                    ReDim .AdditionalFieldPosition(Zeilen.Count - 1)
                    ReDim .AdditionalFieldSize(Zeilen.Count - 1)
                    For i As Integer = 0 To Zeilen.Count - 1
                        ' An empty name cell is Nothing, and Convert.ToString turns it into an
                        ' empty string.
                        .AdditionalFieldNames(i) = Convert.ToString(Zeilen(i).Cells(0).Value)
                        .AdditionalFieldPosition(i) = CInt(Val(Zeilen(i).Cells(1).Value))
                        .AdditionalFieldSize(i) = CInt(Val(Zeilen(i).Cells(2).Value))
                    Next
                End If
            End With
            ' Saving happens only after every field has been copied into _LIMS, so the file
            ' reflects the full set of entries.
            MyParent.SaveLIMSSettings()
            MyParent._Writer.Save_Message = "   - LIMS settings changed, type = " & MyParent._LIMS.Type.ToString
            ' The form closes only when everything succeeds. If an exception occurs, it stays
            ' open, and _LIMS keeps the fields that were copied before the failure.
            Me.Close()
        Catch ex As Exception
            WriteError("Sub cmdOK_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel closes the form without writing anything to _LIMS or to the file.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' This drops the reference to the parent when the form is disposed.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Any failure while logging is swallowed, so reporting one error cannot raise another out of
    ''' an event handler.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' CleanUp runs only for an explicit Dispose, not for finalization, before the base form
        ' releases its controls.
        If disposing Then CleanUp()
        MyBase.Dispose(disposing)
    End Sub
End Class
