' Loads, defaults and saves the export form's program settings as single-row DataSet XML files
' that carry their own schema. ReadSettings reads the Settings table from IniPfad, calling
' EncryptIni with False before the read and with True once the data is loaded. It falls back to
' ReadStandardSettings when the file is missing, is reported corrupt in high security mode, or
' cannot be read. SaveSettings writes the same fields back, writes the sample-place data set, and
' then calls SaveLIMSSettings to store the LIMS interface setup in ini\lims.xml. Reading also
' updates the menu enabled states and the security status label.
Imports System.IO
Imports System.Globalization
Imports System.Resources
Imports PF3TesteFramework2DLL

Partial Friend Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

    'Ab hier die Tabellen 

    Private Sub ReadStandardSettings()
        ' Sets most persisted fields to fixed defaults, and ReadSettings uses the same defaults
        ' for columns an older file lacks. Company, LetzterTest and BenutzterPortName are not
        ' touched here and keep their current values.
        Try
            Last_File_Name = String.Empty
            Last_File_Path = String.Empty
            ' The program language and the protocol language both start as English, and
            ' ReadSettings can set them separately.
            Sprache = "English"
            _Customer.Language = "English"
            Einheit = "mg/l"
            ' Is_Save False is normal security mode, which matches the hidden status label below
            ' and the log line at the end.
            Is_Save = False
            ToolStripStatusLabel18.Visible = False
            Use_GUID = False
            PrintFooter = 1

            ' The error and message counters restart at zero here, whereas ReadSettings restores
            ' them from the file.
            ResetErrorNumbers()

            ' Every folder sits below the program folder. For example, with StartupPath "C:\Tool"
            ' exports go to "C:\Tool\exports". The open and save folders share one path for
            ' originals and for methods, and both protocol folders use "\protocols".
            ExportDataPfad = System.Windows.Forms.Application.StartupPath & "\exports"
            OriginalOpenPfad = System.Windows.Forms.Application.StartupPath & "\originals"
            OriginalSavePfad = OriginalOpenPfad
            GraphicSavePfad = System.Windows.Forms.Application.StartupPath & "\graphics"
            StatistikSavePfad = System.Windows.Forms.Application.StartupPath & "\methods"
            StatistikOpenPfad = StatistikSavePfad
            AnzeigeSavePfad = System.Windows.Forms.Application.StartupPath & "\protocols"
            BerichtSavePfad = System.Windows.Forms.Application.StartupPath & "\protocols"

            DataBase_Name = "selmevo"
            Table_Name = "measurements"
            ' With StartupPath "C:\Tool" the data source becomes
            ' "C:\Tool\database\selmevo.accdb". ReadSettings builds the same string
            ' when the file has no Connection_String column.
            Connection_String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + System.Windows.Forms.Application.StartupPath.Trim + "\database\selmevo.accdb"

            Save_To_DB = False
            Connection_Type = 1
            UseAuthentication = True
            Open_Excel_OO = True

            ' The online menu is enabled without conditions here. ReadSettings instead takes its
            ' state from _Photometer.AllowOnlineMeasurement.
            Last_Photometer = enumPhotometer.D500
            mnOnline.Enabled = True
            mnProbeorte.Enabled = False

            Save_Classic_Excel_Format = True
            Change_Sample_Place = False
            LastComName = "COM1"

            ' A new office-application object replaces any earlier one, with every detect, use and
            ' start flag false. No office program counts as present until other code sets these
            ' flags.
            _OfficeApplications = New clsOfficeAppliactions()
            With _OfficeApplications
                .Has_ExcelOffice = False
                .HasLibreOffice = False
                .HasOpenOffice = False
                .UseOpenOffice = False
                .SaveOriginalExcelFormat = False
                .SaveOriginalOOFormat = False
                .StartExcelApplication = False
                .StartOOApplication = False
            End With

            ' Two log lines are written, and the second reports normal mode because Is_Save was
            ' just set to False.
            _Writer.Save_Message = "   - standard settings loaded"

            _Writer.Save_Message = "   - program runs in normal security mode"

        Catch ex As Exception
            ' An exception stops the defaults partway through, and fields assigned before it keep
            ' their new values.
            WriteError("Sub Read_Standard_settings", ex)
        End Try

    End Sub

    ''' <summary>
    ''' These counters are written to Present_Error_Number and Present_Message_Number by
    ''' SaveSettings. This method is Friend, so other code can zero them as well.
    ''' </summary>
    Friend Sub ResetErrorNumbers()
        Error_Number = 0
        Message_Number = 0
    End Sub

    Private Sub ReadSettings()
        ' With no settings file the defaults load silently and no dialog is shown.
        If Not File.Exists(IniPfad) Then
            ReadStandardSettings()
        Else
            Dim EncryptString As String
            Try
                ' EncryptIni is run on the file with False before the XML is parsed. A False
                ' result is treated as a corrupt file.
                Dim ResultatE As Boolean = EncryptIni(IniPfad, False)
                If Not ResultatE Then
                    _Writer.Save_Message = "   - corrupt ini file detected"
                    ' Is_Save still holds the value from earlier state here, because
                    ' Software_Security has not been read yet. In high security mode the file is
                    ' not read at all. Defaults load, which also turns Is_Save off, an error
                    ' dialog names the path, and the method returns.
                    If Is_Save Then
                        ReadStandardSettings()
                        _Writer.Save_Message = "   - security mode set to normal, contant system administrator"
                        EncryptString = _lang.GetLangVal(My.Resources.frmDataexport, "CorruptIniFile") & vbCrLf
                        EncryptString = EncryptString & _lang.GetLangVal(My.Resources.frmDataexport, "NotLoad") & vbCrLf
                        EncryptString = EncryptString & _lang.GetLangVal(My.Resources.frmDataexport, "StandardSettings") & vbCrLf
                        EncryptString = EncryptString & _lang.GetLangVal(My.Resources.frmDataexport, "Is_Save") & vbCrLf
                        EncryptString = EncryptString & "'" & IniPfad & "'"
                        MsgBox = New clsTopMostMessageBox
                        MsgBox.Show(EncryptString, _lang.GetLangVal(My.Resources.General, "MessageBox Fehler"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        ' In normal mode only a warning is shown, and execution goes on to try the
                        ' read. If the read then fails, the Catch loads the defaults.
                        EncryptString = _lang.GetLangVal(My.Resources.frmDataexport, "CorruptIniFile") & vbCrLf
                        EncryptString = EncryptString & _lang.GetLangVal(My.Resources.frmDataexport, "TryCorruptFile") & vbCrLf
                        EncryptString = EncryptString & "'" & IniPfad & "'"
                        MsgBox = New clsTopMostMessageBox
                        MsgBox.Show(EncryptString, _lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
                ' Lets the UI handle pending messages, such as a repaint after the dialog, before
                ' the blocking file read.
                System.Windows.Forms.Application.DoEvents()
                ' ReadSchema uses the inline schema that SaveSettings writes, so the columns come
                ' back typed. Only the first table and its first row are used. A file with no
                ' table or no row throws and lands in the Catch.
                Using ds As New DataSet() With {.Locale = CI}
                    ds.ReadXml(IniPfad, XmlReadMode.ReadSchema)
                    Using dt As DataTable = ds.Tables.Item(0)
                        Dim dr As DataRow = dt.Rows.Item(0)
                        ' EncryptIni is run with True as soon as the row is in memory, so the file
                        ' is processed back before any field is copied. This result overwrites
                        ' ResultatE and is not checked.
                        ResultatE = EncryptIni(IniPfad, True)
                        ' Company, LastTestNumber, the last file name and path, Language, Unit,
                        ' the two counters, Software_Security, SaveClassicExcelFormat and
                        ' Used_Port_Name are read without a Contains check. A missing column
                        ' throws, and the Catch then resets everything to defaults.
                        _MNUser.Company_Name = dr.Item("Company").ToString()

                        ' An empty company name is filled first from RegisteredOrganization and,
                        ' if that is also empty, from RegisteredOwner.
                        If _MNUser.Company_Name.Trim = String.Empty AndAlso Not _MNUser.RegisteredOrganization = String.Empty Then
                            _MNUser.Company_Name = _MNUser.RegisteredOrganization
                        End If
                        If _MNUser.Company_Name.Trim = String.Empty AndAlso Not _MNUser.RegisteredOwner = String.Empty Then
                            _MNUser.Company_Name = _MNUser.RegisteredOwner
                        End If
                        LetzterTest = dr.Item("LastTestNumber").ToString()
                        Last_File_Name = dr.Item("LastSavedFileName").ToString()
                        Last_File_Path = dr.Item("LastSavedFilePath").ToString()
                        Sprache = dr.Item("Language").ToString()
                        Einheit = dr.Item("Unit").ToString()
                        ' CInt on a DBNull cell throws, which also ends in the Catch.
                        Error_Number = CInt(dr.Item("Present_Error_Number"))
                        Message_Number = CInt(dr.Item("Present_Message_Number"))

                        ' Path columns have no Else branch, so a missing column keeps the field's
                        ' current value. On this branch that is whatever the field held before
                        ' ReadSettings ran, not necessarily a ReadStandardSettings default.
                        If dt.Columns.Contains("Original_Open_Path") Then OriginalOpenPfad = dr.Item("Original_Open_Path").ToString()
                        If dt.Columns.Contains("Original_Save_Path") Then OriginalSavePfad = dr.Item("Original_Save_Path").ToString()
                        If dt.Columns.Contains("Graphic_Save_Path") Then GraphicSavePfad = dr.Item("Graphic_Save_Path").ToString()
                        If dt.Columns.Contains("Statistik_Save_Path") Then StatistikSavePfad = dr.Item("Statistik_Save_Path").ToString()
                        If dt.Columns.Contains("Statistik_Open_Path") Then StatistikOpenPfad = dr.Item("Statistik_Open_Path").ToString()
                        If dt.Columns.Contains("Anzeige_Save_Path") Then AnzeigeSavePfad = dr.Item("Anzeige_Save_Path").ToString()
                        If dt.Columns.Contains("Bericht_Save_Path") Then BerichtSavePfad = dr.Item("Bericht_Save_Path").ToString()
                        If dt.Columns.Contains("Export_Data_Path") Then ExportDataPfad = dr.Item("Export_Data_Path").ToString()

                        ' SaveSettings stores the enum in an Int32 column, and it is cast back
                        ' here. The Else branches below repeat the ReadStandardSettings defaults
                        ' so older files load the same way.
                        If dt.Columns.Contains("Last_Photometer") Then
                            Last_Photometer = CType(CInt(dr.Item("Last_Photometer")), enumPhotometer)
                        Else
                            Last_Photometer = enumPhotometer.D500
                        End If 'Kompatibilität shter


                        ' The sample-place menu is enabled for any photometer whose numeric value
                        ' is not zero and that is not Lumi. The menu is never disabled here, so it
                        ' stays enabled if it already was.
                        If CInt(Last_Photometer) <> 0 AndAlso Not Last_Photometer = enumPhotometer.Lumi Then mnProbeorte.Enabled = True

                        ' The online menu follows the current _Photometer object, which must be
                        ' assigned before ReadSettings runs.
                        If _Photometer.AllowOnlineMeasurement Then mnOnline.Enabled = True Else mnOnline.Enabled = False

                        If dt.Columns.Contains("Last_ComName") Then
                            LastComName = dr.Item("Last_ComName").ToString.Trim()
                        Else
                            LastComName = "COM1"
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Print_Footer") Then
                            PrintFooter = CInt(dr.Item("Print_Footer"))
                        Else
                            PrintFooter = 1
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Change_Sample_Place") Then
                            Change_Sample_Place = CBool(dr.Item("Change_Sample_Place"))
                        Else
                            Change_Sample_Place = False
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Save_To_DB") Then
                            Save_To_DB = CBool(dr.Item("Save_To_DB"))
                        Else
                            Save_To_DB = False
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Database_Name") Then
                            DataBase_Name = dr.Item("Database_Name").ToString
                        Else
                            DataBase_Name = "selmevo"
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Table_Name") Then
                            Table_Name = dr.Item("Table_Name").ToString
                        Else
                            Table_Name = "measurements"
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Connection_String") Then
                            Connection_String = dr.Item("Connection_String").ToString.Trim
                        Else
                            Connection_String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + System.Windows.Forms.Application.StartupPath.Trim + "\database\selmevo.accdb"
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("ConnectionType") Then
                            Connection_Type = CInt(dr.Item("ConnectionType"))
                        Else
                            Connection_Type = 1
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("UseAuthentication") Then
                            UseAuthentication = CBool(dr.Item("UseAuthentication"))
                        Else
                            UseAuthentication = True
                        End If 'Kompatibilität shter

                        ' An empty graphics path becomes the program folder itself, ending in a
                        ' backslash, not the "\graphics" subfolder used as the default.
                        If GraphicSavePfad = String.Empty Then GraphicSavePfad = System.Windows.Forms.Application.StartupPath & "\"
                        ' The security mode comes from a required column and controls whether
                        ' ToolStripStatusLabel18 is shown.
                        Is_Save = CBool(dr.Item("Software_Security"))
                        If Is_Save Then ToolStripStatusLabel18.Visible = True Else ToolStripStatusLabel18.Visible = False

                        If dt.Columns.Contains("Protocol_Language") Then
                            _Customer.Language = dr.Item("Protocol_Language").ToString
                        Else
                            _Customer.Language = "English"
                        End If 'Kompatibilität shter

                        If dt.Columns.Contains("Use_GUID") Then
                            Use_GUID = CBool(dr.Item("Use_GUID"))
                        Else
                            Use_GUID = False
                        End If 'Kompatibilität shter


                        ' This column is required and has no fallback, unlike Open_Excel_OO below.
                        Save_Classic_Excel_Format = CBool(dr.Item("SaveClassicExcelFormat"))

                        If dt.Columns.Contains("Open_Excel_OO") Then
                            Open_Excel_OO = CBool(dr.Item("Open_Excel_OO"))
                        Else
                            Open_Excel_OO = True
                        End If 'Kompatibilität shter

                        BenutzterPortName = dr.Item("Used_Port_Name").ToString()

                        ' An empty original or graphics folder falls back to a default. The other
                        ' paths may stay empty.
                        If OriginalOpenPfad = String.Empty Then OriginalOpenPfad = System.Windows.Forms.Application.StartupPath & "\originals"

                        dr = Nothing
                    End Using
                End Using

                ' Only the program language gets a fallback after the read. Einheit and the other
                ' strings may stay empty.
                If Sprache = String.Empty Then Sprache = "English"

                ' Logs the mode that was just read from Software_Security.
                If Is_Save Then
                    _Writer.Save_Message = "   - program runs in high security mode"
                Else
                    _Writer.Save_Message = "   - program runs in normal security mode"
                End If

            Catch ex As Exception
                ' Any failure while reading is logged and shown. ReadStandardSettings then
                ' overwrites any values already taken from the partly read row.
                WriteError("Sub ReadSettings", ex)
                EncryptString = _lang.GetLangVal(My.Resources.frmDataexport, "CorruptFileFailed") & vbCrLf
                EncryptString = EncryptString & _lang.GetLangVal(My.Resources.frmDataexport, "StandardSettings")
                MsgBox = New clsTopMostMessageBox
                MsgBox.Show(EncryptString, _lang.GetLangVal(My.Resources.General, "MessageBox Fehler"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                ReadStandardSettings()
            End Try
        End If
    End Sub

    Private Sub SaveSettings()
        Try
            ' Nothing is written when the form is disposed or _LIMS is Nothing, not even the main
            ' settings file. The _LIMS check also guarantees SaveLIMSSettings a non-null object
            ' when called from here.
            If Me.IsDisposed Then Exit Sub
            If _LIMS Is Nothing Then Exit Sub

            Try
                ' The sample-place data set is written with its schema and then passed to
                ' EncryptIni with True, but only when it has at least one table. The Try has an
                ' empty Finally, so an exception still reaches the outer Catch and skips both the
                ' settings and the LIMS files.
                If dsProbenorte IsNot Nothing AndAlso dsProbenorte.Tables.Count > 0 Then dsProbenorte.WriteXml(ProbenOrtPfad, XmlWriteMode.WriteSchema) : EncryptIni(ProbenOrtPfad, True)

            Finally
            End Try
            Using ds As New DataSet() With {.Locale = CI}

                Using dt As New DataTable("Settings") With {.Locale = CI}
                    ' Column types come from resource strings passed to Type.GetType. The column
                    ' names must match the strings ReadSettings looks up. Operator and
                    ' Mail_Is_Allowed are written but never read back, and Mail_Is_Allowed gets no
                    ' value, so its cell stays DBNull.
                    dt.Columns.Add("Company", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Operator", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("LastTestNumber", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Language", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Protocol_Language", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Unit", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("LastSavedFileName", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("LastSavedFilePath", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Present_Error_Number", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Present_Message_Number", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Original_Open_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Original_Save_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Graphic_Save_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Statistik_Save_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Statistik_Open_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Anzeige_Save_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Bericht_Save_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Export_Data_Path", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Software_Security", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Mail_Is_Allowed", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Use_GUID", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Used_Port_Name", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Print_Footer", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Save_To_DB", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Database_Name", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Table_Name", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Connection_String", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("ConnectionType", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("UseAuthentication", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Last_Photometer", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Last_ComName", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Change_Sample_Place", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("SaveClassicExcelFormat", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Open_Excel_OO", Type.GetType(My.Resources.SysBool))

                    ' Exactly one row is built, which matches ReadSettings reading row 0 of table
                    ' 0.
                    Dim dr As DataRow = dt.NewRow()

                    dr.Item("Company") = _MNUser.Company_Name
                    dr.Item("Operator") = _MNUser.User_Name
                    dr.Item("LastTestNumber") = LetzterTest
                    dr.Item("LastSavedFileName") = Last_File_Name
                    dr.Item("LastSavedFilePath") = Last_File_Path
                    dr.Item("Present_Error_Number") = Error_Number
                    dr.Item("Present_Message_Number") = Message_Number
                    dr.Item("Language") = Sprache
                    dr.Item("Protocol_Language") = _Customer.Language
                    dr.Item("Unit") = Einheit
                    dr.Item("Original_Open_Path") = OriginalOpenPfad
                    dr.Item("Original_Save_Path") = OriginalSavePfad
                    dr.Item("Graphic_Save_Path") = GraphicSavePfad
                    dr.Item("Statistik_Save_Path") = StatistikSavePfad
                    dr.Item("Statistik_Open_Path") = StatistikOpenPfad
                    dr.Item("Anzeige_Save_Path") = AnzeigeSavePfad
                    dr.Item("Bericht_Save_Path") = BerichtSavePfad
                    dr.Item("Export_Data_Path") = ExportDataPfad
                    dr.Item("Software_Security") = Is_Save
                    dr.Item("Use_GUID") = Use_GUID
                    dr.Item("Used_Port_Name") = BenutzterPortName
                    dr.Item("Print_Footer") = PrintFooter
                    dr.Item("Save_To_DB") = Save_To_DB
                    dr.Item("Database_Name") = DataBase_Name
                    dr.Item("Table_Name") = Table_Name
                    dr.Item("Connection_String") = Connection_String
                    dr.Item("ConnectionType") = Connection_Type
                    dr.Item("UseAuthentication") = UseAuthentication
                    ' The enum is stored in an Int32 column, and ReadSettings converts it back
                    ' with CInt and CType.
                    dr.Item("Last_Photometer") = Last_Photometer
                    dr.Item("Last_ComName") = LastComName
                    dr.Item("Change_Sample_Place") = Change_Sample_Place
                    dr.Item("SaveClassicExcelFormat") = Save_Classic_Excel_Format
                    dr.Item("Open_Excel_OO") = Open_Excel_OO

                    dt.Rows.Add(dr)

                    ds.Tables.Add(dt)

                    ' The old file is deleted and then rewritten with an inline schema, which
                    ' ReadSettings needs for XmlReadMode.ReadSchema. If WriteXml fails after the
                    ' delete, no settings file remains and the next ReadSettings loads the
                    ' defaults.
                    If File.Exists(IniPfad) Then File.Delete(IniPfad)

                    ds.WriteXml(IniPfad, XmlWriteMode.WriteSchema)
                    EncryptIni(IniPfad, True)

                    dr = Nothing
                End Using
            End Using

            ' LIMS settings are saved only after the main settings file was written without an
            ' exception.
            SaveLIMSSettings()

        Catch ex As Exception
            WriteError("Sub SaveSettings", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the LIMS setup as a data set of up to three tables to the fixed path ini\lims.xml,
    ''' separate from IniPfad. The caller must have _LIMS set. If it is Nothing, the first access
    ''' throws and only WriteError runs.
    ''' </summary>
    Friend Sub SaveLIMSSettings()
        Try
            If Me.IsDisposed Then Exit Sub
            Using ds As New DataSet() With {.Locale = CI}

                Using dt As New DataTable("LIMS_SETTINGS") With {.Locale = CI}
                    ' The row below is filled by index 0 to 25, so this Add order is the mapping.
                    ' For example, index 8 is Server, and inserting a column would shift every
                    ' later index.
                    dt.Columns.Add("Type", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("StartChar", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("SepChar", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("EndChar", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("LineEnd", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("CheckSum", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("CheckSumPos", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("WebMethod", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Server", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("Application", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("FilePath", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("FileName", Type.GetType(My.Resources.SysStr))
                    dt.Columns.Add("COMPort", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Baud", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("DBits", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("SBits", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Parity", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("Handshake", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("DTR", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("TRS", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("Bidirectional", Type.GetType(My.Resources.SysBool))

                    dt.Columns.Add("AdditionalFields", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("HTTP_Port", Type.GetType(My.Resources.SysInt32))
                    dt.Columns.Add("AddCounter", Type.GetType(My.Resources.SysBool))
                    dt.Columns.Add("FieldCount", Type.GetType(My.Resources.SysInt32))

                    dt.Columns.Add("AllowZeroFields", Type.GetType(My.Resources.SysBool))

                    Dim dr As DataRow = dt.NewRow()

                    dr.Item(0) = _LIMS.Type
                    dr.Item(1) = _LIMS.StartChar
                    dr.Item(2) = _LIMS.SepChar
                    dr.Item(3) = _LIMS.EndChar
                    dr.Item(4) = _LIMS.LineEnd
                    dr.Item(5) = _LIMS.CheckSum
                    dr.Item(6) = _LIMS.CheckSumPos
                    ' WebMethod is always written as 0 and Application as "old", not taken from
                    ' _LIMS.
                    dr.Item(7) = 0
                    dr.Item(8) = _LIMS.Server
                    dr.Item(9) = "old"
                    dr.Item(10) = _LIMS.FilePath
                    dr.Item(11) = _LIMS.FileName
                    dr.Item(12) = _LIMS.COMPort
                    dr.Item(13) = _LIMS.Baud
                    dr.Item(14) = _LIMS.DBits
                    dr.Item(15) = _LIMS.SBits
                    dr.Item(16) = _LIMS.Parity
                    dr.Item(17) = _LIMS.HandShake
                    dr.Item(18) = _LIMS.EnableDTR
                    dr.Item(19) = _LIMS.EnableRTS
                    dr.Item(20) = _LIMS.IsBidirectional
                    dr.Item(21) = _LIMS.AdditionalFields
                    dr.Item(22) = _LIMS.TCP_Port
                    dr.Item(23) = _LIMS.AddCounter
                    dr.Item(24) = _LIMS.FieldCount
                    dr.Item(25) = _LIMS.AllowZeroFields

                    dt.Rows.Add(dr)

                    ds.Tables.Add(dt)
                    Using dt2 As New DataTable("SEND_STANDARD_FIELD") With {.Locale = CI}
                        dt2.Columns.Add("StandardField", Type.GetType(My.Resources.SysBool))
                        dt2.Columns.Add("StandardFieldSize", Type.GetType(My.Resources.SysInt32))
                        dt2.Columns.Add("StandardFieldPosition", Type.GetType(My.Resources.SysInt32))

                        ' Exactly twelve standard-field rows are written, index 0 to 11.
                        ' StandardFields, StandardFieldSize and StandardFieldPosition each need at
                        ' least 12 entries, or the loop throws and no LIMS file is written.
                        For i As Integer = 0 To 11

                            dr = dt2.NewRow()

                            dr.Item(0) = _LIMS.StandardFields(i)
                            dr.Item(1) = _LIMS.StandardFieldSize(i)
                            dr.Item(2) = _LIMS.StandardFieldPosition(i)
                            dt2.Rows.Add(dr)

                        Next

                        ds.Tables.Add(dt2)

                        Using dt3 As New DataTable("ADD_FIELD_NAMES")
                            Dim AddFile As String
                            ' The additional-field table is created and added only when
                            ' AdditionalFields is positive. With AdditionalFields 3 it gets rows 0
                            ' to 2, and with 0 the file holds just the two earlier tables.
                            If _LIMS.AdditionalFields > 0 Then

                                dt3.Locale = CI
                                dt3.Columns.Add("FieldName", Type.GetType(My.Resources.SysStr))
                                dt3.Columns.Add("AdditionalFieldSize", Type.GetType(My.Resources.SysInt32))
                                dt3.Columns.Add("AdditionalFieldPosition", Type.GetType(My.Resources.SysInt32))

                                For i As Integer = 0 To _LIMS.AdditionalFields - 1

                                    dr = dt3.NewRow()

                                    dr.Item(0) = _LIMS.AdditionalFieldNames(i)
                                    dr.Item(1) = _LIMS.AdditionalFieldSize(i)
                                    dr.Item(2) = _LIMS.AdditionalFieldPosition(i)
                                    dt3.Rows.Add(dr)

                                Next

                                ds.Tables.Add(dt3)

                            End If

                            ' The file is written in both cases, whether or not the
                            ' additional-field table was added.
                            AddFile = System.Windows.Forms.Application.StartupPath & "\ini\lims.xml"

                            ds.WriteXml(AddFile, XmlWriteMode.WriteSchema)
                            EncryptIni(AddFile, True)

                            dr = Nothing
                        End Using

                    End Using
                End Using
            End Using
        Catch ex As Exception
            WriteError("Sub SaveLIMSSettings", ex)
        End Try
    End Sub

End Class
