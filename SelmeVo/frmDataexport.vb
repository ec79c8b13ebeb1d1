Option Strict Off
Option Explicit On 
Imports System.Threading
Imports System.Xml

Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Data
Imports System.Text
Imports System.IO
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

#Region "Deklarationen"

    'Wird ausgelesen und in den XML-Dateien eingetragen
    Friend _XMLencoding As String

    ' Extra-URL der Xml-Datei
    '##############################################################################################################################################
    Private ReadOnly HttpPfadDataexportVersion As String
    '##############################################################################################################################################

    '=========================================
    Private PrintProtocol As String 'Ausdruck des Originalprotokolls
    Private FileGuid As String
    Private PrintProtocolName As String
    Private ExternalKey As String 'Schlüssel zum Verschlüsseln und Entschlüsseln
    Private Einheit As String
    Private LanguagePfad As String
    Private IniPfad As String
    Private InternetPfad As String 'Pfad wo alle Protokolle gedownloaded werden
    Private Exclusions As String() 'Array, das alle Ausnahmen enthält, die für PF50 und PF16 in einer bestimmten FeldNr in der Tabelle der Programme stehen 
    ''' <summary>
    ''' Because this field is ReadOnly, it and KeyPath can only be set in the declaration or a
    ''' constructor of this class. A value that must change at run time needs a field without
    ''' ReadOnly.
    ''' </summary>
    Private ReadOnly ExclusionsPath As String 'Pfad zu den Ausnahmeprogrammen für PF12/PF50/PF16: WITHOUT COMPONENTS, FREE KEY....
    Private ReadOnly KeyPath As String 'Schlüssel für den Decoder für die Pixelliste
    Private GUIDPfad As String
    Private LogoPfad As String
    Private ExportDataPfad As String 'Pfad wo die abgepeicherten Daten gespeichert sind
    Private SpezialPF3MethodenPfad As String 'Pfad zu einer XML-Datei mit Methoden, die mit speziellen Methodennummern angewendet werden (für extra Kalibrierkurven)
    Private SpezialPF12PMethodenPfad As String 'Pfad zu einer XML-Datei mit Methoden, die mit speziellen Methodennummern angewendet werden (PF12/PF50/PF16)
    Private OriginalOpenPfad As String 'Pfad zu den Originaldaten, Messkurven
    Private OriginalSavePfad As String 'Pfad für die automatisch gespeicherten Daten (AutoOriginalWriter)
    Private GraphicSavePfad As String 'Pfad für die automatisch gespeicherten Grafiken
    Private StatistikSavePfad As String 'Pfad für automatisch gespeicherte PF12- oder PF50-Datenübertragung ASCII
    Private StatistikOpenPfad As String 'Pfad für PF12- oder PF50-Datenübertragung ASCII
    Private AnzeigeSavePfad As String 'Pfad für automatisch gespeicherte Datenübertragung ASCII/XML
    Private BerichtSavePfad As String 'Pfad für Excel-Transfer vom Berichtsmanager (BerichtManager)
    Private ProbenOrtPfad As String 'Pfad wo die letzten Probenorte gespeichert sind
    Private LetzterTest As String 'Letzter Test für die DB
    Private BenutzterPortName As String 'COM-Port-Nummer
    Private Sprache As String
    ''' <summary>
    ''' ReadOnly, so the mutex name is fixed once the form is constructed.
    ''' </summary>
    Private ReadOnly mutexName As String 'Mutexnnamen für dieses Programm
    Private ExcelVersion As String 'Welche Excelversion?
    Private LastComName As String 'String für den letzten COM-Port, der für den letzten Test verwendet wurde (_Com1)
    Friend _MakeNewCom As Boolean 'Neue Klasse für Com-Port
    Private IsActivated As Boolean
    Private FormIstGeschlossen As Boolean 'Welches Form ist geöffnet?
    Private IsNTFS As Boolean 'Dateisystem NTFS oder nicht?
    Private HasPrinter As Boolean 'Ist ein Drucker installiert?
    Private UseAuthentication As Boolean
    ''' <summary>
    ''' Each window field holds a single instance and stays Nothing until one is created. Closing
    ''' and disposing a form does not set its field back to Nothing, so a non-Nothing field does not
    ''' prove the window is still usable. Check IsDisposed before reusing it.
    ''' </summary>
    Private WartenFenster As frmWarten
    Friend _EinstellungenFenster As frmEinstellungen
    Private OnlineFenster As frmOnline
    Private StatistikFenster As frmStatistik
    Private Anzeigefenster As frmAnzeige
    Private LIMSFenster As frmLIMS
    Private FirmenFenster As frmCompany
    Private LOGFenster As frmLOG
    Private AdressFenster As frmAdressverwaltung
    Private GUIDFenster As frmGUID
    Private DatabaseSettingsFenster As frmDatabaseSettings
    Private ProbenortFenster As frmProbenorte
    Private LumiFenster As cmdNeu
    Private PumpenFenster As frmFP100
    Private MethodenFenster As frmMethodCenter
    Private dtAdresse As DataTable
    ''' <summary>
    ''' ReadOnly fixes only the reference. It can be assigned only in the declaration or a
    ''' constructor, but the tables and rows inside this DataSet can still be added, changed or
    ''' cleared.
    ''' </summary>
    Private ReadOnly dsGUID As DataSet 'GUID
    ''' <summary>
    ''' The same rule as dsGUID applies here: the reference is fixed after construction, its tables
    ''' and rows are not.
    ''' </summary>
    Private ReadOnly dsProbenorte As DataSet 'Probenorte
    Private ExportDataSet As DataSet
    Private ExportDataTable As DataTable
    Private ds_PF3SpecialMethods As DataSet
    Private dt_PF3SpecialMethods As DataTable
    Private ds_PF12PSpecialMethods As DataSet
    Private dt_PF12PSpecialMethods As DataTable
    ''' <summary>
    ''' Friend fields are visible to every type in this assembly, so other forms can read or replace
    ''' these shared objects. A replaced instance is what every later reader sees.
    ''' </summary>
    Friend _Version As clsDataProductVersion
    Friend _Schreibrechte As clsSchreibrechte 'Rechte, die eine eingeloggte Person hat (Originaldaten, Auswertung usw.)
    Friend _LIMS As clsLIMS_Set 'Klasse für alle Parameter für LIMS-Export
    Friend _MNUser As clsAnwender 'Klasse, die den angemeldeten Benutzer kapselt und alle Eigenschaften speichert, die in der Datenbank abgelegt sind
    Friend _Customer As clsKunde 'Klasse, die den Kunden kapselt
    Friend _Photometer As clsGerät 'Klasse, die das Gerät kapselt
    Friend _OfficeApplications As clsOfficeAppliactions 'Klasse für Software Office, Acrobat, OpenOffice ....
    Friend _MNDateCulture As CultureInfo 'Sprachunabhängige Kultur
    Friend _Encryptor As clsEncryptor 'Klasse für Ver- und Entschlüsselung (Sicherung der XML-Daten)
    Friend _Writer As clsMessageWriter 'Klasse für Ausgabe von Messergebnissen als XML, Text und netCDF
    Friend _OriginalWriter As clsOriginal 'Klasse für Schreiben der Originaldaten
    Friend _Com1 As clsRemoteControl ' Achtung: BackgroundWorker (bWorker) muss in der Klasse unter Ereignissen(Events!!!) initialisiert werden, ansonsten geht File->Clone nicht !!!
    Friend _lang As clsSprachverwaltung
    Friend _Internet As cls_Internet
    ''' <summary>
    ''' Because this field is named MsgBox, an unqualified MsgBox inside this class resolves to this
    ''' field and not to the Visual Basic MsgBox function. Write
    ''' Microsoft.VisualBasic.Interaction.MsgBox to reach the built-in dialog.
    ''' </summary>
    Private MsgBox As clsTopMostMessageBox 'Top Most Message Box
    ''' <summary>
    ''' This field is declared WithEvents outside the designer region, so Handles clauses naming
    ''' Timer3 only fire once an instance has been assigned to it.
    ''' </summary>
    Friend WithEvents Timer3 As New System.Windows.Forms.Timer

    Private CI As CultureInfo
    ''' <summary>
    ''' A Bitmap holds GDI+ resources. Overwriting this reference does not release the previous
    ''' image, which has to be disposed first.
    ''' </summary>
    Private MyBackgroundImage As Bitmap

    ''' <summary>
    ''' Enum fields start at the member whose value is 0, not at any chosen default.
    ''' </summary>
    Private LastPhotometer As enumPhotometer
    Private PresentPhotometer As enumPhotometer
    Friend _IsCustomerMode As Integer 'Für Customer Referenzvergleich PF050 (Zahlenwert)
    Private OpenGUIDCounter As Integer
    ''' <summary>
    ''' Form-level counters keep their values between print jobs. They start at 0 and then hold
    ''' whatever the last job left in them unless they are reset.
    ''' </summary>
    Private AktuelleZeile As Integer 'Zeile für AusdruckProtokoll
    Private MonthPos As Integer
    Private Seite As Integer 'Seitennummer für AusdruckProtokoll
    Private PrintFooter As Integer
    Private AnzahlSeiten As Integer

#End Region

#Region "Deklaration Properties"
    ''' <summary>
    ''' These auto-properties carry no logic. Until they are assigned, strings and arrays are
    ''' Nothing, numbers are 0 and Booleans are False. Readers of Value_Columns or Get_LIMS_Fields
    ''' must therefore allow for Nothing.
    ''' </summary>
    Friend Property Quanrantine_Path As String
    Private Property Is_32_Bit_Process As Boolean
    Private Property Is_64_Bit_System As Boolean
    Friend Property Last_Guid As String
    Private Property Save_Classic_Excel_Format As Boolean
    Friend Property Table_Digits As Integer
    Friend Property Value_Columns As Integer()
    Friend Property Get_Method_Path As String
    Friend Property Connection_Type As Integer
    Friend Property Save_To_DB As Boolean
    Friend Property DataBase_Name As String
    Friend Property Table_Name As String
    Friend Property Connection_String As String
    Friend Property Show_Progressbar As Boolean
    Private Property MN_Culture_String As String
    Friend Property Time_Format As String
    Friend Property Date_Format As String
    Friend Property dt_GUID As DataTable
    Friend Property ds_Adresse As DataSet
    Friend Property COM_List As String
    Friend Property Use_Logo As Boolean
    Friend Property Address_Path As String
    Friend Property Get_LIMS_Fields As String()
    Private Property Is_Network_Available As Boolean
    Friend Property Use_GUID As Boolean
    Friend Property Out_Of_Range As Boolean
    Friend Property MN_Message As frmMN_Message
    Friend Property Is_Save As Boolean
    Friend Property Break As Boolean
    Friend Property Error_Number As Integer
    Friend Property Message_Number As Integer
    Friend Property Last_File_Name As String
    Friend Property Last_File_Path As String
    Friend Property Customer_Data_Path As String 'Pfad auslesen aus customer.xml
    Private Property Database_Path As String
    Private Property Change_Sample_Place As Boolean
    Private Property Open_Excel_OO As Boolean
    Friend Property Protocol_Language As String
#End Region


#Region "Deklaration date und time"
    Friend Property netCDF_LOG_Path As String

#End Region

    Private components As System.ComponentModel.IContainer
#Region "Designer generated code"

    Friend WithEvents mnBioTox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnFP100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnMethodCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnExportMethods As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnImportMethods As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel8 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnRechte As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSaveWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnCopyWindow As System.Windows.Forms.ToolStripMenuItem
#End Region

End Class
