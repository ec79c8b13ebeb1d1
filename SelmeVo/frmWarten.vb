' Shows a wait window with a fixed size, a localized title taken from the parent and one of two
' images chosen by the index passed to the constructor. Set_My_Parent must be called before the
' form is shown, because Load dereferences MyParent. Load calls LoadImage, which pumps messages so
' the picture is painted right away.
Partial Friend Class frmWarten
    Implements IMN_Form

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
		Set(ByVal value As frmDataexport)
			MyParent = value
		End Set
	End Property

	Private MyParent As frmDataexport = Nothing
	Private Bild As Integer = 0

	Private Sub CleanUp() Implements IMN_Form.CleanUp
		If IsDisposed = True Then Exit Sub
		Bild = 0
		MyParent = Nothing
	End Sub

	Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_Form.WriteError
		Try
			Dim FM As String = My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbCrLf & e.ToString
			MyParent.WriteErrorM(FM, e)

		Catch ex As Exception
		End Try
	End Sub

	Friend Sub New(BildIndex As Integer)
		InitializeComponent()
		Bild = BildIndex
	End Sub

    Private Sub frmWarten_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Width = 410
        Me.Height = 305
        Me.Text = MyParent._lang.GetLangVal("frmWarten", "Me.Text")
        LoadImage()
    End Sub

    Private Sub LoadImage()
        Try
            ' Index 1 picks the second image; 0 and any other value fall back to the first.
            Select Case Bild
				Case 0
					PictureBox1.Image = My.Resources.pctonotebook
				Case 1
					PictureBox1.Image = My.Resources.wwwtonotebook
				Case Else
					PictureBox1.Image = My.Resources.pctonotebook
			End Select
            ' Pumping messages before and after a short sleep lets the window and its image paint.
            Application.DoEvents()
            Threading.Thread.Sleep(50)
            Application.DoEvents()

        Catch ex As Exception
            ' Errors are reported only when the parent's _Writer exists.
            If MyParent._Writer IsNot Nothing Then WriteError("Sub LoadImage", ex)
        End Try
    End Sub


End Class
