<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSaveMethod
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                CleanUp()
            End If
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblTitel = New System.Windows.Forms.Label()
        Me.txtTitel = New System.Windows.Forms.TextBox()
        Me.lblNummer = New System.Windows.Forms.Label()
        Me.numNummer = New System.Windows.Forms.NumericUpDown()
        Me.lblWellenlänge = New System.Windows.Forms.Label()
        Me.lblWL = New System.Windows.Forms.Label()
        Me.lblEinheitText = New System.Windows.Forms.Label()
        Me.lblEinheit = New System.Windows.Forms.Label()
        Me.lblKüvette = New System.Windows.Forms.Label()
        Me.lblKV = New System.Windows.Forms.Label()
        Me.lblVon = New System.Windows.Forms.Label()
        Me.txtVon = New System.Windows.Forms.TextBox()
        Me.lblBis = New System.Windows.Forms.Label()
        Me.txtBis = New System.Windows.Forms.TextBox()
        Me.lblDezimalen = New System.Windows.Forms.Label()
        Me.lstDezimalen = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblF0 = New System.Windows.Forms.Label()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.lblF3 = New System.Windows.Forms.Label()
        Me.lblF4 = New System.Windows.Forms.Label()
        Me.cmdSpeichern = New System.Windows.Forms.Button()
        Me.cmdAbbrechen = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.numNummer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitel
        '
        Me.lblTitel.AutoSize = True
        Me.lblTitel.Location = New System.Drawing.Point(12, 15)
        Me.lblTitel.Name = "lblTitel"
        Me.lblTitel.Size = New System.Drawing.Size(58, 16)
        Me.lblTitel.TabIndex = 0
        Me.lblTitel.Text = "Methode"
        '
        'txtTitel
        '
        Me.txtTitel.Location = New System.Drawing.Point(150, 12)
        Me.txtTitel.Name = "txtTitel"
        Me.txtTitel.Size = New System.Drawing.Size(220, 22)
        Me.txtTitel.TabIndex = 1
        '
        'lblNummer
        '
        Me.lblNummer.AutoSize = True
        Me.lblNummer.Location = New System.Drawing.Point(12, 45)
        Me.lblNummer.Name = "lblNummer"
        Me.lblNummer.Size = New System.Drawing.Size(58, 16)
        Me.lblNummer.TabIndex = 2
        Me.lblNummer.Text = "Nummer"
        '
        'numNummer
        '
        Me.numNummer.Location = New System.Drawing.Point(150, 42)
        Me.numNummer.Name = "numNummer"
        Me.numNummer.Size = New System.Drawing.Size(90, 22)
        Me.numNummer.TabIndex = 3
        '
        'lblWellenlänge
        '
        Me.lblWellenlänge.AutoSize = True
        Me.lblWellenlänge.Location = New System.Drawing.Point(12, 75)
        Me.lblWellenlänge.Name = "lblWellenlänge"
        Me.lblWellenlänge.Size = New System.Drawing.Size(80, 16)
        Me.lblWellenlänge.TabIndex = 4
        Me.lblWellenlänge.Text = "Wellenlänge"
        '
        'lblWL
        '
        Me.lblWL.AutoSize = True
        Me.lblWL.Location = New System.Drawing.Point(150, 75)
        Me.lblWL.Name = "lblWL"
        Me.lblWL.Size = New System.Drawing.Size(0, 16)
        Me.lblWL.TabIndex = 5
        '
        'lblEinheitText
        '
        Me.lblEinheitText.AutoSize = True
        Me.lblEinheitText.Location = New System.Drawing.Point(12, 100)
        Me.lblEinheitText.Name = "lblEinheitText"
        Me.lblEinheitText.Size = New System.Drawing.Size(50, 16)
        Me.lblEinheitText.TabIndex = 6
        Me.lblEinheitText.Text = "Einheit"
        '
        'lblEinheit
        '
        Me.lblEinheit.AutoSize = True
        Me.lblEinheit.Location = New System.Drawing.Point(150, 100)
        Me.lblEinheit.Name = "lblEinheit"
        Me.lblEinheit.Size = New System.Drawing.Size(0, 16)
        Me.lblEinheit.TabIndex = 7
        '
        'lblKüvette
        '
        Me.lblKüvette.AutoSize = True
        Me.lblKüvette.Location = New System.Drawing.Point(12, 125)
        Me.lblKüvette.Name = "lblKüvette"
        Me.lblKüvette.Size = New System.Drawing.Size(55, 16)
        Me.lblKüvette.TabIndex = 8
        Me.lblKüvette.Text = "Küvette"
        '
        'lblKV
        '
        Me.lblKV.AutoSize = True
        Me.lblKV.Location = New System.Drawing.Point(150, 125)
        Me.lblKV.Name = "lblKV"
        Me.lblKV.Size = New System.Drawing.Size(0, 16)
        Me.lblKV.TabIndex = 9
        '
        'lblVon
        '
        Me.lblVon.AutoSize = True
        Me.lblVon.Location = New System.Drawing.Point(12, 153)
        Me.lblVon.Name = "lblVon"
        Me.lblVon.Size = New System.Drawing.Size(30, 16)
        Me.lblVon.TabIndex = 10
        Me.lblVon.Text = "von"
        '
        'txtVon
        '
        Me.txtVon.Location = New System.Drawing.Point(150, 150)
        Me.txtVon.Name = "txtVon"
        Me.txtVon.Size = New System.Drawing.Size(90, 22)
        Me.txtVon.TabIndex = 11
        '
        'lblBis
        '
        Me.lblBis.AutoSize = True
        Me.lblBis.Location = New System.Drawing.Point(12, 183)
        Me.lblBis.Name = "lblBis"
        Me.lblBis.Size = New System.Drawing.Size(25, 16)
        Me.lblBis.TabIndex = 12
        Me.lblBis.Text = "bis"
        '
        'txtBis
        '
        Me.txtBis.Location = New System.Drawing.Point(150, 180)
        Me.txtBis.Name = "txtBis"
        Me.txtBis.Size = New System.Drawing.Size(90, 22)
        Me.txtBis.TabIndex = 13
        '
        'lblDezimalen
        '
        Me.lblDezimalen.AutoSize = True
        Me.lblDezimalen.Location = New System.Drawing.Point(12, 213)
        Me.lblDezimalen.Name = "lblDezimalen"
        Me.lblDezimalen.Size = New System.Drawing.Size(75, 16)
        Me.lblDezimalen.TabIndex = 14
        Me.lblDezimalen.Text = "Dezimalen"
        '
        'lstDezimalen
        '
        Me.lstDezimalen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstDezimalen.FormattingEnabled = True
        Me.lstDezimalen.Items.AddRange(New Object() {"0", "1", "2", "3"})
        Me.lstDezimalen.Location = New System.Drawing.Point(150, 210)
        Me.lstDezimalen.Name = "lstDezimalen"
        Me.lstDezimalen.Size = New System.Drawing.Size(90, 24)
        Me.lstDezimalen.TabIndex = 15
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblF0)
        Me.GroupBox1.Controls.Add(Me.lblF1)
        Me.GroupBox1.Controls.Add(Me.lblF2)
        Me.GroupBox1.Controls.Add(Me.lblF3)
        Me.GroupBox1.Controls.Add(Me.lblF4)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox1.Location = New System.Drawing.Point(15, 245)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(355, 140)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Photometer Faktoren"
        '
        'lblF0
        '
        Me.lblF0.AutoSize = True
        Me.lblF0.ForeColor = System.Drawing.Color.Blue
        Me.lblF0.Location = New System.Drawing.Point(12, 22)
        Me.lblF0.Name = "lblF0"
        Me.lblF0.Size = New System.Drawing.Size(39, 16)
        Me.lblF0.TabIndex = 0
        Me.lblF0.Text = "F0 = "
        '
        'lblF1
        '
        Me.lblF1.AutoSize = True
        Me.lblF1.ForeColor = System.Drawing.Color.Blue
        Me.lblF1.Location = New System.Drawing.Point(12, 44)
        Me.lblF1.Name = "lblF1"
        Me.lblF1.Size = New System.Drawing.Size(39, 16)
        Me.lblF1.TabIndex = 1
        Me.lblF1.Text = "F1 = "
        '
        'lblF2
        '
        Me.lblF2.AutoSize = True
        Me.lblF2.ForeColor = System.Drawing.Color.Blue
        Me.lblF2.Location = New System.Drawing.Point(12, 66)
        Me.lblF2.Name = "lblF2"
        Me.lblF2.Size = New System.Drawing.Size(39, 16)
        Me.lblF2.TabIndex = 2
        Me.lblF2.Text = "F2 = "
        '
        'lblF3
        '
        Me.lblF3.AutoSize = True
        Me.lblF3.ForeColor = System.Drawing.Color.Blue
        Me.lblF3.Location = New System.Drawing.Point(12, 88)
        Me.lblF3.Name = "lblF3"
        Me.lblF3.Size = New System.Drawing.Size(39, 16)
        Me.lblF3.TabIndex = 3
        Me.lblF3.Text = "F3 = "
        '
        'lblF4
        '
        Me.lblF4.AutoSize = True
        Me.lblF4.ForeColor = System.Drawing.Color.Blue
        Me.lblF4.Location = New System.Drawing.Point(12, 110)
        Me.lblF4.Name = "lblF4"
        Me.lblF4.Size = New System.Drawing.Size(39, 16)
        Me.lblF4.TabIndex = 4
        Me.lblF4.Text = "F4 = "
        '
        'cmdSpeichern
        '
        Me.cmdSpeichern.Location = New System.Drawing.Point(170, 398)
        Me.cmdSpeichern.Name = "cmdSpeichern"
        Me.cmdSpeichern.Size = New System.Drawing.Size(96, 30)
        Me.cmdSpeichern.TabIndex = 17
        Me.cmdSpeichern.Text = "Speichern"
        Me.cmdSpeichern.UseVisualStyleBackColor = True
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAbbrechen.Location = New System.Drawing.Point(274, 398)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Size = New System.Drawing.Size(96, 30)
        Me.cmdAbbrechen.TabIndex = 18
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.UseVisualStyleBackColor = True
        '
        'frmSaveMethod
        '
        Me.AcceptButton = Me.cmdSpeichern
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdAbbrechen
        Me.ClientSize = New System.Drawing.Size(384, 440)
        Me.Controls.Add(Me.lblTitel)
        Me.Controls.Add(Me.txtTitel)
        Me.Controls.Add(Me.lblNummer)
        Me.Controls.Add(Me.numNummer)
        Me.Controls.Add(Me.lblWellenlänge)
        Me.Controls.Add(Me.lblWL)
        Me.Controls.Add(Me.lblEinheitText)
        Me.Controls.Add(Me.lblEinheit)
        Me.Controls.Add(Me.lblKüvette)
        Me.Controls.Add(Me.lblKV)
        Me.Controls.Add(Me.lblVon)
        Me.Controls.Add(Me.txtVon)
        Me.Controls.Add(Me.lblBis)
        Me.Controls.Add(Me.txtBis)
        Me.Controls.Add(Me.lblDezimalen)
        Me.Controls.Add(Me.lstDezimalen)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdSpeichern)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaveMethod"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmSaveMethod"
        CType(Me.numNummer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitel As System.Windows.Forms.Label
    Friend WithEvents txtTitel As System.Windows.Forms.TextBox
    Friend WithEvents lblNummer As System.Windows.Forms.Label
    Friend WithEvents numNummer As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWellenlänge As System.Windows.Forms.Label
    Friend WithEvents lblWL As System.Windows.Forms.Label
    Friend WithEvents lblEinheitText As System.Windows.Forms.Label
    Friend WithEvents lblEinheit As System.Windows.Forms.Label
    Friend WithEvents lblKüvette As System.Windows.Forms.Label
    Friend WithEvents lblKV As System.Windows.Forms.Label
    Friend WithEvents lblVon As System.Windows.Forms.Label
    Friend WithEvents txtVon As System.Windows.Forms.TextBox
    Friend WithEvents lblBis As System.Windows.Forms.Label
    Friend WithEvents txtBis As System.Windows.Forms.TextBox
    Friend WithEvents lblDezimalen As System.Windows.Forms.Label
    Friend WithEvents lstDezimalen As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblF0 As System.Windows.Forms.Label
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents lblF2 As System.Windows.Forms.Label
    Friend WithEvents lblF3 As System.Windows.Forms.Label
    Friend WithEvents lblF4 As System.Windows.Forms.Label
    Friend WithEvents cmdSpeichern As System.Windows.Forms.Button
    Friend WithEvents cmdAbbrechen As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
