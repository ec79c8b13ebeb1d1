''' <summary>
''' Shows a modal text-input dialog that cannot be closed until the user presses cmdAusführen with a
''' non-empty TextBox1. FormClosing cancels every close attempt, the window's close button included,
''' while IsSend is false. Once IsSend is set, the close goes through with DialogResult OK. The
''' caller then reads the entered text from the form.
''' </summary>
Friend Class frmTopInputBox
    Implements IMN_Form

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Private MyParent As frmDataexport = Nothing

    Private Sub frmTopInputBox_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If IsSend = False Then
            ' Blocks the close, so Cancel and the system close button have no effect.
            e.Cancel = True
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub CleanUp() Implements IMN_Form.CleanUp
        If IsDisposed = True Then Exit Sub
        IsSend = False
        MyParent = Nothing
    End Sub


    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_Form.WriteError
        Try
            Dim FM As String = My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbCrLf & e.ToString
            MyParent.WriteErrorM(FM, e)

        Catch ex As Exception
        End Try
    End Sub

	Friend Sub New()
		InitializeComponent()
        IsSend = False

    End Sub

    Private IsSend As Boolean = False

    Private Sub cmdAusführen_Click(sender As Object, e As EventArgs) Handles cmdAusführen.Click
        Try
            ' Empty text only beeps and leaves the dialog open.
            If Me.TextBox1.Text <> String.Empty Then
                IsSend = True
                Me.Close()
            Else
                Beep()
            End If

        Catch ex As Exception
            WriteError("Sub cmdAusführen_Click", ex)

        End Try

    End Sub

End Class
