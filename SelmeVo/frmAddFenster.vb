''' <summary>
''' Collects one text value for each additional LIMS field of the parent export form, one field at a
''' time. Set_My_Parent must be called before the form loads, because Load sizes the value array and
''' shows the first field name from the parent. Each OK click or Enter in the text box stores the
''' text at Position and advances Position. After the last field, the array goes to the parent and
''' the form closes. Errors are routed to the parent's error writer.
''' </summary>
Friend Class frmAddFenster
    Implements IMN_Form

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Private Sub frmAddFenster_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused until every field is entered; with three fields, closing after two
        ' entries is cancelled.
        If Position <> MyParent._LIMS.AdditionalFields Then e.Cancel = True
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Return
        Position = 0

        Erase Felder
        Felder = Nothing
        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim Info As String

            Info = My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            ' Any failure while reporting is swallowed, since the parent may already be released.
            MyParent.WriteErrorM(Info, e)
        Catch ex53 As Exception
            'Falls nicht möglich: Kein Problem!
        End Try
    End Sub

    Dim Position As Integer = 0

    Dim MyParent As frmDataexport = Nothing
    Dim Felder() As String

    Friend Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Position = 0

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub frmAddFenster_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Width = 515
            Me.Height = 300
            ' Fixing MinimumSize and MaximumSize to the same size makes the window non-resizable.
            If Not MyParent.Runs_On_Vista Then Me.Height += 12
            MinimumSize = Size
            MaximumSize = Size

            Me.Text = My.Resources.MyName & " - LIMS Datenfelder"

            ' Creates one slot per field, so three fields give indices 0 to 2.
            ReDim Felder(MyParent._LIMS.AdditionalFields - 1)

            Label1.Text = MyParent._LIMS.AdditionalFieldNames(0)
        Catch ex53 As Exception
            WriteError("Sub frmAddFenster_Load", ex53)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ChangeField()
    End Sub

    Private Sub txtField_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtField.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            ' Clearing the key character stops Enter from being processed as typed input.
            e.KeyChar = ControlChars.NullChar
            ChangeField()
        End If
    End Sub

    Private Sub ChangeField()
        Try
            Felder(Position) = txtField.Text
            txtField.Text = String.Empty

            ' With three fields, the third entry makes Position 3, so the array is handed over and
            ' the FormClosing check passes.
            Position += 1
            If Position = MyParent._LIMS.AdditionalFields Then
                MyParent.Get_LIMS_Fields = Felder
                Me.Close()
            Else
                Label1.Text = MyParent._LIMS.AdditionalFieldNames(Position)
                txtField.Focus()
            End If
        Catch ex53 As Exception
            WriteError("Sub ChangeField", ex53)
        End Try
    End Sub
End Class
