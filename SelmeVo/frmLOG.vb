''' <summary>
''' A log viewer window that loads error, system or environment log files into a read-only text box
''' and lets the user search, copy and print that text. The language texts, log paths, file reader,
''' decryptor, printer and error reporter all come from the parent export form, so Set_My_Parent
''' must be assigned before the form loads or any button is used. Most handlers catch their own
''' exceptions and pass them to WriteError, which forwards them to the parent. OpenText is the
''' shared path for the three log buttons: it reads the plain file or falls back to an encrypted
''' file with the same name ending in "crp". A timer can cycle the progress bar from 0 to 10.
''' </summary>
Friend Class frmLOG
    Implements IMN_Form

    ''' <summary>
    ''' Back reference to the owning form, set through Set_My_Parent and cleared by CleanUp; while
    ''' it is Nothing, every call that uses it throws and ends up in WriteError.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing

#Region " Cleanup "
    '-------------------------------------------------------------------------------------------------------------
    'Clear up all memory data. 
    '-------------------------------------------------------------------------------------------------------------
    Public Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed = True Then Exit Sub 'Form is currently beeing disposed

        'Clean up temp data. Do NOT set form fields and Listview component to NOTHING! 
        '-------------------------------------------------------------------------------------------------------------

        'Clean up temp data
        '-------------------------------------------------------------------------------------
        Me.MyParent = Nothing
        '-------------------------------------------------------------------------------------

    End Sub 'CLEAN UP
#End Region 'Cleanup

#Region " WriteError "

    ''' <summary>
    ''' Builds the message from resource strings, this form's type name, the caller label and the
    ''' full exception text, then hands it to the parent for logging; any failure here, including a
    ''' missing parent, is caught so that error reporting never throws.
    ''' </summary>
    Public Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        Try
            Dim err As String = My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(err, e)
            'Logfile and message depending on option
        Catch ex3 As Exception
            ' The exception is only held in a local, because reporting it would go through the
            ' same call that just failed.
            Dim e1 As Exception = ex3
            '-------------------------------------------------------------------------------------------------------------
            'If WEMF fails we cannot call it again...
        End Try
    End Sub

#End Region

    Friend Sub New()
        MyBase.New()
        Try
            InitializeComponent() 'This call is required by the Windows Form Designer.
            'Add any initialization after the InitializeComponent() call.
        Catch Ex As Exception
            ' Here MyParent is still Nothing, so a failure in InitializeComponent is reported
            ' through a call that fails and is swallowed inside WriteError.
            WriteError("Sub New", Ex)
        End Try
    End Sub

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub _SetText()
        Try
            ' Each text is looked up by section and key through the parent's language object; Load
            ' calls this, so the parent must already be set.
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmLOG, "Me.Text")
            ToolTip1.SetToolTip(Me.cmdOK, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))
            ToolTip1.SetToolTip(Me.cmdError, MyParent._lang.GetLangVal(My.Resources.frmLOG, "ToolTipcmdError"))
            ToolTip1.SetToolTip(Me.cmdSYS, MyParent._lang.GetLangVal(My.Resources.frmLOG, "ToolTipcmdSys"))
            ToolTip1.SetToolTip(Me.cmdEnv, MyParent._lang.GetLangVal(My.Resources.frmLOG, "ToolTipcmdEnv"))
            ToolTip1.SetToolTip(Me.cmdCopy, MyParent._lang.GetLangVal(My.Resources.frmStandard, "ToolTipCopy"))
        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub

    Private Sub frmLOG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The window gets a fixed 630 by 630 size, 12 pixels taller when the parent reports
            ' not running on Vista; MinimumSize and MaximumSize are then set to that size so it
            ' cannot be resized.
            Me.Width = 630
            Me.Height = 630
            If MyParent.Runs_On_Vista = False Then Me.Height += 12

            ToolTip1.InitialDelay = 500
            ToolTip1.ReshowDelay = 100
            ToolTip1.AutoPopDelay = 5000

            _SetText()

            txtLOG.ReadOnly = True

            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size

            ' The progress bar starts hidden at 0 of 10, and the timer is disabled with a 1.5
            ' second interval, so it only ticks after other code enables it.
            ProgressBar1.Visible = False
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 10
            ProgressBar1.Value = 0
            Timer1.Enabled = False
            Timer1.Interval = 1500


            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True

        Catch ex As Exception
            WriteError("Sub frmLOG_Load", ex)
        End Try
    End Sub

    Private Sub cmdSuche_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSuche.Click

        Try
            If txtSuche.Text.Trim.Length <= 0 Then Return

            If txtLOG.Text.Trim.Length <= 0 Then Return

            'SelectionStart: If nothing is selected is the same as SelectionLegth = 0
            'Starts at 0...

            Dim start As Integer = txtLOG.SelectionStart
            ' With a selection the search resumes one character after its start: a match selected
            ' at 40 makes the next search begin at 41, so repeated clicks move to the next match
            ' instead of finding the same one.
            If txtLOG.SelectionLength > 0 Then start += 1

            If start < 0 Then start = 0

            ' Wraps to the top near the end: with 100 characters of text any start of 90 or more
            ' becomes 0; text shorter than 10 characters always searches from 0.
            If start >= txtLOG.Text.Length - 10 Then start = 0

            ' Trimmed search term, matched ordinally ignoring case.
            Dim s As Integer = txtLOG.Text.IndexOf(txtSuche.Text.Trim, start, StringComparison.OrdinalIgnoreCase)

            If s > -1 Then
                txtLOG.Focus()
                txtLOG.SelectionStart = s
                txtLOG.SelectionLength = txtSuche.Text.Trim.Length
                txtLOG.ScrollToCaret()
                txtLOG.Select(s, txtSuche.Text.Trim.Length)
            End If

        Catch ex As Exception
            WriteError("Sub cmdSuche_Click", ex)
        End Try
    End Sub

    Private Sub cmdError_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdError.Click
        Try
            Dim fil As String = MyParent._Writer.Error_Log_Path
            OpenText(fil)
        Catch ex As Exception
            WriteError("Sub cmdError_Click", ex)
        End Try
    End Sub

    Private Sub cmdSYS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSYS.Click
        Try
            Dim fil As String = MyParent._Writer.Sys_Log_Path
            OpenText(fil)
        Catch ex As Exception
            WriteError("Sub cmdSYS_Click", ex)
        End Try
    End Sub

    Private Sub cmdEnv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEnv.Click
        Try
            Dim fil As String = MyParent._Writer.Environment_Log_Path
            OpenText(fil)
            ' The COM list and security facts are appended after the environment log; if OpenText
            ' found no file, they are appended to whatever text the box already held.
            Me.txtLOG.Text &= vbNewLine & "COM's : " & MyParent.COM_List
            Me.txtLOG.Text &= vbNewLine & vbNewLine


            ' The security helper is disposed when the block ends, and it also gets the parent
            ' reference.
            Using sec As New clsWindowsSecurity()
                sec.Set_My_Parent = MyParent
                Me.txtLOG.Text &= "User is in Admin Group : " & sec.Is_User_In_Admin_Group.ToString & vbNewLine
                Me.txtLOG.Text &= "App runs as Admin : " & sec.Is_Run_As_Admin().ToString & vbNewLine
                Me.txtLOG.Text &= "App is elevated : " & sec.Is_Process_Elevated.ToString & vbNewLine
                Me.txtLOG.Text &= "Process Integrity Level :  " & sec.Get_Process_Integrity_Level
            End Using
        Catch ex As Exception
            WriteError("Sub cmdEnv_Click", ex)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Try
            If txtLOG.Text = String.Empty Then Exit Sub
            ' Copies the selection if there is one and then clears it, otherwise copies the whole
            ' log.
            If txtLOG.SelectedText = String.Empty Then
                Clipboard.SetText(txtLOG.Text)
            Else
                Clipboard.SetText(txtLOG.SelectedText)
                txtLOG.DeselectAll()
            End If
        Catch ex As Exception
            WriteError("Sub cmdCopy_Click", ex)
        End Try
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try
            ' An empty or blank log only plays the system Hand sound.
            If txtLOG.Text.Trim = String.Empty Then System.Media.SystemSounds.Hand.Play() : Return

            If txtLOG.SelectedText <> String.Empty Then
                ' The third Print_Protocol argument is True only when Control is the sole modifier
                ' held, because the comparison is exact: Ctrl+Shift gives False.
                If Control.ModifierKeys = Keys.Control Then
                    MyParent.Print_Protocol(txtLOG.SelectedText, "LOG File", True)
                Else
                    MyParent.Print_Protocol(txtLOG.SelectedText, "LOG File", False)
                End If

                txtLOG.DeselectAll()
            Else
                'Drucken
                If Control.ModifierKeys = Keys.Control Then
                    MyParent.Print_Protocol(txtLOG.Text, "LOG File", True)
                Else
                    MyParent.Print_Protocol(txtLOG.Text, "LOG File", False)
                End If
            End If

        Catch ex As Exception
            WriteError("Sub cmdPrint", ex)
        End Try
    End Sub

    Private Sub txtSuche_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSuche.KeyUp
        If e.KeyCode = Keys.Enter AndAlso txtSuche.Text.Trim.Length > 0 Then
            ' Enter in the search box runs the same search as the button.
            cmdSuche_Click(sender, e)
        End If
    End Sub

    Private Sub OpenText(ByVal Path As String)
        Dim Inhalt As String = String.Empty


        Try
            Dim noFile As String = MyParent._lang.GetLangVal(My.Resources.frmLOG, "No File")
            ' When the plain file is missing, the encrypted file is read as Windows-1252 text and
            ' decrypted through the parent's encryptor, whose data is set, decrypted and read back
            ' in that order.
            If System.IO.File.Exists(Path) = False Then 'Versuch eine ecnrypted File zu öffnen
                Dim _CRPath As String = GetCRPath(Path)
                If System.IO.File.Exists(_CRPath) = True Then
                    Inhalt = MyParent._Writer.ReadText(_CRPath, System.IO.FileMode.Open, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
                    MyParent._Encryptor.Set_Data = Inhalt
                    MyParent._Encryptor.Decrypt()
                    Inhalt = MyParent._Encryptor.Get_Data
                Else
                    MyParent.My_Information(noFile)
                    Exit Sub 'File wasn't there

                End If
            End If

            ' This only reads when the plain file exists, which means the encrypted branch above
            ' was skipped.
            If System.IO.File.Exists(Path) = True Then
                Inhalt = MyParent._Writer.ReadText(Path, System.IO.FileMode.Open, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
            End If

            ' An empty result, whether from an empty file or empty decrypted data, shows the same
            ' "No File" notice; otherwise the caret moves to the end so the newest entries are
            ' visible.
            If Inhalt <> String.Empty Then
                txtLOG.Text = Inhalt
                txtLOG.Focus()
                txtLOG.SelectionStart = txtLOG.TextLength
                txtLOG.ScrollToCaret()
            Else
                MyParent.My_Information(noFile)
                Exit Sub 'Nothing to read
            End If

        Catch ex As Exception
            WriteError("Sub OpenText, path = " & Path, ex)
        End Try


    End Sub

    Private Function GetCRPath(ByVal path As String) As String
        ' The last three characters are replaced by "crp", so "error.log" becomes "error.crp"; a
        ' path shorter than three characters makes Substring throw outside the Try, so the
        ' exception reaches OpenText's handler.
        Dim ret As String = path.Substring(0, path.Length - 3)
        Try
            ret &= "crp"
        Catch ex As Exception
            WriteError("Function GetCRPath, path = " & path, ex)
        End Try

        Return ret.Trim

    End Function
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        SetProgressbar()
    End Sub

    Friend Sub SetProgressbar()
        ' Each tick advances the bar by one, from 0 up to 10, and the next tick resets it to 0;
        ' Refresh redraws at once.
        If ProgressBar1.Value = 10 Then
            ProgressBar1.Value = 0
        ElseIf ProgressBar1.Value < ProgressBar1.Maximum Then
            ProgressBar1.Value += 1
        Else
            ProgressBar1.Value = 0
        End If
        ProgressBar1.Refresh()
    End Sub

End Class
