''' <summary>
''' Shows a standard MessageBox that stays above other windows. Show forwards the message, title,
''' buttons and icon to the shared ShowBox, together with the stored default button, which is always
''' Button1. ShowBox creates a tiny TopMost host form, uses it as the box's owner, and disposes it
''' once the user answers.
''' </summary>
Friend Class clsTopMostMessageBox
    Implements IMN_Class

    Private MyParent As frmDataexport = Nothing

    Private defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1

    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Property Is_Disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True
        defaultButton = Nothing
        MyParent = Nothing
    End Sub

    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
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
        defaultButton = MessageBoxDefaultButton.Button1
    End Sub

    Friend Function Show(ByVal Message As String, ByVal Title As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon) As DialogResult
        Return ShowBox(Message, Title, Buttons, Icon, defaultButton)
    End Function

    ''' <summary>
    ''' Being Shared, this method uses no instance state; the default button arrives as a parameter.
    ''' </summary>
    Private Shared Function ShowBox(ByVal Message As String, ByVal Title As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByVal defaultButton2 As MessageBoxDefaultButton) As DialogResult
        Dim RetVal As DialogResult = DialogResult.None
        Try
            ' Create a host form that is a TopMost window which will be the parent of the MessageBox.
            Using TopMostForm As New Form

                ' A 1x1 form is placed manually from the virtual screen's bounds, shown, and made
                ' TopMost. Passing it as owner puts the message box above other windows.
                TopMostForm.Size = New System.Drawing.Size(1, 1)
                TopMostForm.StartPosition = FormStartPosition.Manual
                Dim rect As System.Drawing.Rectangle = SystemInformation.VirtualScreen
                TopMostForm.Location = New System.Drawing.Point(rect.Bottom + 10, rect.Right + 10)
                TopMostForm.Show()
                TopMostForm.Focus()
                TopMostForm.BringToFront()
                TopMostForm.TopMost = True

                ' Show a MessageBox using the TopMostForm (which is a TopMost window) as the owner.
                RetVal = MessageBox.Show(TopMostForm, Message, Title, Buttons, Icon, defaultButton2)
            End Using ' TopMostForm gets disposed.
            Return RetVal

        Catch
            ' Any exception returns DialogResult.None without logging.
            Return RetVal
        End Try
    End Function

End Class
