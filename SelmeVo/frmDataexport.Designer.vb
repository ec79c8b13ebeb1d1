Partial Class frmDataexport
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataexport))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel10 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel14 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel15 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel16 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel17 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel18 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel7 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel8 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnEinstellungen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLIMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCompanyName2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnAdressen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLOGFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnExportMethods = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnImportMethods = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnProbeorte = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnGUID = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnFP100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnRechte = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnBeenden = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnMessen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnOffline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnOnline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnMethode = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnOpenOriginal = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_Oonline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_Ooffline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnAusOriginal = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_O2online = New System.Windows.Forms.ToolStripMenuItem()
        Me.mn_O2offline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSetMessen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnBioTox = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnMethodCenter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnGrafik = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCopyGraphic = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSaveGraphic = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSaveWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnInfo2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnInfoUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.btnLesen = New System.Windows.Forms.ToolStripButton()
        Me.btnMessen = New System.Windows.Forms.ToolStripButton()
        Me.btnStatistik = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.btnSettings = New System.Windows.Forms.ToolStripButton()
        Me.btnInfo = New System.Windows.Forms.ToolStripButton()
        Me.btnEnde = New System.Windows.Forms.ToolStripButton()
        Me.btnInternet = New System.Windows.Forms.ToolStripButton()
        Me.PrintDocument2 = New System.Drawing.Printing.PrintDocument()
        Me.mnCopyWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel10, Me.ToolStripStatusLabel14, Me.ToolStripStatusLabel15, Me.ToolStripStatusLabel16, Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel5, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel17, Me.ToolStripStatusLabel18, Me.ToolStripStatusLabel6, Me.ToolStripStatusLabel7, Me.ToolStripStatusLabel8})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 739)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(1024, 24)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(59, 19)
        Me.ToolStripStatusLabel2.Text = "10:01:01"
        Me.ToolStripStatusLabel2.ToolTipText = "Uhrzeit"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(75, 19)
        Me.ToolStripStatusLabel3.Text = "2006-06-06"
        Me.ToolStripStatusLabel3.ToolTipText = "Datum"
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(53, 19)
        Me.ToolStripStatusLabel4.Text = "Bytes = "
        Me.ToolStripStatusLabel4.ToolTipText = "empfangene Bytes"
        '
        'ToolStripStatusLabel10
        '
        Me.ToolStripStatusLabel10.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel10.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel10.Name = "ToolStripStatusLabel10"
        Me.ToolStripStatusLabel10.Size = New System.Drawing.Size(27, 19)
        Me.ToolStripStatusLabel10.Text = "OK"
        Me.ToolStripStatusLabel10.ToolTipText = "Programmstatus"
        '
        'ToolStripStatusLabel14
        '
        Me.ToolStripStatusLabel14.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel14.Name = "ToolStripStatusLabel14"
        Me.ToolStripStatusLabel14.Size = New System.Drawing.Size(19, 19)
        Me.ToolStripStatusLabel14.Text = "A"
        '
        'ToolStripStatusLabel15
        '
        Me.ToolStripStatusLabel15.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel15.Name = "ToolStripStatusLabel15"
        Me.ToolStripStatusLabel15.Size = New System.Drawing.Size(18, 19)
        Me.ToolStripStatusLabel15.Text = "B"
        '
        'ToolStripStatusLabel16
        '
        Me.ToolStripStatusLabel16.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel16.Name = "ToolStripStatusLabel16"
        Me.ToolStripStatusLabel16.Size = New System.Drawing.Size(17, 19)
        Me.ToolStripStatusLabel16.Text = "L"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(40, 19)
        Me.ToolStripStatusLabel1.Text = "500 D"
        '
        'ToolStripStatusLabel5
        '
        Me.ToolStripStatusLabel5.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel5.Name = "ToolStripStatusLabel5"
        Me.ToolStripStatusLabel5.Size = New System.Drawing.Size(48, 19)
        Me.ToolStripStatusLabel5.Text = "COM 1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel17
        '
        Me.ToolStripStatusLabel17.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel17.Name = "ToolStripStatusLabel17"
        Me.ToolStripStatusLabel17.Size = New System.Drawing.Size(32, 19)
        Me.ToolStripStatusLabel17.Text = "NET"
        '
        'ToolStripStatusLabel18
        '
        Me.ToolStripStatusLabel18.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel18.Name = "ToolStripStatusLabel18"
        Me.ToolStripStatusLabel18.Size = New System.Drawing.Size(37, 19)
        Me.ToolStripStatusLabel18.Text = "SAVE"
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(123, 19)
        Me.ToolStripStatusLabel6.Text = "ToolStripStatusLabel6"
        '
        'ToolStripStatusLabel7
        '
        Me.ToolStripStatusLabel7.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel7.Name = "ToolStripStatusLabel7"
        Me.ToolStripStatusLabel7.Size = New System.Drawing.Size(123, 19)
        Me.ToolStripStatusLabel7.Text = "ToolStripStatusLabel7"
        '
        'ToolStripStatusLabel8
        '
        Me.ToolStripStatusLabel8.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel8.Name = "ToolStripStatusLabel8"
        Me.ToolStripStatusLabel8.Size = New System.Drawing.Size(123, 19)
        Me.ToolStripStatusLabel8.Text = "ToolStripStatusLabel8"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.GripMargin = New System.Windows.Forms.Padding(1, 1, 0, 1)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnSystem, Me.mnMessen, Me.mnBioTox, Me.mnMethodCenter, Me.mnGrafik, Me.mnInfo})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1024, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnSystem
        '
        Me.mnSystem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnEinstellungen, Me.mnLIMS, Me.mnCompanyName2, Me.mnAdressen, Me.mnLOGFiles, Me.mnExportMethods, Me.mnImportMethods, Me.ToolStripSeparator1, Me.mnProbeorte, Me.ToolStripSeparator16, Me.mnGUID, Me.ToolStripSeparator11, Me.mnFP100, Me.ToolStripSeparator4, Me.mnRechte, Me.ToolStripSeparator3, Me.mnBeenden})
        Me.mnSystem.Name = "mnSystem"
        Me.mnSystem.Size = New System.Drawing.Size(57, 20)
        Me.mnSystem.Text = "System"
        '
        'mnEinstellungen
        '
        Me.mnEinstellungen.Name = "mnEinstellungen"
        Me.mnEinstellungen.Size = New System.Drawing.Size(238, 22)
        Me.mnEinstellungen.Text = "Einstellungen"
        '
        'mnLIMS
        '
        Me.mnLIMS.Name = "mnLIMS"
        Me.mnLIMS.Size = New System.Drawing.Size(238, 22)
        Me.mnLIMS.Text = "LIMS "
        '
        'mnCompanyName2
        '
        Me.mnCompanyName2.Name = "mnCompanyName2"
        Me.mnCompanyName2.Size = New System.Drawing.Size(238, 22)
        Me.mnCompanyName2.Text = "Firmenname"
        '
        'mnAdressen
        '
        Me.mnAdressen.Name = "mnAdressen"
        Me.mnAdressen.Size = New System.Drawing.Size(238, 22)
        Me.mnAdressen.Text = "Adressen"
        '
        'mnLOGFiles
        '
        Me.mnLOGFiles.Name = "mnLOGFiles"
        Me.mnLOGFiles.Size = New System.Drawing.Size(238, 22)
        Me.mnLOGFiles.Text = "LOG Files"
        '
        'mnExportMethods
        '
        Me.mnExportMethods.Name = "mnExportMethods"
        Me.mnExportMethods.Size = New System.Drawing.Size(238, 22)
        Me.mnExportMethods.Text = "Kunden Methoden exportieren"
        '
        'mnImportMethods
        '
        Me.mnImportMethods.Name = "mnImportMethods"
        Me.mnImportMethods.Size = New System.Drawing.Size(238, 22)
        Me.mnImportMethods.Text = "Kunden Methoden importieren"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(235, 6)
        '
        'mnProbeorte
        '
        Me.mnProbeorte.Name = "mnProbeorte"
        Me.mnProbeorte.Size = New System.Drawing.Size(238, 22)
        Me.mnProbeorte.Text = "Probenorte verwalten"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(235, 6)
        '
        'mnGUID
        '
        Me.mnGUID.Name = "mnGUID"
        Me.mnGUID.Size = New System.Drawing.Size(238, 22)
        Me.mnGUID.Text = "GUID's verwalten"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(235, 6)
        '
        'mnFP100
        '
        Me.mnFP100.Name = "mnFP100"
        Me.mnFP100.Size = New System.Drawing.Size(238, 22)
        Me.mnFP100.Text = "FP 100"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(235, 6)
        '
        'mnRechte
        '
        Me.mnRechte.Name = "mnRechte"
        Me.mnRechte.Size = New System.Drawing.Size(238, 22)
        Me.mnRechte.Text = "Rechte-Report"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(235, 6)
        '
        'mnBeenden
        '
        Me.mnBeenden.Name = "mnBeenden"
        Me.mnBeenden.Size = New System.Drawing.Size(238, 22)
        Me.mnBeenden.Text = "Beenden"
        '
        'mnMessen
        '
        Me.mnMessen.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnOffline, Me.mnOnline, Me.mnMethode, Me.ToolStripSeparator5, Me.mnOpenOriginal, Me.mnAusOriginal, Me.mnSetMessen})
        Me.mnMessen.Name = "mnMessen"
        Me.mnMessen.Size = New System.Drawing.Size(59, 20)
        Me.mnMessen.Text = "&Messen"
        '
        'mnOffline
        '
        Me.mnOffline.Name = "mnOffline"
        Me.mnOffline.Size = New System.Drawing.Size(231, 22)
        Me.mnOffline.Text = "Speicher auslesen"
        '
        'mnOnline
        '
        Me.mnOnline.Name = "mnOnline"
        Me.mnOnline.Size = New System.Drawing.Size(231, 22)
        Me.mnOnline.Text = "Online Messen"
        '
        'mnMethode
        '
        Me.mnMethode.Name = "mnMethode"
        Me.mnMethode.Size = New System.Drawing.Size(231, 22)
        Me.mnMethode.Text = "Methode erstellen"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(228, 6)
        '
        'mnOpenOriginal
        '
        Me.mnOpenOriginal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mn_Oonline, Me.mn_Ooffline})
        Me.mnOpenOriginal.Name = "mnOpenOriginal"
        Me.mnOpenOriginal.Size = New System.Drawing.Size(231, 22)
        Me.mnOpenOriginal.Text = "Original anzeigen"
        '
        'mn_Oonline
        '
        Me.mn_Oonline.Name = "mn_Oonline"
        Me.mn_Oonline.Size = New System.Drawing.Size(108, 22)
        Me.mn_Oonline.Text = "online"
        '
        'mn_Ooffline
        '
        Me.mn_Ooffline.Name = "mn_Ooffline"
        Me.mn_Ooffline.Size = New System.Drawing.Size(108, 22)
        Me.mn_Ooffline.Text = "offline"
        '
        'mnAusOriginal
        '
        Me.mnAusOriginal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mn_O2online, Me.mn_O2offline})
        Me.mnAusOriginal.Name = "mnAusOriginal"
        Me.mnAusOriginal.Size = New System.Drawing.Size(231, 22)
        Me.mnAusOriginal.Text = "Aus Original wiederherstelllen"
        '
        'mn_O2online
        '
        Me.mn_O2online.Name = "mn_O2online"
        Me.mn_O2online.Size = New System.Drawing.Size(108, 22)
        Me.mn_O2online.Text = "online"
        '
        'mn_O2offline
        '
        Me.mn_O2offline.Name = "mn_O2offline"
        Me.mn_O2offline.Size = New System.Drawing.Size(108, 22)
        Me.mn_O2offline.Text = "offline"
        '
        'mnSetMessen
        '
        Me.mnSetMessen.Name = "mnSetMessen"
        Me.mnSetMessen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.mnSetMessen.Size = New System.Drawing.Size(231, 22)
        Me.mnSetMessen.Text = "Set messen"
        '
        'mnBioTox
        '
        Me.mnBioTox.Name = "mnBioTox"
        Me.mnBioTox.Size = New System.Drawing.Size(54, 20)
        Me.mnBioTox.Text = "BioTox"
        '
        'mnMethodCenter
        '
        Me.mnMethodCenter.Name = "mnMethodCenter"
        Me.mnMethodCenter.Size = New System.Drawing.Size(101, 20)
        Me.mnMethodCenter.Text = "Method-Center"
        '
        'mnGrafik
        '
        Me.mnGrafik.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnCopyGraphic, Me.mnSaveGraphic, Me.ToolStripSeparator6, Me.mnCopyWindow, Me.mnSaveWindow})
        Me.mnGrafik.Name = "mnGrafik"
        Me.mnGrafik.Size = New System.Drawing.Size(50, 20)
        Me.mnGrafik.Text = "Grafik"
        '
        'mnCopyGraphic
        '
        Me.mnCopyGraphic.Name = "mnCopyGraphic"
        Me.mnCopyGraphic.Size = New System.Drawing.Size(180, 22)
        Me.mnCopyGraphic.Text = "mnCopyGraphic"
        '
        'mnSaveGraphic
        '
        Me.mnSaveGraphic.Name = "mnSaveGraphic"
        Me.mnSaveGraphic.Size = New System.Drawing.Size(180, 22)
        Me.mnSaveGraphic.Text = "mnSaveGraphic"
        '
        'mnSaveWindow
        '
        Me.mnSaveWindow.Name = "mnSaveWindow"
        Me.mnSaveWindow.Size = New System.Drawing.Size(180, 22)
        Me.mnSaveWindow.Text = "mnSaveWindow"
        '
        'mnInfo
        '
        Me.mnInfo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnInfo2, Me.mnInfoUpdate})
        Me.mnInfo.Name = "mnInfo"
        Me.mnInfo.Size = New System.Drawing.Size(40, 20)
        Me.mnInfo.Text = "&Info"
        '
        'mnInfo2
        '
        Me.mnInfo2.Name = "mnInfo2"
        Me.mnInfo2.Size = New System.Drawing.Size(153, 22)
        Me.mnInfo2.Text = "Info"
        '
        'mnInfoUpdate
        '
        Me.mnInfoUpdate.Name = "mnInfoUpdate"
        Me.mnInfoUpdate.Size = New System.Drawing.Size(153, 22)
        Me.mnInfoUpdate.Text = "Update suchen"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip1.GripMargin = New System.Windows.Forms.Padding(20, 1, 1, 1)
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(28, 28)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.btnLesen, Me.btnMessen, Me.btnStatistik, Me.ToolStripSeparator2, Me.ToolStripLabel3, Me.btnSettings, Me.btnInfo, Me.btnEnde, Me.btnInternet})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(1)
        Me.ToolStrip1.Size = New System.Drawing.Size(1024, 44)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(90, 42)
        Me.ToolStripLabel1.Text = "QUARIRIA® : "
        '
        'btnLesen
        '
        Me.btnLesen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLesen.Image = CType(resources.GetObject("btnLesen.Image"), System.Drawing.Image)
        Me.btnLesen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLesen.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.btnLesen.Name = "btnLesen"
        Me.btnLesen.Size = New System.Drawing.Size(32, 42)
        Me.btnLesen.Text = "ToolStripButton1"
        Me.btnLesen.ToolTipText = "Photometer auslesen"
        '
        'btnMessen
        '
        Me.btnMessen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMessen.Image = CType(resources.GetObject("btnMessen.Image"), System.Drawing.Image)
        Me.btnMessen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMessen.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.btnMessen.Name = "btnMessen"
        Me.btnMessen.Size = New System.Drawing.Size(32, 42)
        Me.btnMessen.Text = "ToolStripButton1"
        Me.btnMessen.ToolTipText = "Küvette messen"
        '
        'btnStatistik
        '
        Me.btnStatistik.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStatistik.Image = CType(resources.GetObject("btnStatistik.Image"), System.Drawing.Image)
        Me.btnStatistik.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStatistik.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.btnStatistik.Name = "btnStatistik"
        Me.btnStatistik.Size = New System.Drawing.Size(32, 42)
        Me.btnStatistik.Text = "ToolStripButton1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 42)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(52, 42)
        Me.ToolStripLabel3.Text = "System : "
        '
        'btnSettings
        '
        Me.btnSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSettings.Image = CType(resources.GetObject("btnSettings.Image"), System.Drawing.Image)
        Me.btnSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSettings.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(32, 42)
        Me.btnSettings.Text = "ToolStripButton5"
        Me.btnSettings.ToolTipText = "Einstellungen"
        '
        'btnInfo
        '
        Me.btnInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInfo.Image = CType(resources.GetObject("btnInfo.Image"), System.Drawing.Image)
        Me.btnInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInfo.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(32, 42)
        Me.btnInfo.Text = "ToolStripButton6"
        Me.btnInfo.ToolTipText = "Info"
        '
        'btnEnde
        '
        Me.btnEnde.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEnde.Image = CType(resources.GetObject("btnEnde.Image"), System.Drawing.Image)
        Me.btnEnde.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEnde.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.btnEnde.Name = "btnEnde"
        Me.btnEnde.Size = New System.Drawing.Size(32, 42)
        Me.btnEnde.Text = "ToolStripButton2"
        Me.btnEnde.ToolTipText = "Programm beenden"
        '
        'btnInternet
        '
        Me.btnInternet.AutoSize = False
        Me.btnInternet.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnInternet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInternet.Image = My.Resources.Resources._logo_schmal
        Me.btnInternet.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnInternet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnInternet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInternet.Margin = New System.Windows.Forms.Padding(435, 0, 0, 0)
        Me.btnInternet.Name = "btnInternet"
        Me.btnInternet.Size = New System.Drawing.Size(160, 42)
        '
        'mnCopyWindow
        '
        Me.mnCopyWindow.Name = "mnCopyWindow"
        Me.mnCopyWindow.Size = New System.Drawing.Size(180, 22)
        Me.mnCopyWindow.Text = "mnCopyWindow"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(177, 6)
        '
        'frmDataexport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(1024, 763)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmDataexport"
        Me.Text = "MN QUARIRIA® Dataexport Software"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
End Class
