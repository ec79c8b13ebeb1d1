' An about dialog that fills its labels with texts looked up through the parent form's language
' object. It also shows the version, the build date and a framework value read from the app
' settings, then fixes the window size. The parent must be handed in through Set_My_Parent before
' the form loads, because loading, text setting, the web button and error reporting all go through
' it. Errors are passed to the parent's error writer, and a failure inside that reporting is
' swallowed.
Imports System.Configuration
Friend Class frmInfo
    Implements IMN_Form
#Region "IMN_Form"

    ''' <summary>
    ''' Set through Set_My_Parent. Load, _SetText, the web button and WriteError all dereference it,
    ''' so it must be set before the form is shown.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property
    ''' <summary>
    ''' Drops the parent reference so the form no longer holds it; this is skipped once the form is
    ''' already disposed.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Exit Sub
        MyParent = Nothing
    End Sub
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' The empty catch means that if MyParent is Nothing or its writer fails, the error is
        ' dropped rather than rethrown.
        Try
            Dim _Err As String = My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbCrLf & e.ToString

            MyParent.WriteErrorM(_Err, e)

        Catch ex As Exception

        End Try
    End Sub

#End Region
    Friend Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        lblTestversion.Visible = False
    End Sub

    Private Sub frmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Width = 455
            Me.Height = 520
            ' Outside Vista the height grows by 12, giving 455 x 532 instead of 455 x 520.
            If MyParent.Runs_On_Vista = False Then
                Me.Height += 12
            End If
            _SetText()
            ' Minimum and maximum are both set to the current size, so the user cannot resize the
            ' dialog.
            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size

            If MyParent._Version.IsTestVersion Then
                lblTestversion.Visible = True
            End If

        Catch ex As Exception
            ' A load failure is written twice: once directly through Save_Error and once through
            ' WriteError.
            Dim _Err As String = "frmInfo, Sub SetText" & vbCrLf
            _Err += ex.ToString

            MyParent._Writer.Save_Error(_Err)
            WriteError("Sub frmInfo_Load", ex)

        End Try
    End Sub
    Friend Sub _SetText()
        Try
            Label1.Text = MyParent._lang.GetLangVal("PR", "Firma1")
            Label2.Text = MyParent._lang.GetLangVal("frmInfo", "Label2")
            Label3.Text = MyParent._lang.GetLangVal("frmInfo", "Label3")
            Label4.Text = MyParent._lang.GetLangVal("frmInfo", "Label4")
            Label5.Text = MyParent._lang.GetLangVal("frmInfo", "Label5")
            Label6.Text = MyParent._lang.GetLangVal("frmInfo", "Label6")
            lblFramework.Text = ConfigurationManager.AppSettings.Get("framework")
            ' The end year of the range comes from the current clock, formatted as four digits.
            Label8.Text = "© 2006-" & Format(Now(), "yyyy")
            cmd_Internet.Text = MyParent._lang.GetLangVal(My.Resources.General, "Companyemail")
            Label9.Text = MyParent._lang.GetLangVal("frmInfo", "Label9") & " " & MyParent._Version.ProductVersion

            Me.Text = MyParent._lang.GetLangVal("frmInfo", "Me.Text")
            lbldatum.Text = "build " & MyParent._Version.BuildDate

        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub
    Private Sub cmd_Internet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Internet.Click
        Try
            Dim NW_Status As String = String.Empty
            ' NW_Status is filled by the ByRef call and is logged below whether or not a browser
            ' was started.
            If MyParent.Is_Internet_Connected(NW_Status) Then
                ' Mono (from 6.6) hands a URL to no browser: under Unix xdg-open opens it.
                If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", "http://www.vendor.example") Else System.Diagnostics.Process.Start("http://www.vendor.example")
            End If
            MyParent._Writer.Save_Message = " --- try open www.vendor.example, " & "network status = " & NW_Status

        Catch ex As Exception
            WriteError("Sub btn_Internet_Click", ex)
        End Try
    End Sub

    Private Sub frmInfo_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ' Forces a repaint each time the mouse enters the form.
        Me.Refresh()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

End Class
