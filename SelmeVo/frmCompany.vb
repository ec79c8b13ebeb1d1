''' <summary>
''' Firmenname: der Name, nach dem der Start fragt, wenn keiner eingetragen ist. Er wird mit den
''' Einstellungen gespeichert.
''' </summary>
Friend Class frmCompany
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    ''' <summary>
    ''' Parent form that supplies language texts, user data, the writer and error logging. It has to
    ''' be set through Set_My_Parent before the form loads, because Load, _SetText and every handler
    ''' dereference it.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    Friend WithEvents lblFirma As New Label With {.Location = New Point(12, 15), .AutoSize = True}
    Friend WithEvents txtFirma As New TextBox With {.Location = New Point(12, 38), .Width = 360}
    Friend WithEvents cmdOK As New Button With {.Location = New Point(216, 72), .Width = 75, .Text = "OK"}
    Friend WithEvents cmdAbbrechen As New Button With {.Location = New Point(297, 72), .Width = 75}

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub New()
        Me.Name = "frmCompany"
        Me.ClientSize = New Size(384, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {lblFirma, txtFirma, cmdOK, cmdAbbrechen})
        ' AcceptButton lets Enter trigger cmdOK_Click, so the empty-name check also applies when
        ' the user confirms with the keyboard.
        Me.AcceptButton = cmdOK
    End Sub

    Private Sub frmCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _SetText()
            ' Assigning the text raises txtFirma_TextChanged, which also goes through MyParent.
            txtFirma.Text = MyParent._MNUser.Company_Name
        Catch ex As Exception
            WriteError("Sub frmCompany_Load", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            ' Only the caption, the label and the cancel button are translated. The OK button
            ' keeps the fixed text from its declaration.
            Me.Text = MyParent._lang.GetLangVal(My.Resources.General, "CompanyName")
            lblFirma.Text = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "NoCompany")
            cmdAbbrechen.Text = MyParent._lang.GetLangVal(My.Resources.General, "Abbrechen")
        Catch ex As Exception
            WriteError("Sub _SetText", ex)
        End Try
    End Sub

    ''' <summary>Ein leerer Name wird nicht übernommen, wie bei der Abfrage beim Start.</summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Whitespace-only input counts as empty. The box is marked through the parent and the
        ' dialog stays open. The stored name and the logged message both use the trimmed text.
        If txtFirma.Text.Trim = String.Empty Then
            MyParent.SetControlRed(txtFirma, String.Empty)
            Return
        End If
        MyParent._MNUser.Company_Name = txtFirma.Text.Trim
        MyParent._Writer.Save_Message = "   - company name changed to " & txtFirma.Text.Trim
        Me.Close()
    End Sub

    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub txtFirma_TextChanged(sender As Object, e As EventArgs) Handles txtFirma.TextChanged
        MyParent.SetControlWindow(txtFirma)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' Called from Dispose so that the dialog holds no reference to its parent once it is
        ' disposed.
        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            ' Any exception raised while logging is swallowed, so this method never throws out of
            ' the Catch blocks that call it.
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then CleanUp()
        MyBase.Dispose(disposing)
    End Sub
End Class
