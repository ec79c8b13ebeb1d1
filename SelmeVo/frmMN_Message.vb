''' <summary>
''' Shows a small message window whose one button asks the parent frmDataexport to stop by setting
''' its Break flag. The button also clears the application wait cursor and hides the window. Key
''' presses are suppressed on the label and on the form.
''' </summary>
Friend Class frmMN_Message

    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Private Sub CleanUp()
        MyParent = Nothing
    End Sub

    Friend Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Width = 610
        Me.Height = 150
    End Sub
    Private Sub frmMN_Message_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Adds 12 pixels of height when the parent's Runs_On_Vista is False, giving 162 instead of
        ' 150.
        If MyParent.Runs_On_Vista = False Then
            Me.Height = Me.Height + 12
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        MyParent.Break = True
        System.Windows.Forms.Application.UseWaitCursor = False
        ' Hiding keeps the form instance, so the parent can show it again.
        Me.Hide()
    End Sub

    Private Sub txtLabel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLabel.KeyDown
        ' Stops typing from changing the text shown in txtLabel.
        e.SuppressKeyPress = True
    End Sub
    Private Sub frmMN_Message_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        e.SuppressKeyPress = True
    End Sub

End Class
