' Gives the export form its dialog helpers and its wait-window handling. Each message helper plays
' a system sound, creates a fresh clsTopMostMessageBox parented to this form, shows it with a
' caption looked up through _lang and then disposes it, so no dialog object outlives its call. The
' question helpers return the box's answer as an Integer, while the OK-only helpers discard it.
' The wait window lives in the WartenFenster field, which OpenWartenFenster and CloseWartenFenster
' share. The form's Dispose override runs CleanUP before releasing its components.
Option Strict On
Option Explicit On
Imports System
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.DirectoryServices
Imports System.Management
Imports System.Security.AccessControl
Imports System.Windows.Forms
Partial Friend Class frmDataexport : Inherits System.Windows.Forms.Form : Implements IMN_ParentForm

    '===================================================================================================
    '= Fenster welche sich schliesst, sobald die Arbeit getan ist!
    '===================================================================================================

    '===================================================================================================
    '= der Verzeichnispfad zu meinen Sprachdateien
    '===================================================================================================


    '===================================================================================================
    '= TopMostMessageboxen
    '===================================================================================================
    Friend Function My_Question_YesNoCancel(ByVal Meldung As String) As Integer
        '===================================================================================================
        System.Media.SystemSounds.Question.Play()

        ' The Using block disposes the box only after the Return value has been computed, so the
        ' caller still receives the answer.
        Using pTmp As New clsTopMostMessageBox

            ' Every helper sets the parent before Show, and each call builds a new box, so this
            ' setting does not carry over from one dialog to the next.
            pTmp.Set_My_Parent = Me

            ' Question and warning captions join the program name and the localized word with " -
            ' ". For example, a name "App" and a lookup result "Question" give "App - Question".
            ' The OK-only helpers further down use the localized word alone.
            Return pTmp.Show(Meldung,
                             String.Concat(My.Resources.MyName, " - ", _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxFrage)),
                             MessageBoxButtons.YesNoCancel,
                             MessageBoxIcon.Question
                             )
        End Using

    End Function

    ''' <summary>
    ''' Follows the same pattern as My_Question_YesNoCancel, but offers only Yes and No buttons with
    ''' the exclamation icon and the warning caption.
    ''' </summary>
    Friend Function My_Warn_Question_YesNo(ByVal Meldung As String) As Integer
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me

            Return pTmp.Show(Meldung,
                             String.Concat(My.Resources.MyName, " - ", _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung)),
                             MessageBoxButtons.YesNo,
                             MessageBoxIcon.Exclamation
                             )

        End Using
    End Function

    ''' <summary>
    ''' Differs from My_Warn_Question_YesNo only in adding a Cancel button. Both use the warning
    ''' caption and the exclamation sound.
    ''' </summary>
    Friend Function My_Warn_Question_YesNoCancel(ByVal Meldung As String) As Integer
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me

            Return pTmp.Show(Meldung,
                             String.Concat(My.Resources.MyName, " - ", _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung)),
                             MessageBoxButtons.YesNoCancel,
                             MessageBoxIcon.Exclamation
                             )

        End Using
    End Function

    ''' <summary>
    ''' Uses the warning caption and the exclamation sound like the warn helpers, but shows the
    ''' error icon.
    ''' </summary>
    Friend Function My_Stop_Question_YesNo(ByVal Meldung As String) As Integer
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me

            Return pTmp.Show(Meldung,
                             String.Concat(My.Resources.MyName, " - ", _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung)),
                             MessageBoxButtons.YesNo,
                             MessageBoxIcon.Error
                             )

        End Using
    End Function

    ''' <summary>
    ''' The OK-only helpers return nothing, so the button pressed is ignored, and the box is
    ''' disposed as soon as Show returns.
    ''' </summary>
    Friend Sub My_Warnung(ByVal Meldung As String)
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me

            pTmp.Show(Meldung,
                          _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Exclamation
                          )

        End Using
    End Sub

    Friend Sub My_Exclamation(ByVal Meldung As String)
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox

            pTmp.Set_My_Parent = Me

            ' Unlike the warning helpers, this caption key is a literal string passed to _lang
            ' rather than a resource entry.
            pTmp.Show(Meldung,
                          _lang.GetLangVal(My.Resources.General, "MessageBox Achtung"),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Exclamation
                          )

        End Using
    End Sub

    Friend Sub My_Error(ByVal Meldung As String)
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me
            ' Shows the error icon but plays the exclamation sound, because no separate error
            ' sound is used.
            pTmp.Show(Meldung,
                          _lang.GetLangVal(My.Resources.General, "MessageBox Fehler"),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)

        End Using
    End Sub

    ''' <summary>
    ''' This is the only helper that plays the Asterisk sound, which goes with its information icon.
    ''' </summary>
    Friend Sub My_Information(ByVal Meldung As String)
        '===================================================================================================
        System.Media.SystemSounds.Asterisk.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me
            pTmp.Show(Meldung,
                          _lang.GetLangVal(My.Resources.General, "MessageBox Hinweis"),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Information
                          )

        End Using
    End Sub

    Friend Sub My_Stop(ByVal Meldung As String)
        '===================================================================================================
        System.Media.SystemSounds.Exclamation.Play()

        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me
            ' Shares the "MessageBox Hinweis" caption key with My_Information and differs from it
            ' in the Stop icon and the exclamation sound.
            pTmp.Show(Meldung,
                          _lang.GetLangVal(My.Resources.General, "MessageBox Hinweis"),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Stop)

        End Using
    End Sub


    '===================================================================================================
    '= Fenster welche sich schliesst, sobald die Arbeit getan ist!
    '===================================================================================================
    Friend Sub OpenWartenFenster(ByVal Bild As Integer)
        Try
            ' Any wait window that is still open is disposed first, so repeated calls leave at
            ' most one window in the field.
            If WartenFenster IsNot Nothing Then
                WartenFenster.Dispose()
                WartenFenster = Nothing
            End If

            ' Bild is passed straight to frmWarten. It also goes into the error text below, so a
            ' failed open can be traced to its value.
            WartenFenster = New frmWarten(Bild)
            WartenFenster.Set_My_Parent = Me
            ' Form.Show is modeless, so this method returns at once and the caller keeps working
            ' while the window is displayed. CloseWartenFenster must be called to remove it.
            WartenFenster.Show()

        Catch ex As Exception
            ' Errors are logged, not rethrown, so a caller cannot tell from the call whether the
            ' window opened.
            Call WriteError("Sub OpenWartenFenster, Bild = " & Bild, ex)
        End Try
    End Sub


    Friend Sub CloseWartenFenster()
        Try
            ' With no window open this does nothing, so it may be called more than once.
            If WartenFenster IsNot Nothing Then
                WartenFenster.Dispose()
                ' Clearing the field lets later Open and Close calls see that no window exists.
                WartenFenster = Nothing
            End If

        Catch ex As Exception
            Call WriteError("Sub CloseWartenFenster", ex)
        End Try
    End Sub


    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' CleanUP runs only when disposing from code and when the components container exists. If
        ' components is Nothing, CleanUP is skipped.
        If disposing AndAlso components IsNot Nothing Then

            Call CleanUP()

            components.Dispose()
        End If

        ' The base form is disposed on every path, including calls where disposing is False.
        MyBase.Dispose(disposing)
    End Sub

End Class
