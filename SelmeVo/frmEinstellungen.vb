''' <summary>
''' Einstellungen: das Photometer (Modell) und die Schnittstelle, über die es angeschlossen ist, und die
''' Suche nach dem Photometer (clsRemoteControl.FindPhotometer zeigt ihren Fortschritt in lblCheck1,
''' lblCheck2 und ProgressBar1). Die Werte gehen in Last_Photometer und Last_Com_Name und werden mit den
''' Einstellungen des Programms gespeichert.
''' </summary>
Friend Class frmEinstellungen
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    ''' <summary>
    ''' Every handler reads through this reference, so Set_My_Parent has to be called before the
    ''' form loads. CleanUp sets it back to Nothing when the form is disposed.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    Friend WithEvents lblPhotometer As New Label With {.Location = New Point(12, 15), .AutoSize = True}
    ''' <summary>
    ''' The list holds boxed enumPhotometer values and not strings, so cmdOK can cast SelectedItem
    ''' straight back with CType. If nothing is selected, that cast yields the enum member whose
    ''' value is 0.
    ''' </summary>
    Friend WithEvents lstPhotometer As New ComboBox With {.Location = New Point(130, 12), .Width = 242, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lblPort As New Label With {.Location = New Point(12, 48), .AutoSize = True}
    ''' <summary>
    ''' DropDown rather than DropDownList lets the user type a port name that GetFriendlyNames did
    ''' not report. cmdOK trims whatever is typed.
    ''' </summary>
    Friend WithEvents cboPort As New ComboBox With {.Location = New Point(130, 45), .Width = 242, .DropDownStyle = ComboBoxStyle.DropDown}
    Friend WithEvents cmdSuchen As New Button With {.Location = New Point(130, 78), .Width = 242}
    Friend WithEvents lblCheck1 As New Label With {.Location = New Point(12, 114), .Width = 360}
    Friend WithEvents lblCheck2 As New Label With {.Location = New Point(12, 136), .Width = 360}
    Friend WithEvents ProgressBar1 As New ProgressBar With {.Location = New Point(12, 160), .Width = 360, .Visible = False}
    Friend WithEvents cmdOK As New Button With {.Location = New Point(216, 192), .Width = 75, .Text = "OK"}
    Friend WithEvents cmdAbbrechen As New Button With {.Location = New Point(297, 192), .Width = 75}
    Private ReadOnly ToolTip1 As New ToolTip

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub New()
        Me.Name = "frmEinstellungen"
        Me.ClientSize = New Size(384, 228)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' cmdDatenbank is not in this list, because the Load handler in the database partial adds
        ' it. With AcceptButton set, Enter runs cmdOK_Click.
        Me.Controls.AddRange(New Control() {lblPhotometer, lstPhotometer, lblPort, cboPort, cmdSuchen, lblCheck1, lblCheck2, ProgressBar1, cmdOK, cmdAbbrechen})
        Me.AcceptButton = cmdOK
        ' The list is filled once, in the constructor, from every enum member except
        ' NotInitialized, so the user cannot select the uninitialised state.
        For Each Modell As frmDataexport.enumPhotometer In [Enum].GetValues(GetType(frmDataexport.enumPhotometer))
            If Modell <> frmDataexport.enumPhotometer.NotInitialized Then lstPhotometer.Items.Add(Modell)
        Next
    End Sub

    ''' <summary>
    ''' _SetText runs before ZeigeEinstellungen, and both dereference MyParent. A failure in either
    ''' is only logged, and the form still opens.
    ''' </summary>
    Private Sub frmEinstellungen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _SetText()
            ZeigeEinstellungen()
        Catch ex As Exception
            WriteError("Sub frmEinstellungen_Load", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "Me.Text")
            lblPhotometer.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "lblPhotometer")
            lblPort.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "lblPort")
            cmdSuchen.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "cmdSuchen")
            cmdDatenbank.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "cmdDatenbank")
            cmdAbbrechen.Text = MyParent._lang.GetLangVal(My.Resources.General, "Abbrechen")
            ToolTip1.SetToolTip(cmdOK, MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "ToolTip cmdOK"))
        Catch ex As Exception
            WriteError("Sub _SetText", ex)
        End Try
    End Sub

    ''' <summary>Zeigt das eingestellte Photometer und die Schnittstelle; zur Wahl stehen die Schnittstellen, die die Suche kennt.</summary>
    Friend Sub ZeigeEinstellungen()
        lstPhotometer.SelectedItem = MyParent.Last_Photometer
        ' Clearing the list first stops a repeated call from adding the same ports twice.
        cboPort.Items.Clear()
        Dim Ports() As String = MyParent._Com1.GetFriendlyNames()
        If Ports IsNot Nothing Then cboPort.Items.AddRange(Ports)
        ' Text is set after the items are added. Because the box is editable, a stored name that
        ' is missing from the list is still shown.
        cboPort.Text = MyParent.Last_Com_Name
    End Sub

    ''' <summary>Sucht das gewählte Photometer an allen Schnittstellen; ein gefundenes wird mit seiner Schnittstelle eingestellt.</summary>
    Private Sub cmdSuchen_Click(sender As Object, e As EventArgs) Handles cmdSuchen.Click
        Try
            ' The button is disabled so a second search cannot start during the first. Finally
            ' turns it back on even when the search throws.
            cmdSuchen.Enabled = False
            MyParent.LookForPhotometer(Me.Name, CType(lstPhotometer.SelectedItem, frmDataexport.enumPhotometer), sender)
            If MyParent._Com1.Is_Connected Then
                ' Last_Com_Name is read after LookForPhotometer returns, so the message shows the
                ' port the parent holds at that point.
                lblCheck2.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "Found") & " " & MyParent._Photometer.Text & " " & MyParent._Photometer.Seriennummer & " - " & MyParent.Last_Com_Name
            Else
                lblCheck2.Text = MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "NotFound")
            End If
        Catch ex As Exception
            WriteError("Sub cmdSuchen_Click", ex)
        Finally
            cmdSuchen.Enabled = True
        End Try
    End Sub

    ''' <summary>Übernimmt Modell und Schnittstelle; das Modell nur, wenn es ein anderes ist, damit ein gefundenes Gerät eingestellt bleibt.</summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            Dim Modell As frmDataexport.enumPhotometer = CType(lstPhotometer.SelectedItem, frmDataexport.enumPhotometer)
            ' Neu must be computed before either field is overwritten. For example, with model
            ' unchanged, Last_Com_Name "COM3" and typed " COM3 ", the trimmed strings are equal,
            ' so Neu is False and no new port object is created.
            Dim Neu As Boolean = MyParent.Last_Photometer <> Modell OrElse MyParent.Last_Com_Name <> cboPort.Text.Trim
            If MyParent.Last_Photometer <> Modell Then
                MyParent.Last_Photometer = Modell
                ' A model change resets Present_Photometer and hides ToolStripStatusLabel8, so the
                ' status bar no longer describes the previous device.
                MyParent.Present_Photometer = frmDataexport.enumPhotometer.NotInitialized
                MyParent.ToolStripStatusLabel8.Visible = False
            End If
            MyParent.Last_Com_Name = cboPort.Text.Trim
            ' A new port object takes a changed model or port at once, not only after a restart;
            ' unchanged, the port object keeps the photometer a search identified.
            If Neu Then MyParent.CreateNewCom()
            ' These status labels are updated after CreateNewCom, so they show the state once any
            ' new port object exists.
            MyParent.ToolStripStatusLabel1.Text = MyParent._Photometer.Text
            MyParent.ToolStripStatusLabel5.Text = MyParent.Last_Com_Name
            MyParent._Writer.Save_Message = "   - settings: photometer " & Modell.ToString & ", port " & MyParent.Last_Com_Name
            Me.Close()
        Catch ex As Exception
            WriteError("Sub cmdOK_Click", ex)
        End Try
    End Sub

    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' The empty Catch means a failure while logging, including a missing parent, never escapes
    ''' from an error handler.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' CleanUp runs only on an explicit dispose, not during finalisation, and always before the
        ' base class releases the controls.
        If disposing Then CleanUp()
        MyBase.Dispose(disposing)
    End Sub
End Class
