' Detects LibreOffice through the registry: assigning the parent form runs the whole scan.
' CheckRegistry collects the names of all Software subkeys under the local machine and the current
' user into two lists. CheckErgebnis opens each subkey whose name contains "The Document
' Foundation" and gathers its child key names. CheckErgebnis2 then derives Has_Libre_Office and
' Libre_Office_Version from those names. The single Schluessel field holds whichever key is
' currently open and is closed in CleanUp.
Imports SelmeVo.frmDataexport
Imports Microsoft.Win32

Friend Class clsRegistry
    Implements IMN_Class


#Region "Properties, welche die Schnittstelle zwingend vorgibt"


    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            ' MyParent is assigned before the scan because WriteError reports through it.
            Call CheckRegistry()
        End Set
    End Property

#End Region

#Region "Private Properties, welche die Schnittstelle zwingend vorgibt"

    Friend Property Is_Disposed As Boolean

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Only Dispose(True) cleans up; a call with False does nothing.
        If (Not CBool(Is_Disposed)) Then
            If disposing Then

                Call CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp

        ' CleanUp sets the flag itself, so a second call through Dispose or directly returns at
        ' once.
        If (Is_Disposed) Then
            Exit Sub
        Else
            Is_Disposed = True
        End If

        ' Schluessel can still hold the last key opened by CheckErgebnis, so its handle is
        ' released here.
        If (Schluessel IsNot Nothing) Then
            Schluessel.Close()
            Schluessel = Nothing
        End If

        DisposeObject(AppList1)
        DisposeObject(AppList2)

        Me.Open_Office_Version = String.Empty
        Me.Libre_Office_Version = String.Empty

        Me.Open_Office_Version = Nothing
        Me.Libre_Office_Version = Nothing
        Me.Has_Open_Office = Nothing
        Me.Has_Libre_Office = Nothing

        MyParent = Nothing

    End Sub

#End Region

#Region "ErrorHandler"


    Private Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        Try

            Dim M As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString()

            ' Any exception while reporting is swallowed by the empty Catch, so error reporting
            ' never throws to the caller.
            MyParent.WriteErrorM(M, e)

        Catch ex As Exception

        End Try
    End Sub


#End Region


#Region "Eigene Properties"

    Private Schluessel As RegistryKey = Nothing
    Private MyParent As frmDataexport = Nothing

    Friend Property Has_Open_Office As Boolean = False
    Friend Property Has_Libre_Office As Boolean = False
    Friend Property Libre_Office_Version As String = String.Empty
    Friend Property Open_Office_Version As String = String.Empty

    Private AppList1 As New List(Of String)
    Private AppList2 As New List(Of String)


#End Region


#Region "Eigene Functions"

    Friend Sub New()
        MyBase.New()
    End Sub


    Private Sub CheckRegistry()
        Try

            Dim AppListe As String() = Nothing

            Schluessel = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software")

            AppListe = Schluessel.GetSubKeyNames()

            ' GetUpperBound(0) of an empty array is -1, so a key without subkeys adds nothing.
            For i As Integer = 0 To AppListe.GetUpperBound(0)
                AppList1.Add(AppListe(i))
            Next


            ' The same field is reused for the current-user key, so the local-machine key is
            ' closed first.
            Schluessel.Close()
            Schluessel = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software")

            AppListe = Schluessel.GetSubKeyNames()

            For i As Integer = 0 To AppListe.GetUpperBound(0)
                AppList2.Add(AppListe(i))
            Next

            Call CheckErgebnis()

        Catch ex As Exception
            Call WriteError("Sub CheckUninstallEntries, Schluessel = " & Schluessel.ToString(), ex)
        End Try
    End Sub

    Private Sub CheckErgebnis()
        Try

            ' These defaults stay in place when nothing matches or when an exception stops the
            ' scan early.
            Me.Libre_Office_Version = "---"
            Me.Has_Libre_Office = False

            Me.Open_Office_Version = "---"
            Me.Has_Open_Office = False

            Dim L1 As List(Of String) = New List(Of String)
            Dim L2 As List(Of String) = New List(Of String)

            For i As Integer = 0 To AppList1.Count - 1

                ' The match is a case-sensitive substring test, and several matching keys all
                ' append to the same L1.
                If (AppList1.Item(i).IndexOf("The Document Foundation") > -1) Then

                    ' Each reopen closes the previous key, and the last key opened stays open
                    ' until CleanUp.
                    Schluessel.Close()
                    Schluessel = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\" & AppList1.Item(i).Trim())

                    Dim AppVersions As String() = Schluessel.GetSubKeyNames()

                    For k As Integer = 0 To AppVersions.GetUpperBound(0)
                        L1.Add(AppVersions(k))
                    Next
                End If

            Next

            For i As Integer = 0 To AppList2.Count - 1

                If (AppList2.Item(i).IndexOf("The Document Foundation") > -1) Then

                    Schluessel.Close()
                    Schluessel = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & AppList2.Item(i).Trim())

                    Dim AppVersions As String() = Schluessel.GetSubKeyNames()

                    For k As Integer = 0 To AppVersions.GetUpperBound(0)
                        L2.Add(AppVersions(k))
                    Next
                End If

            Next

            ' L1 holds the machine-wide child names and L2 the per-user ones.
            CheckErgebnis2(L1, L2)

        Catch ex As Exception
            Call WriteError("Sub CheckErgebnis", ex)
        End Try
    End Sub

    Private Sub CheckErgebnis2(ByRef L1 As List(Of String), ByRef L2 As List(Of String))
        Try

            For i As Integer = 0 To L1.Count - 1

                If (L1.Item(i).IndexOf("LibreOffice") > -1) Then

                    ' A child key named "LibreOffice Foo" yields the version "Foo". A later match
                    ' overwrites an earlier one.
                    Me.Libre_Office_Version = L1.Item(i).Replace("LibreOffice", String.Empty).Trim()
                    Me.Has_Libre_Office = True

                End If

            Next

            ' The per-user list is checked after the machine-wide list, so a per-user match wins.
            For i As Integer = 0 To L2.Count - 1

                If (L2.Item(i).IndexOf("LibreOffice") > -1) Then

                    Me.Libre_Office_Version = L2.Item(i).Replace("LibreOffice", String.Empty).Trim()
                    Me.Has_Libre_Office = True

                End If

            Next

        Catch ex As Exception
            Call WriteError("Sub CheckErgebnis2", ex)
        End Try
    End Sub

#End Region


End Class
