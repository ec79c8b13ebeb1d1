''' <summary>
''' FP 100: sucht die Pumpe an den Schnittstellen außer der des Photometers, zeigt, was sie meldet,
''' und schreibt Spuelzeit, Pumpengeschwindigkeit, Abfrageintervall und Abfragelimit über clsFP100.
''' </summary>
Friend Class frmFP100
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Pumpe stays Nothing until frmFP100_Shown creates it. cmdSuchen_Click and cmdSpeichern_Click
    ''' both depend on that instance, and CleanUp disposes it.
    ''' </summary>
    Friend Pumpe As clsFP100 = Nothing

    Friend WithEvents lblPort As New Label
    Friend WithEvents lblSoftware As New Label
    Friend WithEvents lblBoardSN As New Label
    Friend WithEvents lblBoardAPP As New Label
    Friend WithEvents lblBoardREV As New Label
    Friend WithEvents lblGeraetelaufzeit As New Label
    Friend WithEvents lblPumpenLaufzeit As New Label
    Friend WithEvents lblSpannung As New Label
    Friend WithEvents lblExtern As New Label
    Friend WithEvents lblIntern As New Label
    Friend WithEvents lblPumpzeit As New Label
    Friend WithEvents lblSpuelzeit As New Label
    Friend WithEvents lblGeschwindigkeit As New Label
    Friend WithEvents lblIntervall As New Label
    Friend WithEvents lblLimit As New Label

    Friend WithEvents txtPort As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtSoftware As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtBoardSN As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtBoardAPP As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtBoardREV As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtGeraetelaufzeit As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtPumpenLaufzeit As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtSpannung As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtExtern As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtIntern As New TextBox With {.ReadOnly = True}
    Friend WithEvents txtPumpzeit As New TextBox With {.ReadOnly = True}
    ''' <summary>
    ''' Minimum keeps its default of 0. Assigning a value outside 0 to 99999 makes the Value setter
    ''' throw. ShowPumpValues then stops at that field and logs the error, so later fields keep
    ''' their old values.
    ''' </summary>
    Friend WithEvents numSpuelzeit As New NumericUpDown With {.Maximum = 99999}
    Friend WithEvents numGeschwindigkeit As New NumericUpDown With {.Maximum = 99999}
    Friend WithEvents numIntervall As New NumericUpDown With {.Maximum = 99999}
    Friend WithEvents numLimit As New NumericUpDown With {.Maximum = 99999}

    Friend WithEvents cmdSuchen As New Button With {.Location = New Point(12, 412), .Width = 150}
    ''' <summary>
    ''' Saving stays disabled until ShowPumpValues finds a connected pump, so values are never
    ''' written to a pump that is not there.
    ''' </summary>
    Friend WithEvents cmdSpeichern As New Button With {.Location = New Point(222, 412), .Width = 150, .Enabled = False}

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub New()
        Me.Name = "frmFP100"
        Me.ClientSize = New Size(384, 450)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' The two arrays are paired by index: label i describes field i. Their lengths and order
        ' must match.
        Dim Beschriftungen() As Label = {lblPort, lblSoftware, lblBoardSN, lblBoardAPP, lblBoardREV, lblGeraetelaufzeit, lblPumpenLaufzeit, lblSpannung, lblExtern, lblIntern, lblPumpzeit, lblSpuelzeit, lblGeschwindigkeit, lblIntervall, lblLimit}
        Dim Felder() As Control = {txtPort, txtSoftware, txtBoardSN, txtBoardAPP, txtBoardREV, txtGeraetelaufzeit, txtPumpenLaufzeit, txtSpannung, txtExtern, txtIntern, txtPumpzeit, numSpuelzeit, numGeschwindigkeit, numIntervall, numLimit}
        ' Each row is 26 pixels lower than the one above, and each field sits 3 pixels above its
        ' label. For i = 14 (lblLimit), the label is at y 379 and numLimit at y 376, which leaves
        ' room for the buttons at y 412.
        For i As Integer = 0 To Beschriftungen.GetUpperBound(0)
            Beschriftungen(i).Location = New Point(12, 15 + i * 26)
            Beschriftungen(i).Width = 200
            Felder(i).Location = New Point(222, 12 + i * 26)
            Felder(i).Width = 150
        Next
        Me.Controls.AddRange(Beschriftungen)
        Me.Controls.AddRange(Felder)
        Me.Controls.AddRange(New Control() {cmdSuchen, cmdSpeichern})
    End Sub

    Private Sub frmFP100_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Load only sets the captions. The search waits for Shown, so the window is already
            ' visible while it runs.
            _SetText()
        Catch ex As Exception
            WriteError("Sub frmFP100_Load", ex)
        End Try
    End Sub

    ''' <summary>Sucht, sobald das Fenster zu sehen ist: das Setzen von Set_My_Parent der Klasse sucht die Pumpe (FindPump).</summary>
    Private Sub frmFP100_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            Me.Cursor = Cursors.WaitCursor
            ' MyParent.Last_Com_Name is handed to the constructor. Cursor is reset only if
            ' construction returns normally.
            Pumpe = New clsFP100(MyParent.Last_Com_Name) With {.Set_My_Parent = MyParent}
            Me.Cursor = Cursors.Default
            ShowPumpValues()
        Catch ex As Exception
            WriteError("Sub frmFP100_Shown", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "Me.Text")
            lblPort.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblPort")
            lblSoftware.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblSoftware")
            lblBoardSN.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblBoardSN")
            lblBoardAPP.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblBoardAPP")
            lblBoardREV.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblBoardREV")
            lblGeraetelaufzeit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblGeraetelaufzeit")
            lblPumpenLaufzeit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblPumpenLaufzeit")
            lblSpannung.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblSpannung")
            lblExtern.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblExtern")
            lblIntern.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblIntern")
            lblPumpzeit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblPumpzeit")
            lblSpuelzeit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblSpuelzeit")
            lblGeschwindigkeit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblGeschwindigkeit")
            lblIntervall.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblIntervall")
            lblLimit.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "lblLimit")
            cmdSuchen.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "cmdSuchen")
            cmdSpeichern.Text = MyParent._lang.GetLangVal(My.Resources.frmFP100, "cmdSpeichern")
        Catch ex As Exception
            WriteError("Sub _SetText", ex)
        End Try
    End Sub

    ''' <summary>Zeigt die Werte, die die Pumpe beim Suchen gemeldet hat; ohne Pumpe eine Meldung.</summary>
    Private Sub ShowPumpValues()
        Try
            ' The port name is shown even when no pump answered.
            txtPort.Text = Pumpe.Port_Name
            cmdSpeichern.Enabled = Pumpe.Is_Connected
            If Not Pumpe.Is_Connected Then
                ' No pump: none of an earlier pump's values stays in the window.
                For Each Feld As TextBox In {txtSoftware, txtBoardSN, txtBoardAPP, txtBoardREV, txtGeraetelaufzeit, txtPumpenLaufzeit, txtSpannung, txtExtern, txtIntern, txtPumpzeit}
                    Feld.Clear()
                Next
                For Each Feld As NumericUpDown In {numSpuelzeit, numGeschwindigkeit, numIntervall, numLimit}
                    Feld.Value = Feld.Minimum
                Next
                ' The error message comes only after the fields are cleared. Return skips reading
                ' any value from a pump that is not connected.
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmFP100, "NoPump"))
                Return
            End If
            txtSoftware.Text = Pumpe.Software_Version
            txtBoardSN.Text = Pumpe.Board_SN
            txtBoardAPP.Text = Pumpe.Board_APP
            txtBoardREV.Text = Pumpe.Board_REV
            txtGeraetelaufzeit.Text = Pumpe.Device_Run_Time
            txtPumpenLaufzeit.Text = Pumpe.Pump_Run_Time
            ' CStr formats these numbers in the current culture, so separators follow the user's
            ' settings.
            txtSpannung.Text = CStr(Pumpe.Pump_Voltage)
            txtExtern.Text = CStr(Pumpe.PS_Extern)
            txtIntern.Text = CStr(Pumpe.PS_Intern)
            txtPumpzeit.Text = CStr(Pumpe.Pump_Time)
            numSpuelzeit.Value = Pumpe.Rinse_Time
            numGeschwindigkeit.Value = Pumpe.Pump_Speed
            numIntervall.Value = Pumpe.Request_Interval
            numLimit.Value = Pumpe.Request_Limit
        Catch ex As Exception
            WriteError("Sub ShowPumpValues", ex)
        End Try
    End Sub

    Private Sub cmdSuchen_Click(sender As Object, e As EventArgs) Handles cmdSuchen.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' FindPump is called again on the same clsFP100 instance instead of creating a new
            ' one, and then the window is refilled from it.
            Pumpe.FindPump()
            Me.Cursor = Cursors.Default
            ShowPumpValues()
        Catch ex As Exception
            WriteError("Sub cmdSuchen_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Jeder Setter schickt seinen Wert zur Pumpe; Save_Status ist erst nach allen vier gezählten
    ''' Änderungen True.
    ''' </summary>
    Private Sub cmdSpeichern_Click(sender As Object, e As EventArgs) Handles cmdSpeichern.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Save_Status is reset first, so a success from an earlier save cannot be reported for
            ' this one.
            Pumpe.Save_Status = False
            ' The four values are sent in this fixed order. CInt of a NumericUpDown value with no
            ' decimal places gives the whole number shown.
            Pumpe.Rinse_Time = CInt(numSpuelzeit.Value)
            Pumpe.Pump_Speed = CInt(numGeschwindigkeit.Value)
            Pumpe.Request_Interval = CInt(numIntervall.Value)
            Pumpe.Request_Limit = CInt(numLimit.Value)
            Me.Cursor = Cursors.Default
            ' The user is told of success only when Save_Status is True after all four setters
            ' have run. Anything else is reported as a failed save.
            If Pumpe.Save_Status Then
                MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.frmFP100, "Saved"))
            Else
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmFP100, "SaveFailed"))
            End If
        Catch ex As Exception
            WriteError("Sub cmdSpeichern_Click", ex)
        End Try
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' The pump object is disposed only if Shown created it. Both references are then dropped,
        ' so the form holds nothing after disposal.
        If Pumpe IsNot Nothing Then Pumpe.Dispose()
        Pumpe = Nothing
        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' As in frmEinstellungen, the empty Catch swallows any failure while logging, including a
        ' missing parent.
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' CleanUp disposes the pump before the base class disposes the controls.
        If disposing Then CleanUp()
        MyBase.Dispose(disposing)
    End Sub
End Class
