<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOnline
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            CleanUp()
        End If
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnMessen = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.pnlExport = New System.Windows.Forms.ToolStrip()
        Me.btnText = New System.Windows.Forms.ToolStripButton()
        Me.btnXML = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnExcelTabelle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnExcelDatensatz = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCalc = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnCalcTabelle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCalcDatensatz = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnhaengen = New System.Windows.Forms.ToolStripButton()
        Me.btnBioTox = New System.Windows.Forms.ToolStripButton()
        Me.DataGrid = New System.Windows.Forms.DataGridView()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.pnlExport.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnMessen, Me.btnStop})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'btnMessen
        '
        Me.btnMessen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMessen.Name = "btnMessen"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnStop.Enabled = False
        Me.btnStop.Name = "btnStop"
        '
        'pnlExport
        '
        Me.pnlExport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnText, Me.btnXML, Me.btnExcel, Me.btnCalc, Me.btnAnhaengen, Me.btnBioTox})
        Me.pnlExport.Name = "pnlExport"
        '
        'btnText
        '
        Me.btnText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnText.Name = "btnText"
        '
        'btnXML
        '
        Me.btnXML.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnXML.Name = "btnXML"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnExcelTabelle, Me.mnExcelDatensatz})
        Me.btnExcel.Name = "btnExcel"
        '
        'mnExcelTabelle
        '
        Me.mnExcelTabelle.Name = "mnExcelTabelle"
        '
        'mnExcelDatensatz
        '
        Me.mnExcelDatensatz.Name = "mnExcelDatensatz"
        '
        'btnCalc
        '
        Me.btnCalc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCalc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnCalcTabelle, Me.mnCalcDatensatz})
        Me.btnCalc.Name = "btnCalc"
        '
        'mnCalcTabelle
        '
        Me.mnCalcTabelle.Name = "mnCalcTabelle"
        '
        'mnCalcDatensatz
        '
        Me.mnCalcDatensatz.Name = "mnCalcDatensatz"
        '
        'btnAnhaengen
        '
        Me.btnAnhaengen.CheckOnClick = True
        Me.btnAnhaengen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAnhaengen.Name = "btnAnhaengen"
        '
        'btnBioTox
        '
        Me.btnBioTox.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBioTox.Name = "btnBioTox"
        Me.btnBioTox.Visible = False
        '
        'DataGrid
        '
        Me.DataGrid.AllowUserToAddRows = False
        Me.DataGrid.AllowUserToDeleteRows = True
        Me.DataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid.Name = "DataGrid"
        '
        'Timer1
        '
        Me.Timer1.Interval = 200
        '
        'frmOnline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 420)
        Me.Controls.Add(Me.DataGrid)
        Me.Controls.Add(Me.pnlExport)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmOnline"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.pnlExport.ResumeLayout(False)
        Me.pnlExport.PerformLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnMessen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlExport As System.Windows.Forms.ToolStrip
    Friend WithEvents btnText As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnXML As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnExcelTabelle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnExcelDatensatz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCalc As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnCalcTabelle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCalcDatensatz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAnhaengen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBioTox As System.Windows.Forms.ToolStripButton
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
