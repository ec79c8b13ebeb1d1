<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabaseSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatabaseSettings))
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lstConnection = New System.Windows.Forms.ComboBox()
        Me.rbtODBC = New System.Windows.Forms.RadioButton()
        Me.rbtOLE = New System.Windows.Forms.RadioButton()
        Me.rbtSQL_Server = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdCopySchema = New System.Windows.Forms.Button()
        Me.cmdPassword = New System.Windows.Forms.Button()
        Me.cmdUser_Name = New System.Windows.Forms.Button()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdCheckConnection = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.cmdDB_Name = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtTable = New System.Windows.Forms.TextBox()
        Me.txtConnection = New System.Windows.Forms.TextBox()
        Me.DataGrid = New System.Windows.Forms.DataGridView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdBeenden = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CheckBox1.Location = New System.Drawing.Point(12, 6)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(138, 20)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Save to Database"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstConnection)
        Me.GroupBox1.Controls.Add(Me.rbtODBC)
        Me.GroupBox1.Controls.Add(Me.rbtOLE)
        Me.GroupBox1.Controls.Add(Me.rbtSQL_Server)
        Me.GroupBox1.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox1.Location = New System.Drawing.Point(12, 30)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(844, 48)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Database"
        '
        'lstConnection
        '
        Me.lstConnection.FormattingEnabled = True
        Me.lstConnection.Location = New System.Drawing.Point(598, 14)
        Me.lstConnection.Name = "lstConnection"
        Me.lstConnection.Size = New System.Drawing.Size(211, 24)
        Me.lstConnection.TabIndex = 5
        '
        'rbtODBC
        '
        Me.rbtODBC.AutoSize = True
        Me.rbtODBC.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtODBC.ForeColor = System.Drawing.Color.Black
        Me.rbtODBC.Location = New System.Drawing.Point(423, 18)
        Me.rbtODBC.Name = "rbtODBC"
        Me.rbtODBC.Size = New System.Drawing.Size(130, 20)
        Me.rbtODBC.TabIndex = 4
        Me.rbtODBC.TabStop = True
        Me.rbtODBC.Text = "ODBC connection"
        Me.rbtODBC.UseVisualStyleBackColor = True
        '
        'rbtOLE
        '
        Me.rbtOLE.AutoSize = True
        Me.rbtOLE.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtOLE.ForeColor = System.Drawing.Color.Black
        Me.rbtOLE.Location = New System.Drawing.Point(228, 18)
        Me.rbtOLE.Name = "rbtOLE"
        Me.rbtOLE.Size = New System.Drawing.Size(119, 20)
        Me.rbtOLE.TabIndex = 3
        Me.rbtOLE.TabStop = True
        Me.rbtOLE.Text = "OLE connection"
        Me.rbtOLE.UseVisualStyleBackColor = True
        '
        'rbtSQL_Server
        '
        Me.rbtSQL_Server.AutoSize = True
        Me.rbtSQL_Server.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtSQL_Server.ForeColor = System.Drawing.Color.Black
        Me.rbtSQL_Server.Location = New System.Drawing.Point(17, 18)
        Me.rbtSQL_Server.Name = "rbtSQL_Server"
        Me.rbtSQL_Server.Size = New System.Drawing.Size(120, 20)
        Me.rbtSQL_Server.TabIndex = 2
        Me.rbtSQL_Server.TabStop = True
        Me.rbtSQL_Server.Text = "MS SQL Server "
        Me.rbtSQL_Server.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdCopySchema)
        Me.GroupBox2.Controls.Add(Me.cmdPassword)
        Me.GroupBox2.Controls.Add(Me.cmdUser_Name)
        Me.GroupBox2.Controls.Add(Me.cmdSearch)
        Me.GroupBox2.Controls.Add(Me.cmdCheckConnection)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtDatabase)
        Me.GroupBox2.Controls.Add(Me.cmdDB_Name)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtPassword)
        Me.GroupBox2.Controls.Add(Me.txtUser)
        Me.GroupBox2.Controls.Add(Me.txtTable)
        Me.GroupBox2.Controls.Add(Me.txtConnection)
        Me.GroupBox2.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox2.Location = New System.Drawing.Point(12, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(844, 168)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Settings"
        '
        'cmdCopySchema
        '
        Me.cmdCopySchema.Image = CType(resources.GetObject("cmdCopySchema.Image"), System.Drawing.Image)
        Me.cmdCopySchema.Location = New System.Drawing.Point(778, 52)
        Me.cmdCopySchema.Name = "cmdCopySchema"
        Me.cmdCopySchema.Size = New System.Drawing.Size(40, 40)
        Me.cmdCopySchema.TabIndex = 2206
        Me.cmdCopySchema.UseVisualStyleBackColor = True
        '
        'cmdPassword
        '
        Me.cmdPassword.Location = New System.Drawing.Point(451, 133)
        Me.cmdPassword.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdPassword.Name = "cmdPassword"
        Me.cmdPassword.Size = New System.Drawing.Size(25, 25)
        Me.cmdPassword.TabIndex = 2205
        Me.cmdPassword.Text = "!"
        Me.cmdPassword.UseVisualStyleBackColor = True
        '
        'cmdUser_Name
        '
        Me.cmdUser_Name.Location = New System.Drawing.Point(451, 106)
        Me.cmdUser_Name.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdUser_Name.Name = "cmdUser_Name"
        Me.cmdUser_Name.Size = New System.Drawing.Size(25, 25)
        Me.cmdUser_Name.TabIndex = 2204
        Me.cmdUser_Name.Text = "!"
        Me.cmdUser_Name.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.Image = CType(resources.GetObject("cmdSearch.Image"), System.Drawing.Image)
        Me.cmdSearch.Location = New System.Drawing.Point(723, 52)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(40, 40)
        Me.cmdSearch.TabIndex = 2202
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cmdCheckConnection
        '
        Me.cmdCheckConnection.Image = CType(resources.GetObject("cmdCheckConnection.Image"), System.Drawing.Image)
        Me.cmdCheckConnection.Location = New System.Drawing.Point(668, 52)
        Me.cmdCheckConnection.Name = "cmdCheckConnection"
        Me.cmdCheckConnection.Size = New System.Drawing.Size(40, 40)
        Me.cmdCheckConnection.TabIndex = 2201
        Me.cmdCheckConnection.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(10, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(107, 16)
        Me.Label5.TabIndex = 1074
        Me.Label5.Text = "Database name :"
        '
        'txtDatabase
        '
        Me.txtDatabase.Location = New System.Drawing.Point(186, 49)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(259, 22)
        Me.txtDatabase.TabIndex = 1073
        '
        'cmdDB_Name
        '
        Me.cmdDB_Name.Location = New System.Drawing.Point(451, 48)
        Me.cmdDB_Name.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdDB_Name.Name = "cmdDB_Name"
        Me.cmdDB_Name.Size = New System.Drawing.Size(25, 25)
        Me.cmdDB_Name.TabIndex = 1072
        Me.cmdDB_Name.Text = "!"
        Me.cmdDB_Name.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(10, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Password :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(10, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "User :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(10, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Table name :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(10, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Connection string :"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(186, 133)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(259, 22)
        Me.txtPassword.TabIndex = 3
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(186, 107)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(259, 22)
        Me.txtUser.TabIndex = 2
        '
        'txtTable
        '
        Me.txtTable.Location = New System.Drawing.Point(186, 79)
        Me.txtTable.Name = "txtTable"
        Me.txtTable.Size = New System.Drawing.Size(259, 22)
        Me.txtTable.TabIndex = 1
        '
        'txtConnection
        '
        Me.txtConnection.Location = New System.Drawing.Point(186, 21)
        Me.txtConnection.Name = "txtConnection"
        Me.txtConnection.Size = New System.Drawing.Size(652, 22)
        Me.txtConnection.TabIndex = 0
        '
        'DataGrid
        '
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Location = New System.Drawing.Point(18, 262)
        Me.DataGrid.Name = "DataGrid"
        Me.DataGrid.Size = New System.Drawing.Size(837, 260)
        Me.DataGrid.TabIndex = 3
        '
        'cmdBeenden
        '
        Me.cmdBeenden.Image = CType(resources.GetObject("cmdBeenden.Image"), System.Drawing.Image)
        Me.cmdBeenden.Location = New System.Drawing.Point(756, 529)
        Me.cmdBeenden.Name = "cmdBeenden"
        Me.cmdBeenden.Size = New System.Drawing.Size(40, 40)
        Me.cmdBeenden.TabIndex = 4203
        Me.cmdBeenden.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(816, 529)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(40, 40)
        Me.cmdOK.TabIndex = 4202
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmDatabaseSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(864, 574)
        Me.Controls.Add(Me.cmdBeenden)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.DataGrid)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Font = New System.Drawing.Font(My.Resources.Resources.Arial, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDatabaseSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmDatabaseSettings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtOLE As System.Windows.Forms.RadioButton
    Friend WithEvents rbtSQL_Server As System.Windows.Forms.RadioButton
    Friend WithEvents rbtODBC As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtTable As System.Windows.Forms.TextBox
    Friend WithEvents txtConnection As System.Windows.Forms.TextBox
    Friend WithEvents cmdDB_Name As System.Windows.Forms.Button
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cmdBeenden As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cmdCheckConnection As System.Windows.Forms.Button
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents lstConnection As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPassword As System.Windows.Forms.Button
    Friend WithEvents cmdUser_Name As System.Windows.Forms.Button
    Friend WithEvents cmdCopySchema As Button
End Class
