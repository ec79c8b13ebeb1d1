' Runs the main form's startup in three stages. The constructor builds the helper objects, each
' linked back to this form through Set_My_Parent, reads the user identity into _MNUser, and sets
' every working path as a directory under Data_Path. The Load handler creates those directories
' and turns several of the paths into file paths. It then loads language, sample places, key,
' exclusions, logs, office detection, settings and UI state. The Activated handler does one-time
' checks that need the loaded language, so it relies on Load having run first.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime
Imports Microsoft.Win32
Imports PF3TesteFramework2DLL
Imports System.Windows.Forms

Partial Friend Class frmDataexport
	Inherits Form
	Implements IMN_ParentForm

	''' <summary>
	''' Every exception is logged through WriteError, and any assignment after the failing line is
	''' skipped, so a later path could remain unset.
	''' </summary>
	Public Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
		Try
			' The user is read in the constructor because frmDataexport_Load reads _MNUser.IsStaff before
			' any other setup.
			_Version = New clsDataProductVersion()
			_Schreibrechte = New clsSchreibrechte()
			' Must run here rather than in Load, because Load reads _MNUser.IsStaff, and Activated
			' reads Company_Name from this object.
			Call Get_MN_User()
			' SystemEvents is static, so these handlers keep a reference to this form until they
			' are removed.
			AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
			AddHandler Microsoft.Win32.SystemEvents.SessionEnded, AddressOf SessionEnded
			AddHandler Microsoft.Win32.SystemEvents.SessionSwitch, AddressOf SessionSwitch
			Anzeigefenster = New frmAnzeige
			Anzeigefenster.Set_My_Parent = Me
			_MN_Message = New frmMN_Message
			_MN_Message.Set_My_Parent = Me
			_Encryptor = New clsEncryptor
			_Encryptor.Set_My_Parent = Me
			_Writer = New clsMessageWriter
			_Writer.Set_My_Parent = Me
			ds_Adresse = New DataSet()
			' All three datasets parse and format with the culture held in CI.
			ds_Adresse.Locale = CI
			dsGUID = New DataSet()
			dsGUID.Locale = CI
			dsProbenorte = New DataSet()
			dsProbenorte.Locale = CI
			_netCDF_LOG_Path = Application.StartupPath & "\ini\netcdf.log"
			HttpPfadDataexportVersion = My.Resources.WebVersionPath
			MN_Culture_String = "de-DE"
			_XMLencoding = "UTF-8"
			Einheit = "mg/l"
			LanguagePfad = Data_Path & "\language"
			' IniPfad and InternetPfad start as the same directory; Load later appends ini.xml and
			' _Internet.ini to them, giving two files in one folder.
			IniPfad = Data_Path & My.Resources.Ini
			InternetPfad = Data_Path & My.Resources.Ini
			ExclusionsPath = Data_Path & "\ini\exclusion.txt"
			KeyPath = Data_Path & "\ini\key.ini"
			GUIDPfad = Data_Path & "\guids"
			LogoPfad = Data_Path & "\logos"
			ExportDataPfad = Data_Path & "\exports"
			SpezialPF3MethodenPfad = Data_Path & "\pf3methods"
			SpezialPF12PMethodenPfad = Data_Path & "\pf12pmethods"
			Customer_Data_Path = Data_Path & "\customers"
			OriginalOpenPfad = Data_Path & My.Resources.Originals
			OriginalSavePfad = Data_Path & My.Resources.Originals
			GraphicSavePfad = Data_Path & "\graphics"
			StatistikSavePfad = Data_Path & My.Resources.Methods
			StatistikOpenPfad = Data_Path & My.Resources.Methods
			AnzeigeSavePfad = Data_Path & My.Resources.Protocols
			BerichtSavePfad = Data_Path & My.Resources.Protocols
			_Address_Path = Data_Path & "\ini\address.xml"
			Database_Path = Data_Path & "\database"
			Get_Method_Path = Data_Path & My.Resources.Methods
			Quanrantine_Path = Data_Path & "\quarantine"
			ProbenOrtPfad = Data_Path & "\places"
			mutexName = My.Resources.MutexName
			DataBase_Name = My.Resources.DB_Name
			Table_Name = My.Resources.Table_Name
			' Timer3 is only configured here, with a 1.5 second interval, and stays disabled.
			With Timer3
				.Interval = 1500
				.Enabled = False
			End With
		Catch ex As Exception
			WriteError("Sub New", ex)
		End Try
	End Sub

	Private Sub frmDataexport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Me.Width = 1100
		Me.Height = 820
		' Stays True unless the write test below throws. When it is False, a warning is shown
		' after the language has been set.
		Dim NoAccessRightsToProgramFiles As Boolean = True
		mnMethodCenter.Visible = False
		' Windows-1252 is used both for the test file and for reading the key file.
		Dim Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)
		Try
			' The connection string places the trimmed startup folder between two resource
			' fragments.
			Connection_String =
				My.Resources.Provider1 &
				Application.StartupPath.Trim() &
				My.Resources.Provider2
			' Tests write access to the program folder by creating and removing a folder and a
			' text file. Leftovers are deleted first because Directory.Delete fails on a non-empty
			' folder and the steps must start clean.
			If Runs_On_Vista = True Then
				Dim TestPath As String = Application.StartupPath & "\testpath"
				Try
					If File.Exists(TestPath & My.Resources.TempTxt) Then _
						File.Delete(TestPath & My.Resources.TempTxt)
					If Directory.Exists(TestPath) Then Directory.Delete(TestPath)
					Directory.CreateDirectory(TestPath)
					_Writer.SaveText("test", TestPath & My.Resources.TempTxt, FileMode.Create, Encoding)
					If File.Exists(TestPath & My.Resources.TempTxt) Then _
						File.Delete(TestPath & My.Resources.TempTxt)
					If Directory.Exists(TestPath) Then Directory.Delete(TestPath)
				Catch ex As Exception
					NoAccessRightsToProgramFiles = False ' rights only for databases
				End Try
			End If
			'Test, ob Netz verfügbar ist
			If My.Computer.Network.IsAvailable() Then
				' Set once at load; the status label further down checks the network again
				' independently.
				Is_Network_Available = True
			Else
				Is_Network_Available = False
			End If
			mnProbeorte.Enabled = False
			' All directory creation shares one Try, so the first failure logs LoadError and skips
			' the remaining folders.
			If Not Directory.Exists(IniPfad) Then Directory.CreateDirectory(IniPfad)
			If Not Directory.Exists(LanguagePfad) Then Directory.CreateDirectory(LanguagePfad)
			If Not Directory.Exists(OriginalOpenPfad) Then Directory.CreateDirectory(OriginalOpenPfad)
			If Not Directory.Exists(InternetPfad) Then Directory.CreateDirectory(InternetPfad)
			If Not Directory.Exists(ExportDataPfad) Then Directory.CreateDirectory(ExportDataPfad)
			If Not Directory.Exists(GUIDPfad) Then Directory.CreateDirectory(GUIDPfad)
			If Not Directory.Exists(GraphicSavePfad) Then Directory.CreateDirectory(GraphicSavePfad)
			If Not Directory.Exists(LogoPfad) Then Directory.CreateDirectory(LogoPfad)
			If Not Directory.Exists(Get_Method_Path) Then Directory.CreateDirectory(Get_Method_Path)
			If Not Directory.Exists(Database_Path) Then Directory.CreateDirectory(Database_Path)
			If Not Directory.Exists(ProbenOrtPfad) Then Directory.CreateDirectory(ProbenOrtPfad)
			If Not Directory.Exists(SpezialPF3MethodenPfad) Then Directory.CreateDirectory(SpezialPF3MethodenPfad)
			If Not Directory.Exists(SpezialPF12PMethodenPfad) Then Directory.CreateDirectory(SpezialPF12PMethodenPfad)
			If Not Directory.Exists(Customer_Data_Path) Then Directory.CreateDirectory(Customer_Data_Path)
		Catch ex As Exception
			WriteError(My.Resources.LoadError, ex)
		End Try

		' From here on these variables hold file paths instead of directories. Code that needs the
		' folders must rebuild them from Data_Path.
		LanguagePfad &= "\mn_dataexport_language.xml"
		' The language file ships in the program folder and is put into the data folder when missing there.
		If Not File.Exists(LanguagePfad) AndAlso File.Exists(Application.StartupPath & "\language\mn_dataexport_language.xml") Then File.Copy(Application.StartupPath & "\language\mn_dataexport_language.xml", LanguagePfad)
		IniPfad &= "\ini.xml"
		InternetPfad &= "\_Internet.ini"
		GUIDPfad &= "\guids.xml"
		Database_Path &= "\quariria_db.xml"
		ProbenOrtPfad &= "\sampleplace_db.xml"
		SpezialPF3MethodenPfad &= "\special_pf3_methods.xml"
		SpezialPF12PMethodenPfad &= "\special_pf12p_methods.xml"
		If _MNUser.IsStaff Then Customer_Data_Path = Data_Path & "\customers"
		' The GUID file must exist before OpenGUIDDB runs later in this handler.
		If Not File.Exists(GUIDPfad) Then Call MakeGUIDFile()

		_OriginalWriter = New clsOriginal	'Neuanlegen des Writerobjekts
		_OriginalWriter.Set_My_Parent = Me

		' Built with the language file path; the active language is only assigned after
		' ReadSettings supplies Sprache.
		_lang = New clsSprachverwaltung(LanguagePfad)
		_lang.Set_My_Parent = Me

		If Not File.Exists(ProbenOrtPfad) Then
			Call MakeProbenOrtPfad()
		Else
			LoadProbenOrtPfad()
		End If

		' A key replaces the encryptor's key only if it is non-empty and longer than 10
		' characters. For example, an 8-character key file is ignored and the existing key stays
		' in use.
		If File.Exists(KeyPath) Then
			ExternalKey = _Writer.ReadText(KeyPath, FileMode.Open, Encoding)
			If Not ExternalKey = String.Empty Then
				If ExternalKey.Length > 10 Then _Encryptor.Set_Key = ExternalKey
			End If
		End If

		If Not File.Exists(ExclusionsPath) Then
			Call CreateExclusionPath(ExclusionsPath)
		Else
			Call LoadExclusionPath(ExclusionsPath)
		End If

		' The writer's reset flags clear the message and error counters once and are then lowered.
		If _Writer.Reset_Message = True Then
			Message_Number = 0
			_Writer.Reset_Message = False
		End If
		If _Writer.Reset_Error = True Then
			Error_Number = 0
			_Writer.Reset_Error = False
		End If

		Try
			' Logs are decrypted before their length is checked.
			_Writer.Decrypt_Log()
			Call CheckLogFileLength(_Writer.Sys_Log_Path)
			Call CheckLogFileLength(_Writer.Error_Log_Path)
			ToolStripStatusLabel8.Visible = False

			_Customer = New clsKunde
			_LIMS = New clsLIMS_Set
			_OfficeApplications = New clsOfficeAppliactions
			Using Reg As New clsRegistry
				Reg.Set_My_Parent = Me
				With _OfficeApplications
					' When both suites are found, the Libre Office branch runs second and sets
					' UseOpenOffice to False. When only Open Office is found, UseOpenOffice ends
					' True. The registry reader is disposed by Using.
					If Reg.Has_Open_Office Then
						.HasOpenOffice = True
						.UseOpenOffice = True
						.OpenOfficeVersion = Reg.Open_Office_Version
					Else
						.HasOpenOffice = False
						.UseOpenOffice = False
					End If
					If Reg.Has_Libre_Office Then
						.HasLibreOffice = True
						.UseOpenOffice = False
						.LibreOfficeVersion = Reg.Libre_Office_Version
					Else
						.HasLibreOffice = False
					End If
				End With
			End Using
			' ReadSettings supplies _Photometer, LastComName and Sprache, which the next lines
			' use.
			Call ReadSettings()
			ToolStripStatusLabel1.Text = _Photometer.Text
			ToolStripStatusLabel5.Text = LastComName
			_lang.Sprache = Sprache
			_Writer.Save_Message = "   - startup language = " & Sprache
			' Placed after the language is set so that the warning appears in the user's language.
			If Not NoAccessRightsToProgramFiles Then
				Dim MyMessage As String = _lang.GetLangVal(My.Resources.frmDataexport, "NoVistaRights")
				Using MsgBox As New clsTopMostMessageBox
					MsgBox.Show(MyMessage,
								_lang.GetLangVal(My.Resources.General, My.Resources.MessageBoxWarnung),
								MessageBoxButtons.OK, MessageBoxIcon.Warning)
				End Using
			End If
			Call SetCulture()
			Try
				Call _SetText()
				CheckPrinter()
				CheckSecurity()
				' Status labels show A or - for authentication and Y or N for administrator
				' rights.
				If _MNUser.Is_Authenticated Then
					ToolStripStatusLabel14.Text = "A"
				Else
					ToolStripStatusLabel14.Text = "-"
				End If
				If _MNUser.Is_Administrator Then
					ToolStripStatusLabel15.Text = "Y"
				Else
					ToolStripStatusLabel15.Text = "N"
				End If
				ToolStripStatusLabel10.ForeColor = Color.Green
				StatusStrip1.Visible = True
				StatusStrip1.Enabled = True
				MenuStrip1.Visible = True
				MenuStrip1.Enabled = True
				ToolStrip1.Visible = True
				ToolStrip1.Enabled = True
				mnCopyGraphic.Enabled = False
				mnSaveGraphic.Enabled = False
				mnCopyWindow.Enabled = False
				mnSaveWindow.Enabled = False

			Catch ex As Exception
				WriteError("Sub Form_Load (2)", ex)
			End Try
			' The message form becomes an MDI child of this form and is centred on screen.
			MN_Message.MdiParent = Me
			MN_Message.StartPosition = FormStartPosition.CenterScreen
			Call OpenGUIDDB()
			mnSetMessen.Enabled = False
			mnSetMessen.Visible = False
			ToolStripSeparator11.Visible = False
			' A start without authentication is recorded through My_Error together with the
			' product version.
			If _MNUser.Is_Authenticated = False Then
				Dim MyMessage As String = "CL QUARIRIA Dataexport Software " & _Version.ProductVersion & " start OK, user not authenticated"
				Call My_Error(MyMessage)
			End If
			mnLIMS.Enabled = True
			mnLIMS.Visible = True
			Call ReadLIMSSettings()
			' An existing address file replaces the dataset's contents, because Clear runs before
			' ReadXml. Otherwise InitializeAddress builds a new one.
			If File.Exists(Address_Path) Then
				ds_Adresse.Clear()
				ds_Adresse.ReadXml(Address_Path)
				InitializeCustomer_2()
			Else
				Call InitializeAddress()
			End If
			Call CreateNewCom()
			Protocol_Preview()
			' Without Runs_On_Vista the form grows 12 pixels taller and gets a single fixed
			' border.
			If Runs_On_Vista = False Then
				Me.Height = Me.Height + 12
				Me.FormBorderStyle = FormBorderStyle.FixedSingle
			Else
				Me.FormBorderStyle = FormBorderStyle.Fixed3D
			End If
			' Prüfen, ob Netzwerkverbindung besteht
			If My.Computer.Network.IsAvailable Then
				ToolStripStatusLabel17.Visible = True
			Else
				ToolStripStatusLabel17.Visible = False
			End If
			Call Test_Web_Updater()
			Call CheckExcel()
		Catch ex As Exception
			WriteError("Sub Form_Load (3)", ex)
		End Try
	End Sub

	''' <summary>
	''' Probes Excel, then stores its availability and version. DoEvents lets pending UI messages
	''' run while the probe is alive. On an exception both values keep whatever they held before.
	''' </summary>
	Private Sub CheckExcel()
		Try
			Using TestExcel As New clsCopyExcel(False)
				TestExcel.Set_My_Parent = Me
				Application.DoEvents()
				_OfficeApplications.Has_ExcelOffice = TestExcel.Has_EXCEL
				ExcelVersion = TestExcel.Excel_Version
			End Using
		Catch ex As Exception
			WriteError("Sub CheckExcel", ex)
		End Try
	End Sub

	''' <summary>
	''' Fills _MNUser from Environment. IsStaff starts False and can only become True for one
	''' specific domain. That happens either when the IsMNStaff app setting equals "true" ignoring
	''' case, or when the user name contains one of two fixed substrings. Company and registered
	''' names start empty, which makes Activated ask for a company.
	''' </summary>
	Private Sub Get_MN_User()
		Try
			_MNUser = New clsAnwender
			With _MNUser
				.IsStaff = False
				.Os = Environment.OSVersion.ToString()
				.Domain_Name = Environment.UserDomainName
				.User_Name = Environment.UserName
				.Photometer_User = String.Empty
				.Computer_Name = Environment.MachineName
				.Current_Directory = Environment.CurrentDirectory
				.Processor_Count = Environment.ProcessorCount
				.System_Directory = Environment.SystemDirectory
				.UserInteractive = Environment.UserInteractive
				.Working_Set = Environment.WorkingSet
				.HashCode = CreateHash(_MNUser.User_Name)
				.RegisteredOrganization = String.Empty
				.RegisteredOwner = String.Empty
				.Company_Name = String.Empty
				Dim Text As String = String.Empty
				If .Domain_Name = "INTRANET" Then
					Dim keys() As String = ConfigurationManager.AppSettings.AllKeys
					If keys.Length > 0 Then
						' Get is called only after the key has been found among AllKeys.
						For i As Integer = 0 To keys.GetUpperBound(0)
							If keys(i).ToString().Trim() = "IsMNStaff" Then
								Text = ConfigurationManager.AppSettings.Get("IsMNStaff").ToString()
								If Text.ToLower(CI) = "true" Then .IsStaff = True
							End If
						Next
					End If
					' The name is lowercased and searched with an ordinal search, so a fixed
					' substring matches anywhere in the name, including inside a longer name.
					Text = LCase(.User_Name)
					If Text.IndexOf("jdoe", StringComparison.Ordinal) > -1 Then .IsStaff = True
					If Text.IndexOf("mmustermann", StringComparison.Ordinal) > -1 Then .IsStaff = True
				End If
			End With
		Catch ex As Exception
			WriteError("Sub Get_MN_User", ex)
		End Try
	End Sub

	''' <summary>
	''' Activated fires on every activation; the IsActivated flag limits this body to the first one.
	''' </summary>
	Private Sub frmDataexport_Activated(sender As Object, e As EventArgs) Handles Me.Activated
		Dim Firma As String = String.Empty
		Try
			If Not IsActivated Then
				IsActivated = True
				Dim MyMessage As String
				' LanguagePfad is already the full file path appended in Load, and the form closes
				' when that file is missing.
				If Not File.Exists(LanguagePfad) Then
					MyMessage = My.Resources.NoLanguage
					MsgBox = New clsTopMostMessageBox()
					MsgBox.Show(MyMessage, "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Me.Close()
					Return
				End If
				Dim MyFile As String = Application.StartupPath & "\makesecondupdate.txt"

				' A marker file triggers MakeUpdate(True) once. The file is then deleted so that
				' later starts skip the update.
				If File.Exists(MyFile) Then
					Call MakeUpdate(True)
					File.Delete(MyFile)
				End If

				' Timer1 is started here with a 10 second interval.
				Me.Timer1.Interval = 10000
				Me.Timer1.Enabled = True
				If _MNUser.Company_Name.Trim() = String.Empty Then
					MyMessage = _lang.GetLangVal(My.Resources.frmDataexport, "NoCompany")
					Using InputBox As New clsTopMostInputBox
						InputBox.Set_My_Parent = Me
						' Asks again until a non-blank company name is entered, offering a preset
						' name as the default text.
						Do
							Firma = InputBox.Show(MyMessage,
												  _lang.GetLangVal(My.Resources.General,
																   My.Resources.MessageBoxWarnung),
												  "Contoso Labs GmbH & Co. KG")
						Loop While Firma.Trim = String.Empty
						' Only blank fields are filled, so on a first run the entered name goes
						' into all three.
						If _MNUser.Company_Name.Trim() = String.Empty Then _MNUser.Company_Name = Firma
						If _MNUser.RegisteredOrganization.Trim = String.Empty Then _MNUser.RegisteredOrganization = Firma
						If _MNUser.RegisteredOwner.Trim = String.Empty Then _MNUser.RegisteredOwner = Firma

					End Using
				End If
			End If
		Catch ex As Exception
			WriteError("Sub frmDataexport_Activated", ex)
		End Try
	End Sub

	''' <summary>
	''' A pending mn_updater.exe.update replaces mn_updater.exe. The .update file itself is not
	''' removed, so the copy repeats on every start while it exists.
	''' </summary>
	Private Sub Test_Web_Updater()
		Try
			Dim MyFile As String = Application.StartupPath & "\mn_updater.exe"
			Dim MyNewFile As String = Application.StartupPath & "\mn_updater.exe.update"
			If File.Exists(MyNewFile) Then
				If File.Exists(MyFile) Then File.Delete(MyFile)
				File.Copy(MyNewFile, MyFile)
			End If
		Catch ex As Exception
			WriteError("Sub Test_Web_Updater", ex)
		End Try
	End Sub

End Class
