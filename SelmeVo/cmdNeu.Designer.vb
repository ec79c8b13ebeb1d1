Partial Class cmdNeu
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cmdNeu))
        Me.chkSimulation = New System.Windows.Forms.CheckBox()
        Me.txtProbe = New System.Windows.Forms.TextBox()
        Me.txtInitial = New System.Windows.Forms.TextBox()
        Me.lstVerfahren = New System.Windows.Forms.ComboBox()
        Me.lstUnit = New System.Windows.Forms.ComboBox()
        Me.lstAnzahl = New System.Windows.Forms.ComboBox()
        Me.lblProbe = New System.Windows.Forms.Label()
        Me.lblInitial = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.lblErgebnis_2 = New System.Windows.Forms.Label()
        Me.lblErgebnis_3 = New System.Windows.Forms.Label()
        Me.lblErgebnis_1 = New System.Windows.Forms.Label()
        Me.Grid1 = New System.Windows.Forms.DataGridView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Progress1 = New System.Windows.Forms.ProgressBar()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Picture2 = New System.Windows.Forms.PictureBox()
        Me.rbtHemmung = New System.Windows.Forms.RadioButton()
        Me.rbtGamma = New System.Windows.Forms.RadioButton()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.chkMin5 = New System.Windows.Forms.CheckBox()
        Me.chkMin15 = New System.Windows.Forms.CheckBox()
        Me.chkMin30 = New System.Windows.Forms.CheckBox()
        Me.gbEinstellungen = New System.Windows.Forms.GroupBox()
        Me.txtLOT = New System.Windows.Forms.TextBox()
        Me.lblLOT = New System.Windows.Forms.Label()
        Me.cmdLesen = New System.Windows.Forms.Button()
        Me.cmdAbbrechen = New System.Windows.Forms.Button()
        Me.cmdBerechnen = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdBeenden = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.lblNull = New System.Windows.Forms.Label()
        Me.lblOK = New System.Windows.Forms.Label()
        Me.lblD = New System.Windows.Forms.Label()
        Me.lblMinus = New System.Windows.Forms.Label()
        Me.chkPrintValues = New System.Windows.Forms.CheckBox()
        Me.Frame1.SuspendLayout()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbEinstellungen.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkSimulation
        '
        Me.chkSimulation.AutoSize = True
        Me.chkSimulation.Location = New System.Drawing.Point(375, 144)
        Me.chkSimulation.Name = "chkSimulation"
        Me.chkSimulation.Size = New System.Drawing.Size(96, 20)
        Me.chkSimulation.TabIndex = 15
        Me.chkSimulation.Text = "Simulation"
        Me.chkSimulation.UseVisualStyleBackColor = True
        '
        'txtProbe
        '
        Me.txtProbe.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProbe.ForeColor = System.Drawing.Color.Black
        Me.txtProbe.Location = New System.Drawing.Point(83, 21)
        Me.txtProbe.Name = "txtProbe"
        Me.txtProbe.Size = New System.Drawing.Size(398, 22)
        Me.txtProbe.TabIndex = 14
        '
        'txtInitial
        '
        Me.txtInitial.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInitial.ForeColor = System.Drawing.Color.Black
        Me.txtInitial.Location = New System.Drawing.Point(271, 78)
        Me.txtInitial.Name = "txtInitial"
        Me.txtInitial.Size = New System.Drawing.Size(78, 22)
        Me.txtInitial.TabIndex = 13
        '
        'lstVerfahren
        '
        Me.lstVerfahren.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstVerfahren.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstVerfahren.ForeColor = System.Drawing.Color.Black
        Me.lstVerfahren.FormattingEnabled = True
        Me.lstVerfahren.Location = New System.Drawing.Point(20, 109)
        Me.lstVerfahren.Name = "lstVerfahren"
        Me.lstVerfahren.Size = New System.Drawing.Size(463, 24)
        Me.lstVerfahren.TabIndex = 12
        '
        'lstUnit
        '
        Me.lstUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstUnit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstUnit.ForeColor = System.Drawing.Color.Black
        Me.lstUnit.FormattingEnabled = True
        Me.lstUnit.Location = New System.Drawing.Point(365, 78)
        Me.lstUnit.Name = "lstUnit"
        Me.lstUnit.Size = New System.Drawing.Size(118, 24)
        Me.lstUnit.TabIndex = 11
        '
        'lstAnzahl
        '
        Me.lstAnzahl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstAnzahl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstAnzahl.ForeColor = System.Drawing.Color.Black
        Me.lstAnzahl.FormattingEnabled = True
        Me.lstAnzahl.Location = New System.Drawing.Point(20, 81)
        Me.lstAnzahl.Name = "lstAnzahl"
        Me.lstAnzahl.Size = New System.Drawing.Size(86, 24)
        Me.lstAnzahl.TabIndex = 10
        '
        'lblProbe
        '
        Me.lblProbe.AutoSize = True
        Me.lblProbe.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProbe.ForeColor = System.Drawing.Color.Black
        Me.lblProbe.Location = New System.Drawing.Point(17, 21)
        Me.lblProbe.Name = "lblProbe"
        Me.lblProbe.Size = New System.Drawing.Size(50, 16)
        Me.lblProbe.TabIndex = 8
        Me.lblProbe.Text = "Probe :"
        '
        'lblInitial
        '
        Me.lblInitial.AutoSize = True
        Me.lblInitial.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInitial.ForeColor = System.Drawing.Color.Black
        Me.lblInitial.Location = New System.Drawing.Point(192, 81)
        Me.lblInitial.Name = "lblInitial"
        Me.lblInitial.Size = New System.Drawing.Size(79, 16)
        Me.lblInitial.TabIndex = 4
        Me.lblInitial.Text = "Initial value :"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.lblErgebnis_2)
        Me.Frame1.Controls.Add(Me.lblErgebnis_3)
        Me.Frame1.Controls.Add(Me.lblErgebnis_1)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.Color.Navy
        Me.Frame1.Location = New System.Drawing.Point(476, 484)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(507, 88)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Ergebnis"
        '
        'lblErgebnis_2
        '
        Me.lblErgebnis_2.AutoSize = True
        Me.lblErgebnis_2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErgebnis_2.ForeColor = System.Drawing.Color.Black
        Me.lblErgebnis_2.Location = New System.Drawing.Point(15, 47)
        Me.lblErgebnis_2.Name = "lblErgebnis_2"
        Me.lblErgebnis_2.Size = New System.Drawing.Size(44, 16)
        Me.lblErgebnis_2.TabIndex = 7
        Me.lblErgebnis_2.Text = "Initial"
        '
        'lblErgebnis_3
        '
        Me.lblErgebnis_3.AutoSize = True
        Me.lblErgebnis_3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErgebnis_3.ForeColor = System.Drawing.Color.Black
        Me.lblErgebnis_3.Location = New System.Drawing.Point(15, 68)
        Me.lblErgebnis_3.Name = "lblErgebnis_3"
        Me.lblErgebnis_3.Size = New System.Drawing.Size(44, 16)
        Me.lblErgebnis_3.TabIndex = 6
        Me.lblErgebnis_3.Text = "Initial"
        '
        'lblErgebnis_1
        '
        Me.lblErgebnis_1.AutoSize = True
        Me.lblErgebnis_1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErgebnis_1.ForeColor = System.Drawing.Color.Black
        Me.lblErgebnis_1.Location = New System.Drawing.Point(15, 24)
        Me.lblErgebnis_1.Name = "lblErgebnis_1"
        Me.lblErgebnis_1.Size = New System.Drawing.Size(44, 16)
        Me.lblErgebnis_1.TabIndex = 5
        Me.lblErgebnis_1.Text = "Initial"
        '
        'Grid1
        '
        Me.Grid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid1.Location = New System.Drawing.Point(12, 4)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Size = New System.Drawing.Size(971, 248)
        Me.Grid1.TabIndex = 3
        '
        'ToolTip1
        '
        '
        'Progress1
        '
        Me.Progress1.Location = New System.Drawing.Point(474, 287)
        Me.Progress1.Name = "Progress1"
        Me.Progress1.Size = New System.Drawing.Size(509, 10)
        Me.Progress1.TabIndex = 3009
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Picture2)
        Me.GroupBox1.Controls.Add(Me.rbtHemmung)
        Me.GroupBox1.Controls.Add(Me.rbtGamma)
        Me.GroupBox1.Controls.Add(Me.Picture1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 279)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(447, 350)
        Me.GroupBox1.TabIndex = 3010
        Me.GroupBox1.TabStop = False
        '
        'Picture2
        '
        Me.Picture2.Location = New System.Drawing.Point(9, 21)
        Me.Picture2.Name = "Picture2"
        Me.Picture2.Size = New System.Drawing.Size(414, 293)
        Me.Picture2.TabIndex = 3011
        Me.Picture2.TabStop = False
        '
        'rbtHemmung
        '
        Me.rbtHemmung.AutoSize = True
        Me.rbtHemmung.Location = New System.Drawing.Point(214, 320)
        Me.rbtHemmung.Name = "rbtHemmung"
        Me.rbtHemmung.Size = New System.Drawing.Size(155, 20)
        Me.rbtHemmung.TabIndex = 2
        Me.rbtHemmung.TabStop = True
        Me.rbtHemmung.Text = "Hemmung vs Konzentration"
        Me.rbtHemmung.UseVisualStyleBackColor = True
        '
        'rbtGamma
        '
        Me.rbtGamma.AutoSize = True
        Me.rbtGamma.Location = New System.Drawing.Point(32, 320)
        Me.rbtGamma.Name = "rbtGamma"
        Me.rbtGamma.Size = New System.Drawing.Size(143, 20)
        Me.rbtGamma.TabIndex = 1
        Me.rbtGamma.TabStop = True
        Me.rbtGamma.Text = "Gamma vs Konzentration"
        Me.rbtGamma.UseVisualStyleBackColor = True
        '
        'Picture1
        '
        Me.Picture1.Location = New System.Drawing.Point(9, 21)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Size = New System.Drawing.Size(414, 266)
        Me.Picture1.TabIndex = 0
        Me.Picture1.TabStop = False
        '
        'chkMin5
        '
        Me.chkMin5.AutoSize = True
        Me.chkMin5.Location = New System.Drawing.Point(20, 144)
        Me.chkMin5.Name = "chkMin5"
        Me.chkMin5.Size = New System.Drawing.Size(65, 20)
        Me.chkMin5.TabIndex = 16
        Me.chkMin5.Text = "5 Min."
        Me.chkMin5.UseVisualStyleBackColor = True
        '
        'chkMin15
        '
        Me.chkMin15.AutoSize = True
        Me.chkMin15.Location = New System.Drawing.Point(100, 144)
        Me.chkMin15.Name = "chkMin15"
        Me.chkMin15.Size = New System.Drawing.Size(72, 20)
        Me.chkMin15.TabIndex = 17
        Me.chkMin15.Text = "15 Min."
        Me.chkMin15.UseVisualStyleBackColor = True
        '
        'chkMin30
        '
        Me.chkMin30.AutoSize = True
        Me.chkMin30.Location = New System.Drawing.Point(178, 144)
        Me.chkMin30.Name = "chkMin30"
        Me.chkMin30.Size = New System.Drawing.Size(72, 20)
        Me.chkMin30.TabIndex = 18
        Me.chkMin30.Text = "30 Min."
        Me.chkMin30.UseVisualStyleBackColor = True
        '
        'gbEinstellungen
        '
        Me.gbEinstellungen.Controls.Add(Me.txtLOT)
        Me.gbEinstellungen.Controls.Add(Me.lblLOT)
        Me.gbEinstellungen.Controls.Add(Me.lstAnzahl)
        Me.gbEinstellungen.Controls.Add(Me.lstUnit)
        Me.gbEinstellungen.Controls.Add(Me.lstVerfahren)
        Me.gbEinstellungen.Controls.Add(Me.txtInitial)
        Me.gbEinstellungen.Controls.Add(Me.txtProbe)
        Me.gbEinstellungen.Controls.Add(Me.chkSimulation)
        Me.gbEinstellungen.Controls.Add(Me.chkMin30)
        Me.gbEinstellungen.Controls.Add(Me.chkMin5)
        Me.gbEinstellungen.Controls.Add(Me.chkMin15)
        Me.gbEinstellungen.Controls.Add(Me.lblProbe)
        Me.gbEinstellungen.Controls.Add(Me.lblInitial)
        Me.gbEinstellungen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbEinstellungen.ForeColor = System.Drawing.Color.Navy
        Me.gbEinstellungen.Location = New System.Drawing.Point(474, 303)
        Me.gbEinstellungen.Name = "gbEinstellungen"
        Me.gbEinstellungen.Size = New System.Drawing.Size(509, 178)
        Me.gbEinstellungen.TabIndex = 3011
        Me.gbEinstellungen.TabStop = False
        Me.gbEinstellungen.Text = "Einstellungen"
        '
        'txtLOT
        '
        Me.txtLOT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLOT.ForeColor = System.Drawing.Color.Black
        Me.txtLOT.Location = New System.Drawing.Point(83, 49)
        Me.txtLOT.Name = "txtLOT"
        Me.txtLOT.Size = New System.Drawing.Size(398, 22)
        Me.txtLOT.TabIndex = 20
        '
        'lblLOT
        '
        Me.lblLOT.AutoSize = True
        Me.lblLOT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLOT.ForeColor = System.Drawing.Color.Black
        Me.lblLOT.Location = New System.Drawing.Point(17, 49)
        Me.lblLOT.Name = "lblLOT"
        Me.lblLOT.Size = New System.Drawing.Size(68, 16)
        Me.lblLOT.TabIndex = 19
        Me.lblLOT.Text = "Test-LOT :"
        '
        'cmdLesen
        '
        Me.cmdLesen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLesen.ForeColor = System.Drawing.Color.Black
        Me.cmdLesen.Image = CType(resources.GetObject("cmdLesen.Image"), System.Drawing.Image)
        Me.cmdLesen.Location = New System.Drawing.Point(755, 575)
        Me.cmdLesen.Name = "cmdLesen"
        Me.cmdLesen.Size = New System.Drawing.Size(40, 40)
        Me.cmdLesen.TabIndex = 3008
        Me.cmdLesen.UseVisualStyleBackColor = True
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAbbrechen.ForeColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.Image = CType(resources.GetObject("cmdAbbrechen.Image"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(708, 575)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Size = New System.Drawing.Size(40, 40)
        Me.cmdAbbrechen.TabIndex = 3007
        Me.cmdAbbrechen.UseVisualStyleBackColor = True
        '
        'cmdBerechnen
        '
        Me.cmdBerechnen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBerechnen.ForeColor = System.Drawing.Color.Black
        Me.cmdBerechnen.Image = CType(resources.GetObject("cmdBerechnen.Image"), System.Drawing.Image)
        Me.cmdBerechnen.Location = New System.Drawing.Point(849, 575)
        Me.cmdBerechnen.Name = "cmdBerechnen"
        Me.cmdBerechnen.Size = New System.Drawing.Size(40, 40)
        Me.cmdBerechnen.TabIndex = 3004
        Me.cmdBerechnen.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.ForeColor = System.Drawing.Color.Black
        Me.cmdClear.Image = CType(resources.GetObject("cmdClear.Image"), System.Drawing.Image)
        Me.cmdClear.Location = New System.Drawing.Point(897, 575)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(40, 40)
        Me.cmdClear.TabIndex = 3003
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cmdBeenden
        '
        Me.cmdBeenden.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBeenden.ForeColor = System.Drawing.Color.Black
        Me.cmdBeenden.Image = CType(resources.GetObject("cmdBeenden.Image"), System.Drawing.Image)
        Me.cmdBeenden.Location = New System.Drawing.Point(943, 575)
        Me.cmdBeenden.Name = "cmdBeenden"
        Me.cmdBeenden.Size = New System.Drawing.Size(40, 40)
        Me.cmdBeenden.TabIndex = 3005
        Me.cmdBeenden.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrint.ForeColor = System.Drawing.Color.Black
        Me.cmdPrint.Image = CType(resources.GetObject("cmdPrint.Image"), System.Drawing.Image)
        Me.cmdPrint.Location = New System.Drawing.Point(803, 575)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(40, 40)
        Me.cmdPrint.TabIndex = 3002
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdLoad
        '
        Me.cmdLoad.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoad.ForeColor = System.Drawing.Color.Black
        Me.cmdLoad.Image = CType(resources.GetObject("cmdLoad.Image"), System.Drawing.Image)
        Me.cmdLoad.Location = New System.Drawing.Point(614, 574)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(40, 40)
        Me.cmdLoad.TabIndex = 3013
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Black
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.Location = New System.Drawing.Point(661, 574)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(40, 40)
        Me.cmdSave.TabIndex = 3014
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'lblNull
        '
        Me.lblNull.AutoSize = True
        Me.lblNull.Location = New System.Drawing.Point(12, 255)
        Me.lblNull.Name = "lblNull"
        Me.lblNull.Size = New System.Drawing.Size(89, 16)
        Me.lblNull.TabIndex = 3016
        Me.lblNull.Text = "NUL : zero value"
        '
        'lblOK
        '
        Me.lblOK.AutoSize = True
        Me.lblOK.Location = New System.Drawing.Point(344, 255)
        Me.lblOK.Name = "lblOK"
        Me.lblOK.Size = New System.Drawing.Size(115, 16)
        Me.lblOK.TabIndex = 3017
        Me.lblOK.Text = "# : utilisé dans le calcul"
        '
        'lblD
        '
        Me.lblD.AutoSize = True
        Me.lblD.Location = New System.Drawing.Point(167, 255)
        Me.lblD.Name = "lblD"
        Me.lblD.Size = New System.Drawing.Size(59, 16)
        Me.lblD.TabIndex = 3018
        Me.lblD.Text = "D : deleted"
        '
        'lblMinus
        '
        Me.lblMinus.AutoSize = True
        Me.lblMinus.Location = New System.Drawing.Point(258, 255)
        Me.lblMinus.Name = "lblMinus"
        Me.lblMinus.Size = New System.Drawing.Size(58, 16)
        Me.lblMinus.TabIndex = 3019
        Me.lblMinus.Text = "- : rejected"
        '
        'chkPrintValues
        '
        Me.chkPrintValues.AutoSize = True
        Me.chkPrintValues.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintValues.Location = New System.Drawing.Point(818, 618)
        Me.chkPrintValues.Name = "chkPrintValues"
        Me.chkPrintValues.Size = New System.Drawing.Size(111, 19)
        Me.chkPrintValues.TabIndex = 3020
        Me.chkPrintValues.Text = "Imprimer les valeurs"
        Me.chkPrintValues.UseVisualStyleBackColor = True
        '
        'cmdNeu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(994, 641)
        Me.Controls.Add(Me.chkPrintValues)
        Me.Controls.Add(Me.lblMinus)
        Me.Controls.Add(Me.lblD)
        Me.Controls.Add(Me.lblOK)
        Me.Controls.Add(Me.lblNull)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.gbEinstellungen)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Progress1)
        Me.Controls.Add(Me.cmdLesen)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdBerechnen)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdBeenden)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.Frame1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "cmdNeu"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmLumi"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbEinstellungen.ResumeLayout(False)
        Me.gbEinstellungen.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
