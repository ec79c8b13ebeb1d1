Imports System.IO
Imports System.Net

''' <summary>
''' Holt Texte aus dem Internet, z. B. die Versionsdatei für das Update (frmDataexport.MakeUpdate).
''' </summary>
Friend Class cls_Internet
    Implements IMN_Class

#Region " IDisposable Support "

    Private MyParent As frmDataexport = Nothing 'Referenz auf mein Hauptfenster
    Friend WriteOnly Property Set_My_Parent() As frmDataexport ' Eigenschaft Set_My_Parent zum setzen des Hauptfensters
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    'Wird ausgeführt um eine Dispose Überprüfung anzustossen
    Friend Property Is_Disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Is_Disposed Then
            If disposing Then
                CleanUp()
                Me.Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.Is_Disposed Then
            Return
        End If
        Me.Is_Disposed = True

        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Schreibt eine Fehlermeldung ins Fenster, die Applikation wird jedoch nicht beendet
    ''' </summary>
    ''' <param name="Caller">Aktuelle Funktion</param>
    ''' <param name="e">aktuelle Fehlermeldung</param>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim Fehler As String = My.Resources.Resources.Klasse & Me.GetType().Name & My.Resources.Resources.Komma & Caller & vbCrLf & e.ToString()
            MyParent.WriteErrorM(Fehler, e)
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Liest den Text einer Adresse im Internet (Seite oder Datei).
    ''' </summary>
    ''' <param name="sURL">Adresse, z. B. die der Versionsdatei</param>
    ''' <param name="sContentType">Inhaltstyp der Anfrage, z. B. text/plain</param>
    ''' <returns>den Text; String.Empty, wenn er nicht gelesen werden konnte</returns>
    Friend Function GetHTMLText(ByVal sURL As String, ByVal sContentType As String) As String
        Dim wRequest As WebRequest = Nothing
        Try
            wRequest = WebRequest.Create(sURL)
            wRequest.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.BypassCache)
            wRequest.Credentials = CredentialCache.DefaultNetworkCredentials
            wRequest.Proxy = WebRequest.GetSystemWebProxy()
            wRequest.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            wRequest.ContentType = sContentType

            Using wResponse As WebResponse = wRequest.GetResponse()
                Using sr As New StreamReader(wResponse.GetResponseStream())
                    Return sr.ReadToEnd()
                End Using
            End Using
        Catch e As Exception
            WriteError("Function GetHTMLText, sURL = " & sURL, e)
            Return String.Empty
        Finally
            wRequest = Nothing
        End Try
    End Function

End Class
