''' <summary>
''' Shows a modal text-input dialog and returns what the user typed. Show passes the message, title
''' and default text to ShowBox. ShowBox fills a new frmTopInputBox, hands it this object's parent,
''' waits for the dialog to close, and returns the trimmed text.
''' </summary>
Friend Class clsTopMostInputBox
    Implements IMN_Class

    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Public Property Is_Disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        Try
            If Not Is_Disposed Then
                If disposing Then
                    CleanUp()
                    Is_Disposed = True
                End If
            End If
        Finally
        End Try
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Finally
        End Try
    End Sub

    Private Sub CleanUp() Implements IMN_Class.CleanUp
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Any failure while logging, such as no parent being set, is swallowed.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_Class.WriteError
        Try
            Dim MyErr As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString()
            MyParent.WriteErrorM(MyErr, e)
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    ' diese Parameterlose Version legt Standard-Eigenschaften fest.
    Friend Sub New()
        Is_Disposed = False
    End Sub

    Friend Function Show(ByVal Message As String, ByVal Title As String, ByVal DefaultValue As String) As String
        Return ShowBox(Message, Title, DefaultValue)
    End Function

    Private Function ShowBox(ByVal Message As String, ByVal Title As String, ByVal DefaultValue As String) As String
        Dim RetVal As String = String.Empty
        Try
            ' A new form is created for each call, and Using disposes it. The text is read after
            ' ShowDialog returns but before the form is disposed. The dialog result is not
            ' examined, so the text comes back however the box was closed.
            Using InputForm As New frmTopInputBox
                InputForm.Set_My_Parent = MyParent
                InputForm.Label1.Text = Message
                InputForm.Text = Title
                InputForm.TextBox1.Text = DefaultValue
                InputForm.ShowDialog()
                RetVal = InputForm.TextBox1.Text.Trim()
            End Using
            Return RetVal

        Catch ex As Exception
            WriteError("Function ShowBox, Message = " & Message, ex)
            ' If the form fails before the text is read, an empty string is returned.
            Return RetVal
        End Try
    End Function
End Class
