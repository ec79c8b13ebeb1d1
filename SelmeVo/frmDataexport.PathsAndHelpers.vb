Imports System.IO
Imports System.Globalization
Imports System.Drawing.Printing
Imports Microsoft.Win32

Partial Friend Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

#Region "Pfade und Eigenschaften"

    ''' <summary>Datenordner des Programms (Einstellungen, Sprache, Logs, Originale, Exporte).</summary>
    Friend Shared ReadOnly Property Data_Path As String
        Get
            ' The path is built with a backslash. CheckSecurity swaps it for the platform's
            ' separator before looking up the drive.
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\SelmeVo"
        End Get
    End Property

    Friend Property Export_Data_Path As String
        Get
            Return ExportDataPfad
        End Get
        Set(value As String)
            ExportDataPfad = value
        End Set
    End Property

    Friend Property Statistik_Open_Path As String
        Get
            Return StatistikOpenPfad
        End Get
        Set(value As String)
            StatistikOpenPfad = value
        End Set
    End Property

    Friend Property Statistik_Save_Path As String
        Get
            Return StatistikSavePfad
        End Get
        Set(value As String)
            StatistikSavePfad = value
        End Set
    End Property

    Friend Property Anzeige_Save_Path As String
        Get
            Return AnzeigeSavePfad
        End Get
        Set(value As String)
            AnzeigeSavePfad = value
        End Set
    End Property

    Friend Property Logo_Save_Path As String
        Get
            Return LogoPfad
        End Get
        Set(value As String)
            LogoPfad = value
        End Set
    End Property

    Friend Property Original_Save_Path As String
        Get
            Return OriginalSavePfad
        End Get
        Set(value As String)
            OriginalSavePfad = value
        End Set
    End Property

    Friend ReadOnly Property Spezial_PF3_Methoden_Path As String
        Get
            Return SpezialPF3MethodenPfad
        End Get
    End Property

    Friend ReadOnly Property Spezial_PF12P_Methoden_Path As String
        Get
            Return SpezialPF12PMethodenPfad
        End Get
    End Property

    ''' <summary>Sprache der Programmoberfläche.</summary>
    Friend ReadOnly Property Language As String
        Get
            Return Sprache
        End Get
    End Property

    Friend Property Present_Photometer As enumPhotometer
        Get
            Return PresentPhotometer
        End Get
        Set(value As enumPhotometer)
            PresentPhotometer = value
        End Set
    End Property

    ''' <summary>Das eingestellte Photometer; jede Zuweisung stellt Gerät und Menüs darauf ein.</summary>
    Friend Property Last_Photometer As enumPhotometer
        Get
            Return LastPhotometer
        End Get
        Set(value As enumPhotometer)
            LastPhotometer = value
            ' Every assignment, even of the same value, runs SetPhotometer. Code that only
            ' restores the field without reconfiguring assigns LastPhotometer directly.
            SetPhotometer()
        End Set
    End Property

    Friend Property Last_Com_Name As String
        Get
            Return LastComName
        End Get
        Set(value As String)
            LastComName = value
        End Set
    End Property

    ''' <summary>Vista und später (Windows NT 6+); andere Systeme gelten wie Vista.</summary>
    Friend ReadOnly Property Runs_On_Vista As Boolean
        Get
            ' Any platform other than Win32NT, for example Unix under Mono, counts as Vista or
            ' later. On NT, major version 6 or higher is required.
            Return Environment.OSVersion.Platform <> PlatformID.Win32NT OrElse Environment.OSVersion.Version.Major >= 6
        End Get
    End Property

    Friend ReadOnly Property Get_Date_String As String
        Get
            ' The date text uses Date_Format with the culture set in SetCulture, not the thread
            ' culture.
            Return Now.ToString(Date_Format, _MNDateCulture)
        End Get
    End Property

    Friend ReadOnly Property Get_Time_String As String
        Get
            Return Now.ToString(Time_Format, _MNDateCulture)
        End Get
    End Property

    ''' <summary>Eine Kopie der Probenorte zum Bearbeiten; erst die Zuweisung übernimmt sie.</summary>
    Friend Property Get_Sample_Place_Table As DataTable
        Get
            ' The getter returns a copy, so edits in the sample-place window do not touch
            ' dsProbenorte until the table is assigned back.
            Return dsProbenorte.Tables(0).Copy()
        End Get
        Set(value As DataTable)
            ' The data set's tables are cleared and the assigned table is added. dsProbenorte then
            ' always holds that table as its only one.
            dsProbenorte.Tables.Clear()
            dsProbenorte.Tables.Add(value)
        End Set
    End Property

    Friend ReadOnly Property Get_Special_PF3_Methods_Data_Set As DataSet
        Get
            ' Each read reloads the file and refreshes both the cached data set and its first
            ' table. The file stays decrypted until the caller calls EncryptIni.
            ds_PF3SpecialMethods = OpenMethodsDataSet(SpezialPF3MethodenPfad, True)
            dt_PF3SpecialMethods = ds_PF3SpecialMethods.Tables(0)
            Return ds_PF3SpecialMethods
        End Get
    End Property

    Friend ReadOnly Property Get_Special_PF12P_Methods_Data_Set As DataSet
        Get
            ds_PF12PSpecialMethods = OpenMethodsDataSet(SpezialPF12PMethodenPfad, False)
            dt_PF12PSpecialMethods = ds_PF12PSpecialMethods.Tables(0)
            Return ds_PF12PSpecialMethods
        End Get
    End Property

    ''' <summary>Methoden eines Kunden aus einer exportierten Methodendatei.</summary>
    Friend Function Get_Customer_Methods_Data_Set(ByVal FileName As String) As DataSet
        Dim ds As New DataSet("LeftTableSet") With {.Locale = CultureInfo.InvariantCulture}
        ' The XML counter is reset before each read. The result is Nothing when the read fails or
        ' yields no table, so callers must check for Nothing.
        _Writer.Reset_XML_Counter()
        If _Writer.DS_Read_XML(FileName, ds, Nothing) AndAlso ds.Tables.Count > 0 Then Return ds
        Return Nothing
    End Function

    ''' <summary>
    ''' Liest die Methodendatenbank des PF3 oder PF12+; fehlt sie, gibt es eine leere Tabelle mit den
    ''' Spalten, die das Method Center schreibt. Die Datei bleibt entschlüsselt, bis der Aufrufer sie mit
    ''' EncryptIni wieder verschlüsselt.
    ''' </summary>
    Private Function OpenMethodsDataSet(ByVal Pfad As String, ByVal IsPF3 As Boolean) As DataSet
        Dim ds As New DataSet("LeftTableSet") With {.Locale = CultureInfo.InvariantCulture}
        ' The file is decrypted in place before reading. If it was not encrypted, EncryptIni
        ' returns False and the file is read as it stands.
        If File.Exists(Pfad) Then
            EncryptIni(Pfad, False)
            _Writer.Reset_XML_Counter()
            If _Writer.DS_Read_XML(Pfad, ds, Nothing) AndAlso ds.Tables.Count > 0 Then Return ds
            ' When reading fails, a fresh data set replaces the partly filled one, so the empty
            ' table built below is its only table.
            ds = New DataSet("LeftTableSet") With {.Locale = CultureInfo.InvariantCulture}
        End If
        Dim dt As DataTable = ds.Tables.Add("LeftTable")
        Dim Spalten As String
        If IsPF3 Then
            Spalten = "METHOD_ID:I;METHOD_NUMBER:I;METHOD_NAME:S;BLOCK_TYPE:I;E0:F;FOLLOWING_TEST_NUMBER:I;IS_ACTIVE:B;IS_IN_DEVICE:B;IS_LOCALE:B;LED:I;MAXVAL:F;MINVAL:F;NEED_ZERO:B;NO_CALC_SWITCH:B;NO_ONE_TIME_ZERO:B;OFFSET_INDEX:I;REAKTION_TIME:I;SHOW_IN_MENUE:B;USE_20_80:B;DIGITS:I;UNIT_INDEX:I;X0:F;X1:F;X2:F;X3:F;X4:F;XLN:F;CREATED:S;CREATED_BY:S;DELETED:B"
        Else
            Spalten = "METHOD_ID:I;METHOD_NUMBER:I;METHOD_NAME:S;FORM:S;FILTER:I;MINVAL:F;MAXVAL:F;DIGITS:I;UNIT_INDEX:I;X0:F;X1:F;X2:F;X3:F;X4:F;XLN:F;CREATED:S;CREATED_BY:S;DELETED:B"
        End If
        For Each Spalte As String In Spalten.Split(";"c)
            Dim Teile() As String = Spalte.Split(":"c)
            Select Case Teile(1)
                Case "I" : dt.Columns.Add(Teile(0), GetType(Integer))
                Case "F" : dt.Columns.Add(Teile(0), GetType(Single))
                Case "B" : dt.Columns.Add(Teile(0), GetType(Boolean))
                Case Else : dt.Columns.Add(Teile(0), GetType(String))
            End Select
        Next
        Return ds
    End Function

    ''' <summary>Wellenlänge in nm: für das PF3 die der LED (1-3) des Blocks, für das PF12+ die des Filters.</summary>
    Friend Function GetPhotometerWavelength(ByVal Index As Integer, ByVal IsPF3 As Boolean) As String
        ' The wavelength comes from the communication object and is formatted with the invariant
        ' culture.
        Return _Com1.Get_Wavelength(Index, IsPF3).ToString(CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Fehler, Meldungen, Rechte"

    Private Sub WriteError(ByVal Caller As String, ByVal e As Exception)
        Try
            ' The message combines the form type name, the caller and the full exception text. An
            ' exception inside error handling is swallowed so that logging can never throw.
            WriteErrorM(My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & If(e Is Nothing, String.Empty, e.ToString), e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Sammelt alle Fehler des Programms im Fehlerlog und zeigt ihre Anzahl in der Statuszeile.</summary>
    Friend Sub WriteErrorM(ByVal Meldung As String, ByVal e As Exception)
        Try
            ' When there is no writer or saving fails, the message is shown in a critical message
            ' box, and the status-bar error counter is not updated.
            If _Writer Is Nothing OrElse Not _Writer.Save_Error(Meldung) Then
                Microsoft.VisualBasic.Interaction.MsgBox(Meldung, MsgBoxStyle.Critical, My.Resources.MyName)
                Return
            End If
            ' After a successful save, the status bar shows Error_Number in red.
            ToolStripStatusLabel10.Text = Error_Number.ToString(CultureInfo.InvariantCulture)
            ToolStripStatusLabel10.ForeColor = Color.Red
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>True, wenn der Anwender im Hochsicherheitsmodus keine Rechte hat; dann wird es ihm gesagt.</summary>
    Friend Function ShowNoRights() As Boolean
        ' Without high software security, or for an administrator, the user has rights and nothing
        ' is shown.
        If Not Is_Save OrElse _MNUser.Is_Administrator Then Return False
        My_Stop(_lang.GetLangVal(My.Resources.General, "NoRights"))
        Return True
    End Function

    Friend Function My_Question_YesNo(ByVal Meldung As String) As Integer
        ' The question sound plays before the top-most message box opens. The return value is the
        ' dialog result as an Integer.
        System.Media.SystemSounds.Question.Play()
        Using pTmp As New clsTopMostMessageBox
            pTmp.Set_My_Parent = Me
            Return pTmp.Show(Meldung,
                             String.Concat(My.Resources.MyName, " - ", _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxFrage)),
                             MessageBoxButtons.YesNo,
                             MessageBoxIcon.Question)
        End Using
    End Function

    ''' <summary>Kein Update vorhanden.</summary>
    Private Sub ShowNoBox()
        ' The pending MN_Message is hidden before the information box appears.
        MN_Message.Hide()
        My_Information(_lang.GetLangVal("frmUVIS", "NoNewVersion"))
    End Sub

    Friend Sub SetControlRed(ByVal Ctrl As Control, ByVal Meldung As String)
        ' This overload always plays the warning sound.
        SetControlRed(Ctrl, Meldung, True)
    End Sub

    ''' <summary>Markiert ein Eingabefeld, das fehlt oder falsch ist, setzt den Fokus darauf und meldet es.</summary>
    Friend Sub SetControlRed(ByVal Ctrl As Control, ByVal Meldung As String, ByVal WithSound As Boolean)
        Ctrl.BackColor = Color.Red
        Ctrl.Focus()
        If WithSound Then System.Media.SystemSounds.Exclamation.Play()
        ' An empty message only marks and focuses the control, without a warning box.
        If Meldung <> String.Empty Then My_Warnung(Meldung)
    End Sub

    ''' <summary>Nimmt die rote Markierung von SetControlRed zurück.</summary>
    Friend Sub SetControlWindow(ByVal Ctrl As Control)
        Ctrl.BackColor = SystemColors.Window
    End Sub

#End Region

#Region "Hilfsfunktionen"

    Friend Shared Sub DisposeObject(ByVal obj As Object)
        Try
            ' Objects that do not implement IDisposable, including Nothing, are ignored, and
            ' errors from Dispose are swallowed.
            Dim d As IDisposable = TryCast(obj, IDisposable)
            If d IsNot Nothing Then d.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>SHA-256 eines Textes als Hexadezimalzahl; Signatur der Originale, Methoden und Einstellungen.</summary>
    Friend Function CreateHash(ByVal Inhalt As String) As String
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            ' The text is hashed as UTF-8. BitConverter produces pairs such as "0A-1F", and
            ' removing the dashes leaves 64 uppercase hex digits.
            Dim hash() As Byte = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Inhalt))
            Return BitConverter.ToString(hash).Replace("-", String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Verschlüsselt (Encrypt = True) oder entschlüsselt eine Einstellungsdatei an Ort und Stelle. Die
    ''' verschlüsselte Datei trägt hinter dem Text und dem Abschluss ChrW(1) x 3 (wie die Methodendateien, so
    ''' liest clsEncryptor.Decrypt sie auch direkt) dessen Hash. Beim Entschlüsseln gibt eine Datei ohne
    ''' gültigen Hash False und bleibt, wie sie ist.
    ''' </summary>
    Friend Function EncryptIni(ByVal Pfad As String, ByVal Encrypt As Boolean) As Boolean
        ' The marker is three ChrW(1) characters. LastIndexOf finds the last one, so everything
        ' after it is taken as the hash.
        Const Trenner As String = ChrW(1) & ChrW(1) & ChrW(1)
        Try
            If Not File.Exists(Pfad) Then Return False
            Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
            Dim Inhalt As String = _Writer.ReadText(Pfad, FileMode.Open, Enc)
            Dim Pos As Integer = Inhalt.LastIndexOf(Trenner, StringComparison.Ordinal)
            If Encrypt Then
                ' A file that already contains the marker counts as encrypted and is left as it
                ' is, so encrypting twice is harmless.
                If Pos > -1 Then Return True
                _Encryptor.Set_Data = Inhalt
                _Encryptor.Encrypt()
                Inhalt = _Encryptor.Get_Data
                ' The hash is taken over the encrypted text, so decrypting can check it before it
                ' decrypts.
                Return _Writer.SaveText(Inhalt & Trenner & CreateHash(Inhalt), Pfad, FileMode.Create, Enc)
            End If
            ' A file without the marker is treated as plain text. It is not changed and the call
            ' returns False, which LoadProbenOrtPfad uses to decide whether to encrypt again
            ' afterwards.
            If Pos < 0 Then Return False
            Dim Daten As String = Inhalt.Substring(0, Pos)
            ' A hash that does not match the text before the marker leaves the file untouched and
            ' returns False.
            If CreateHash(Daten) <> Inhalt.Substring(Pos + Trenner.Length) Then Return False
            _Encryptor.Set_Data = Daten
            _Encryptor.Decrypt()
            Return _Writer.SaveText(_Encryptor.Get_Data, Pfad, FileMode.Create, Enc)
        Catch ex As Exception
            WriteError("Function EncryptIni, Pfad = " & Pfad, ex)
        End Try
        Return False
    End Function

    ''' <summary>Datum (0) im Datumsformat und Name der Kultur (1) für die Originaldateien.</summary>
    Friend Function GetCreationDate(ByVal WithTime As Boolean, ByVal Invariant As Boolean) As String()
        ' The culture name is chosen by Invariant, but the date text itself always uses
        ' _MNDateCulture via Get_Date_String.
        Dim Kultur As CultureInfo = If(Invariant, CultureInfo.InvariantCulture, _MNDateCulture)
        Dim Datum As String = Get_Date_String
        If WithTime Then Datum &= " " & Get_Time_String
        Return New String() {Datum, Kultur.Name}
    End Function

    ''' <summary>Tabellen- und Blattnamen: höchstens 31 Zeichen, ohne Zeichen, die Excel oder XML nicht erlauben.</summary>
    Friend Function CheckTabname(ByVal Name As String) As String
        ' Any character other than a letter, a digit, underscore, hyphen or dot becomes an
        ' underscore. A name that then starts with something other than a letter or underscore, or
        ' is empty, gets "A_" in front. The result is cut to 31 characters. Example: " 1 Mess/Wert
        ' " becomes "1_Mess_Wert" and then "A_1_Mess_Wert".
        Dim sb As New System.Text.StringBuilder(Name.Trim)
        For i As Integer = 0 To sb.Length - 1
            If Not Char.IsLetterOrDigit(sb(i)) AndAlso sb(i) <> "_"c AndAlso sb(i) <> "-"c AndAlso sb(i) <> "."c Then sb(i) = "_"c
        Next
        If sb.Length = 0 OrElse Not (Char.IsLetter(sb(0)) OrElse sb(0) = "_"c) Then sb.Insert(0, "A_")
        If sb.Length > 31 Then sb.Length = 31
        Return sb.ToString
    End Function

    ''' <summary>Erste zu sendende Zeile (Spalte 10) in Exportreihenfolge, -99 wenn keine.</summary>
    Friend Function GetFirstTrue(ByVal IstInverse As Boolean, ByVal dgv As DataGridView) As Integer
        For i As Integer = 0 To dgv.Rows.Count - 1
            ' With IstInverse the loop runs from the last row to the first, so the match returned
            ' is the last flagged row in the grid.
            Dim r As Integer = If(IstInverse, dgv.Rows.Count - 1 - i, i)
            ' Cells that are Nothing or DBNull are skipped before CBool, so empty rows do not
            ' throw.
            If dgv.Rows(r).Cells(10).Value IsNot Nothing AndAlso Not IsDBNull(dgv.Rows(r).Cells(10).Value) AndAlso CBool(dgv.Rows(r).Cells(10).Value) Then Return r
        Next
        Return -99
    End Function

    ''' <summary>Spaltenbuchstaben einer Tabellenkalkulation: 0 = A, 25 = Z, 26 = AA.</summary>
    Friend Shared Function GetCellString(ByVal Index As Integer) As String
        Dim s As String = String.Empty
        ' The index is shifted to base 1, and each pass takes one base-26 digit from the right.
        ' Example: 27 becomes 28, giving "B" and then 1, then "A", so the result is "AB".
        Index += 1
        Do While Index > 0
            s = Chr(65 + (Index - 1) Mod 26) & s
            Index = (Index - 1) \ 26
        Loop
        Return s
    End Function

    ''' <summary>Zahlenformat mit der Anzahl Nachkommastellen, z. B. 2 gibt "0.00".</summary>
    Friend Shared Function GetDecimalFormat(ByVal Digits As Object) As String
        ' Val reads the leading number from any input, so text or zero gives "0". For example, "3"
        ' gives "0.000". A negative count also gives "0".
        Dim n As Integer = CInt(Val(Digits))
        If n <= 0 Then Return "0"
        Return "0." & New String("0"c, n)
    End Function

    Friend Function GetFormatDigits() As Integer
        Return Table_Digits
    End Function

    Friend Function GetEXCELExtension() As String
        If Save_Classic_Excel_Format Then Return My.Resources.ExtXLS
        Return My.Resources.ExtXLSX
    End Function

    ''' <summary>Eine vorhandene Datei wird vor dem Überschreiben mit Zeitstempel beiseitegelegt.</summary>
    Friend Sub MoveFile(ByVal FileName As String)
        Try
            If Not File.Exists(FileName) Then Return
            ' The timestamp goes before the extension. Example: data.csv becomes
            ' data_20240131_154500.csv, built from the current time. A second move in the same
            ' second would collide with the first.
            Dim Ziel As String = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName) & "_" & Format(Now, "yyyyMMdd_HHmmss") & Path.GetExtension(FileName))
            File.Move(FileName, Ziel)
        Catch ex As Exception
            WriteError("Sub MoveFile, FileName = " & FileName, ex)
        End Try
    End Sub

    Friend Sub FinalReleaseAnyComObject(ByVal obj As Object)
        Try
            ' Only real COM objects are released. All references are released at once, and errors
            ' are ignored.
            If obj IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(obj) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(obj)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Zeichnet ein Bild auf die Breite des Rechtecks, Höhe im Seitenverhältnis des Bildes.</summary>
    Friend Sub ScaleImage(ByVal grfx As Graphics, ByVal img As Image, ByVal rect As Rectangle)
        Try
            If img Is Nothing Then Return
            ' The height is width × image height ÷ image width. Example: a 400-pixel-wide
            ' rectangle and a 200×100 image give a height of 200. The rectangle's own height is
            ' not used.
            grfx.DrawImage(img, rect.X, rect.Y, rect.Width, CSng(rect.Width * img.Height / img.Width))
        Catch ex As Exception
            WriteError("Sub ScaleImage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Versionsvergleich: True, wenn NeueVersion höher ist. Versionen wie clsDataProductVersion sie schreibt,
    ''' "V a.b.c" oder "V a.b.c-rcN" (das "V " darf fehlen); N zählt als vierte Stelle.
    ''' </summary>
    Private Function IstNeuer(ByVal NeueVersion As String, ByVal AlteVersion As String) As Boolean
        Dim Neu As Version = Nothing, Alt As Version = Nothing
        NeueVersion = NeueVersion.Replace("V ", "").Replace("-rc", ".")
        AlteVersion = AlteVersion.Replace("V ", "").Replace("-rc", ".")
        If Not Version.TryParse(NeueVersion.Trim, Neu) OrElse Not Version.TryParse(AlteVersion.Trim, Alt) Then Return False
        Return Neu > Alt
    End Function

    Friend Function Is_Internet_Connected(ByRef Status As String) As Boolean
        ' Only whether some network adapter is available is checked, not whether a given host can
        ' be reached.
        Dim Verbunden As Boolean = My.Computer.Network.IsAvailable
        Status = If(Verbunden, "network available", "no network")
        Return Verbunden
    End Function

    ''' <summary>Index des offenen Kindfensters mit diesem Namen, -99 wenn keines offen ist.</summary>
    Friend Function CheckOpenWindow(ByVal FormName As String) As Integer
        For i As Integer = 0 To Me.MdiChildren.Length - 1
            ' Only windows whose Name matches and which are not disposed count. The index refers
            ' to the current MdiChildren array.
            If Me.MdiChildren(i).Name = FormName AndAlso Not Me.MdiChildren(i).IsDisposed Then Return i
        Next
        Return -99
    End Function

    ''' <summary>Kürzt ein Log über 1 MB: der alte Inhalt geht in die Datei mit der Endung .old.</summary>
    Private Sub CheckLogFileLength(ByVal Pfad As String)
        Try
            ' Above 1,000,000 bytes, the log is copied over any earlier .old file and then
            ' deleted, so only one older generation is kept.
            If File.Exists(Pfad) AndAlso New FileInfo(Pfad).Length > 1000000 Then
                File.Copy(Pfad, Pfad & My.Resources.Old, True)
                File.Delete(Pfad)
            End If
        Catch ex As Exception
            WriteError("Sub CheckLogFileLength, Pfad = " & Pfad, ex)
        End Try
    End Sub

    Private Sub CheckPrinter()
        ' HasPrinter is set from the installed printers. When there are none, this is also written
        ' to the log.
        HasPrinter = PrinterSettings.InstalledPrinters.Count > 0
        If Not HasPrinter Then _Writer.Save_Message = "   - no printer installed"
    End Sub

    ''' <summary>
    ''' Anmeldung und Administratorrechte des Anwenders; ob der Datenordner auf NTFS liegt. Der
    ''' Sicherheitsmodus kommt ins Log, Anwender und System ins Umgebungslog (LOG-Dateien, Knopf PC).
    ''' </summary>
    Private Sub CheckSecurity()
        Try
            ' If this block fails, the error is logged, and the NTFS check below still runs.
            _MNUser.Is_Authenticated = Security.Principal.WindowsIdentity.GetCurrent().IsAuthenticated
            Using sec As New clsWindowsSecurity()
                sec.Set_My_Parent = Me
                _MNUser.Is_Administrator = sec.Is_Run_As_Admin()
            End Using
        Catch ex As Exception
            WriteError("Sub CheckSecurity", ex)
        End Try
        Try
            ' The backslashes in Data_Path are converted so the root can be found on Unix too. Any
            ' failure, such as a missing drive, gives IsNTFS = False.
            IsNTFS = New DriveInfo(Path.GetPathRoot(Path.GetFullPath(Data_Path.Replace("\", Path.DirectorySeparatorChar)))).DriveFormat.ToUpperInvariant = "NTFS"
        Catch ex As Exception
            IsNTFS = False
        End Try
        _Writer.Save_Message = "   - NTFS = " & IsNTFS.ToString & ", software security = " & Is_Save.ToString
        With _MNUser
            ' FileMode.Create overwrites the environment log each time, so it only describes the
            ' current start.
            _Writer.SaveText("Program : " & _Version.ProductVersion & ", runtime " & Environment.Version.ToString & vbNewLine &
                             "OS : " & .Os & vbNewLine & "User : " & .Domain_Name & "\" & .User_Name & vbNewLine &
                             "Computer : " & .Computer_Name & ", processors : " & .Processor_Count.ToString(CultureInfo.InvariantCulture) & vbNewLine &
                             "Working set : " & .Working_Set.ToString(CultureInfo.InvariantCulture) & vbNewLine &
                             "Current directory : " & .Current_Directory & vbNewLine & "System directory : " & .System_Directory & vbNewLine &
                             "Data path : " & Data_Path & ", NTFS = " & IsNTFS.ToString & vbNewLine &
                             "Interactive : " & .UserInteractive.ToString & ", authenticated : " & .Is_Authenticated.ToString & ", administrator : " & .Is_Administrator.ToString & vbNewLine,
                             _Writer.Environment_Log_Path, FileMode.Create, Nothing)
        End With
    End Sub

    Private Sub SetCulture()
        ' CI is always the invariant culture, used for reading data. Dates are shown in the
        ' culture named by MN_Culture_String.
        CI = CultureInfo.InvariantCulture
        _MNDateCulture = New CultureInfo(MN_Culture_String)
    End Sub

    ''' <summary>Während eines Protokolldrucks gilt die Protokollsprache des Briefkopfes.</summary>
    Friend Sub SetProtocolLanguage()
        ' Until SetFormLanguage is called, every text lookup uses the letterhead's language.
        _lang.Sprache = _Customer.Language
    End Sub

    Friend Sub SetFormLanguage()
        _lang.Sprache = Sprache
    End Sub

#End Region

#Region "GUID, Probenorte, LIMS"

    ''' <summary>Trägt eine neue GUID für ein Dokument ins GUID-Register ein und gibt sie zurück.</summary>
    Friend Function WriteGUID(ByVal Name As String, ByVal Info As String) As String
        ' The GUID is created before the Try, so it is returned even if registering it fails.
        Dim NewGUID As String = _Encryptor.New_GUID
        Try
            ' The register is opened on first use. If opening fails, dt_GUID stays Nothing, and
            ' the lines below throw into the Catch.
            If dt_GUID Is Nothing Then OpenGUIDDB()
            Dim dr As DataRow = dt_GUID.NewRow()
            ' The counter is the row count plus one, so the entries are numbered 1, 2, 3… in
            ' insertion order.
            dr(0) = dt_GUID.Rows.Count + 1
            dr(1) = Name
            dr(2) = Info
            dr(3) = Get_Date_String
            dr(4) = Get_Time_String
            dr(5) = _MNUser.User_Name
            dr(6) = NewGUID
            dt_GUID.Rows.Add(dr)
            ' The whole register, including its schema, is rewritten after every new entry.
            dsGUID.WriteXml(GUIDPfad, XmlWriteMode.WriteSchema)
            Last_Guid = NewGUID
        Catch ex As Exception
            WriteError("Function WriteGUID, Name = " & Name, ex)
        End Try
        Return NewGUID
    End Function

    Friend Sub MakeGUIDFile()
        Try
            Using ds As New DataSet("GUIDS") With {.Locale = CultureInfo.InvariantCulture}
                Dim dt As DataTable = ds.Tables.Add("GUID")
                dt.Columns.Add("Counter", GetType(Integer))
                dt.Columns.Add("Name", GetType(String))
                dt.Columns.Add("Info", GetType(String))
                dt.Columns.Add("Date", GetType(String))
                dt.Columns.Add("Time", GetType(String))
                dt.Columns.Add("User", GetType(String))
                dt.Columns.Add("GUID", GetType(String))
                ' An empty register with its schema is written over GUIDPfad.
                ds.WriteXml(GUIDPfad, XmlWriteMode.WriteSchema)
            End Using
        Catch ex As Exception
            WriteError("Sub MakeGUIDFile", ex)
        End Try
    End Sub

    Friend Sub OpenGUIDDB()
        Try
            ' Rows and tables are cleared first, so ReadXml does not merge into tables already
            ' loaded.
            dsGUID.Clear()
            dsGUID.Tables.Clear()
            dsGUID.ReadXml(GUIDPfad, XmlReadMode.ReadSchema)
            dt_GUID = dsGUID.Tables(0)
        Catch ex As Exception
            ' Eine unlesbare Datei wird einmal neu angelegt.
            WriteError("Sub OpenGUIDDB", ex)
            ' The file is recreated and read again only when the counter goes from 0 to 1. A file
            ' that still fails afterwards therefore does not cause another recursive call.
            OpenGUIDCounter += 1
            If OpenGUIDCounter = 1 Then
                MakeGUIDFile()
                OpenGUIDDB()
            End If
        End Try
    End Sub

    ''' <summary>Legt die Probenorte 1 bis 99 ohne Namen an.</summary>
    Private Sub MakeProbenOrtPfad()
        Try
            dsProbenorte.Tables.Clear()
            Dim dt As DataTable = dsProbenorte.Tables.Add("SamplePlaces")
            dt.Columns.Add("Index", GetType(Integer))
            dt.Columns.Add("Number", GetType(Integer))
            dt.Columns.Add("SamplePlace", GetType(String))
            For i As Integer = 1 To 99
                ' Index runs from 0 to 98 and Number from 1 to 99, and every name is empty.
                dt.Rows.Add(i - 1, i, String.Empty)
            Next
            dsProbenorte.WriteXml(ProbenOrtPfad, XmlWriteMode.WriteSchema)
            ' The file is written as plain XML and then encrypted in place.
            EncryptIni(ProbenOrtPfad, True)
        Catch ex As Exception
            WriteError("Sub MakeProbenOrtPfad", ex)
        End Try
    End Sub

    Private Sub LoadProbenOrtPfad()
        Try
            ' The result records whether the file really was encrypted, and only then is it
            ' encrypted again after reading.
            Dim OK As Boolean = EncryptIni(ProbenOrtPfad, False)
            dsProbenorte.Tables.Clear()
            dsProbenorte.ReadXml(ProbenOrtPfad, XmlReadMode.ReadSchema)
            If OK Then EncryptIni(ProbenOrtPfad, True)
        Catch ex As Exception
            WriteError("Sub LoadProbenOrtPfad", ex)
            ' An unreadable file is replaced by the default 99 empty sample places.
            MakeProbenOrtPfad()
        End Try
    End Sub

    ''' <summary>Liest ini\lims.xml, die SaveLIMSSettings schreibt; ohne Datei gelten die Vorgaben von clsLIMS_Set.</summary>
    Private Sub ReadLIMSSettings()
        Dim AddFile As String = Application.StartupPath & "\ini\lims.xml"
        If Not File.Exists(AddFile) Then Return
        Try
            EncryptIni(AddFile, False)
            Using ds As New DataSet() With {.Locale = CI}
                ds.ReadXml(AddFile, XmlReadMode.ReadSchema)
                ' The file is encrypted again right after reading, before the rows are
                ' interpreted.
                EncryptIni(AddFile, True)
                Dim dr As DataRow = ds.Tables("LIMS_SETTINGS").Rows(0)
                With _LIMS
                    ' The values are read by column position, and columns 7 and 9 are not used. A
                    ' missing row or a failed conversion ends in the Catch, and the fields already
                    ' assigned keep their new values.
                    .Type = CInt(dr.Item(0))
                    .StartChar = CInt(dr.Item(1))
                    .SepChar = CInt(dr.Item(2))
                    .EndChar = CInt(dr.Item(3))
                    .LineEnd = CInt(dr.Item(4))
                    .CheckSum = CBool(dr.Item(5))
                    .CheckSumPos = CInt(dr.Item(6))
                    .Server = dr.Item(8).ToString
                    .FilePath = dr.Item(10).ToString
                    .FileName = dr.Item(11).ToString
                    .COMPort = CInt(dr.Item(12))
                    .Baud = CInt(dr.Item(13))
                    .DBits = CInt(dr.Item(14))
                    .SBits = CInt(dr.Item(15))
                    .Parity = CInt(dr.Item(16))
                    .HandShake = CInt(dr.Item(17))
                    .EnableDTR = CBool(dr.Item(18))
                    .EnableRTS = CBool(dr.Item(19))
                    .IsBidirectional = CBool(dr.Item(20))
                    .AdditionalFields = CInt(dr.Item(21))
                    .TCP_Port = CInt(dr.Item(22))
                    .AddCounter = CBool(dr.Item(23))
                    .FieldCount = CInt(dr.Item(24))
                    .AllowZeroFields = CBool(dr.Item(25))
                    Dim dt2 As DataTable = ds.Tables("SEND_STANDARD_FIELD")
                    For i As Integer = 0 To dt2.Rows.Count - 1
                        ' The StandardFields arrays must be at least as long as the
                        ' SEND_STANDARD_FIELD table has rows.
                        .StandardFields(i) = CBool(dt2.Rows(i).Item(0))
                        .StandardFieldSize(i) = CInt(dt2.Rows(i).Item(1))
                        .StandardFieldPosition(i) = CInt(dt2.Rows(i).Item(2))
                    Next
                    If .AdditionalFields > 0 AndAlso ds.Tables.Contains("ADD_FIELD_NAMES") Then
                        Dim dt3 As DataTable = ds.Tables("ADD_FIELD_NAMES")
                        ' The additional-field arrays are resized to the number of rows in the
                        ' file, but only when AdditionalFields is above 0 and the table exists.
                        ReDim .AdditionalFieldNames(dt3.Rows.Count - 1)
                        ReDim .AdditionalFieldSize(dt3.Rows.Count - 1)
                        ReDim .AdditionalFieldPosition(dt3.Rows.Count - 1)
                        For i As Integer = 0 To dt3.Rows.Count - 1
                            .AdditionalFieldNames(i) = dt3.Rows(i).Item(0).ToString
                            .AdditionalFieldSize(i) = CInt(dt3.Rows(i).Item(1))
                            .AdditionalFieldPosition(i) = CInt(dt3.Rows(i).Item(2))
                        Next
                    End If
                End With
            End Using
        Catch ex As Exception
            WriteError("Sub ReadLIMSSettings", ex)
        End Try
    End Sub

#End Region

#Region "Messen, Originale, Drucken"

    ''' <summary>
    ''' Sucht das Photometer des Modells (NotInitialized: das eingestellte) über das Einstellungsfenster.
    ''' PF3 und PF12+ antworten auf dieselbe Abfrage, darum wird für eines von beiden auch das andere
    ''' gesucht. Ohne Fund bleibt das eingestellte Modell.
    ''' </summary>
    Friend Sub LookForPhotometer(ByVal Caller As String, ByVal Photometer As enumPhotometer, ByVal Sender As Object)
        ' The configured model is saved so it can be restored if no device answers.
        Dim Eingestellt As enumPhotometer = Last_Photometer
        Try
            _Writer.Save_Message = "   - " & Caller & " looks for the photometer"
            ' The field is set directly, so no setter logic runs. It stays NotInitialized unless
            ' the search sets it.
            PresentPhotometer = enumPhotometer.NotInitialized
            If Photometer = enumPhotometer.NotInitialized Then Photometer = Eingestellt
            ' The settings window is opened first, because ZeigeEinstellungen is called on it at
            ' the end.
            OpenEinstellungen()
            CreateNewCom()
            Dim Modelle As New List(Of enumPhotometer) From {Photometer}
            ' Example: a search for PF3 tries PF3 and then PF12P. The loop stops at the first
            ' model for which FindPhotometer returns 0 or more.
            If Photometer = enumPhotometer.PF3 Then Modelle.Add(enumPhotometer.PF12P)
            If Photometer = enumPhotometer.PF12P Then Modelle.Add(enumPhotometer.PF3)
            For Each Modell As enumPhotometer In Modelle
                If _Com1.FindPhotometer(Modell) > -1 Then Exit For
            Next
            ' Status is taken from the connection state after the search.
            _Com1.Status = _Com1.Is_Connected
            If _Com1.Is_Connected Then
                ToolStripStatusLabel1.Text = _Photometer.Text
                ToolStripStatusLabel5.Text = LastComName
            Else
                ' Assigning through the property also runs SetPhotometer, so device and menus
                ' return to the configured model.
                Last_Photometer = Eingestellt
            End If
            ' The settings window shows what the search left, so its OK keeps the port found.
            _EinstellungenFenster.ZeigeEinstellungen()
        Catch ex As Exception
            WriteError("Sub LookForPhotometer, Caller = " & Caller, ex)
        End Try
    End Sub

    ''' <summary>Speichert Daten des Photometers als verschlüsseltes Original (netCDF) unter Original_Save_Path.</summary>
    Friend Sub SaveOriginal(ByVal Daten As String, ByVal Typ As enumOriginalType)
        Try
            With _OriginalWriter
                ' The type is set before the data, in the same order OpenOriginal uses before it
                ' assigns the path.
                .Original_Type = Typ
                .SetOriginalString = Daten
            End With
            ' The status bar shows the length of the data in characters.
            ToolStripStatusLabel4.Text = Daten.Length.ToString(CultureInfo.InvariantCulture) & " Byte"
        Catch ex As Exception
            WriteError("Sub SaveOriginal, Typ = " & Typ.ToString, ex)
        End Try
    End Sub

    ''' <summary>Für die Dauer einer Messung sind Menü und Werkzeugleiste gesperrt.</summary>
    Friend Sub StartMeasurement()
        ' Break is reset so that a stop from an earlier measurement does not cancel this one.
        Break = False
        Application.UseWaitCursor = True
        MenuStrip1.Enabled = False
        ToolStrip1.Enabled = False
    End Sub

    Friend Sub EndMeasurement()
        Application.UseWaitCursor = False
        MenuStrip1.Enabled = True
        ToolStrip1.Enabled = True
    End Sub

    ''' <summary>Bricht die laufende Messung des Hauptfensters ab.</summary>
    Friend Shared Sub StopMeasurement()
        ' The shared method reaches the default instance of the main window through My.Forms, so
        ' child windows can stop a measurement without holding a reference.
        Dim Haupt As frmDataexport = My.Forms.frmDataexport
        Haupt.Break = True
        Haupt.EndMeasurement()
    End Sub

    ''' <summary>Briefkopf einer Druckseite mit GUID-Eintrag; gibt X (0) und Y (1) für den Text darunter zurück.</summary>
    Friend Function PreparePrintA(ByRef Doc As PrintDocument, ByRef e As PrintPageEventArgs, ByVal GUIDName As String, ByVal GUIDInfo As String, ByVal Page As Integer, ByVal Pages As Integer, ByVal Titel As String, ByVal DoPrint As Boolean) As Double()
        ' This overload registers a GUID even when the name is empty, and it always prints without
        ' the Lumi layout.
        Return PreparePage(Doc, e, WriteGUID(GUIDName, GUIDInfo), Page, Pages, Titel, DoPrint, False)
    End Function

    ''' <summary>Briefkopf einer Druckseite; eine GUID wird nur eingetragen, wenn GUIDName nicht leer ist.</summary>
    Friend Function PreparePrintA(ByRef Doc As PrintDocument, ByRef e As PrintPageEventArgs, ByVal GUIDName As String, ByVal Page As Integer, ByVal Pages As Integer, ByVal Titel As String, ByVal DoPrint As Boolean, ByVal IsLumi As Boolean) As Double()
        Dim GUID As String = String.Empty
        If GUIDName <> String.Empty Then GUID = WriteGUID(GUIDName, String.Empty)
        Return PreparePage(Doc, e, GUID, Page, Pages, Titel, DoPrint, IsLumi)
    End Function

    Private Function PreparePage(ByRef Doc As PrintDocument, ByRef e As PrintPageEventArgs, ByVal GUID As String, ByVal Page As Integer, ByVal Pages As Integer, ByVal Titel As String, ByVal DoPrint As Boolean, ByVal IsLumi As Boolean) As Double()
        ' The helper's page settings are set before PreparePage. After drawing, its last X and Y
        ' positions are returned as element 0 and element 1.
        Using Druck As New clsDruckdokument With {.Page = Page, .Pages = Pages, .DoPrint = DoPrint, .Is_Lumi = IsLumi}
            Druck.Set_My_Parent = Me
            Druck.PreparePage(Doc, e, GUID, Titel)
            Return New Double() {Druck.Last_X_Position, Druck.Last_Y_Position}
        End Using
    End Function

#End Region

#Region "Systemereignisse, Schließen"

    Private Sub PowerModeChanged(ByVal sender As Object, ByVal e As PowerModeChangedEventArgs)
        ' The indicator is visible only while the mode is StatusChange. A resume or suspend hides
        ' it.
        ToolStripStatusLabel7.Visible = e.Mode = PowerModes.StatusChange
        _Writer.Save_Message = "   - power mode changed: " & e.Mode.ToString
    End Sub

    Private Sub SessionEnded(ByVal sender As Object, ByVal e As SessionEndedEventArgs)
        _Writer.Save_Message = "   - session ended: " & e.Reason.ToString
        ' Settings are saved as soon as the Windows session ends.
        SaveSettings()
    End Sub

    Private Sub SessionSwitch(ByVal sender As Object, ByVal e As SessionSwitchEventArgs)
        _Writer.Save_Message = "   - session switch: " & e.Reason.ToString
    End Sub

    Private Sub frmDataexport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' SystemEvents are static, so their handlers are removed, otherwise they would keep
            ' the closed form referenced.
            RemoveHandler SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
            RemoveHandler SystemEvents.SessionEnded, AddressOf SessionEnded
            RemoveHandler SystemEvents.SessionSwitch, AddressOf SessionSwitch
            ' The timers stop before the child windows close, so no tick arrives while they are
            ' being torn down.
            Timer1.Enabled = False
            Timer3.Enabled = False
            For Each Kind As Form In Me.MdiChildren
                Kind.Close()
            Next
            ' After the children have closed, the port is disposed and the field is cleared.
            If _Com1 IsNot Nothing Then _Com1.Dispose()
            _Com1 = Nothing
            SaveSettings()
            _Writer.Save_Message = "   - program closed"
            ' The log is encrypted last, after the closing message has been written.
            _Writer.Encrypt_Log()
        Catch ex As Exception
            WriteError("Sub frmDataexport_FormClosing", ex)
        End Try
    End Sub

    Private Sub CleanUP()
        ' Each object passes through DisposeObject, so Nothing values and errors from Dispose do
        ' not interrupt the rest of the cleanup.
        DisposeObject(_Com1)
        DisposeObject(_OriginalWriter)
        DisposeObject(_lang)
        DisposeObject(MsgBox)
        DisposeObject(MyBackgroundImage)
        DisposeObject(dsGUID)
        DisposeObject(dsProbenorte)
        DisposeObject(ds_Adresse)
        DisposeObject(_Encryptor)
        DisposeObject(_Writer)
        _Com1 = Nothing
        _OriginalWriter = Nothing
    End Sub

    Private Sub frmDataexport_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        Me.Refresh()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ToolStripStatusLabel2.Text = Get_Time_String
        ToolStripStatusLabel3.Text = Get_Date_String
        ' The network indicator is refreshed with each tick.
        ToolStripStatusLabel17.Visible = My.Computer.Network.IsAvailable
    End Sub

    Private Sub mnBeenden_Click(sender As Object, e As EventArgs) Handles mnBeenden.Click, btnEnde.Click
        Me.Close()
    End Sub

#End Region

End Class
