' Writes the numbered error and message logs, general text and binary files, and XML data for the
' export form it is attached to, and records its own failures in those logs. The constructor
' derives log locations from frmDataexport.Data_Path, and Set_My_Parent must then run once so the
' log folders exist and the plain log paths become file paths; SaveText, and the writers built on
' it, return False while no parent is set. A failure inside a writer goes to SaveError, and it
' goes to the parent's My_Error only when SaveError also fails or when the error log itself was
' the target. Encrypt_Log and Decrypt_Log move the plain logs to and from their .crp counterparts
' through the parent's encryptor, and XML_Counter, shared by both XML readers, drives their single
' retry and is reset by Reset_XML_Counter.
Imports System.Globalization
Imports System.IO
Imports System.Text

Friend Class clsMessageWriter
    Implements IMN_Class

#Region "Variablendeklaration"

    ''' <summary>
    ''' Counts the error entries written by this instance, starting at 1, and is printed after the
    ''' parent's number, so an entry reads as parent/instance, for example 7/2.
    ''' </summary>
    Private ErrCounter As Integer = 1
    ''' <summary>
    ''' Counterpart of ErrCounter for the message entries written by Meldungspeichern.
    ''' </summary>
    Private MsgCounter As Integer = 1
    ''' <summary>
    ''' Owner form that supplies the error and message numbers, the encryptor, the language lookup
    ''' and My_Error; until Set_My_Parent assigns it, SaveText and Meldungspeichern write nothing.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    Private ReadOnly CI As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Full path of the encrypted environment log; it is ReadOnly, so it is fixed by the
    ''' constructor and, unlike the other two .crp paths, is not cleared by CleanUp.
    ''' </summary>
    Private ReadOnly UmgebungPfad2 As String = String.Empty
    Private FehlerPfad2 As String = String.Empty
    Private SystemPfad2 As String = String.Empty
    Private MessageText As String = String.Empty
    Private FehlerZähler As Integer = 0
    Private XML_Counter As Integer = 0
    ''' <summary>
    ''' Highest index of the array built by Initialize_XML_Names, so that array has FieldCount + 1 =
    ''' 19 entries.
    ''' </summary>
    Private Const FieldCount As Integer = 18
    ''' <summary>
    ''' Assign once, after construction: each assignment creates any missing log folder and then
    ''' appends the log file name to the current path, so the three log properties hold file paths
    ''' only after this runs.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
            If Not Directory.Exists(Error_Log_Path) Then Directory.CreateDirectory(Error_Log_Path)
            Error_Log_Path &= "\error.log"
            If Not Directory.Exists(Sys_Log_Path) Then Directory.CreateDirectory(Sys_Log_Path)
            Sys_Log_Path &= "\sys.log"
            If Not Directory.Exists(Environment_Log_Path) Then Directory.CreateDirectory(Environment_Log_Path)
            Environment_Log_Path &= "\environment.log"
            ' The reset flags are raised when no encrypted log exists yet; nothing in this class
            ' reads them.
            If Not File.Exists(FehlerPfad2) Then Reset_Error = True
            If Not File.Exists(SystemPfad2) Then Reset_Message = True
        End Set
    End Property

#End Region

#Region "Properties"

    Friend Property Is_Disposed As Boolean

    Friend Property Last_Path As String = String.Empty
    Friend Property Last_File As String = String.Empty
    Friend Property Reset_Error As Boolean = False
    Friend Property Reset_Message As Boolean = False

    ''' <summary>
    ''' A non-empty text is appended at once as a numbered entry to the system log; an empty text is
    ''' dropped without touching any counter.
    ''' </summary>
    Friend WriteOnly Property Save_Message As String
        Set(value As String)
            MessageText = value
            If Not MessageText = String.Empty Then Meldungspeichern()
        End Set
    End Property

    ''' <summary>
    ''' These hold folder paths after construction and file paths (error.log, sys.log,
    ''' environment.log) after Set_My_Parent; CleanUp sets them to Nothing.
    ''' </summary>
    Friend Property Error_Log_Path As String = String.Empty
    Friend Property Sys_Log_Path As String = String.Empty
    Friend Property Environment_Log_Path As String = String.Empty

#End Region

    ''' <summary>
    ''' Only the disposing branch does any work; CleanUp already sets Is_Disposed itself.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            CleanUp()
            Is_Disposed = True
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Blanks and then drops every path, the message text and the parent; afterwards SaveText
    ''' returns False, so no log can be written after Dispose.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        Error_Log_Path = String.Empty
        Sys_Log_Path = String.Empty
        Environment_Log_Path = String.Empty
        FehlerPfad2 = String.Empty
        SystemPfad2 = String.Empty
        MessageText = String.Empty
        Error_Log_Path = Nothing
        Sys_Log_Path = Nothing
        Environment_Log_Path = Nothing
        FehlerPfad2 = Nothing
        SystemPfad2 = Nothing
        MessageText = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Any failure, including a missing parent, is swallowed here, so reporting an error never
    ''' throws back into the caller.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim SenderName As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString()
            MyParent.WriteErrorM(SenderName, e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Needs only the shared frmDataexport.Data_Path; the environment log shares the syslog folder
    ''' with the system log, and the .crp targets are full file paths from the start.
    ''' </summary>
    Friend Sub New()
        Error_Log_Path = frmDataexport.Data_Path & "\errorlog"
        Sys_Log_Path = frmDataexport.Data_Path & "\syslog"
        Environment_Log_Path = frmDataexport.Data_Path & "\syslog"
        UmgebungPfad2 = frmDataexport.Data_Path & "\syslog\environment.crp"
        FehlerPfad2 = frmDataexport.Data_Path & "\errorlog\error.crp"
        SystemPfad2 = frmDataexport.Data_Path & "\syslog\sys.crp"
    End Sub

    ''' <summary>
    ''' Call this before each DS_Read_XML or DT_Read_XML: their single retry only happens while the
    ''' counter is 1 after the first attempt.
    ''' </summary>
    Friend Sub Reset_XML_Counter()
        XML_Counter = 0
    End Sub

#Region "Speichern / Lesen  von Informationen"

    ''' <summary>
    ''' Public wrapper that turns any exception into False, so callers only see the success flag.
    ''' </summary>
    Friend Function Save_Error(ByVal FehlerMeldung As String) As Boolean
        Try
            Return SaveError(FehlerMeldung)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a numbered header, appends it with the message to the error log, and returns False on
    ''' any failure so that callers can fall back to My_Error.
    ''' </summary>
    Private Function SaveError(ByVal Fehlermeldung As String) As Boolean
        Try
            Dim ErrorNo As Integer = -99
            If MyParent IsNot Nothing Then
                ' The parent's Error_Number is incremented before it is read, while ErrCounter
                ' counts only this instance's entries.
                MyParent.Error_Number += 1
                ErrorNo = MyParent.Error_Number
            End If
            ' With parent number 7 and ErrCounter 2 the header reads "ERROR MESSAGE NO. : 7/2
            ' [version]", followed by the date and time in the resource formats DF and TF.
            Dim Meldung As String = vbNewLine & vbNewLine & "ERROR MESSAGE NO. : " & ErrorNo.ToString(CI) & "/" & ErrCounter.ToString(CI) & " [" & MyParent._Version.ProductVersion & "]"
            ErrCounter += 1
            Meldung &= " on " & Format(Now, My.Resources.DF) & " , " & Format(Now, My.Resources.TF)
            Meldung &= vbNewLine & Fehlermeldung
            ' Append mode makes the error log grow entry by entry; if this write fails, SaveText
            ' sees the error log as its target and reports to My_Error instead of calling back
            ' here.
            SaveText(Meldung, Error_Log_Path, FileMode.Append, Encoding.GetEncoding(My.Resources.EncWindows1252))
            FehlerZähler += 1
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Fügt neue Meldungen ans Ende der Textdatei</summary>
    Private Sub Meldungspeichern()
        Dim Meldung As String = String.Empty
        Try
            Dim MsgNo As Integer
            ' Without a parent nothing is numbered or written, and both counters stay untouched.
            If MyParent Is Nothing Then Return
            MyParent.Message_Number += 1
            MsgNo = MyParent.Message_Number
            Meldung = vbNewLine & vbNewLine & "MESSAGE NO. : " & MsgNo.ToString(CI) & "/" & MsgCounter.ToString(CI)
            MsgCounter += 1
            ' The date and time come from the parent here, unlike SaveError, which formats Now
            ' with the resource patterns.
            Meldung &= " on " & MyParent.Get_Date_String & " , " & MyParent.Get_Time_String
            Meldung &= vbNewLine & MessageText
            SaveText(Meldung, Sys_Log_Path, FileMode.Append, Encoding.GetEncoding(My.Resources.EncWindows1252))
        Catch ex As Exception
            Dim ErrorMessage As String = Me.GetType().Name & ", Sub Meldungspeichern" & vbNewLine
            ErrorMessage &= ex.ToString
            ' Meldung carries whatever header was built before the failure, so the report shows
            ' how far the entry got.
            MyParent.My_Error(Meldung & vbNewLine & ErrorMessage)
        End Try
    End Sub

    Friend Function SaveText(ByVal Output As String, ByVal Path As String, ByVal Mode As FileMode, ByVal E As System.Text.Encoding) As Boolean
        Try
            ' Writing is disabled without a parent, which also guarantees that the catch block
            ' below has a parent to report to.
            If MyParent Is Nothing Then Return False
            If E Is Nothing Then E = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            ' Mode decides between append and overwrite: the log writers pass Append, while the
            ' encrypt, decrypt and XML rewrites pass Create after deleting the target.
            Using fstr As New FileStream(Path, Mode)
                Dim str As New StreamWriter(fstr, E)
                str.Write(Output)
                str.Flush()
            End Using
            Return True
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function SaveText, Path = " & Path & ", Mode = " & Mode.ToString & ", Codepage = " & E.WebName & vbNewLine
            ErrorMessage &= ex.ToString
            ' A failed write to the error log goes straight to My_Error, because logging it
            ' through SaveError would target the same file and call back into SaveText; for any
            ' other path, My_Error is used only when SaveError also fails.
            If Path = Error_Log_Path OrElse Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

    Friend Function ReadText(ByVal Path As String, ByVal Mode As FileMode, ByVal E As System.Text.Encoding) As String
        Try
            If E Is Nothing Then E = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            ' A missing file yields an empty string, which EncryptLog and DecryptLog treat as
            ' nothing to do.
            If Not File.Exists(Path) Then Return String.Empty
            Dim Content As String = String.Empty
            Using fs As New FileStream(Path, Mode)
                Dim stm As New StreamReader(fs, E)
                Content = stm.ReadToEnd
            End Using
            Return Content
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function ReadText, Path = " & Path & ", Mode = " & Mode.ToString & ", Codepage = " & E.WebName & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
            ' The literal ERROR is returned on failure, so a caller can tell a read error from an
            ' empty or missing file only by comparing against this text.
            Return "ERROR"
        End Try
    End Function

    ''' <summary> Speichert ein Byte-Array in eine Datei (BinaryWriter)</summary>
    ''' <param name="Values">Byte-Array</param>
    ''' <param name="Path">Pfad</param>
    ''' <returns>True=Bytearray erfolgreich in eine Datei geschrieben</returns>
    Friend Function WriteBinary(ByVal Values() As Byte, ByVal Path As String, ByVal AllowDelete As Boolean) As Boolean
        ' An existing file is left alone unless AllowDelete is set, and the call then returns
        ' False without writing; otherwise the bytes go unchanged into a newly created file.
        Try
            If File.Exists(Path) Then
                If AllowDelete Then
                    File.Delete(Path)
                Else
                    Return False
                End If
            End If
            Using FS As New FileStream(Path, FileMode.Create)
                Dim BW As New BinaryWriter(FS, Encoding.BigEndianUnicode)
                BW.Write(Values)
                BW.Flush()
                Application.DoEvents()
            End Using
            Return True
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function ReadBinary, Path = " & Path & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

    Friend Function SaveNetCDFLog(ByVal Filename As String, ByVal ErrorText As String) As Boolean
        ' Without a parent there is no netCDF log path, so nothing is written.
        If MyParent Is Nothing Then Return False
        Dim LogFile As String = MyParent.netCDF_LOG_Path
        Try
            Dim Meldung As New Text.StringBuilder(400)
            Meldung.Append(vbNewLine & " --- " & Format(Now, My.Resources.DF) & " , " & Format(Now, My.Resources.TF) & vbNewLine)
            Meldung.Append("  File : " & Filename & vbNewLine)
            Meldung.Append("  Error : " & ErrorText)
            ' Appends each entry (a separator line with date and time, then the file and error
            ' lines) in Encoding.Default rather than the encoding the other logs use.
            Using fs As New FileStream(LogFile, FileMode.Append)
                Dim stm As New StreamWriter(fs, Encoding.Default)
                stm.Write(Meldung.ToString)
                stm.Flush()
            End Using
            Return True
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function SaveNetCDFLog, Filename = " & Filename & vbNewLine
            ErrorMessage &= "ErrorText =" & ErrorText & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

#End Region

#Region "Logging - Encrypt and Decrypt Files"

    ''' <summary>
    ''' Order matters: each plain log is first encrypted into its .crp file, then Clean_Logs deletes
    ''' all three plain logs, including any that were empty; for an empty plain log the earlier .crp
    ''' stays as it was.
    ''' </summary>
    Friend Sub Encrypt_Log()
        EncryptLog(Error_Log_Path, FehlerPfad2, False)
        EncryptLog(Sys_Log_Path, SystemPfad2, False)
        EncryptLog(Environment_Log_Path, UmgebungPfad2, False)
        Clean_Logs()
    End Sub

    Friend Sub Clean_Logs()
        Try
            ' A missing file is skipped; a delete that throws stops the remaining deletes and is
            ' logged through SaveError.
            If File.Exists(Environment_Log_Path) Then File.Delete(Environment_Log_Path)
            If File.Exists(Sys_Log_Path) Then File.Delete(Sys_Log_Path)
            If File.Exists(Error_Log_Path) Then File.Delete(Error_Log_Path)
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Sub CleanLogs" & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
    End Sub

    ''' <summary>Fehler-, System-, Umgebungslog entschlüsseln</summary>
    Friend Sub Decrypt_Log()
        ' Rebuilds the plain logs from their .crp files; a missing or empty .crp leaves the plain
        ' log as it is.
        DecryptLog(FehlerPfad2, Error_Log_Path, False)
        DecryptLog(SystemPfad2, Sys_Log_Path, False)
        DecryptLog(UmgebungPfad2, Environment_Log_Path, False)
    End Sub

    ''' <summary>Log Verschlüsseln</summary>
    ''' <param name="Pfad">unverschlüsseler Quellpfad</param>
    ''' <param name="Pfad2">verschlüsselter Zielpfad</param>
    Friend Sub EncryptLog(ByVal Pfad As String, ByVal Pfad2 As String, AddHashCode As Boolean)
        ' The three-argument overloads only supply the default encoding; Encrypt_Log and
        ' Decrypt_Log call them with the hash flag False.
        Dim Enc As Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
        EncryptLog(Pfad, Pfad2, Enc, AddHashCode)
    End Sub

    ''' <summary>Log Verschlüsseln</summary>
    ''' <param name="Pfad">unverschlüsseler Quellpfad</param>
    ''' <param name="Pfad2">verschlüsselter Zielpfad</param>
    Friend Sub EncryptLog(ByVal Pfad As String, ByVal Pfad2 As String, enc As Encoding, AddHashCode As Boolean)
        ' Reads the plain text, passes it through the parent's encryptor via Set_Data, Encrypt and
        ' Get_Data, optionally appends the parent's hash of the result, and writes the output over
        ' Pfad2; a missing or empty source leaves Pfad2 unchanged.
        Try
            If MyParent Is Nothing Then Return
            If enc Is Nothing Then enc = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            'Infotext aus Log auslesen
            If File.Exists(Pfad) Then
                Dim Eingang As String = ReadText(Pfad, FileMode.Open, enc)
                'Daten verschlüsseln und in Datei schreiben
                'wenn es was zum Speichern gibt...
                If Eingang.Length > 0 Then
                    MyParent._Encryptor.Set_Data = Eingang
                    MyParent._Encryptor.Encrypt()
                    Threading.Thread.Sleep(100)
                    Eingang = MyParent._Encryptor.Get_Data
                    'Datei löschen, um Info speichern zu können! 
                    If File.Exists(Pfad2) Then File.Delete(Pfad2)
                    If AddHashCode Then
                        Dim Delim As String = ""
                        ' The hash is taken over the encrypted text and appended after Delim, and
                        ' DecryptLog with RemoveHashCode cuts the text at the first Delim before
                        ' decrypting, so both sides must use the same flag.
                        Dim HC As String = MyParent.CreateHash(Eingang)
                        Eingang &= Delim & HC
                    End If
                    SaveText(Eingang, Pfad2, FileMode.Create, enc)
                End If
                Eingang = Nothing
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Sub EncryptLog, Pfad = " & Pfad & ", Pfad2 = " & Pfad2 & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
    End Sub

    ''' <summary>Log Entschlüsseln</summary>
    ''' <param name="Pfad2">verschlüsselter Quellpfad</param>
    ''' <param name="Pfad">unverschlüsselter Zielpfad</param>
    Friend Sub DecryptLog(ByVal Pfad2 As String, ByVal Pfad As String, RemoveHashCode As Boolean)
        ' This overload checks for a parent before choosing the default encoding; the
        ' four-argument overload checks again.
        If MyParent Is Nothing Then Return
        Dim Enc As Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
        DecryptLog(Pfad2, Pfad, Enc, RemoveHashCode)
    End Sub

    ''' <summary>Log Entschlüsseln</summary>
    ''' <param name="Pfad2">verschlüsselter Quellpfad</param>
    ''' <param name="Pfad">unverschlüsselter Zielpfad</param>
    Friend Sub DecryptLog(Pfad2 As String, Pfad As String, enc As Encoding, RemoveHashCode As Boolean)
        ' Mirror of EncryptLog: it reads Pfad2, optionally cuts off the hash, decrypts through the
        ' parent's encryptor, and overwrites Pfad with the plain text in the same encoding.
        Try
            If MyParent Is Nothing Then Return
            If enc Is Nothing Then enc = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            If File.Exists(Pfad2) Then
                Dim Eingang As String = ReadText(Pfad2, FileMode.Open, enc)
                If Eingang.Length > 0 Then
                    If RemoveHashCode Then
                        Dim Delim As String = ""
                        Dim i As Integer = Eingang.IndexOf(Delim, 0, StringComparison.CurrentCulture)
                        If i > -1 Then
                            Eingang = Eingang.Remove(i)
                        End If
                    End If
                    MyParent._Encryptor.Set_Data = Eingang
                    MyParent._Encryptor.Decrypt()
                    Threading.Thread.Sleep(100)
                    Eingang = MyParent._Encryptor.Get_Data
                    'Datei löschen, um Info speichern zu können! 
                    If File.Exists(Pfad) Then File.Delete(Pfad)
                    SaveText(Eingang, Pfad, FileMode.Create, enc)
                End If
                Eingang = Nothing
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Sub DecryptLog, Pfad2 = " & Pfad2 & ", Pfad = " & Pfad & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
    End Sub

#End Region

#Region "XML"

    ''' <summary>Fügt die zulässige Codierung ins XML-File ein</summary>
    ''' <param name="Path">Pfad zur XML-Datei</param>
    ''' <param name="E">Codierung</param>
    Friend Sub XML_Insert_Encoding(ByVal Path As String, ByVal E As System.Text.Encoding)
        ' Reads the whole file, makes its XML declaration name E.WebName, and rewrites the file in
        ' E, so the declared and the actual encoding match.
        Try
            If E Is Nothing Then E = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            Dim eString As String = "<?xml version="
            Dim SB As New Text.StringBuilder(10000)
            Dim TopNew As New Text.StringBuilder(10000)
            SB.Append(ReadText(Path, FileMode.Open, E).Trim)
            'XML-Header finden
            If SB.ToString.IndexOf(eString, StringComparison.Ordinal) > -1 Then
                Dim Eingang As String = SB.ToString
                Dim ei As String = Me.FindEncoding(Eingang)
                ' When an encoding attribute exists, Replace swaps its old value everywhere in the
                ' text, not only in the header; without one, the attribute is inserted right after
                ' version="1.0", so a declaration with another version text stays unchanged.
                If ei.Length > 0 Then TopNew.Append(Eingang.Replace(ei, E.WebName)) Else TopNew.Append(Eingang.Replace(eString & """1.0""", eString & """1.0"" encoding=""" & E.WebName & """"))
            Else
                ' With no declaration at all, a full one with standalone="yes" is placed in front
                ' of the trimmed content.
                TopNew.Append(eString & """1.0"" encoding=""" & E.WebName & """ standalone=""yes""?>" & vbNewLine)
                TopNew.Append(SB.ToString)
                SB.Remove(0, SB.Length)
            End If
            If File.Exists(Path) Then File.Delete(Path)
            SaveText(TopNew.ToString, Path, FileMode.Create, E)
            'Speicher freigeben
            SB = Nothing
            TopNew = Nothing
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Sub XML_Insert_Encoding" & vbNewLine
            ErrorMessage &= ex.ToString
            MyParent.My_Error(ErrorMessage)
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
    End Sub

#End Region

#Region "DataTable usw."

    ''' <summary>
    ''' Shows a save dialog and returns the chosen path and result; AllowOverwrite decides about
    ''' existing files instead of the dialog's own prompt, and on success Last_Path and Last_File
    ''' record the folder and file name.
    ''' </summary>
    Friend Function GetSavePath(ByVal Title As String, ByVal Filter As String, ByVal DefaultExt As String, ByVal InitialDirectory As String, ByVal FileName As String, ByVal FilterIndex As Integer, ByVal AllowOverwrite As Boolean) As frmDataexport.OpenPathResult

        Dim Results = New frmDataexport.OpenPathResult With
        {
            .Path = String.Empty,
            .Result = DialogResult.Cancel
        }

        Try
            Using sfd As New SaveFileDialog
                sfd.FileName = FileName
                ' OverwritePrompt is off because the existing-file check further down, governed by
                ' AllowOverwrite, takes its place.
                sfd.OverwritePrompt = False
                sfd.CheckPathExists = False
                sfd.AddExtension = True
                sfd.CheckFileExists = False
                sfd.ValidateNames = True
                ' An empty or non-existent InitialDirectory falls back to frmDataexport.Data_Path.
                If Not InitialDirectory = String.Empty Then
                    If Directory.Exists(InitialDirectory) Then
                        sfd.InitialDirectory = InitialDirectory
                    Else
                        sfd.InitialDirectory = frmDataexport.Data_Path
                    End If
                Else
                    sfd.InitialDirectory = frmDataexport.Data_Path
                End If
                If Not Title = String.Empty Then
                    sfd.Title = Title
                Else
                    sfd.Title = My.Resources.SaveFileDialog
                End If
                If Not Filter = String.Empty Then
                    sfd.Filter = Filter
                    sfd.FilterIndex = FilterIndex
                End If
                If Not DefaultExt = String.Empty Then sfd.DefaultExt = DefaultExt
                Results.Result = sfd.ShowDialog
                ' Cancel and Abort play the system Hand sound; the path is still read from the
                ' dialog but is used further only when the result is OK.
                If Results.Result = DialogResult.Cancel OrElse Results.Result = DialogResult.Abort Then System.Media.SystemSounds.Hand.Play()
                Results.Path = sfd.FileName.Trim
                DefaultExt = sfd.DefaultExt.Trim
            End Using
            If Results.Result = DialogResult.OK Then
                If Not DefaultExt = String.Empty Then
                    ' The tail of the path, as long as DefaultExt, is compared with DefaultExt; if
                    ' they differ, the extension is appended and doubled Excel endings are
                    ' collapsed. Example: report.xls with DefaultExt xlsx has the tail .xls,
                    ' becomes report.xls.xlsx, and the first rule cuts 9 characters, giving
                    ' report.xlsx.
                    Dim ext As String = LCase(Results.Path).Substring(Results.Path.Length - DefaultExt.Length).Trim
                    If Not ext = LCase(DefaultExt) Then
                        Results.Path &= "." & DefaultExt
                        If LCase(Results.Path).IndexOf(".xls.xlsx", StringComparison.Ordinal) > 0 Then
                            Results.Path = Results.Path.Substring(0, Results.Path.Length - 9) & ".xlsx"
                        End If
                        If LCase(Results.Path).IndexOf(".xls.xls", StringComparison.Ordinal) > 0 Then
                            Results.Path = Results.Path.Substring(0, Results.Path.Length - 8) & ".xls"
                        End If
                        ' Reverse case: data.xlsx with DefaultExt xls has the tail lsx, becomes
                        ' data.xlsx.xls, and this rule cuts 9 of its 13 characters, giving
                        ' data.xls.
                        If LCase(Results.Path).IndexOf(".xlsx.xls", StringComparison.Ordinal) > 0 Then
                            Results.Path = Results.Path.Substring(0, Results.Path.Length - 9) & ".xls"
                        End If
                        If LCase(Results.Path).IndexOf(".xlsx.xlsx", StringComparison.Ordinal) > 0 Then
                            Results.Path = Results.Path.Substring(0, Results.Path.Length - 10) & ".xlsx"
                        End If
                    End If
                End If
                ' An existing file without AllowOverwrite shows the localized FileExists message
                ' and turns the result into Cancel with an empty path.
                If File.Exists(Results.Path) Then
                    If Not AllowOverwrite Then
                        MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "FileExists"))
                        Results.Path = String.Empty
                        Results.Result = DialogResult.Cancel
                    Else
                        ' Last_Path gets everything before the last backslash or slash and
                        ' Last_File everything after it; for C:\out\a.xlsx that gives C:\out and
                        ' a.xlsx.
                        Last_Path = Results.Path.Substring(0, Results.Path.LastIndexOfAny({"\"c, "/"c}))
                        Last_File = Results.Path.Substring(Results.Path.LastIndexOfAny({"\"c, "/"c}) + 1)
                    End If
                Else
                    Last_Path = Results.Path.Substring(0, Results.Path.LastIndexOfAny({"\"c, "/"c}))
                    Last_File = Results.Path.Substring(Results.Path.LastIndexOfAny({"\"c, "/"c}) + 1)
                End If
            End If
            Return Results
        Catch ex As Exception
            ' Any failure is logged and reported to the caller as Cancel with an empty path.
            Dim ErrorMessage As String = "clsMessageWriter, Function GetSavePath, Title = " & Title & ", Filter = " & Filter & ", DefaultExt = " & DefaultExt & ", InitialDirectory = " & InitialDirectory & ", FilterIndex = " & FilterIndex.ToString(CI) & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
            Results.Path = String.Empty
            Results.Result = DialogResult.Cancel
            Return Results
        End Try

    End Function

    ''' <summary>
    ''' Writes the data set with its schema as indented XML in Enc (UTF-8 when Nothing);
    ''' XML_Insert_Encoding reopens the file, so it runs only after Using has closed the writer.
    ''' </summary>
    Friend Function DS_Save_XML(ByVal Pfad As String, ByRef ds As DataSet, ByVal Enc As System.Text.Encoding) As Boolean
        Try
            If Enc Is Nothing Then Enc = System.Text.Encoding.UTF8
            'Daten in eine XML-Datei schreiben
            Using xtw = New Xml.XmlTextWriter(Pfad, Enc)
                xtw.Formatting = Xml.Formatting.Indented
                ds.WriteXml(xtw, XmlWriteMode.WriteSchema)
            End Using
            'Encoding ins XML einfügen
            XML_Insert_Encoding(Pfad, Enc)
            Return True
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function DS_Save_XML, Pfad = " & Pfad & vbNewLine
            ErrorMessage &= ex.ToString & vbNewLine
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

    Friend Function DS_Read_XML(ByVal Pfad As String, ByRef ds As DataSet, ByVal Enc As System.Text.Encoding) As Boolean
        Try
            ' Together with the next line, this makes reading always use the encoding named by
            ' My.Resources.EncWindows1252, whatever Enc was passed.
            If Enc Is Nothing Then Enc = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            If Not Enc.Equals(System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)) Then Enc = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            ' The first attempt after Reset_XML_Counter lifts the counter from 0 to 1; a failure
            ' at 1 retries once, the retry lifts it to 2, and a second failure is logged and
            ' returns False.
            XML_Counter += 1
            Using FS As New FileStream(Pfad, FileMode.Open)
                Dim SR As New StreamReader(FS, Enc)
                Dim XR As New System.Xml.XmlTextReader(SR)
                ' With no resolver, external DTDs or entities referenced by the file are not
                ' fetched.
                XR.XmlResolver = Nothing
                ds.ReadXml(XR, XmlReadMode.ReadSchema)
            End Using
            Return True
        Catch ex As Exception
            If XML_Counter = 1 Then Return DS_Read_XML(Pfad, ds, Enc)
            Dim ErrorMessage As String = "clsMessageWriter, Function DS_Read_XML, Pfad = " & Pfad & vbNewLine
            ErrorMessage &= ex.ToString & vbNewLine
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

    Friend Function DT_Read_XML(ByVal Pfad As String, ByRef dt As DataTable, ByVal Enc As System.Text.Encoding) As Boolean
        Try
            ' UTF-8 is the default here, unlike in DS_Read_XML.
            If Enc Is Nothing Then Enc = System.Text.Encoding.UTF8
            ' Trace after Reset_XML_Counter: the first call reads with Enc and lifts the counter
            ' to 1; if it fails, the retry finds the counter at 1, switches to the
            ' My.Resources.EncWindows1252 encoding and lifts the counter to 2, and a second
            ' failure is logged. Both readers share the counter, so reset it between reads.
            If XML_Counter = 1 Then
                If Not Enc.Equals(System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)) Then Enc = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            End If
            XML_Counter += 1
            Using FS As New FileStream(Pfad, FileMode.Open)
                Dim SR As New StreamReader(FS, Enc)
                Dim XR As New System.Xml.XmlTextReader(SR)
                XR.XmlResolver = Nothing
                dt.ReadXml(XR)
            End Using
            Return True
        Catch ex As Exception
            If XML_Counter = 1 Then Return DT_Read_XML(Pfad, dt, Enc)
            Dim ErrorMessage As String = "clsMessageWriter, Function DT_Read_XML, Pfad = " & Pfad & vbNewLine
            ErrorMessage &= ex.ToString & vbNewLine
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the double-quoted value after encoding= in the first XML declaration, or an empty
    ''' string if there is no declaration, no attribute or no closing quote; single-quoted values
    ''' are not found.
    ''' </summary>
    Private Function FindEncoding(ByVal Eingang As String) As String
        Try
            'Vorgabe : <?xml version="1.0" encoding="windows-1252" standalone="yes"?>
            Dim hc As Integer = Eingang.IndexOf("<?xml version", StringComparison.Ordinal)
            If hc > -1 Then
                ' Example: in <?xml version="1.0" encoding="utf-8"?>, encoding= is found at index
                ' 20, the opening quote at 29 and the closing quote at 35, giving Substring(30, 5)
                ' = utf-8.
                hc = Eingang.IndexOf("encoding=", hc + 17, StringComparison.Ordinal)
                If hc > -1 Then
                    Dim i1 As Integer = Eingang.IndexOf(""""c, hc + 5)
                    If i1 > 0 Then
                        Dim i2 As Integer = Eingang.IndexOf(""""c, i1 + 2)
                        If i2 > 0 Then Return Eingang.Substring(i1 + 1, i2 - i1 - 1)
                    End If
                End If
            End If
            Return String.Empty
        Catch ex As Exception
            If Eingang.Length > 50 Then Eingang = Eingang.Substring(0, 50)
            Dim ErrorMessage As String = "clsMessageWriter, Function Find_XML_Encoding, Eingang = " & Eingang & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Starts from code page 1252, looks up any name containing ISO as given, then lets each listed
    ''' number found in the upper-cased name replace the choice, so the last match wins; IBM437
    ''' matches only 437, and an unknown ISO name throws, is logged, and leaves 1252.
    ''' </summary>
    Private Function GetEncodingFromString(ByVal EncodingString As String) As Encoding
        Dim Enc As Encoding = System.Text.Encoding.GetEncoding(1252)
        Try
            EncodingString = UCase(EncodingString)
            If EncodingString.IndexOf("ISO", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(EncodingString)
            If EncodingString.IndexOf("1250", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1250)
            If EncodingString.IndexOf("1251", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1251)
            If EncodingString.IndexOf("1252", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1252)
            If EncodingString.IndexOf("1253", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1253)
            If EncodingString.IndexOf("1254", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1254)
            If EncodingString.IndexOf("1255", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1255)
            If EncodingString.IndexOf("1256", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1256)
            If EncodingString.IndexOf("1257", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1257)
            If EncodingString.IndexOf("1258", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(1258)
            If EncodingString.IndexOf("850", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(850)
            If EncodingString.IndexOf("852", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(852)
            If EncodingString.IndexOf("855", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(855)
            If EncodingString.IndexOf("857", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(857)
            If EncodingString.IndexOf("858", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(858)
            If EncodingString.IndexOf("860", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(860)
            If EncodingString.IndexOf("861", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(861)
            If EncodingString.IndexOf("437", StringComparison.Ordinal) > -1 Then Enc = System.Text.Encoding.GetEncoding(437)
        Catch ex As Exception
            Dim ErrorMessage As String = "clsMessageWriter, Function GetEncodingFromString, EncodingString = " & EncodingString & vbNewLine
            ErrorMessage &= ex.ToString
            If Not SaveError(ErrorMessage) Then MyParent.My_Error(ErrorMessage)
        End Try
        Return Enc
    End Function

    ''' <summary>
    ''' ReDim gives FieldCount + 1 = 19 slots: indexes 0 to 9, 11 and 17 come from the language
    ''' table for Sprache, and the others are fixed literals, with EST in the last slot.
    ''' </summary>
    Friend Sub Initialize_XML_Names(ByRef Names() As String, ByVal Sprache As String)
        ReDim Names(FieldCount)
        Names(0) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Nummer", Sprache)
        Names(1) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Name", Sprache)
        Names(2) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Ort", Sprache)
        Names(3) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Datum", Sprache)
        Names(4) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Zeit", Sprache)
        Names(5) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Zähler ", Sprache)
        Names(6) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Wert", Sprache)
        Names(7) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Einheit", Sprache)
        Names(8) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Bemerkung", Sprache)
        Names(9) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Digits", Sprache)
        Names(10) = "send"
        Names(11) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Anwender", Sprache)
        Names(12) = "Computer"
        Names(13) = "TYPE"
        Names(14) = "STAT"
        Names(15) = "A"
        Names(16) = "NTU"
        Names(17) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Verduennung", Sprache)
        Names(FieldCount) = "EST"
    End Sub

    ''' <summary>
    ''' ReDim(12) gives 13 slots, all looked up for Sprache; the last one comes from the General
    ''' section instead of XML_Photometer.
    ''' </summary>
    Friend Sub Initialize_Lumi_XML_Names(ByRef Names() As String, ByVal Sprache As String)
        ReDim Names(12)
        Names(0) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Datum", Sprache)
        Names(1) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Zeit", Sprache)
        Names(2) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Name", Sprache)
        Names(3) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Grenze_1", Sprache)
        Names(4) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Grenze_2", Sprache)
        Names(5) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Messzeit_Ort", Sprache)
        Names(6) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Ort_Reihe", Sprache)
        Names(7) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Zähler ", Sprache)
        Names(8) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Wert", Sprache)
        Names(9) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Einheit", Sprache)
        Names(10) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "SendTo", Sprache)
        Names(11) = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Anwender", Sprache)
        Names(12) = MyParent._lang.GetLangVal(My.Resources.General, "Computer", Sprache)
    End Sub

#End Region

End Class
