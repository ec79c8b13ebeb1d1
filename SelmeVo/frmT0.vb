' Shows a dialog where the user picks one of four radio buttons, numbered 1 to 4, to split the row
' count into that many equal parts. A choice is kept only if the row count divides evenly by its
' number. Before the form is shown, the caller must set the parent with Set_My_Parent and the
' count with Row_Count, because Load reads the parent's language table and the count. cmdLesen
' closes the form with OK only once a valid choice is checked. Errors go to the parent's
' WriteErrorM, and any failure while reporting them is swallowed.
Partial Friend Class frmT0
    Implements IMN_Form
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Private MyParent As frmDataexport = Nothing

    Private RowCount As Double = -99.0
    Private CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Friend WriteOnly Property Row_Count() As Double
        Set(ByVal value As Double)
            RowCount = value
        End Set
    End Property

    Private Sub CleanUp() Implements IMN_Form.CleanUp
        ' A disposed form is left as it is; otherwise the count, culture and parent reference are
        ' reset.
        If IsDisposed = True Then Exit Sub
        RowCount = 0.0
        CI = Nothing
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
	End Sub

	Private Sub frmT0_Load(sender As Object, e As EventArgs) Handles Me.Load
		Me.Text = My.Resources.MyName & " - ATP " & MyParent._lang.GetLangVal("frmT0", "Serie")
		Me.GroupBox1.Text = MyParent._lang.GetLangVal("frmT0", "Serie") & "  , Rows = " & RowCount
	End Sub

	Private Sub cmdLesen_Click(sender As Object, e As EventArgs) Handles cmdLesen.Click
		' CheckButton unchecks any choice that does not divide evenly, so a checked button here
		' always means a valid split.
		If RadioButton1.Checked = False AndAlso RadioButton2.Checked = False AndAlso RadioButton3.Checked = False AndAlso RadioButton4.Checked = False Then Exit Sub
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
		If RadioButton1.Checked Then CheckButton(1, RadioButton1)
	End Sub

	Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
		If RadioButton2.Checked Then CheckButton(2, RadioButton2)
	End Sub

	Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
		If RadioButton3.Checked Then CheckButton(3, RadioButton3)
	End Sub

	Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
		If RadioButton4.Checked Then CheckButton(4, RadioButton4)
	End Sub

	''' <summary>
	''' Compares the exact quotient with its floored value. For example, with RowCount 10 and Button
	''' 3, A is 3.33 and B is 3, so the button is unchecked. With Button 2, A is 5 and the label
	''' reads "2 x 5 samples". Unchecking raises CheckedChanged again, but that handler acts only
	''' when Checked is true, so it does not loop.
	''' </summary>
	Private Sub CheckButton(Button As Integer, ByRef rb As System.Windows.Forms.RadioButton)
		Try
			Dim A = RowCount / Button
			Dim B = Int(RowCount / Button)
			If A <> B Then
				rb.Checked = False
				Me.Label1.Text = "ERROR !"
			Else
				Me.Label1.Text = Button.ToString(CI) & " x " & A.ToString(CI) & " samples"
			End If

		Catch ex As Exception
			WriteError("Sub CheckButton, Button = " & Button.ToString(CI), ex)
		End Try

	End Sub

End Class
