' Shows a block of text in a fixed-size window and lets the user print it, copy it to the
' clipboard or save it as a text file. The owning frmDataexport must be assigned through
' Set_My_Parent before the form loads, because loading, captions, printing, saving and error
' reporting all go through it. Text arrives through the GetInhalt setter, which keeps the raw
' string in Inhalt and mirrors non-empty values into txtAnzeige. The print, copy and save buttons
' act only when both the text box and Inhalt hold text.
Imports System.Text
Imports System.IO

Friend Class frmAnzeige
    Implements IMN_Form

    Private Inhalt As String = String.Empty

    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property
    Friend Property GetInhalt() As String
        Get
            Return Inhalt
        End Get
        Set(ByVal value As String)
            Inhalt = value

            ' An empty value is stored but leaves the text box showing its previous content. A
            ' non-empty value is shown with the caret at the start and nothing selected.
            If Not Inhalt = String.Empty Then
                Me.txtAnzeige.Text = Me.Inhalt
                Me.txtAnzeige.SelectionStart = 0
                Me.txtAnzeige.SelectionLength = 0
                Me.txtAnzeige.DeselectAll()
            End If

        End Set
    End Property

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed = True Then Exit Sub
        Me.txtAnzeige.Text = String.Empty
        Inhalt = String.Empty
        Inhalt = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Prefixes the form and caller names to the exception text and hands it to the parent. Any
    ''' exception raised while reporting is swallowed, so error handling never throws back into the
    ''' caller.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try

            Dim TXT As String = My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbCrLf & e.ToString
            MyParent.WriteErrorM(TXT, e)
        Catch Ex As Exception

        End Try
    End Sub
    Friend Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Inhalt = String.Empty
    End Sub
    Private Sub frmAnzeige_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Width = 945
            Me.Height = 525
            ' When the parent reports Runs_On_Vista as False, the window grows by 12 pixels, from
            ' 525 to 537.
            If MyParent.Runs_On_Vista = False Then
                Me.Height = Me.Height + 12
            End If
            Me.ToolTip1.InitialDelay = 500
            Me.ToolTip1.ReshowDelay = 100
            Me.ToolTip1.AutoPopDelay = 5000
            _SetText()
            ' Setting the minimum and maximum to the current size locks the window at 945 by 525
            ' or 537, so the user cannot resize it.
            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size
        Catch ex As Exception
            WriteError("Sub frmAnzeige_Load", ex)
        End Try
    End Sub
    Friend Sub _SetText()
        Try

            Me.Text = MyParent._lang.GetLangVal("frmAnzeige", "Me.Text")
            Me.ToolTip1.SetToolTip(Me.cmdClose, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))
            Me.ToolTip1.SetToolTip(Me.cmdPrint, MyParent._lang.GetLangVal(My.Resources.General, "PrintProtocol") & MyParent._lang.GetLangVal(My.Resources.General, "Preview"))
            Me.ToolTip1.SetToolTip(Me.cmdSaveReport, MyParent._lang.GetLangVal(My.Resources.frmStandard, "ToolTipSave"))
            Me.ToolTip1.SetToolTip(Me.cmdCopy, MyParent._lang.GetLangVal(My.Resources.frmStandard, "ToolTipCopy"))
        Catch ex As Exception
            WriteError("Sub Set_Text", ex)
        End Try

    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        If Not Me.txtAnzeige.Text = String.Empty AndAlso Not Inhalt = String.Empty Then


            ' The third argument is True only when Ctrl alone is held during the click; Ctrl
            ' together with Shift or Alt gives False.
            If (Control.ModifierKeys = Keys.Control) Then
                MyParent.Print_Protocol(Inhalt, Me.Text, True)
            Else
                MyParent.Print_Protocol(Inhalt, Me.Text, False)
            End If

        End If


    End Sub
    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Try

            If Not Me.txtAnzeige.Text = String.Empty AndAlso Not Inhalt = String.Empty Then
                Dim CopyText As String = Me.Inhalt
                ' Only the clipboard copy gets the document ID line; Inhalt itself is not changed.
                If MyParent.Use_GUID = True Then
                    Dim GetGUID As String = String.Empty
                    GetGUID = MyParent.WriteGUID("ViewWindowToClipboard", String.Empty)
                    CopyText &= vbCrLf & "Document ID : " & GetGUID
                End If
                Clipboard.SetText(CopyText)
            End If
        Catch ex As Exception
            WriteError("Sub cmdCopy_Click", ex)
        End Try

    End Sub

    Private Sub cmdSaveReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveReport.Click
        Dim FileName As String = String.Empty
        Try

            If Me.txtAnzeige.Text = String.Empty OrElse Me.Inhalt = String.Empty Then
                Beep()
                Exit Sub
            Else
                Using Path As New SaveFileDialog
                    Path.FileName = String.Empty
                    ' With no overwrite prompt, existing files are refused by the File.Exists
                    ' check below rather than replaced.
                    Path.OverwritePrompt = False

                    Path.AddExtension = False
                    Path.CheckFileExists = False
                    Path.CheckPathExists = False
                    Path.ValidateNames = True
                    Path.Title = MyParent._lang.GetLangVal("frmBericht", "SaveReport")
                    Path.Filter = My.Resources.DialogFilterTXT
                    Path.FilterIndex = 1
                    Path.InitialDirectory = MyParent.Anzeige_Save_Path
                    Dim r As DialogResult = Path.ShowDialog()
                    If r = Windows.Forms.DialogResult.Cancel OrElse r = Windows.Forms.DialogResult.Abort Then Exit Sub
                    FileName = Path.FileName
                    If FileName.Trim = String.Empty Then
                        Beep()
                        Exit Sub
                    End If
                    ' The last four characters are compared in lower case. For example,
                    ' "report.TXT" already ends in ".txt" and is kept, while "report" yields
                    ' "port" and becomes "report.txt".
                    Dim Extension As String = FileName.Substring(FileName.Length - 4)
                    Extension = LCase(Extension)
                    If Extension.IndexOf(".txt") = -1 Then FileName &= ".txt"

                    If File.Exists(FileName) Then
                        Beep()
                        MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "FileExists"))
                        Exit Sub
                    End If

                End Using
                ' Outside the Using block, Path means System.IO.Path, so this stores the folder of
                ' the chosen file as the next starting directory.
                MyParent.Anzeige_Save_Path = Path.GetDirectoryName(FileName)

                Dim W_enc As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)

                ' The text is written in the Windows-1252 encoding named in the resources, and
                ' FileMode.Create creates the file new.
                MyParent._Writer.SaveText(Me.Inhalt, FileName, FileMode.Create, W_enc)
            End If
        Catch ex As Exception
            WriteError("Sub cmdSaveReport_Click", ex)
        End Try

    End Sub

End Class
