Imports System.IO

Partial Friend Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

#Region "Menüs und Werkzeugleiste"

    ''' <summary>
    ''' Zeigt ein Kindfenster; ein neues wird angelegt, wenn es noch keines gibt oder es geschlossen wurde.
    ''' Auch ein schon beim Start angelegtes (Anzeigefenster) wird Kind des Hauptfensters.
    ''' </summary>
    Private Function ShowChild(Of T As Form)(ByRef Fenster As T, ByVal Anlegen As Func(Of T)) As T
        ' Fenster is passed ByRef, so the caller's own field gets the new window, and Anlegen runs
        ' only when there is none yet or the old one was disposed. Repeated menu clicks therefore
        ' reuse one window per field. Closing a non-modal MDI child disposes it, so the next call
        ' builds a fresh one.
        If Fenster Is Nothing OrElse Fenster.IsDisposed Then Fenster = Anlegen()
        ' MdiParent is assigned only when it differs. A window created elsewhere before it had a
        ' parent is adopted without being reassigned on every call.
        If Fenster.MdiParent IsNot Me Then Fenster.MdiParent = Me
        Fenster.Show()
        ' For a window that is already open, Show does not raise it, so BringToFront moves it
        ' above the other MDI children.
        Fenster.BringToFront()
        ' The window is returned so callers can chain a call on it, as ShowAnzeige does with
        ' GetInhalt and mn_O2online_Click does with SetOriginalData.
        Return Fenster
    End Function

    Friend Sub OpenEinstellungen()
        ShowChild(_EinstellungenFenster, Function() New frmEinstellungen With {.Set_My_Parent = Me})
    End Sub

    ''' <summary>Die Datenbank-Einstellungen; geöffnet aus dem Einstellungsfenster.</summary>
    Friend Sub OpenDatabaseSettings()
        ShowChild(DatabaseSettingsFenster, Function() New frmDatabaseSettings With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnEinstellungen_Click(sender As Object, e As EventArgs) Handles mnEinstellungen.Click, btnSettings.Click
        OpenEinstellungen()
    End Sub

    ''' <summary>Liest den Speicher des Photometers, speichert ihn als Original und zeigt den Text.</summary>
    Private Sub mnOffline_Click(sender As Object, e As EventArgs) Handles mnOffline.Click, btnLesen.Click
        ' StartMeasurement locks the menu and toolbar while the device is read. EndMeasurement
        ' runs both on the normal path and in the Catch, so the UI is unlocked whichever way the
        ' read ends.
        Try
            StartMeasurement()
            _Com1.Reset()
            Dim Speicher As String
            ' The Linus model has its own memory-read command; every other model uses GetMemAll.
            If Last_Photometer = enumPhotometer.Linus Then
                Speicher = _Com1.GetLinusMem()
            Else
                Speicher = _Com1.GetMemAll()
            End If
            ' The measurement ends before the result is checked, so the early Return below also
            ' leaves the menus enabled.
            EndMeasurement()
            ' A failed port status, a null, blank or whitespace-only reply, or the literal reply
            ' "ERROR" all count as no data. Nothing is then saved or shown.
            If Not _Com1.Status OrElse Speicher Is Nothing OrElse Speicher.Trim = String.Empty OrElse Speicher = "ERROR" Then
                My_Error(_lang.GetLangVal(My.Resources.frmDataexport, "NoData"))
                Return
            End If
            ' The raw memory text is stored as an offline original before it is displayed, so the
            ' saved file holds exactly what the device returned.
            SaveOriginal(Speicher, enumOriginalType.OffLine)
            ShowAnzeige(Speicher)
        Catch ex As Exception
            EndMeasurement()
            WriteError("Sub mnOffline_Click", ex)
        End Try
    End Sub

    Private Sub ShowAnzeige(ByVal Inhalt As String)
        ' The one display window is reused, and its content is replaced by the new text each time.
        ShowChild(Anzeigefenster, Function() New frmAnzeige With {.Set_My_Parent = Me}).GetInhalt = Inhalt
    End Sub

    Private Sub mnOnline_Click(sender As Object, e As EventArgs) Handles mnOnline.Click, btnMessen.Click
        ' Models that do not allow online measurement ignore both the menu item and the toolbar
        ' button.
        If Not _Photometer.AllowOnlineMeasurement Then Return
        ShowChild(OnlineFenster, Function() New frmOnline With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnMethode_Click(sender As Object, e As EventArgs) Handles mnMethode.Click, btnStatistik.Click
        ShowChild(StatistikFenster, Function() New frmStatistik With {.Set_My_Parent = Me})
    End Sub

    Private Sub btnInternet_Click(sender As Object, e As EventArgs) Handles btnInternet.Click
        Try
            Dim NW_Status As String = String.Empty
            ' Mono (ab 6.6) gibt eine URL nicht mehr an den Browser weiter: unter Unix öffnet sie xdg-open.
            If Is_Internet_Connected(NW_Status) Then
                If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", "http://www.vendor.example") Else Process.Start("http://www.vendor.example")
            End If
            ' The message is logged whether or not the network was available, so the log records
            ' the status that was found.
            _Writer.Save_Message = " --- try open www.vendor.example, network status = " & NW_Status
        Catch ex As Exception
            WriteError("Sub btnInternet_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Die Methoden der Kunden gehören zum Method Center und erscheinen mit ihm. Probenorte gibt es wie
    ''' beim Lesen der Einstellungen für das eingestellte Photometer, außer D500 und Lumi.
    ''' </summary>
    Private Sub mnSystem_Click(sender As Object, e As EventArgs) Handles mnSystem.Click, mnSystem.DropDownOpening
        ' Export and import of customer methods follow the Method Center item's visibility.
        ' Because the handler also runs on DropDownOpening, the items are set before the submenu
        ' appears.
        mnExportMethods.Visible = mnMethodCenter.Visible
        mnImportMethods.Visible = mnMethodCenter.Visible
        ' The setter of Last_Photometer calls SetPhotometer. Reading it here only checks the
        ' current model.
        mnProbeorte.Enabled = Last_Photometer <> enumPhotometer.D500 AndAlso Last_Photometer <> enumPhotometer.Lumi
    End Sub

    Private Sub mnLIMS_Click(sender As Object, e As EventArgs) Handles mnLIMS.Click
        ShowChild(LIMSFenster, Function() New frmLIMS With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnCompanyName2_Click(sender As Object, e As EventArgs) Handles mnCompanyName2.Click
        ShowChild(FirmenFenster, Function() New frmCompany With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnAdressen_Click(sender As Object, e As EventArgs) Handles mnAdressen.Click
        ShowChild(AdressFenster, Function() New frmAdressverwaltung With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnLOGFiles_Click(sender As Object, e As EventArgs) Handles mnLOGFiles.Click
        ' Whether the window is new has to be decided before ShowChild, because afterwards the
        ' field is never Nothing.
        Dim Neu As Boolean = LOGFenster Is Nothing OrElse LOGFenster.IsDisposed
        ShowChild(LOGFenster, Function() New frmLOG With {.Set_My_Parent = Me})
        ' The FormClosed handler is attached only to a newly created window, so a reused window
        ' never gets it twice. Closing the log window stops Timer3.
        If Neu Then AddHandler LOGFenster.FormClosed, Sub() Timer3.Enabled = False
        Timer3.Enabled = True
    End Sub

    Private Sub mnProbeorte_Click(sender As Object, e As EventArgs) Handles mnProbeorte.Click
        ShowChild(ProbenortFenster, Function() New frmProbenorte With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnGUID_Click(sender As Object, e As EventArgs) Handles mnGUID.Click
        ShowChild(GUIDFenster, Function() New frmGUID With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnFP100_Click(sender As Object, e As EventArgs) Handles mnFP100.Click
        ShowChild(PumpenFenster, Function() New frmFP100 With {.Set_My_Parent = Me})
    End Sub

    Private Sub mnBioTox_Click(sender As Object, e As EventArgs) Handles mnBioTox.Click
        ShowBioTox()
    End Sub

    Friend Function ShowBioTox() As cmdNeu
        Return ShowChild(LumiFenster, Function() New cmdNeu With {.Set_My_Parent = Me})
    End Function

    Private Sub mnMethodCenter_Click(sender As Object, e As EventArgs) Handles mnMethodCenter.Click
        ' -1 is the mode for the normal Method Center. mnImportMethods_Click sets 1 before opening
        ' the customer file.
        _IsCustomerMode = -1
        ShowChild(MethodenFenster, Function() New frmMethodCenter With {.Set_My_Parent = Me})
    End Sub

    ''' <summary>Öffnet das Method Center mit den Methoden aus einer Kundendatei.</summary>
    Private Sub mnImportMethods_Click(sender As Object, e As EventArgs) Handles mnImportMethods.Click
        ' An open Method Center is closed first, which disposes it, so ShowChild builds a new
        ' window with customer mode 1 instead of raising the old one.
        If MethodenFenster IsNot Nothing AndAlso Not MethodenFenster.IsDisposed Then MethodenFenster.Close()
        _IsCustomerMode = 1
        ShowChild(MethodenFenster, Function() New frmMethodCenter With {.Set_My_Parent = Me})
    End Sub

    ''' <summary>Schreibt die Methodendatenbank des PC (PF3, beim PF12+ dessen) als Kundendatei, die mnImportMethods liest.</summary>
    Private Sub mnExportMethods_Click(sender As Object, e As EventArgs) Handles mnExportMethods.Click
        Try
            ' Reading the data set decrypts the method file on disk (see OpenMethodsDataSet). The
            ' EncryptIni call on the next line encrypts it again, and it must come after this
            ' read. It runs before the save dialog, so the file is encrypted again even when the
            ' user cancels.
            Dim ds As DataSet = If(Present_Photometer = enumPhotometer.PF12P, Get_Special_PF12P_Methods_Data_Set, Get_Special_PF3_Methods_Data_Set)
            EncryptIni(If(Present_Photometer = enumPhotometer.PF12P, SpezialPF12PMethodenPfad, SpezialPF3MethodenPfad), True)
            ' The suggested target is customer_methods with the XML extension in
            ' Customer_Data_Path.
            Dim Ergebnis As OpenPathResult = _Writer.GetSavePath(_lang.GetLangVal(My.Resources.frmMethodCenter, "MenueItem"), My.Resources.DialogFilterXML, My.Resources.ExtXML, Customer_Data_Path, "customer_methods." & My.Resources.ExtXML, 1, True)
            If Ergebnis.Result <> DialogResult.OK Then Return
            ' The export is written in Windows-1252, the same encoding EncryptIni uses for the
            ' method files.
            _Writer.DS_Save_XML(Ergebnis.Path, ds, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
            _Writer.Save_Message = "   - customer methods exported to " & Ergebnis.Path
        Catch ex As Exception
            WriteError("Sub mnExportMethods_Click", ex)
        End Try
    End Sub

    ''' <summary>Bericht über Anwender und Rechte im Anzeigefenster.</summary>
    Private Sub mnRechte_Click(sender As Object, e As EventArgs) Handles mnRechte.Click
        Try
            Dim sb As New System.Text.StringBuilder(1000)
            With _MNUser
                sb.AppendLine(_lang.GetLangVal(My.Resources.frmDataexport, "mnRechte"))
                sb.AppendLine()
                sb.AppendLine("User : " & .Domain_Name & "\" & .User_Name)
                sb.AppendLine("Computer : " & .Computer_Name)
                sb.AppendLine("Company : " & .Company_Name)
                sb.AppendLine("Authenticated : " & .Is_Authenticated.ToString)
                sb.AppendLine("Administrator : " & .Is_Administrator.ToString)
                sb.AppendLine("Staff : " & .IsStaff.ToString)
            End With
            sb.AppendLine("Software security (high) : " & Is_Save.ToString)
            sb.AppendLine("Rights : " & _Schreibrechte.Right & " (" & _Schreibrechte.RightValue.ToString(Globalization.CultureInfo.InvariantCulture) & ")")
            ' clsWindowsSecurity is disposed by the Using block once the four process checks have
            ' been added to the report.
            Using sec As New clsWindowsSecurity()
                sec.Set_My_Parent = Me
                sb.AppendLine("User is in Admin Group : " & sec.Is_User_In_Admin_Group.ToString)
                sb.AppendLine("App runs as Admin : " & sec.Is_Run_As_Admin().ToString)
                sb.AppendLine("App is elevated : " & sec.Is_Process_Elevated.ToString)
                sb.AppendLine("Process Integrity Level : " & sec.Get_Process_Integrity_Level)
            End Using
            ' Zeilenenden wie in den übrigen Texten des Programms (der Druck teilt bei CR).
            ShowAnzeige(sb.ToString.Replace(Environment.NewLine, vbCrLf))
        Catch ex As Exception
            WriteError("Sub mnRechte_Click", ex)
        End Try
    End Sub

    ''' <summary>Wählt eine Originaldatei (.nc) des Typs und öffnet sie; False, wenn abgebrochen oder fehlerhaft.</summary>
    Private Function OpenOriginal(ByVal Typ As enumOriginalType) As Boolean
        Using ofd As New OpenFileDialog
            ofd.InitialDirectory = OriginalOpenPfad
            ofd.Filter = My.Resources.DialogFilterOriginal
            ofd.Title = _lang.GetLangVal(My.Resources.frmDataexport, "MenuOpenOriginal")
            ' Cancel returns False before the writer is touched, so the original that was loaded
            ' last stays in _OriginalWriter.
            If ofd.ShowDialog() <> DialogResult.OK Then Return False
            ' The type is set before the path, so the writer opens the file as that kind of
            ' original.
            _OriginalWriter.Original_Type = Typ
            _OriginalWriter.SetFilePath = ofd.FileName
        End Using
        ' The result comes from the writer's error flag after it has loaded the chosen file.
        Return Not _OriginalWriter.Fehler
    End Function

    Private Sub mn_Oonline_Click(sender As Object, e As EventArgs) Handles mn_Oonline.Click, mn_Ooffline.Click
        Try
            ' One handler serves both menu items. The sender decides whether an online or an
            ' offline original is opened.
            If OpenOriginal(If(sender Is mn_Oonline, enumOriginalType.Online, enumOriginalType.OffLine)) Then
                ShowAnzeige(_OriginalWriter.Get_CDF_Header & vbCrLf & _OriginalWriter.Get_CDF_Text)
            End If
        Catch ex As Exception
            WriteError("Sub mn_Oonline_Click", ex)
        End Try
    End Sub

    ''' <summary>Stellt Daten aus einem Original wieder her, als kämen sie vom Photometer.</summary>
    Private Sub mn_O2online_Click(sender As Object, e As EventArgs) Handles mn_O2online.Click, mn_O2offline.Click
        Try
            ' Online originals go back into the online window as if just measured. Offline
            ' originals only show their raw text in the display window.
            Dim IstOnline As Boolean = sender Is mn_O2online
            If Not OpenOriginal(If(IstOnline, enumOriginalType.Online, enumOriginalType.OffLine)) Then Return
            If IstOnline Then
                ShowChild(OnlineFenster, Function() New frmOnline With {.Set_My_Parent = Me}).SetOriginalData(_OriginalWriter.GetOriginalString)
            Else
                ShowAnzeige(_OriginalWriter.GetOriginalString)
            End If
        Catch ex As Exception
            WriteError("Sub mn_O2online_Click", ex)
        End Try
    End Sub

    Private Sub mnCopyGraphic_Click(sender As Object, e As EventArgs) Handles mnCopyGraphic.Click
        Dim bmp As Bitmap = GetGraphic()
        ' Nothing is copied when GetGraphic returns no bitmap.
        If bmp Is Nothing Then Exit Sub
        Clipboard.SetImage(bmp)
    End Sub

#End Region

End Class
