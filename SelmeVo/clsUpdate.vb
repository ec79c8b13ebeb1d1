Imports System.IO
Imports System.Net
Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Downloads an update archive over HTTP and unpacks it into a temp folder with the Windows shell.
''' It then copies the unpacked tree into the application folder and can hand off to an external
''' process. The whole run is recorded in ULog. The call chain is GetHTTPZip, UnZip, ShellCopy,
''' CoypNewFiles, CopyAll and then CopyExe, and each step updates the parent's MN_Message window.
''' </summary>
Friend Class clsUpdate
    Implements IMN_Class
#Region " IDisposable Support "

    ''' <summary>
    ''' Must be set through Set_My_Parent before any update method runs, because every step writes
    ''' to the parent's message window, progress bar and error output.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing 'Referenz auf mein Hauptfenster
    ''' <summary>
    ''' Setting the parent also writes the first entry of the update log, so the log starts here and
    ''' not in the constructor.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport ' Eigenschaft Set_My_Parent zum setzen des Hauptfensters
        Set(ByVal value As frmDataexport)
            MyParent = value
            ULog.Append(" - start clsUpdate" & vbCrLf)
        End Set
    End Property

    'Wird ausgeführt um eine Dispose Überprüfung anzustossen
    Friend Property Is_Disposed As Boolean = False

    ''' <summary>
    ''' Returns the whole accumulated log text for the remote control support; entries from repeated
    ''' update runs are appended, never cleared.
    ''' </summary>
    Friend ReadOnly Property GetProtocoll() As String
        Get
            Return ULog.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Cleanup happens only on the explicit path (disposing = True); a call with False does
    ''' nothing, and a second call is skipped by the Is_Disposed check.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.Is_Disposed Then
                If disposing Then
                    CleanUp()
                    Me.Is_Disposed = True
                End If
            End If
        Finally
        End Try
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Also reachable directly through IMN_ALL, so it guards itself with Is_Disposed and sets the
    ''' flag first; a second call, or Dispose after a direct CleanUp, returns at once.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.Is_Disposed Then
            Return
        End If
        Me.Is_Disposed = True

        'Arbeitscode
        frmDataexport.DisposeObject(ULog)

        CI = Nothing

        Info_File = String.Empty
        Info_File = Nothing

        wRequest = Nothing

        wResponse = Nothing

        _shell = Nothing

        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Schreibt eine Fehlermeldung ins Fenster, die Applikation wird jedoch nicht beendet
    ''' </summary>
    ''' <param name="Caller">Aktuelle Funktion</param>
    ''' <param name="e">aktuelle Fehlermeldung</param>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' Any exception while reporting, for example when MyParent is Nothing after CleanUp, is
        ' swallowed so that error reporting can never throw into the update steps.
        Try
            Dim Fehler As String = My.Resources.Resources.Klasse & Me.GetType().Name & My.Resources.Resources.Komma & Caller & vbCrLf & e.ToString()
            MyParent.WriteErrorM(Fehler, e)
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shared log buffer that every method appends to, with an initial capacity of 2000 characters
    ''' that grows as needed.
    ''' </summary>
    Private ULog As New System.Text.StringBuilder(2000) 'Protokoll für den remoteControl Support

    ''' <summary>
    ''' Used for number formatting in the log, so the download size is written the same way in every
    ''' locale.
    ''' </summary>
    Private CI As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Created lazily on the first ShellCopy call and then reused for later extractions.
    ''' </summary>
    Private _shell As Shell32ZipOnly.IShellDispatch

    ''' <summary>
    ''' Full path of info.txt in the application folder; GetHTTPZip deletes it before extraction, so
    ''' any info.txt present afterwards was written by the extraction or copy steps.
    ''' </summary>
    Private Info_File As String = String.Empty
    ''' <summary>
    ''' Kept as fields rather than locals so the Finally block in GetHTTPZip and CleanUp can reach
    ''' them.
    ''' </summary>
    Private wRequest As WebRequest = Nothing
    Private wResponse As WebResponse = Nothing

    ''' <summary>
    ''' Application.StartupPath has no trailing backslash, so the separator is added here by hand.
    ''' </summary>
    Friend Sub New()
        Info_File = Application.StartupPath & "\info.txt"
        Me.Is_Disposed = False
    End Sub

    ''' <summary>
    ''' Updatedatei aus dem Internet holen
    ''' </summary>
    Friend Sub GetHTTPZip(ByVal sURL As String, IsSecondUpdate As Boolean)
        ' Declares 1025 elements (0 to 1024), but each read asks for at most 1024 bytes, so only
        ' the first 1024 are ever filled.
        Dim Buffer(1024) As [Byte]
        Dim BytesRead As Integer = 0
        ' The archive always goes to a fixed name in the temp folder, so an earlier leftover is
        ' deleted before downloading.
        Dim lokalDestination As String = Path.GetTempPath()
        Dim requestCachePolicy As System.Net.Cache.RequestCachePolicy = Nothing

        Try
            If lokalDestination.Substring(lokalDestination.Length - 1) = "\" Then
                lokalDestination &= "update.zip"
            Else
                lokalDestination &= "\update.zip"
            End If
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start Sub GetHTTPZip" & vbCrLf)
            ' IsSecondUpdate switches the message to the numbered step text without a sound; the
            ' same switch appears in UnZip (step 3) and CoypNewFiles (step 4).
            If IsSecondUpdate Then
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "SecondUpdateInfo") & ", STEP 2"
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
            Else
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal("clsUpdate", "UpdateFile")
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
                System.Media.SystemSounds.Asterisk.Play()
            End If
            MyParent.MN_Message.Show()
            MyParent.MN_Message.Refresh()
            ' Lets the message window paint before the blocking download starts on the UI thread.
            Application.DoEvents()
            If File.Exists(lokalDestination) Then
                Me.ULog.Append(" - tmp path exists!" & vbCrLf)
                Me.ULog.Append(" - delete old tmp path" & lokalDestination & vbCrLf)
                File.Delete(lokalDestination)
            End If
            MyParent.OpenWartenFenster(1)

            Me.ULog.Append(" - request URL " & sURL & vbCrLf)
            ' HttpWebRequest.Create is the shared WebRequest.Create factory, so the scheme of sURL
            ' decides the concrete request type.
            wRequest = System.Net.HttpWebRequest.Create(sURL)

            Me.ULog.Append(" - set policies" & vbCrLf)
            ' BypassCache forces a fresh download each time, so a cached older archive cannot be
            ' installed.
            requestCachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.BypassCache)

            wRequest.CachePolicy = requestCachePolicy
            ' The logged-on user's credentials are sent both to the server and to the system
            ' proxy, for networks that require authentication.
            wRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            Me.ULog.Append(" - start proxy" & vbCrLf)
            wRequest.Proxy = System.Net.WebRequest.GetSystemWebProxy()
            wRequest.Proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            wRequest.UseDefaultCredentials = True
            Me.ULog.Append(" - set ContentType to application/zip" & vbCrLf)
            wRequest.ContentType = "application/zip"

            Me.ULog.Append(" - start download" & vbCrLf)
            ' GetResponse blocks until headers arrive and throws on connection or HTTP errors,
            ' which go to the Catch below and skip the extraction.
            wResponse = wRequest.GetResponse()
            MyParent.ToolStripProgressBar1.Value = 0
            MyParent.ToolStripProgressBar1.Visible = True
            Me.ULog.Append(" - download size = " & wResponse.ContentLength.ToString(Me.CI) & " byte" & vbCrLf)
            ' ContentLength is -1 when the server sends no length; the bar then keeps its current
            ' Maximum, and the Math.Min in the loop pins the value at that limit.
            If wResponse.ContentLength > 0 Then
                MyParent.ToolStripProgressBar1.Maximum = CInt(wResponse.ContentLength)
            End If

            ' FileMode.Create truncates any existing file, and the Using block closes the stream,
            ' and with it the written archive, before UnZip opens it.
            Using fs As New FileStream(lokalDestination, FileMode.Create)
                Dim br As New BinaryReader(wResponse.GetResponseStream())
                Dim bw As New BinaryWriter(fs)
                ' Loops until a read returns 0; the last pass writes zero bytes, which is
                ' harmless.
                Do
                    BytesRead = br.Read(Buffer, 0, 1024)
                    bw.Write(Buffer, 0, BytesRead)
                    ' Math.Min stops the value from passing Maximum, which would make the progress
                    ' bar throw, e.g. Maximum 100 with Value 90 and 1024 bytes read gives 100.
                    MyParent.ToolStripProgressBar1.Value = Math.Min(MyParent.ToolStripProgressBar1.Maximum, MyParent.ToolStripProgressBar1.Value + BytesRead)
                Loop While BytesRead <> 0
            End Using
            ' The response is closed before extraction so the connection is released; the Finally
            ' block may close it a second time.
            wResponse.Close()
            Me.ULog.Append(" - http stream closed" & vbCrLf)
            wRequest.Abort()
            Me.ULog.Append(" - webrequest aborted" & vbCrLf)
            Me.ULog.Append(" - download successfull, start decompression" & vbCrLf)
            If File.Exists(Me.Info_File) Then
                File.Delete(Me.Info_File)
                Me.ULog.Append(" - old info file " & Me.Info_File & " deleted" & vbCrLf)
            End If
            ' UnZip catches its own errors, so control always comes back here and the downloaded
            ' archive is deleted whether or not extraction worked.
            UnZip(lokalDestination, IsSecondUpdate) ' Komprimierte Datei nach dem Downloaden entpacken und aufräumen

            If File.Exists(lokalDestination) Then
                File.Delete(lokalDestination)
                Me.ULog.Append(" - file " & lokalDestination & " deleted" & vbCrLf)
            End If
        Catch e As Exception
            ' A failure at any earlier step lands here, so the remaining steps are skipped for
            ' this run but the cleanup after the Try still runs.
            Me.WriteError("Sub GetHTTPZip", e)
            Me.ULog.Append(" - error during download!!!" & vbCrLf)
        Finally
            ' wResponse stays Nothing when GetResponse failed, so this check avoids a
            ' NullReferenceException in the Finally block.
            If wResponse IsNot Nothing Then
                wResponse.Close()
            End If
            Erase Buffer
            Buffer = Nothing
            lokalDestination = String.Empty
            lokalDestination = Nothing
            requestCachePolicy = Nothing
        End Try

        ' Runs after both success and caught failure, so the wait window and progress bar are
        ' never left showing.
        MyParent.CloseWartenFenster() ' Sanduhr wieder verstecken
        MyParent.ToolStripProgressBar1.Visible = False
        Application.UseWaitCursor = False
        Me.ULog.Append(" - end Sub GetHTTPZip" & vbCrLf)
    End Sub

    ''' <summary>
    ''' die neue Progegramm Version entpacken in den Temp - Pfad
    ''' </summary>
    ''' <param name="zipFileName">lokaler Pfad zur zip-Datei</param>
    Friend Sub UnZip(ByVal zipFileName As String, IsSecondUpdate As Boolean)
        Try
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start Sub UnZip" & vbCrLf)
            If IsSecondUpdate Then
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "SecondUpdateInfo") & ", STEP 3"
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
            Else
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal("clsUpdate", "Decompress")
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
                System.Media.SystemSounds.Asterisk.Play()
            End If
            MyParent.MN_Message.Show()
            MyParent.MN_Message.Refresh()
            Application.DoEvents()

            ' GetTempPath is joined to the folder name without a separator check, unlike the
            ' archive path in GetHTTPZip.
            Dim sDecompressPath As String = String.Concat(Path.GetTempPath(), "dataexport_update\")
            Me.ULog.Append(" - set DecompressPath to " & sDecompressPath & vbCrLf)

            ' Deletes the whole old extraction tree recursively, so files from an earlier update
            ' cannot be copied again by CopyAll.
            If Directory.Exists(sDecompressPath) Then
                Directory.Delete(sDecompressPath, True)
                Me.ULog.Append(" - DecompressPath exists, deleted" & vbCrLf)
            End If

            Directory.CreateDirectory(sDecompressPath)
            Me.ULog.Append(" - DecompressPath created" & vbCrLf)

            ' ShellCopy rethrows on failure, so a failed extraction jumps to the Catch below and
            ' CoypNewFiles is not called.
            ShellCopy(zipFileName, sDecompressPath)

            Application.DoEvents()

            Me.ULog.Append(" - decompression suuccessfull" & vbCrLf)
            ' Reached only when extraction did not throw; the whole temp tree is then copied into
            ' the application folder.
            CoypNewFiles(sDecompressPath, IsSecondUpdate)
        Catch e As Exception
            ' Errors are logged here and not rethrown, which lets GetHTTPZip go on to delete the
            ' archive.
            WriteError("Sub UnZip", e)
            Me.ULog.Append(" - error in UnZip, zipFileName = " & zipFileName & vbCrLf)
            Me.ULog.Append(e.ToString() & vbCrLf)
            If e.InnerException IsNot Nothing Then
                Me.ULog.Append(e.InnerException.ToString() & vbCrLf)
            End If
            If e.GetBaseException() IsNot Nothing Then
                Me.ULog.Append(e.GetBaseException().ToString() & vbCrLf)
            End If
        End Try
        Me.ULog.Append(" - end Sub UnZip" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Kopiervorgang ohne iostream
    ''' </summary>
    ''' <param name="source">Quelle als String</param>
    ''' <param name="destination">Ziel als String</param>
    Private Sub ShellCopy(ByVal source As String, ByVal destination As String)
        Try
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start Sub ShellCopy" & vbCrLf)
            ' Late-bound CreateObject returns the shell automation object, and the DirectCast then
            ' binds it to the interface declared below.
            If _shell Is Nothing Then
                _shell = DirectCast(CreateObject("Shell.Application"), Shell32ZipOnly.IShellDispatch)
            End If
            ' The Namespace of an existing folder path gives the target, and the Namespace of the
            ' zip file path makes the shell treat the archive as a folder whose Items are its
            ' entries.
            Dim dir As Shell32ZipOnly.IShellFolder = _shell.Namespace(destination)
            ' For a path the shell cannot open, Namespace can return Nothing, and the following
            ' Items or CopyHere call then throws into the Catch.
            Dim item As Shell32ZipOnly.IShellFolder = _shell.Namespace(source)
            Dim itemList As Object = item.Items()

            Me.ULog.Append(" - try to copy " & source & " to " & destination & vbCrLf)
            ' CopyHere with the archive's item list extracts every entry into the destination
            ' folder.
            dir.CopyHere(itemList, Nothing)
            Me.ULog.Append(" - copy successfull" & vbCrLf)

            If Marshal.IsComObject(dir) Then ' unter Mono ist die Shell ein .NET-Objekt (kein COM), Freigeben ginge nicht
                Marshal.FinalReleaseComObject(itemList)
                Marshal.FinalReleaseComObject(item)
                Marshal.FinalReleaseComObject(dir)
            End If
            Me.ULog.Append(" - shell resources released" & vbCrLf)
        Catch e As Exception
            WriteError("Sub ShellCopy", e)
            Me.ULog.Append(" - error in ShellCopy, source = " & source & ", destination = " & destination & vbCrLf)
            Me.ULog.Append(e.ToString() & vbCrLf)
            If e.InnerException IsNot Nothing Then
                Me.ULog.Append(e.InnerException.ToString() & vbCrLf)
            End If
            If e.GetBaseException() IsNot Nothing Then
                Me.ULog.Append(e.GetBaseException().ToString() & vbCrLf)
            End If
            ' Rethrows after logging so that UnZip stops before copying a possibly incomplete
            ' extraction.
            Throw
        End Try
        Me.ULog.Append(" - end Sub ShellCopy" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Kompletten Download Ordner kopieren
    ''' </summary>
    ''' <param name="UpdatePfad">Pfad des Downloadordners, direkter aufruf von UnZip</param>
    Private Sub CoypNewFiles(ByVal UpdatePfad As String, IsSecondUpdate As Boolean)
        Try
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start Sub CoypNewFiles, UpdatePfad = " & UpdatePfad & vbCrLf)
            If IsSecondUpdate Then
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "SecondUpdateInfo") & ", STEP 4"
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
            Else
                MyParent.MN_Message.txtLabel.Text = MyParent._lang.GetLangVal("clsUpdate", "FileCopy")
                MyParent.MN_Message.txtLabel.SelectionStart = MyParent.MN_Message.txtLabel.Text.Length
                MyParent.MN_Message.Text = MyParent._lang.GetLangVal(My.Resources.Resources.General, "MessageBox Hinweis")
                System.Media.SystemSounds.Asterisk.Play()
            End If
            MyParent.MN_Message.Show()
            MyParent.MN_Message.Refresh()
            Application.DoEvents()

            ' The source is the extracted temp folder and the target is the folder of the running
            ' executable.
            Dim UpdateDir As New DirectoryInfo(UpdatePfad)
            Dim AppVerzeichnis As New DirectoryInfo(Application.StartupPath)

            ' CopyAll rethrows, so a copy failure lands in the Catch below and CopyExe is skipped.
            CopyAll(UpdateDir, AppVerzeichnis)
            Me.ULog.Append(" - file copy successfull" & vbCrLf)
            ' Only the first update path offers the restart hand-off; the second update ends after
            ' copying.
            If Not IsSecondUpdate Then
                CopyExe() ' Wenn die EXE noch verwendet wird beenden und kopieren
            End If
        Catch e As Exception
            WriteError("Sub CoypNewFiles", e)
            Me.ULog.Append(" - error in Sub CoypNewFiles!!!" & vbCrLf)
        End Try
        Me.ULog.Append(" - end Sub CoypNewFiles" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Die Dateien von Source nach Destiantion kopieren
    ''' </summary>
    ''' <param name="source">Quell - Ordner</param>
    ''' <param name="target">Ziel - Ordner</param>
    Private Sub CopyAll(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo)
        Try
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start Sub CopyAll" & vbCrLf)
            Try
                ' A failure to create the target is only logged, and a missing folder will then
                ' make the later file copies throw.
                If Not Directory.Exists(target.FullName) Then
                    Directory.CreateDirectory(target.FullName)
                    Me.ULog.Append(" - " & target.FullName & " created" & vbCrLf)
                End If
            Catch ex As Exception
                Me.ULog.Append(" - error during Directory.CreateDirectory, target.FullName = " & target.FullName & vbCrLf)
            End Try

            Dim sFiles, sApps As String
            ' Copies only the top-level files of this folder here; subfolders are handled by the
            ' recursive loop below.
            For Each fi As FileInfo In source.GetFiles()
                sFiles = LCase(fi.Name)
                ' Takes the running executable's file name after the last backslash, lower-cased,
                ' e.g. "C:\App\Tool.EXE" gives "tool.exe".
                sApps = LCase(System.Windows.Forms.Application.ExecutablePath.Substring(System.Windows.Forms.Application.ExecutablePath.LastIndexOf("\", System.StringComparison.CurrentCulture) + 1))
                ' A file whose trimmed lower-case name equals the running executable's name is
                ' skipped, because that file is locked while the program runs.
                If sFiles.Trim() <> sApps Then
                    Try ' Interne EXE überspringen
                        Me.ULog.Append(" - copy file" & fi.Name & vbCrLf)
                        fi.CopyTo(Path.Combine(target.ToString(), fi.Name), True)
                        Me.ULog.Append(" - copy file" & fi.Name & " successful" & vbCrLf)
                    Catch eC As Exception
                        Me.ULog.Append(" - error in Sub CoypALL, fi.CopyTo = " & fi.Name & vbCrLf)
                        ' Rethrows so the outer Catch logs details and passes the failure up to
                        ' CoypNewFiles.
                        Throw
                    End Try
                End If
            Next

            ' Copy each subdirectory using recursion. 
            For Each diSourceSubDir As DirectoryInfo In source.GetDirectories
                ' CreateSubdirectory returns the existing folder when it is already there, so the
                ' recursion works on both fresh and existing targets.
                Dim nextTargetSubDir As DirectoryInfo = target.CreateSubdirectory(diSourceSubDir.Name)
                Me.ULog.Append(" - copy folder " & diSourceSubDir.Name & vbCrLf)
                CopyAll(diSourceSubDir, nextTargetSubDir)
                Me.ULog.Append(" - copy folder " & diSourceSubDir.Name & " successfull" & vbCrLf)
            Next
            ' Pauses after each folder level, including each recursive call, through
            ' clsRemoteControl.Sleep.
            Call clsRemoteControl.Sleep(2)
        Catch e As Exception
            WriteError("Sub CopyAll", e)
            Me.ULog.Append(" - error in CoypNewFiles, source = " & source.ToString() & ", target = " & target.ToString() & vbCrLf)
            Me.ULog.Append(e.ToString() & vbCrLf)
            If e.InnerException IsNot Nothing Then
                Me.ULog.Append(e.InnerException.ToString() & vbCrLf)
            End If
            If e.GetBaseException() IsNot Nothing Then
                Me.ULog.Append(e.GetBaseException().ToString() & vbCrLf)
            End If
            ' Rethrowing at each recursion level means one failed file stops the whole copy, and
            ' every enclosing level adds its own log entry.
            Throw
        End Try
        Me.ULog.Append(" - end Sub CopyAll" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Wenn die EXE noch verwendet wird beenden und kopieren
    ''' </summary>
    Private Sub CopyExe()
        Dim spProcess As System.Diagnostics.Process = Nothing
        Try
            Me.ULog.Append(vbCrLf)
            Me.ULog.Append(" - start CopyExe" & vbCrLf)
            MyParent.MN_Message.Hide()
            ' The answer is compared with DialogResult.Yes as an integer; any other answer skips
            ' the hand-off and only the end entry is logged.
            Dim ret As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal("clsUpdate", "CloseApplication"))
            If ret = DialogResult.Yes Then
                Dim ProcFile As String = My.Resources.Resources.ProcessFile
                If System.IO.File.Exists(ProcFile) = True Then
                    spProcess = New System.Diagnostics.Process()
                    spProcess.StartInfo.FileName = ProcFile
                    ' The external process gets the application folder path joined directly to the
                    ' ProcessArgs resource text as its arguments.
                    spProcess.StartInfo.Arguments = String.Concat(Application.StartupPath, My.Resources.Resources.ProcessArgs)
                    spProcess.Start()
                    Application.DoEvents()
                    Me.ULog.Append(My.Resources.Resources.ProcessSearch & vbCrLf)
                    ' Checks right after Start whether a process with the resource name is
                    ' running, and closes the main form only when at least one is found.
                    Dim processes() As Process = Process.GetProcessesByName(My.Resources.Resources.ProcessName)
                    If processes.Length > 0 Then
                        Me.ULog.Append(My.Resources.Resources.ProcessFound & vbCrLf)
                        ' Return skips the end log entry, because the main window is closing at
                        ' this point.
                        MyParent.Close()
                        Return
                    Else
                        ' When no matching process is found, the message is handed to the parent's
                        ' writer and the application stays open.
                        MyParent._Writer.Save_Message = My.Resources.Resources.Error1
                        Me.ULog.Append(My.Resources.Resources.Error1 & vbCrLf)
                    End If
                End If
            End If
        Catch e As Exception
            WriteError("Sub CopyEXE", e)
            Me.ULog.Append(My.Resources.Resources.Error2 & vbCrLf)
            Me.ULog.Append(e.ToString() & vbCrLf)
            If e.InnerException IsNot Nothing Then
                Me.ULog.Append(e.InnerException.ToString() & vbCrLf)
            End If
            If e.GetBaseException() IsNot Nothing Then
                Me.ULog.Append(e.GetBaseException().ToString() & vbCrLf)
            End If
        Finally
            spProcess = Nothing
        End Try
        Me.ULog.Append(" - end CopyExe" & vbCrLf)
    End Sub

End Class

''' <summary>
''' Shell-Schnittstellen zum entpacken der Zip Datei
''' </summary>
Friend Class Shell32ZipOnly
    ''' <summary>
    ''' The private constructor blocks instances, so the class only serves as a container for the
    ''' COM interfaces.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "IShellDispatch"
    ''' <summary>
    ''' The interface is dual, so calls go through the vtable, and its members must keep the COM
    ''' declaration order; a member inserted before NameSpace would shift its slot.
    ''' </summary>
    <ComImport(), Guid("D8F015C0-C278-11CE-A49E-444553540000"), TypeLibType(TypeLibTypeFlags.FOleAutomation), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Friend Interface IShellDispatch
        ReadOnly Property Application() As Object
        ReadOnly Property Parent() As Object
        Function [NameSpace](ByVal vDir As Object) As Shell32ZipOnly.IShellFolder
    End Interface 'IShellDispatch
#End Region
#Region "IShellFolder"
    ''' <summary>
    ''' The interface is dispatch-only, so every call is bound by its DispId and not by declaration
    ''' order, and each DispId must match the shell's Folder object.
    ''' </summary>
    <ComImport(), Guid("BBCBDE60-C3FF-11CE-8350-444553540000"), TypeLibType(TypeLibTypeFlags.FDual Or TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Friend Interface IShellFolder
        <DispId(1610743809)> ReadOnly Property Application() As Object
        <DispId(1610743810)> ReadOnly Property Parent() As Object
        <DispId(1610743811)> ReadOnly Property [ParentFolder]() As Shell32ZipOnly.IShellFolder
        <DispId(0)> ReadOnly Property [Title]() As String
        ''' <summary>
        ''' vOptions is passed as Nothing in ShellCopy, so the shell's default copy options apply.
        ''' </summary>
        <DispId(1610743816)> Sub CopyHere(<[In]()> ByVal vItem As Object, <[In]()> Optional ByVal vOptions As Object = Nothing)
        <DispId(1610743817)> Function GetDetailsOf(ByVal vItem As Object, ByVal iColumn As Integer) As String
        <DispId(1610743815)> Sub MoveHere(ByVal vItem As Object, ByVal vOptions As Object)
        <DispId(1610743814)> Sub NewFolder(ByVal bName As String, ByVal vOptions As Object)
        <DispId(1610743812)> Function Items() As Object
    End Interface 'IShellFolder
#End Region
End Class
