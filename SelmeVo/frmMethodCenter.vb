Imports System.Text.Encoding
Imports System.Text.StringBuilder
Imports System.Windows.Forms
Partial Friend Class frmMethodCenter
    Implements IMN_Form

#Region " Private Declarations "

    ''' <summary>
    ''' Owner form that supplies paths, language texts, user, device link, writer and encryptor. It
    ''' is set in Set_My_Parent and cleared in CleanUp; nearly every method dereferences it.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Invariant culture used for both DataSet locales and for ToString(CI) in log texts, so
    ''' numbers in messages look the same whatever the user's locale is.
    ''' </summary>
    Private CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Database set shown on the left. OpenDataFile renames it to LeftTableSet and its first table
    ''' to LeftTable whatever the source called them; the rest of the form addresses the table only
    ''' by that name.
    ''' </summary>
    Private ds1 As DataSet = Nothing
    Private ds2 As DataSet = Nothing
    ''' <summary>
    ''' Only table of ds2, named RightTable. Create_PF3_Table and Create_PF12P_Table rebuild its
    ''' columns for the present device kind.
    ''' </summary>
    Private dt2 As DataTable = Nothing
    ''' <summary>
    ''' Scratch row reused by the Fill_* loops; each pass points it at a newly created row before
    ''' adding it.
    ''' </summary>
    Private dr2 As DataRow = Nothing
    ''' <summary>
    ''' View over LeftTable with a DELETED filter, bound to DataGrid1. Soft-deleted rows stay in ds1
    ''' and are saved with it, but they are not shown.
    ''' </summary>
    Private dv1 As DataView = Nothing

    ''' <summary>
    ''' Filled by Get_Left_PF3_Method from the last parsed left row, or by New_Save_LeftPF3. Saving
    ''' to the device, printing and copying on the left side read this object, not the grid.
    ''' </summary>
    Private LeftPF3Method As clsPF3Method = Nothing
    ''' <summary>
    ''' Filled by DataGrid2Selected with a fresh read from the device for the parsed right row.
    ''' </summary>
    Private RightPF3Method As clsPF3Method = Nothing
    ''' <summary>
    ''' Single object reused by Fill_PF3_Table for every device read; only four of its values are
    ''' copied into each table row.
    ''' </summary>
    Private PF3Method As clsPF3Method = Nothing
    Private LeftPF12PMethod As clsPF12PMethod = Nothing
    Private RightPF12PMethod As clsPF12PMethod = Nothing
    Private PF12PMethod As clsPF12PMethod = Nothing

    ''' <summary>
    ''' Database file paths taken from the parent in Set_My_Parent. They are used for saving,
    ''' copying, recovery and EncryptIni.
    ''' </summary>
    Private PF3Methodenpfad As String = String.Empty
    Private PF12PMethodenpfad As String = String.Empty
    ''' <summary>
    ''' Holds the last method text built by Print_Method or Copy_Method.
    ''' </summary>
    Private Protokoll As String = String.Empty
    ''' <summary>
    ''' Value returned by Success; CleanUp resets it to False.
    ''' </summary>
    Private ErfolgreichGespeichert As Boolean = False
    ''' <summary>
    ''' Becomes True on the first Activated event. Until then, dirty-cell events raised while the
    ''' grids are bound during construction and Load do not commit edits.
    ''' </summary>
    Private LoadIsReady As Boolean = False

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Entry point that the owner calls before showing the form. The paths are stored first because
    ''' OpenDataFile passes them to EncryptIni, and texts and rights are set before the left
    ''' database is loaded and bound.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal Value As frmDataexport)
            MyParent = Value
            PF3Methodenpfad = MyParent.Spezial_PF3_Methoden_Path
            PF12PMethodenpfad = MyParent.Spezial_PF12P_Methoden_Path
            Call _SetText()
            Call CheckRights()
            ' Binds DataGrid1 while the form is not yet shown; Load prepares the columns again
            ' once it runs.
            Call OpenDataFile()
        End Set
    End Property
    ''' <summary>
    ''' Read by the owner after the form closes.
    ''' </summary>
    Friend ReadOnly Property Success() As Boolean
        Get
            Return ErfolgreichGespeichert
        End Get
    End Property

    ''' <summary>
    ''' Lets another form hand over a new PF3 method. It becomes the left method, is appended to the
    ''' database with the next free index and the file is rewritten at once.
    ''' </summary>
    Friend WriteOnly Property New_Save_LeftPF3() As clsPF3Method
        Set(ByVal Value As clsPF3Method)
            LeftPF3Method = Value
            ' Write_Into_PF3_XML_DataBase stamps Created and CreatedBy on the passed object
            ' itself, so the caller's instance carries the new values afterwards.
            Call Write_Into_PF3_XML_DataBase(Value)
            Call Save_PF3_Database()
        End Set
    End Property

    ''' <summary>
    ''' PF12P counterpart of New_Save_LeftPF3: store as left method, append a row, rewrite the file.
    ''' </summary>
    Friend WriteOnly Property New_Save_LeftPF12P() As clsPF12PMethod
        Set(ByVal Value As clsPF12PMethod)
            LeftPF12PMethod = Value
            Call Write_Into_PF12P_XML_DataBase(Value)
            Call Save_PF12P_Database()
        End Set
    End Property

#End Region

#Region "  Implemented "

    ''' <summary>
    ''' Releases the form's data and method objects through the parent's DisposeObject helper and
    ''' resets the parent's status label. A second call on a disposed form returns at once. Because
    ''' it leaves MyParent as Nothing, nothing that reads MyParent may run after it.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Return
        If MyParent IsNot Nothing Then MyParent.ToolStripStatusLabel4.Text = "0 Byte"
        Call frmDataexport.DisposeObject(ds1)
        Call frmDataexport.DisposeObject(dv1)
        Call frmDataexport.DisposeObject(dt2)
        Call frmDataexport.DisposeObject(ds2)
        Call frmDataexport.DisposeObject(LeftPF3Method)
        Call frmDataexport.DisposeObject(RightPF3Method)
        Call frmDataexport.DisposeObject(PF3Method)
        Call frmDataexport.DisposeObject(LeftPF12PMethod)
        Call frmDataexport.DisposeObject(RightPF12PMethod)
        Call frmDataexport.DisposeObject(PF12PMethod)
        dr2 = Nothing
        PF3Methodenpfad = String.Empty
        PF12PMethodenpfad = String.Empty
        Protokoll = String.Empty
        PF3Methodenpfad = Nothing
        PF12PMethodenpfad = Nothing
        Protokoll = Nothing
        ErfolgreichGespeichert = False
        MyParent = Nothing
        CI = Nothing
    End Sub

    ''' <summary>
    ''' Builds a report from a resource prefix, the form's type name, a resource separator, the
    ''' caller text, a newline and the exception text, then hands it to the parent. Any failure,
    ''' such as MyParent being Nothing after CleanUp, is swallowed, so reporting never throws back
    ''' into the caller's Catch.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim FehlerInfo As String = My.Resources.Resources.Form & Me.GetType.Name & My.Resources.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(FehlerInfo, e)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Friend Methods "

    ''' <summary>
    ''' Looks up each caption and tooltip by resource section and key in the parent's language
    ''' table. Everything sits in one Try, so a failed lookup leaves the captions after it
    ''' unchanged. Called from Set_My_Parent and again in Load.
    ''' </summary>
    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Me.Text")
            GroupBox1.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "GroupBox1")
            GroupBox2.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "GroupBox2")
            cm2CopyAndDelete.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextInDatenbankPlusLoeschen")
            cm2CopyToClipBoard.Text = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "MenuCopyClipboard")
            cm2CopyToDatabase.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextInDatenbank")
            cm2Delete.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "chkLoeschen")
            cm2Edit.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Me-2")
            cm2New.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Me-1")
            cm2Print.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextPrint")
            cmCopyDatabaseTo.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextCopyDatabase")
            cmCopyDatabaseToAndDecrypt.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextCopyEncryptedDatabase")
            cmCopyToClipBoard.Text = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "MenuCopyClipboard")
            cmCopyToPhotometer.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextCopyToPhotometer")
            cmEdit.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Me-4")
            cmLoeschen.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "chkLoeschen")
            cmNew.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Me-3")
            cmPrint.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextPrint")
            cmRestoreDeleted.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "cmdRestoreDeleted")
            cmRecover.Text = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "RecoverDatabase")
            ToolTip1.SetToolTip(cmdMethodeSpeichern, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipSave"))
            ToolTip1.SetToolTip(cmdMethodeLöschen, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipDelete"))
            ToolTip1.SetToolTip(cmdBeenden, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))
            ToolTip1.SetToolTip(cmdDatenBankLöschen, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipDeleteDB"))
            ToolTip1.SetToolTip(cmdDeleteDatabaseRow, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipDeleteDBRow"))
            ToolTip1.SetToolTip(cmdPhotometerLöschen, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipDeletePhotometer"))
            ToolTip1.SetToolTip(cmdCopyToDatabase, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipCopyToDatabase"))
            ToolTip1.SetToolTip(cmdDeletePhotometerRow, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipDeleteComplete"))
            ToolTip1.SetToolTip(cmdAlle2, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipAlle2"))
            ToolTip1.SetToolTip(cmdAlle1, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipAlle1"))
            ' The print tooltips are the print text with the general Preview text appended.
            ToolTip1.SetToolTip(cmdPrintLeft, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipPrint") & MyParent._lang.GetLangVal(My.Resources.General, "Preview"))
            ToolTip1.SetToolTip(cmdCopyLeft, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipCopy"))
            ToolTip1.SetToolTip(cmdPrintRight, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipPrint") & MyParent._lang.GetLangVal(My.Resources.General, "Preview"))
            ToolTip1.SetToolTip(cmdCopyRight, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipCopy"))
            ToolTip1.SetToolTip(cmdAbbrechen, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipAbbrechen"))
            ToolTip1.SetToolTip(cmdReload, MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ToolTipOpenPhotometer"))

        Catch ex As Exception
            Call WriteError("Sub _SetText", ex)
        End Try
    End Sub

#End Region

#Region " Constructor, Load etc. "

    ''' <summary>
    ''' Tooltip delays are in milliseconds: 500 before the first show, 100 between controls, 5000
    ''' visible. ds2 gets one empty RightTable here, so later code can refer to it by name before
    ''' any device has been read; its columns are added by Create_PF3_Table or Create_PF12P_Table.
    ''' </summary>
    Friend Sub New()
        Try
            Call InitializeComponent()
            ToolTip1.InitialDelay = 500
            ToolTip1.ReshowDelay = 100
            ToolTip1.AutoPopDelay = 5000
            ds2 = New DataSet("RightTableSet") With {.Locale = CI}
            dt2 = New DataTable("RightTable") With {.Locale = CI}
            ds2.Tables.Add(dt2)
        Catch ex As Exception
            Call WriteError("Sub New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised on every activation, but it only ever sets the flag to True.
    ''' </summary>
    Private Sub frmMethodCenter_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        LoadIsReady = True
    End Sub

    ''' <summary>
    ''' Sets a fixed size and fills the right grid when a device is already known. It then sets
    ''' rights-dependent menus and buttons and finally locks the size by making minimum and maximum
    ''' equal to the current size.
    ''' </summary>
    Private Sub frmMethodCenter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Width = 950
        Me.Height = 585
        ' Non-Vista systems get 12 pixels more height, so the client area matches: 585 becomes
        ' 597.
        If Not MyParent.Runs_On_Vista Then Me.Height += 12
        Try
            ' With a known device, the right table is filled from it and Reload is hidden. Without
            ' one, the right-hand context menu stays off and Reload is offered so the user can
            ' start a search.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                Call Fill_PF3_Table()
                Call EnableContextMenu()
                cmdReload.Enabled = False
                cmdReload.Visible = False
            ElseIf MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call Fill_PF12P_Table()
                Call EnableContextMenu()
                cmdReload.Enabled = False
                cmdReload.Visible = False
            Else
                Call DisableContextMenu()
                cmdReload.Enabled = True
                cmdReload.Visible = True
            End If
            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True
            ' An empty RightTable is cleared and the grid repainted, so no stale rows are drawn.
            If ds2.Tables("RightTable") IsNot Nothing Then
                If ds2.Tables("RightTable").Rows.Count = 0 Then
                    ds2.Tables("RightTable").Rows.Clear()
                    DataGrid2.Refresh()
                End If
            End If
            Call _SetText()
            ' Bound before the window had its place (Set_My_Parent): the grid may have made its
            ' columns anew since, so only the four are shown again.
            If ds1 IsNot Nothing Then Call PrepareLeftDataGrid()
            cmdAbbrechen.Visible = False
            ' Is_Save ties all eight controls to administrator plus authenticated. Otherwise copy,
            ' recover and both row deletes are on for everyone, and only restore, decrypted copy
            ' and the two full deletes need those rights. This runs after CheckRights and
            ' overrides it for these controls.
            If MyParent.Is_Save Then
                If MyParent._MNUser.Is_Administrator AndAlso MyParent._MNUser.Is_Authenticated Then
                    cmCopyDatabaseTo.Enabled = True
                    cmRecover.Enabled = True
                    cmRestoreDeleted.Enabled = True
                    cmCopyDatabaseToAndDecrypt.Enabled = True
                    cmdDatenBankLöschen.Enabled = True
                    cmdDeleteDatabaseRow.Enabled = True
                    cmdDeletePhotometerRow.Enabled = True
                    cmdPhotometerLöschen.Enabled = True
                Else
                    cmCopyDatabaseTo.Enabled = False
                    cmRecover.Enabled = False
                    cmRestoreDeleted.Enabled = False
                    cmCopyDatabaseToAndDecrypt.Enabled = False
                    cmdDatenBankLöschen.Enabled = False
                    cmdDeleteDatabaseRow.Enabled = False
                    cmdDeletePhotometerRow.Enabled = False
                    cmdPhotometerLöschen.Enabled = False
                End If
            Else
                cmCopyDatabaseTo.Enabled = True
                cmRecover.Enabled = True
                cmdDeleteDatabaseRow.Enabled = True
                cmdDeletePhotometerRow.Enabled = True
                If MyParent._MNUser.Is_Administrator AndAlso MyParent._MNUser.Is_Authenticated Then
                    cmRestoreDeleted.Enabled = True
                    cmCopyDatabaseToAndDecrypt.Enabled = True
                    cmdDatenBankLöschen.Enabled = True
                    cmdPhotometerLöschen.Enabled = True
                Else
                    cmRestoreDeleted.Enabled = False
                    cmCopyDatabaseToAndDecrypt.Enabled = False
                    cmdDatenBankLöschen.Enabled = False
                    cmdPhotometerLöschen.Enabled = False
                End If
            End If
            ' Gives the first row of each grid a white background.
            If DataGrid1.Rows.Count > 0 Then DataGrid1.Rows(0).DefaultCellStyle.BackColor = Color.White
            If DataGrid2.Rows.Count > 0 Then DataGrid2.Rows(0).DefaultCellStyle.BackColor = Color.White
            ' Clears the cancel flag that cmdAbbrechen sets on the parent.
            MyParent.Break = False
            lblToolTip.Text = String.Empty
            ' Runs last and sets several of the same buttons again by row count, so for those
            ' buttons it has the final say.
            Call CheckDataGrids()
            Me.MinimumSize = Size
            Me.MaximumSize = Size
        Catch ex As Exception
            Call WriteError("Sub Form_Load", ex)
        End Try
    End Sub

#End Region

#Region " Left DataGrid "

    ''' <summary>
    ''' dv1 exposes every database column, so all of them are hidden first and PrepareBothDatagrids
    ''' then shows the four list columns.
    ''' </summary>
    Private Sub PrepareLeftDataGrid()
        Try
            Dim i As Integer
            For i = 0 To DataGrid1.Columns.Count - 1
                DataGrid1.Columns(i).Visible = False
            Next i
            PrepareBothDatagrids(DataGrid1)
        Catch ex As Exception
            Call WriteError("Sub PrepareLeftDataGrid", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared set-up for both grids. It shows METHOD_NUMBER, METHOD_NAME, UNIT_INDEX and a
    ''' device-specific fourth column, with widths 70/100/100/100. Only the fourth column is
    ''' editable. A missing column name raises, and the exception is logged, so the settings after
    ''' it are skipped for that grid.
    ''' </summary>
    Private Sub PrepareBothDatagrids(ByRef dgv As DataGridView)
        Try
            Dim ValueSet As String = "USE_20_80"
            ' The fourth column is USE_20_80 for PF3 and FORM for PF12P, matching the RightTable
            ' columns made by the Create_* methods.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then ValueSet = "FORM"
            dgv.AllowUserToAddRows = False
            dgv.AllowUserToDeleteRows = False
            dgv.ReadOnly = False
            dgv.MultiSelect = True
            dgv.AllowUserToOrderColumns = True
            dgv.AllowUserToResizeColumns = True
            dgv.Columns("METHOD_NUMBER").Visible = True
            dgv.Columns("METHOD_NAME").Visible = True
            dgv.Columns("UNIT_INDEX").Visible = True
            dgv.Columns(ValueSet).Visible = True
            dgv.Columns("METHOD_NUMBER").ReadOnly = True
            dgv.Columns("METHOD_NAME").ReadOnly = True
            dgv.Columns("UNIT_INDEX").ReadOnly = True
            ' Only the value column takes edits; DataGrid1_CurrentCellDirtyStateChanged commits
            ' them straight away for column index 3 and above.
            dgv.Columns(ValueSet).ReadOnly = False
            dgv.Columns("METHOD_NUMBER").Width = 70
            dgv.Columns("METHOD_NAME").Width = 100
            dgv.Columns("UNIT_INDEX").Width = 100
            dgv.Columns(ValueSet).Width = 100
            ' Only the number column gets automatic sorting; the others keep the grid's default
            ' mode.
            dgv.Columns("METHOD_NUMBER").SortMode = DataGridViewColumnSortMode.Automatic
            dgv.Columns("METHOD_NUMBER").HeaderText = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Column1")
            dgv.Columns("METHOD_NAME").HeaderText = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Column2")
            dgv.Columns("UNIT_INDEX").HeaderText = "UNIT-Index"
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                dgv.Columns(ValueSet).HeaderText = "Form"
            Else
                dgv.Columns(ValueSet).HeaderText = "20 % - 80 %"
            End If
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Clears the selection, so no row counts as picked until the user clicks one.
            dgv.ClearSelection()
        Catch ex As Exception
            Call WriteError("Sub PrepareBothDatagrids, dgv.Name = " & dgv.Name, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True at once when a device is already known. Otherwise it searches through the
    ''' parent, gives up with False when _Com1.Status is False, and fills the table for whichever
    ''' kind was found. When the search runs but finds neither kind, it plays a sound and still
    ''' returns True. An exception gives False.
    ''' </summary>
    Private Function ConnectToPhotometer() As Boolean
        Try
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                ' Do nothing.
            ElseIf MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                ' Do nothing.
            Else
                ' The wait cursor is shown and pending messages are processed before the blocking
                ' search. This method does not reset the cursor; cmdMethodeSpeichern_Click does
                ' that at its end.
                Application.UseWaitCursor = True
                Application.DoEvents()
                MyParent.LookForPhotometer(Me.Name, frmDataexport.enumPhotometer.PF3, Nothing)
                If MyParent._Com1.Status = False Then Return False
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                    Call Fill_PF3_Table()
                    cmdReload.Visible = False
                ElseIf MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    Call Fill_PF12P_Table()
                    cmdReload.Visible = False
                Else
                    Media.SystemSounds.Hand.Play()
                End If
            End If
        Catch ex As Exception
            Call WriteError("Function ConnectToPhotometer", ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Destructive and edit commands need both flags, authenticated and administrator; failing
    ''' either one disables them all. Load and CheckDataGrids later set several of the same buttons
    ''' again.
    ''' </summary>
    Private Sub CheckRights()
        Try
            If MyParent._MNUser.Is_Authenticated = False OrElse MyParent._MNUser.Is_Administrator = False Then
                cmdMethodeLöschen.Enabled = False
                cmdDatenBankLöschen.Enabled = False
                cmdDeleteDatabaseRow.Enabled = False
                cmdPhotometerLöschen.Enabled = False
                cmdDeletePhotometerRow.Enabled = False
                cm2Edit.Enabled = False
                cmEdit.Enabled = False
                cm2Delete.Enabled = False
                cmLoeschen.Enabled = False
                cmCopyDatabaseToAndDecrypt.Enabled = False
                cmRestoreDeleted.Enabled = False
            Else
                cmdMethodeLöschen.Enabled = True
                cmdDatenBankLöschen.Enabled = True
                cmdDeleteDatabaseRow.Enabled = True
                cmdPhotometerLöschen.Enabled = True
                cmdDeletePhotometerRow.Enabled = True
                cmRestoreDeleted.Enabled = True
                cm2Edit.Enabled = True
                cmEdit.Enabled = True
                cm2Delete.Enabled = True
                cmLoeschen.Enabled = True
                cmCopyDatabaseToAndDecrypt.Enabled = True
            End If
        Catch ex As Exception
            Call WriteError("Sub CheckRights", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ContextMenuStrip2 and the copy-to-device item are switched together. Load and
    ''' cmdReload_Click enable them only once a PF3 or PF12P device is known.
    ''' </summary>
    Friend Sub DisableContextMenu()
        ContextMenuStrip2.Enabled = False
        cmCopyToPhotometer.Enabled = False
    End Sub

    Friend Sub EnableContextMenu()
        ContextMenuStrip2.Enabled = True
        cmCopyToPhotometer.Enabled = True
    End Sub

    ''' <summary>
    ''' In customer mode 1 the set comes from a file the user picks. Otherwise it is the parent's
    ''' set for the present device. With neither a device nor customer mode, ds1 keeps its earlier
    ''' value; when that is Nothing, the rename raises, the error is logged and the grid stays
    ''' unbound. cmdReload_Click calls this again in that case.
    ''' </summary>
    Private Sub OpenDataFile()
        Try
            If MyParent._IsCustomerMode = 1 Then
                If ds1 Is Nothing Then ds1 = New DataSet("LeftTableSet") With {.Locale = CI}
                ' The result of LoadCustomerDataset replaces the set made on the line above,
                ' including Nothing when the dialog is cancelled.
                ds1 = LoadCustomerDataset()
            Else
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    ds1 = MyParent.Get_Special_PF12P_Methods_Data_Set
                End If
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                    ds1 = MyParent.Get_Special_PF3_Methods_Data_Set
                End If
            End If
            ' Renaming makes the set reachable as LeftTable whatever names the source used.
            ds1.DataSetName = "LeftTableSet"
            ds1.Tables(0).TableName = "LeftTable"
            Call SetDatagridView()
            ' EncryptIni is called with True on the present device's file after loading.
            ' RecoverDatabase calls it with False and reads its result as a check of the file.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then MyParent.EncryptIni(PF12PMethodenpfad, True)
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then MyParent.EncryptIni(PF3Methodenpfad, True)
            Call PrepareLeftDataGrid()
        Catch ex As Exception
            Call WriteError("Sub OpenDataFile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new view, so earlier filters and sorts do not carry over. Rows with the
    ''' same number and name are ordered by CREATED descending. Callers ignore the Boolean result;
    ''' failures are logged.
    ''' </summary>
    Private Function SetDatagridView() As Boolean
        Try
            dv1 = New DataView(ds1.Tables("LeftTable"))
            ' DataView filter syntax. A row flagged DELETED drops out of the grid at once, while
            ' it stays in ds1 and in the saved file.
            dv1.RowFilter = "[DELETED] = False"
            dv1.Sort = "Method_NUMBER, Method_NAME, CREATED DESC"
            DataGrid1.DataSource = dv1
            ' A new data source brings all its columns back: show again only the four of the grid.
            Call PrepareLeftDataGrid()
            DataGrid1.Invalidate()
            DataGrid1.Refresh()
            Return True
        Catch ex As Exception
            Call WriteError("Function SetDatagridView", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the parent's parse of the chosen file. It returns Nothing when the dialog is not
    ''' confirmed, the file no longer exists or an exception occurs.
    ''' </summary>
    Private Function LoadCustomerDataset() As DataSet
        Try
            Dim ofdRes As New DialogResult
            Dim OFileName As String = String.Empty
            Using Of1 As OpenFileDialog = New OpenFileDialog()
                With Of1
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .DefaultExt = My.Resources.ExtXML
                    .InitialDirectory = MyParent.Customer_Data_Path
                    ' This title is a fixed string and is not taken from the language table like
                    ' the other texts.
                    .Title = "Kunden-Methodendaten importieren"
                End With
                ofdRes = Of1.ShowDialog()
                If ofdRes <> DialogResult.OK Then Return Nothing
                OFileName = Of1.FileName
            End Using
            If IO.File.Exists(OFileName) Then
                Return MyParent.Get_Customer_Methods_Data_Set(OFileName)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Call WriteError("Function LoadCustomerDataset", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The parent's ShowNoRights returning True stops the method. Every row flagged DELETED is
    ''' cleared and one message per row is passed to the writer. The file for the present device is
    ''' then rewritten, and the restored rows show again through dv1's filter.
    ''' </summary>
    Private Sub RestoreDeleted()
        If MyParent.ShowNoRights Then Return
        Try
            Dim i As Integer
            Dim SaveMessage As String
            For i = 0 To ds1.Tables("LeftTable").Rows.Count - 1
                If CBool(ds1.Tables("LeftTable").Rows(i)("DELETED")) Then
                    ds1.Tables("LeftTable").Rows(i)("DELETED") = False
                    ' Column 1 of the row supplies the text that identifies the restored method in
                    ' the message.
                    MyParent._Writer.Save_Message = "   --- method " & ds1.Tables("LeftTable").Rows(i).Item(1).ToString & " restored from pc data base"
                End If
            Next i
            DataGrid1.Refresh()
            ' With no known device nothing is saved; the restored flags then exist only in memory.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then Call Save_PF12P_Database()
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then Call Save_PF3_Database()
            SaveMessage = "  --- deleted database entries recovered by " & MyParent._MNUser.User_Name
            MyParent._Writer.Save_Message = SaveMessage
        Catch ex As Exception
            Call WriteError("Sub RestoreDeleted", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the database file into a folder the user chooses, either as is or, after a rights
    ''' check, run through the parent's encryptor Decrypt. The folder dialog starts in the file's
    ''' own folder when the file exists, otherwise in Data_Path.
    ''' </summary>
    Private Sub CopyDatabase(ByVal Decrypt As Boolean, ByVal Methodenpfad As String)
        Try
            Dim f As DialogResult
            Dim DirName As String = String.Empty
            Dim OFileName As String = String.Empty
            If Decrypt Then
                If MyParent.ShowNoRights Then Return
            End If
            Using myFolderBrowserDialog As New FolderBrowserDialog
                With myFolderBrowserDialog
                    .ShowNewFolderButton = True
                    .Description = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "ContextCopyDatabase")
                    If IO.File.Exists(Methodenpfad) Then
                        ' Splits the path at the last backslash. For Base\Sub\m.xml, OFileName
                        ' becomes m.xml and SelectedPath becomes Base\Sub\. Replace removes every
                        ' occurrence of the file name from the path, not only the last one.
                        Dim i As Integer = Methodenpfad.LastIndexOf("\", StringComparison.Ordinal)
                        OFileName = Methodenpfad.Substring(i + 1)
                        .SelectedPath = Methodenpfad.Replace(OFileName, String.Empty)
                    Else
                        ' When the file is missing, OFileName stays empty and the dialog opens at
                        ' the parent's Data_Path.
                        .SelectedPath = frmDataexport.Data_Path
                    End If
                    f = .ShowDialog(Me)
                    If f = DialogResult.Cancel OrElse f = DialogResult.Abort Then
                        DirName = String.Empty
                    Else
                        DirName = .SelectedPath
                        If Decrypt Then
                            ' Reads the file as text in the encoding named by the EncWindows1252
                            ' resource. The text goes through Set_Data, Decrypt and Get_Data in
                            ' that order, and the result is written under the same file name in
                            ' the chosen folder; FileMode.Create replaces an existing file.
                            Dim Data As String = MyParent._Writer.ReadText(Methodenpfad, IO.FileMode.Open, GetEncoding(My.Resources.EncWindows1252))
                            MyParent._Encryptor.Set_Data = Data
                            MyParent._Encryptor.Decrypt()
                            Data = MyParent._Encryptor.Get_Data
                            MyParent._Writer.SaveText(Data, IO.Path.Combine(DirName, OFileName), IO.FileMode.Create, GetEncoding(My.Resources.EncWindows1252))
                        Else
                            ' File.Copy without the overwrite flag throws when the target already
                            ' exists; the catch below logs that.
                            IO.File.Copy(Methodenpfad, IO.Path.Combine(DirName, OFileName))
                        End If
                    End If
                End With
            End Using
            Dim SaveMessage As String = String.Empty
            If Not Decrypt Then
                SaveMessage = "  - backup copy Of method database created by " & MyParent._MNUser.User_Name & " at " & DirName & OFileName
                MyParent._Writer.Save_Message = SaveMessage
            Else
                SaveMessage = "  - decrypted text copy Of method database created by " & MyParent._MNUser.User_Name & " at " & DirName & OFileName
                MyParent._Writer.Save_Message = SaveMessage
            End If
        Catch ex As Exception
            Call WriteError("Sub CopyDatabase, Decrypt = " & Decrypt.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores a chosen file as the live database after shifting the existing generations back by
    ''' one Old suffix. EncryptIni with False is then used as a check: on failure it logs, and under
    ''' Is_Save it tells the user and deletes the restored file. Both outcomes end by reloading via
    ''' OpenDataFile.
    ''' </summary>
    Private Sub RecoverDatabase(ByVal Methodenpfad As String)
        Try
            If MyParent.ShowNoRights Then Return
            Dim f As DialogResult
            Dim DirName As String = String.Empty
            Dim OFileName As String = String.Empty
            Dim SaveMessage As String = String.Empty
            Dim IsOK As Boolean
            Using myOpenFileDialog As New OpenFileDialog
                With myOpenFileDialog
                    ' DirName holds the file-name part here and NewDir the folder left after
                    ' removing it, used as the dialog's start folder when it exists.
                    Dim i As Integer = Methodenpfad.LastIndexOf("\", StringComparison.Ordinal)
                    DirName = Methodenpfad.Substring(i + 1)
                    Dim NewDir As String = Methodenpfad.Replace(DirName, String.Empty)
                    If IO.Directory.Exists(NewDir) Then
                        .InitialDirectory = NewDir
                    Else
                        .InitialDirectory = frmDataexport.Data_Path
                    End If
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Multiselect = False
                    .DefaultExt = My.Resources.ExtXML
                    .Title = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "RecoverDatabase")
                    f = .ShowDialog()
                    ' Cancel or Abort ends the method before any file is touched.
                    If f = DialogResult.Cancel OrElse f = DialogResult.Abort Then Return
                    OFileName = .FileName
                End With
                If IO.File.Exists(OFileName) Then
                    ' Each generation moves one suffix older, from the oldest to the youngest, so
                    ' each name is deleted before the next step copies onto it; the oldest
                    ' generation is overwritten.
                    If IO.File.Exists(Methodenpfad & My.Resources.Old & My.Resources.Old) Then
                        IO.File.Copy(Methodenpfad & My.Resources.Old & My.Resources.Old, Methodenpfad & My.Resources.Old & My.Resources.Old & My.Resources.Old, True)
                        IO.File.Delete(Methodenpfad & My.Resources.Old & My.Resources.Old)
                    End If
                    If IO.File.Exists(Methodenpfad & My.Resources.Old) Then
                        IO.File.Copy(Methodenpfad & My.Resources.Old, Methodenpfad & My.Resources.Old & My.Resources.Old)
                        IO.File.Delete(Methodenpfad & My.Resources.Old)
                    End If
                    If IO.File.Exists(Methodenpfad) Then
                        IO.File.Copy(Methodenpfad, Methodenpfad & My.Resources.Old)
                        IO.File.Delete(Methodenpfad)
                    End If
                    ' The target name is free at this point, because the rotation above deleted
                    ' the live file.
                    IO.File.Copy(OFileName, Methodenpfad)
                Else
                    ' When the chosen file vanished after the dialog, only a sound plays; the log
                    ' line, the check and the reload below still run on the existing file.
                    Media.SystemSounds.Asterisk.Play()
                End If
            End Using
            SaveMessage = "  --- backup copy of method database recovered by " & MyParent._MNUser.User_Name & " from " & OFileName
            MyParent._Writer.Save_Message = SaveMessage
            ' False from EncryptIni is reported as a corrupted or externally changed file.
            IsOK = MyParent.EncryptIni(Methodenpfad, False)
            If Not IsOK Then
                MyParent._Writer.Save_Message = "   --- method file Is corrupted / externally changed"
                If MyParent.Is_Save Then
                    SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "CorruptDataFile2") & vbNewLine
                    SaveMessage &= "'" & Methodenpfad & "'"
                    MyParent.My_Information(SaveMessage)
                    ' Under Is_Save, the file that failed the check is removed before reloading,
                    ' so OpenDataFile then runs without it.
                    IO.File.Delete(Methodenpfad)
                    MyParent._Writer.Save_Message = "   --- method file deleted due to security settings"
                End If
                Call OpenDataFile()
            Else
                Call OpenDataFile()
            End If
        Catch ex As Exception
            Call WriteError("Sub RecoverDatabase", ex)
        End Try
    End Sub

#End Region

#Region " Right DataGrid "

    ''' <summary>
    ''' Removes by position in RightTable. An index out of range raises and the exception is logged;
    ''' the grid follows because it is bound to the table.
    ''' </summary>
    Private Sub RemoveRightTableRow(ByVal R As Integer)
        Try
            Dim dr As DataRow = ds2.Tables("RightTable").Rows(R)
            ds2.Tables("RightTable").Rows.Remove(dr)
        Catch ex As Exception
            Call WriteError("Sub RemoveRightTableRow, R = " & R.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first RightTable row whose column 0 equals the number. For rows 2001, 2005,
    ''' 2005, removing 2005 takes out only the row at index 1. Exit For also keeps the loop from
    ''' reading rows after the collection shrank. An empty table returns before the Try.
    ''' </summary>
    Private Sub RemoveFromRightTable(ByVal MethodNumber As Integer)
        If ds2.Tables("RightTable").Rows.Count - 1 < 0 Then
            Exit Sub
        End If
        Try
            Dim drr As DataRow
            For i As Integer = 0 To ds2.Tables("RightTable").Rows.Count - 1
                drr = ds2.Tables("RightTable").Rows(i)
                If CInt(drr.Item(0)) = MethodNumber Then
                    Call RemoveRightTableRow(i)
                    Exit For
                End If
            Next
            DataGrid2.Refresh()
        Catch ex As Exception
            Call WriteError("Sub RemoveFromRightTable, MethodNumber = " & MethodNumber.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes grid rows whose second cell is blank after trimming; DBNull gives an empty string
    ''' through ToString. After a full photometer clear the grid holds one blank row: i is 0, the
    ''' row goes, i becomes 1, and the test against Count - 1 = -1 ends the loop.
    ''' </summary>
    Private Sub RemoveEmptyLines(ByVal T As DataGridView)
        Dim i As Integer = 0
        Dim line As String
        Dim dgvr As DataGridViewRow
        Try
            Do
                dgvr = T.Rows(i)
                If dgvr IsNot Nothing Then
                    line = dgvr.Cells(1).Value.ToString.Trim
                    If line = String.Empty Then
                        T.Rows.Remove(dgvr)
                    End If
                    i += 1
                End If
            Loop Until i >= T.Rows.Count - 1
        Catch ex As Exception
            Call WriteError("Sub RemoveEmptyLines", ex)
        End Try
    End Sub

#End Region

#Region " XML DataBase "

    ''' <summary>
    ''' Returns one more than the largest column-0 value, counting soft-deleted rows too. Values 3,
    ''' 7, 5 give 8, and an empty table gives 0 from the start value -1. A DBNull in column 0 makes
    ''' CInt throw, which yields -99.
    ''' </summary>
    Private Function GetMaxLeftIndex() As Integer
        Try
            Dim maxindex As Integer = -1
            For i As Integer = 0 To ds1.Tables("LeftTable").Rows.Count - 1
                If CInt(ds1.Tables("LeftTable").Rows(i).Item(0)) > maxindex Then maxindex = CInt(ds1.Tables("LeftTable").Rows(i).Item(0))
            Next i
            Return maxindex + 1
        Catch ex As Exception
            Call WriteError("Function GetMaxLeftIndex", ex)
            Return -99
        End Try
    End Function

#End Region

#Region " Print & Copy "

    ''' <summary>
    ''' Builds the method text for side 0 (left) or 1 (right) from the last parsed method object and
    ''' sends it to the parent's print routine. Holding exactly Control, and no other modifier,
    ''' passes True as the third argument.
    ''' </summary>
    Private Sub Print_Method(ByVal Side As Integer)
        Try
            ' Side = 0 = Left
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Protokoll = Get_PF12P_Method_Text(Side)
            Else
                Protokoll = Get_PF3_Method_Text(Side)
            End If
            If Protokoll <> String.Empty Then
                If ModifierKeys = Keys.Control Then
                    MyParent.Print_Protocol(Protokoll, Me.Text, True)
                Else
                    MyParent.Print_Protocol(Protokoll, Me.Text, False)
                End If
            End If
        Catch ex As Exception
            Call WriteError("Sub Print_Method", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same text as printing, copied to the clipboard. With Use_GUID, a document ID from WriteGUID
    ''' is appended, tagged with the side number, so the clipboard text is not empty even when the
    ''' method text is.
    ''' </summary>
    Private Sub Copy_Method(ByVal Side As Integer)
        Try
            ' Side = 0 = Left
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Protokoll = Get_PF12P_Method_Text(Side)
            Else
                Protokoll = Get_PF3_Method_Text(Side)
            End If
            If MyParent.Use_GUID Then
                Dim ID As String = String.Empty
                ID = MyParent.WriteGUID("MethodCenterToClipboard", Side.ToString(CI))
                Protokoll &= vbNewLine & "Document ID : " & ID
            End If
            If Protokoll <> String.Empty Then Clipboard.SetText(Protokoll)
        Catch ex As Exception
            Call WriteError("Sub Copy_Method, Side = " & Side.ToString(CI), ex)
        End Try
    End Sub

#End Region

#Region " Buttons & EnableDisable "

    ''' <summary>
    ''' Switches button sets by whether each grid has rows. The right set is applied after the left
    ''' one, so buttons that both sets share end up following the right grid.
    ''' </summary>
    Private Sub CheckDataGrids()
        Try
            If DataGrid1.Rows.Count > 0 Then
                EnableLeft()
            Else
                Call DisableLeft()
            End If
            If DataGrid2.Rows.Count > 0 Then
                EnableRight()
            Else
                Call DisableRight()
            End If
        Catch ex As Exception
            Call WriteError("Sub CheckDataGrids", ex)
        End Try
    End Sub

    ''' <summary>
    ''' cmdMethodeLöschen and cmdAlle2 belong to both the left and right sets; the later call in
    ''' CheckDataGrids decides their state.
    ''' </summary>
    Private Sub EnableLeft()
        cmdMethodeSpeichern.Enabled = True
        cmdMethodeLöschen.Enabled = True
        cmdPrintLeft.Enabled = True
        cmdCopyLeft.Enabled = True
        cmdDeleteDatabaseRow.Enabled = True
        cmdAlle2.Enabled = True
        cmdDatenBankLöschen.Enabled = True
        cmdAbbrechen.Enabled = True
    End Sub

    Private Sub DisableLeft()
        cmdMethodeSpeichern.Enabled = False
        cmdMethodeLöschen.Enabled = False
        cmdPrintLeft.Enabled = False
        cmdCopyLeft.Enabled = False
        cmdDeleteDatabaseRow.Enabled = False
        cmdAlle2.Enabled = False
        cmdDatenBankLöschen.Enabled = False
        cmdAbbrechen.Enabled = False
    End Sub

    ''' <summary>
    ''' Buttons that act on the right grid, plus the two shared with the left set.
    ''' </summary>
    Private Sub EnableRight()
        cmdCopyToDatabase.Enabled = True
        cmdMethodeLöschen.Enabled = True
        cmdPrintRight.Enabled = True
        cmdCopyRight.Enabled = True
        cmdDeletePhotometerRow.Enabled = True
        cmdAlle2.Enabled = True
        cmdPhotometerLöschen.Enabled = True
    End Sub

    Private Sub DisableRight()
        cmdCopyToDatabase.Enabled = False
        cmdMethodeLöschen.Enabled = False
        cmdPrintRight.Enabled = False
        cmdCopyRight.Enabled = False
        cmdDeletePhotometerRow.Enabled = False
        cmdAlle2.Enabled = False
        cmdPhotometerLöschen.Enabled = False
    End Sub

#End Region

#Region " PF3 "

    ''' <summary>
    ''' Rebuilds RightTable's columns for PF3, with type names read from resources, in the order
    ''' that column indexes 0–3 are written elsewhere. Re-assigning DataSource makes the grid create
    ''' its columns again, which is why PrepareBothDatagrids follows on the filling path.
    ''' </summary>
    Private Sub Create_PF3_Table()
        Try
            ds2.Tables("RightTable").Columns.Clear()
            ds2.Tables("RightTable").Columns.Add("METHOD_NUMBER", Type.GetType(My.Resources.SysInt32))
            ds2.Tables("RightTable").Columns.Add("METHOD_NAME", Type.GetType(My.Resources.SysStr))
            ds2.Tables("RightTable").Columns.Add("UNIT_INDEX", Type.GetType(My.Resources.SysInt32))
            ds2.Tables("RightTable").Columns.Add("USE_20_80", Type.GetType(My.Resources.SysBool))
            ds2.Tables("RightTable").AcceptChanges()
            ds2.AcceptChanges()
            DataGrid2.DataSource = ds2.Tables("RightTable")
            DataGrid2.Refresh()
        Catch ex As Exception
            Call WriteError("Sub Create_PF3_Table", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the device's method number list and, for numbers 2000–2999 only, loads each method
    ''' into the shared PF3Method and adds a four-value row. A failing row is logged by the inner
    ''' Try and the loop goes on with the next number.
    ''' </summary>
    Private Sub Fill_PF3_Table()
        Call Create_PF3_Table()
        ' This call sits outside the Try, so an exception from the device list goes up to the
        ' caller's handler.
        Dim pMId() As Integer = MyParent._Com1.GetPF3Methods()
        Try
            PF3Method = New clsPF3Method
            Dim i, Ii As Integer
            If pMId.Length > 0 Then
                Ii = pMId.GetUpperBound(0)
                For i = 0 To Ii
                    If pMId(i) > 1999 AndAlso pMId(i) < 3000 Then
                        If MyParent._Com1.GetPF3MethodByNumber(PF3Method, pMId(i)) Then
                            Try
                                dr2 = ds2.Tables("RightTable").NewRow
                                dr2.Item(0) = PF3Method.Number
                                ' Name entry with key 0 of the method's TestName dictionary.
                                dr2.Item(1) = PF3Method.TestName.Item(0).ToString
                                dr2.Item(2) = PF3Method.UnitIndex
                                dr2.Item(3) = PF3Method.Use2080
                                ds2.Tables("RightTable").Rows.Add(dr2)
                            Catch ex As Exception
                                Call WriteError("Fill_PF3_Table I", ex)
                            End Try
                        End If
                    End If
                Next
            End If
            Call PrepareBothDatagrids(DataGrid2)
        Catch ex As Exception
            Call WriteError("Fill_PF3_Table II", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the named cells of the selected row into a new LeftPF3Method, including columns the
    ''' grid hides; dv1 must carry all of them. ChangeInDevice, Major and Revision get fixed values.
    ''' A failed conversion midway leaves a partly filled new object in place of the previous one.
    ''' </summary>
    Private Sub Get_Left_PF3_Method(ByVal r As DataGridViewRow)
        Try
            LeftPF3Method = New clsPF3Method
            With LeftPF3Method
                .ID = CInt(r.Cells("METHOD_ID").Value)
                .BlockType = CInt(r.Cells("BLOCK_TYPE").Value)
                .ChangeInDevice = Pf3Objects.eTestChangeTypes.add
                .E0 = CSng(r.Cells("E0").Value)
                .FollowingTestNumber = CInt(r.Cells("FOLLOWING_TEST_NUMBER").Value)
                .IsActive = CBool(r.Cells("IS_ACTIVE").Value)
                .IsInDevice = CBool(r.Cells("IS_IN_DEVICE").Value)
                .IsLocale = CBool(r.Cells("IS_LOCALE").Value)
                .LED = CInt(r.Cells("LED").Value)
                .Major = 1
                .MaxVal = CSng(r.Cells("MAXVAL").Value)
                .MinVal = CSng(r.Cells("MINVAL").Value)
                .NeedZero = CBool(r.Cells("NEED_ZERO").Value)
                .NoCalcSwitch = CBool(r.Cells("NO_CALC_SWITCH").Value)
                .NoOneTimeZero = CBool(r.Cells("NO_ONE_TIME_ZERO").Value)
                .Number = CInt(r.Cells("METHOD_NUMBER").Value)
                .OffsetIndex = CInt(r.Cells("OFFSET_INDEX").Value)
                .Reaktionszeit = CInt(r.Cells("REAKTION_TIME").Value)
                .Revision = 1
                .ShowInMenu = CBool(r.Cells("SHOW_IN_MENUE").Value)
                .Use2080 = CBool(r.Cells("USE_20_80").Value)
                .Stellen = CInt(r.Cells("DIGITS").Value)
                ' The name becomes the only entry, under key 0, which is the key the text and
                ' table code read.
                .TestName = New Collections.Generic.SerializableDictionary(Of Integer, String) From {{0, r.Cells("METHOD_NAME").Value.ToString.Trim}}
                .UnitIndex = CInt(r.Cells("UNIT_INDEX").Value)
                .X0 = CSng(r.Cells("X0").Value)
                .X1 = CSng(r.Cells("X1").Value)
                .X2 = CSng(r.Cells("X2").Value)
                .X3 = CSng(r.Cells("X3").Value)
                .X4 = CSng(r.Cells("X4").Value)
                .Xln = CSng(r.Cells("XLN").Value)
                .Created = r.Cells("CREATED").Value.ToString.Trim
                .CreatedBy = r.Cells("CREATED_BY").Value.ToString.Trim

            End With
        Catch ex As Exception
            Call WriteError("Sub Get_Left_Method, r = " & r.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a new, visible database row with the next index in column 0, after stamping Created
    ''' and CreatedBy on the given method object. Nothing is written to disk here; callers save
    ''' through Save_PF3_Database when needed.
    ''' </summary>
    Private Sub Write_Into_PF3_XML_DataBase(ByVal Method As clsPF3Method)
        Try
            Dim dr As DataRow = ds1.Tables("LeftTable").NewRow
            dr.Item(0) = GetMaxLeftIndex()
            With Method
                .Created = MyParent.Get_Date_String
                .CreatedBy = MyParent._MNUser.User_Name
                dr.Item("BLOCK_TYPE") = .BlockType
                dr.Item("E0") = .E0
                dr.Item("FOLLOWING_TEST_NUMBER") = .FollowingTestNumber
                dr.Item("IS_ACTIVE") = .IsActive
                dr.Item("IS_IN_DEVICE") = .IsInDevice
                dr.Item("IS_LOCALE") = .IsLocale
                dr.Item("LED") = .LED
                dr.Item("MAXVAL") = .MaxVal
                dr.Item("MINVAL") = .MinVal
                dr.Item("NEED_ZERO") = .NeedZero
                dr.Item("NO_CALC_SWITCH") = .NoCalcSwitch
                dr.Item("NO_ONE_TIME_ZERO") = .NoOneTimeZero
                dr.Item("METHOD_NUMBER") = .Number
                dr.Item("OFFSET_INDEX") = .OffsetIndex
                dr.Item("REAKTION_TIME") = .Reaktionszeit
                dr.Item("SHOW_IN_MENUE") = .ShowInMenu
                dr.Item("USE_20_80") = .Use2080
                dr.Item("DIGITS") = .Stellen
                dr.Item("METHOD_NAME") = .TestName.Item(0).Trim
                dr.Item("UNIT_INDEX") = .UnitIndex
                dr.Item("X0") = .X0
                dr.Item("X1") = .X1
                dr.Item("X2") = .X2
                dr.Item("X3") = .X3
                dr.Item("X4") = .X4
                dr.Item("XLN") = .Xln
                dr.Item("CREATED") = .Created
                dr.Item("CREATED_BY") = .CreatedBy
                dr.Item("DELETED") = False
            End With
            ds1.Tables("LeftTable").Rows.Add(dr)
            ' AcceptChanges marks the rows unchanged. The file save writes the whole set
            ' regardless of row state.
            ds1.Tables("LeftTable").AcceptChanges()
            ds1.AcceptChanges()
            ' Rebinding shows the new row through the filter and re-hides the extra columns.
            Call SetDatagridView()
        Catch ex As Exception
            Call WriteError("Sub Write_Into_PF3_XML_DataBase, Method = " & Method.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a four-value row to RightTable from the given method and repaints the grid.
    ''' </summary>
    Private Sub Write_To_Right_PF3_Table(ByVal Neu As clsPF3Method)
        Try
            Dim dr As DataRow = ds2.Tables("RightTable").NewRow
            dr.Item(0) = Neu.Number
            dr.Item(1) = Neu.TestName.Item(0).ToString
            dr.Item(2) = Neu.UnitIndex
            dr.Item(3) = Neu.Use2080
            ds2.Tables("RightTable").Rows.Add(dr)
            DataGrid2.Refresh()
        Catch ex As Exception
            Call WriteError("Sub Write_To_Right_PF3_Table, Neu = " & Neu.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the old file, writes all of ds1 as XML in the resource-named encoding, then calls
    ''' EncryptIni with True on the new file. Soft-deleted rows are written too, which is what lets
    ''' RestoreDeleted bring them back.
    ''' </summary>
    Private Sub Save_PF3_Database()
        Try
            If IO.File.Exists(PF3Methodenpfad) Then IO.File.Delete(PF3Methodenpfad)
            ds1.Tables("LeftTable").AcceptChanges()
            ds1.AcceptChanges()
            MyParent._Writer.DS_Save_XML(PF3Methodenpfad, ds1, GetEncoding(My.Resources.EncWindows1252))
            Call MyParent.EncryptIni(PF3Methodenpfad, True)
        Catch ex As Exception
            Call WriteError("Sub Save_PF3_Database", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Column 0 of the right table holds the method number, which is passed to the device delete.
    ''' The device result is not checked; the log line is written either way, and removing the table
    ''' row is left to the caller.
    ''' </summary>
    Private Sub Delete_From_PF3(ByRef row As DataGridViewRow)
        Try
            If row IsNot Nothing Then
                Dim DMethodNumber As Integer = CInt(row.Cells(0).Value)
                MyParent._Com1.DeletePF3Method(DMethodNumber)
                MyParent._Writer.Save_Message = "   --- method " & DMethodNumber.ToString(CI) & " deleted from phototmeter"
            End If
        Catch ex As Exception
            Call WriteError("Sub Delete_From_PF3, row = " & row.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a multi-line report of the left or right PF3 method. Any other Side returns an empty
    ''' string. When the chosen object is Nothing, the exception is logged and whatever was appended
    ''' so far, here nothing, is returned.
    ''' </summary>
    Private Function Get_PF3_Method_Text(ByVal Side As Integer) As String
        Dim Method As clsPF3Method
        Dim TextMessage As New System.Text.StringBuilder(1000)
        Try
            ' Side = 0 = Left;  = 1 Right
            If Side = 0 Then
                Method = LeftPF3Method
            ElseIf Side = 1 Then
                Method = RightPF3Method
            Else
                Return String.Empty
            End If
            With Method
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.frmScandaten, "Label1") & " : " & .TestName.Item(0).ToString & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.Photometer, "Nummer") & " : " & .Number.ToString(CI) & vbNewLine)
                ' The wavelength comes from the parent for the method's LED value, with the PF3
                ' flag True.
                TextMessage.Append(MyParent._lang.GetLangVal("frmCreateMethod", "WL") & " : " & MyParent.GetPhotometerWavelength(.LED, True) & " nm" & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.General, "Decimals") & " : " & .Stellen.ToString(CI) & vbNewLine)
                ' CStr formats with the current culture while ToString(CI) uses the invariant one;
                ' under a comma-decimal locale, 1.5 appears as 1,5 in the E and F lines but as 1.5
                ' in the limit lines.
                TextMessage.Append("E0 : " & CStr(.E0) & vbNewLine)
                TextMessage.Append("F0 : " & CStr(.X0) & vbNewLine)
                TextMessage.Append("F1 : " & CStr(.X1) & vbNewLine)
                TextMessage.Append("F2 : " & CStr(.X2) & vbNewLine)
                TextMessage.Append("F3 : " & CStr(.X3) & vbNewLine)
                TextMessage.Append("F4 : " & CStr(.X4) & vbNewLine)
                TextMessage.Append("Fln : " & CStr(.Xln) & vbNewLine)
                TextMessage.Append("Block : " & .BlockType.ToString(CI) & vbNewLine)
                TextMessage.Append("LED : " & .LED.ToString(CI) & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal("frmCreateMethod", "lblReaktionszeit2") & " : " & CStr(.Reaktionszeit) & vbNewLine)
                TextMessage.Append("Unit_Index : " & CStr(.UnitIndex) & vbNewLine)
                TextMessage.Append("FollowingTestNumber : " & .FollowingTestNumber.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("Max. Value : " & .MaxVal.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("Min Value : " & .MinVal.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("Need Zero Measuremnet : " & .NeedZero.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("Show In Menu : " & .ShowInMenu.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("20 % - 80 %  : " & .Use2080.ToString(CI).Trim)
            End With
        Catch ex As Exception
            Call WriteError("Function Get_PF3_Method_Text, Side = " & Side.ToString(CI), ex)
        End Try
        Return TextMessage.ToString
    End Function

    ''' <summary>
    ''' Adds a right-table row from LeftPF3Method after a successful device write. It is called
    ''' before a temporary renumbering is undone, so the row shows the number used on the device.
    ''' </summary>
    Private Sub Write_Into_Right_PF3_Table()
        Try
            Dim dr As DataRow = ds2.Tables("RightTable").NewRow
            With LeftPF3Method
                dr.Item(0) = .Number
                dr.Item(1) = .TestName.Item(0).ToString
                dr.Item(2) = .UnitIndex
                dr.Item(3) = .Use2080
            End With
            ds2.Tables("RightTable").Rows.Add(dr)
        Catch ex As Exception
            Call WriteError("Sub Write_Into_Right_PF3_Table", ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each selected left row, up to 100 of them, the row is parsed into LeftPF3Method and its
    ''' number checked on the device. A free number is written directly. A taken number leads
    ''' non-administrators to an offer of a different number and administrators to an overwrite
    ''' question, in which case the method is deleted and then written again.
    ''' </summary>
    Private Sub PF3MethodeSpeichern()
        Dim DoAgain As Boolean
        Dim ErrorMessage As String = String.Empty
        Try
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Application.UseWaitCursor = True
            Dim i As Integer
            ' With 150 rows selected, Ii is 149 and is capped to 99, so SelectedRows 0–99 are
            ' handled and the remaining 50 are ignored.
            Dim Ii As Integer = DataGrid1.SelectedRows.Count - 1
            If Ii > 99 Then Ii = 99
            For i = 0 To Ii
                ' Rows whose number cell is outside 2000–2999 return False and are skipped.
                If DataGrid1Selected(i) Then
                    DoAgain = MyParent._Com1.IsPF3MethodNumberFree(LeftPF3Method.Number)
                    If DoAgain Then
                        DoAgain = MyParent._Com1.SetPF3Met(LeftPF3Method)
                        If DoAgain Then
                            MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " copied to phototmeter"
                            Write_Into_Right_PF3_Table()
                        Else
                            MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " not copied to phototmeter"
                            ErrorMessage = MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError")
                            MyParent.My_Error(ErrorMessage)
                        End If
                    Else
                        If MyParent._MNUser.Is_Authenticated = False OrElse MyParent._MNUser.Is_Administrator = False Then
                            ' The warning names the taken number and asks whether to pick another
                            ' one.
                            ErrorMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "NoRights1") & " " & LeftPF3Method.Number.ToString(CI) & vbNewLine & ErrorMessage
                            ErrorMessage &= vbNewLine & MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "AndereNummer")
                            Dim lngRes As Integer = MyParent.My_Warn_Question_YesNo(ErrorMessage)
                            If lngRes = DialogResult.Yes Then
                                Using Inbox As New clsTopMostInputBox
                                    Inbox.Set_My_Parent = MyParent
                                    ' Input box with range hint (2000-2999) and default 2000; the
                                    ' trimmed answer is reused in ErrorMessage.
                                    ErrorMessage = Inbox.Show("(2000-2999)", MyParent._lang.GetLangVal(My.Resources.Photometer, "Nummer"), "2000").Trim
                                End Using
                                ' Inputs of five characters or more are rejected. Val reads the
                                ' leading number, so 2345 passes and 25x gives 25, which fails the
                                ' range test.
                                If ErrorMessage.Length < 5 Then
                                    Dim Val As Integer = CInt(Microsoft.VisualBasic.Val(ErrorMessage))
                                    If Val > 1999 AndAlso Val < 3000 Then
                                        ' The number is swapped only for the device write and the
                                        ' right-table row, then restored, so LeftPF3Method keeps
                                        ' its database number.
                                        Dim SaveNumber As Integer = LeftPF3Method.Number
                                        DoAgain = MyParent._Com1.IsPF3MethodNumberFree(Val)
                                        If DoAgain Then
                                            LeftPF3Method.Number = Val
                                            DoAgain = MyParent._Com1.SetPF3Met(LeftPF3Method)
                                            If DoAgain Then
                                                Call Write_Into_Right_PF3_Table()
                                                MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " copied to phototmeter as number " & Val.ToString(CI)
                                            Else
                                                MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " not copied to phototmeter"
                                                ErrorMessage = MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError")
                                                MyParent.My_Error(ErrorMessage)
                                            End If
                                            LeftPF3Method.Number = SaveNumber
                                        End If
                                    End If
                                End If
                            Else
                                MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " not copied to phototmeter (already exists)"
                            End If
                        Else
                            ' Administrator branch: after a Yes, the existing device method is
                            ' deleted and this one written under the same number.
                            Dim lngRes As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Rights"))
                            If lngRes = DialogResult.Yes Then
                                DoAgain = MyParent._Com1.DeletePF3Method(LeftPF3Method.Number)
                                If DoAgain Then
                                    DoAgain = MyParent._Com1.SetPF3Met(LeftPF3Method)
                                    If DoAgain Then
                                        MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " overwritten in phototmeter memory"
                                        ' The old row is removed first, so the number is not
                                        ' listed twice in the right table.
                                        Call RemoveFromRightTable(LeftPF3Method.Number)
                                        Call Write_Into_Right_PF3_Table()
                                    Else
                                        MyParent._Writer.Save_Message = "   --- method " & LeftPF3Method.Number.ToString(CI) & " not overwritten in phototmeter memory"
                                        ErrorMessage = MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError")
                                        MyParent.My_Error(ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next i
            ' Clears the selection, re-evaluates the buttons and drops the wait cursor. An early
            ' Exit Sub skips these lines; the caller repeats them.
            DataGrid1.ClearSelection()
            Call CheckDataGrids()
            Application.UseWaitCursor = False
        Catch ex As Exception
            Call WriteError("Sub PF3MethodeSpeichern", ex)
        End Try
    End Sub

#End Region

#Region " PF12P "

    ''' <summary>
    ''' PF12P layout of RightTable: the same three first columns, then FORM with a resource-named
    ''' type.
    ''' </summary>
    Private Sub Create_PF12P_Table()
        Try
            ds2.Tables("RightTable").Columns.Clear()
            ds2.Tables("RightTable").Columns.Add("METHOD_NUMBER", Type.GetType(My.Resources.SysInt32))
            ds2.Tables("RightTable").Columns.Add("METHOD_NAME", Type.GetType(My.Resources.SysStr))
            ds2.Tables("RightTable").Columns.Add("UNIT_INDEX", Type.GetType(My.Resources.SysInt32))
            ds2.Tables("RightTable").Columns.Add("FORM", Type.GetType(My.Resources.SysStr))
            ds2.Tables("RightTable").AcceptChanges()
            ds2.AcceptChanges()
            DataGrid2.DataSource = ds2.Tables("RightTable")
            DataGrid2.Refresh()
        Catch ex As Exception
            Call WriteError("Sub CreatePhotometerTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as Fill_PF3_Table for PF12P. Numbers 0–49 are accepted, and name and form are taken
    ''' directly from the method object.
    ''' </summary>
    Private Sub Fill_PF12P_Table()
        Call Create_PF12P_Table()
        Dim pMId() As Integer = MyParent._Com1.GetPF12PMethods()
        Try
            PF12PMethod = New clsPF12PMethod
            Dim i, Ii As Integer
            If pMId.Length > 0 Then
                Ii = pMId.GetUpperBound(0)
                For i = 0 To Ii
                    If pMId(i) > -1 AndAlso pMId(i) < 50 Then
                        If MyParent._Com1.GetPF12PMethodByNumber(PF12PMethod, pMId(i)) Then
                            Try
                                dr2 = ds2.Tables("RightTable").NewRow
                                dr2.Item(0) = PF12PMethod.Nummer
                                dr2.Item(1) = PF12PMethod.Name
                                dr2.Item(2) = PF12PMethod.UnitIndex
                                dr2.Item(3) = PF12PMethod.Form
                                ds2.Tables("RightTable").Rows.Add(dr2)
                            Catch ex As Exception
                                Call WriteError("Fill_PF12P_Table I", ex)
                            End Try
                        End If
                    End If
                Next
            End If
            Call PrepareBothDatagrids(DataGrid2)
        Catch ex As Exception
            Call WriteError("Fill_PF12P_Table II", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the named cells into a new LeftPF12PMethod. Name and Form are taken untrimmed, while
    ''' Created and CreatedBy are trimmed.
    ''' </summary>
    Private Sub Get_Left_PF12P_Method(ByVal r As DataGridViewRow)
        Try
            LeftPF12PMethod = New clsPF12PMethod
            With LeftPF12PMethod
                .ID = CInt(r.Cells("METHOD_ID").Value)
                .Nummer = CInt(r.Cells("METHOD_NUMBER").Value)
                .Name = r.Cells("METHOD_NAME").Value.ToString
                .Form = r.Cells("FORM").Value.ToString
                .Filter = CInt(r.Cells("FILTER").Value)
                .Min = CSng(r.Cells("MINVAL").Value)
                .Max = CSng(r.Cells("MAXVAL").Value)
                .Stellen = CInt(r.Cells("DIGITS").Value)
                .UnitIndex = CInt(r.Cells("UNIT_INDEX").Value)
                .X0 = CSng(r.Cells("X0").Value)
                .X1 = CSng(r.Cells("X1").Value)
                .X2 = CSng(r.Cells("X2").Value)
                .X3 = CSng(r.Cells("X3").Value)
                .X4 = CSng(r.Cells("X4").Value)
                .Xln = CSng(r.Cells("XLN").Value)
                .Created = r.Cells("CREATED").Value.ToString.Trim
                .CreatedBy = r.Cells("CREATED_BY").Value.ToString.Trim
            End With
        Catch ex As Exception
            Call WriteError("Sub Get_Left_Method, r = " & r.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' PF12P counterpart of the database append. It also sets the method's ID, and METHOD_ID, to
    ''' the row count before the add: a table of 12 rows gives ID 12.
    ''' </summary>
    Private Sub Write_Into_PF12P_XML_DataBase(ByVal Method As clsPF12PMethod)
        Dim dr As DataRow = Nothing
        Try
            dr = ds1.Tables("LeftTable").NewRow
            dr.Item(0) = GetMaxLeftIndex()
            With Method
                .Created = MyParent.Get_Date_String
                .CreatedBy = MyParent._MNUser.User_Name
                .ID = ds1.Tables("LeftTable").Rows.Count
                dr.Item("METHOD_ID") = .ID
                dr.Item("METHOD_NUMBER") = .Nummer
                dr.Item("METHOD_NAME") = .Name
                dr.Item("FORM") = .Form
                dr.Item("FILTER") = .Filter
                dr.Item("MINVAL") = .Min
                dr.Item("MAXVAL") = .Max
                dr.Item("DIGITS") = .Stellen
                dr.Item("UNIT_INDEX") = .UnitIndex
                dr.Item("X0") = .X0
                dr.Item("X1") = .X1
                dr.Item("X2") = .X2
                dr.Item("X3") = .X3
                dr.Item("X4") = .X4
                dr.Item("XLN") = .Xln
                dr.Item("CREATED") = .Created
                dr.Item("CREATED_BY") = .CreatedBy
                dr.Item("DELETED") = False
            End With
            ds1.Tables("LeftTable").Rows.Add(dr)
            ds1.Tables("LeftTable").AcceptChanges()
            ds1.AcceptChanges()
            Call SetDatagridView()
        Catch ex As Exception
            Call WriteError("Sub Write_Into_PF3_XML_DataBase, Method = " & Method.ToString, ex)
        Finally
            ' The local row is released on every path, including failure.
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds a four-value row to RightTable from the given PF12P method and repaints the grid.
    ''' </summary>
    Private Sub Write_To_Right_PF12P_Table(ByVal Neu As clsPF12PMethod)
        Try
            Dim dr As DataRow = ds2.Tables("RightTable").NewRow
            dr.Item(0) = Neu.Nummer
            dr.Item(1) = Neu.Name
            dr.Item(2) = Neu.UnitIndex
            dr.Item(3) = Neu.Form
            ds2.Tables("RightTable").Rows.Add(dr)
            DataGrid2.Refresh()
        Catch ex As Exception
            Call WriteError("Sub Write_To_Right_PF12P_Table, Neu = " & Neu.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete, write and EncryptIni sequence as Save_PF3_Database, on the PF12P path.
    ''' </summary>
    Private Sub Save_PF12P_Database()
        Try
            If IO.File.Exists(PF12PMethodenpfad) Then IO.File.Delete(PF12PMethodenpfad)
            ds1.Tables("LeftTable").AcceptChanges()
            ds1.AcceptChanges()
            MyParent._Writer.DS_Save_XML(PF12PMethodenpfad, ds1, GetEncoding(My.Resources.EncWindows1252))
            Call MyParent.EncryptIni(PF12PMethodenpfad, True)
        Catch ex As Exception
            Call WriteError("Sub Save_PF12P_Database", ex)
        End Try
    End Sub

    ''' <summary>
    ''' PF12P report. It has no E0, block or flag lines, and the wavelength comes from Filter with
    ''' the PF12P flag False.
    ''' </summary>
    Private Function Get_PF12P_Method_Text(ByVal Side As Integer) As String
        Dim Method As clsPF12PMethod
        Dim TextMessage As New System.Text.StringBuilder(1000)
        Try
            ' Side = 0 = Left;  = 1 Right
            If Side = 0 Then
                Method = LeftPF12PMethod
            ElseIf Side = 1 Then
                Method = RightPF12PMethod
            Else
                Return String.Empty
            End If
            With Method
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.frmScandaten, "Label1") & " : " & .Name & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.Photometer, "Nummer") & " : " & .Nummer.ToString(CI) & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal("frmCreateMethod", "WL") & " : " & MyParent.GetPhotometerWavelength(.Filter, False) & " nm" & vbNewLine)
                TextMessage.Append(MyParent._lang.GetLangVal(My.Resources.General, "Decimals") & " : " & .Stellen.ToString(CI) & vbNewLine)
                TextMessage.Append("F0 : " & CStr(.X0) & vbNewLine)
                TextMessage.Append("F1 : " & CStr(.X1) & vbNewLine)
                TextMessage.Append("F2 : " & CStr(.X2) & vbNewLine)
                TextMessage.Append("F3 : " & CStr(.X3) & vbNewLine)
                TextMessage.Append("F4 : " & CStr(.X4) & vbNewLine)
                TextMessage.Append("Fln : " & CStr(.Xln) & vbNewLine)
                TextMessage.Append("Form : " & .Form & vbNewLine)
                TextMessage.Append("Unit_Index : " & CStr(.UnitIndex) & vbNewLine)
                TextMessage.Append("Max. Value : " & .Max.ToString(CI).Trim & vbNewLine)
                TextMessage.Append("Min Value : " & .Min.ToString(CI).Trim & vbNewLine)
            End With
        Catch ex As Exception
            Call WriteError("Function Get_PF12P_Method_Text, Side = " & Side.ToString(CI), ex)
        End Try
        Return TextMessage.ToString
    End Function

    ''' <summary>
    ''' Adds a right-table row from LeftPF12PMethod with its current number, the renumbered one when
    ''' it is called during a renumbering.
    ''' </summary>
    Private Sub Write_Into_Right_PF12P_Table()
        Dim dr As DataRow = Nothing
        Try
            dr = ds2.Tables("RightTable").NewRow
            With LeftPF12PMethod
                dr.Item(0) = .Nummer
                dr.Item(1) = .Name
                dr.Item(2) = .UnitIndex
                dr.Item(3) = .Form
            End With
            ds2.Tables("RightTable").Rows.Add(dr)
        Catch ex As Exception
            Call WriteError("Sub Write_Into_Right_PF12p_Table", ex)
        Finally
            dr = Nothing
        End Try
    End Sub

    Private Sub Delete_From_PF12P(ByRef row As DataGridViewRow)
        Try
            If row IsNot Nothing Then
                Dim DMethodNumber As Integer = CInt(row.Cells(0).Value)
                MyParent._Com1.DeletePF12PMethod(DMethodNumber)
                MyParent._Writer.Save_Message = "   --- method " & DMethodNumber.ToString(CI) & " deleted from phototmeter"
            End If
        Catch ex As Exception
            Call WriteError("Sub Delete_From_PF12P, row = " & row.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' PF12P counterpart of PF3MethodeSpeichern with range 0–49. Here the wait cursor is lifted
    ''' while the input box is open. Clearing the selection and updating the buttons is left to
    ''' cmdMethodeSpeichern_Click.
    ''' </summary>
    Private Sub PF12PMethodeSpeichern()
        Dim DoAgain As Boolean
        Dim ErrorMessage As String = String.Empty
        Try
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Application.UseWaitCursor = True
            Dim i As Integer
            Dim Ii As Integer = DataGrid1.SelectedRows.Count - 1
            If Ii > 99 Then Ii = 99
            For i = 0 To Ii
                If DataGrid1Selected(i) Then
                    DoAgain = MyParent._Com1.IsPF12PMethodNumberFree(LeftPF12PMethod.Nummer)
                    If DoAgain Then
                        DoAgain = MyParent._Com1.SetPF12PMet(LeftPF12PMethod)
                        If DoAgain Then
                            MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " copied to phototmeter"
                            Write_Into_Right_PF12P_Table()
                        Else
                            MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " not copied to phototmeter"
                            ErrorMessage = MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError")
                            MyParent.My_Error(ErrorMessage)
                        End If
                    Else
                        If MyParent._MNUser.Is_Authenticated = False OrElse MyParent._MNUser.Is_Administrator = False Then
                            ErrorMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "NoRights1") & " " & LeftPF12PMethod.Nummer.ToString(CI) & vbNewLine & ErrorMessage
                            ErrorMessage &= vbNewLine & MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "AndereNummer")
                            Dim lngRes As Integer = MyParent.My_Warn_Question_YesNo(ErrorMessage)
                            If lngRes = DialogResult.Yes Then
                                ' Drops the wait cursor and processes messages, so the input box
                                ' gets a normal pointer; both are restored right after.
                                Application.UseWaitCursor = False
                                Application.DoEvents()
                                Using Inbox As New clsTopMostInputBox
                                    Inbox.Set_My_Parent = MyParent
                                    ErrorMessage = Inbox.Show("(00-49)", MyParent._lang.GetLangVal(My.Resources.Photometer, "Nummer"), "01").Trim
                                End Using
                                Application.UseWaitCursor = True
                                Application.DoEvents()
                                ' Fewer than three characters allowed: 7 and 49 pass, while 100 is
                                ' rejected before Val runs.
                                If ErrorMessage.Length < 3 Then
                                    Dim Val As Integer = CInt(Microsoft.VisualBasic.Val(ErrorMessage))
                                    If Val > -1 AndAlso Val < 50 Then
                                        Dim SaveNumber As Integer = LeftPF12PMethod.Nummer
                                        DoAgain = MyParent._Com1.IsPF12PMethodNumberFree(Val)
                                        If DoAgain Then
                                            LeftPF12PMethod.Nummer = Val
                                            DoAgain = MyParent._Com1.SetPF12PMet(LeftPF12PMethod)
                                            If DoAgain Then
                                                Call Write_Into_Right_PF12P_Table()
                                                MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " copied to phototmeter as number " & Val.ToString(CI)
                                            Else
                                                MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " not copied to phototmeter"
                                                ErrorMessage = MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError")
                                                MyParent.My_Error(ErrorMessage)
                                            End If
                                            ' Restores the database number after the device write,
                                            ' successful or not.
                                            LeftPF12PMethod.Nummer = SaveNumber
                                        End If
                                    End If
                                End If
                            Else
                                MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " not copied to phototmeter (already exists)"
                            End If
                        Else
                            Dim lngRes As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Rights"))
                            If lngRes = DialogResult.Yes Then
                                DoAgain = MyParent._Com1.DeletePF12PMethod(LeftPF12PMethod.Nummer)
                                If DoAgain Then
                                    DoAgain = MyParent._Com1.SetPF12PMet(LeftPF12PMethod)
                                    If DoAgain Then
                                        MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " overwritten in phototmeter memory"
                                        Call RemoveFromRightTable(LeftPF12PMethod.Nummer)
                                        Call Write_Into_Right_PF12P_Table()
                                    Else
                                        MyParent._Writer.Save_Message = "   --- method " & LeftPF12PMethod.Nummer.ToString(CI) & " not overwritten in phototmeter memory"
                                        MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError"))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next i

        Catch ex As Exception
            Call WriteError("Sub PF12PMethodeSpeichern", ex)
        End Try
    End Sub

#End Region

#Region " Buttons "

    ''' <summary>
    ''' Disables Reload during the search, so it cannot be clicked twice. If a device is found, its
    ''' table is filled and the button hidden. If not, it plays a sound and enables the button
    ''' again. The wait cursor is reset after the Try on every path.
    ''' </summary>
    Private Sub cmdReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReload.Click
        Try
            cmdReload.Enabled = False
            Application.UseWaitCursor = True
            MyParent.LookForPhotometer(Me.Name, frmDataexport.enumPhotometer.PF3, Nothing)
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                Call Fill_PF3_Table()
                cmdReload.Visible = False
            ElseIf MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call Fill_PF12P_Table()
                cmdReload.Visible = False
            Else
                Media.SystemSounds.Hand.Play()
                cmdReload.Enabled = True
            End If
            ' Found now: the database of the photometer and the menus as Load sets them for one.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 OrElse MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                If ds1 Is Nothing Then Call OpenDataFile()
                Call EnableContextMenu()
            End If
            Call CheckDataGrids()
        Catch ex As Exception
            Call WriteError("Sub cmdReload_Click", ex)
        End Try
        Application.UseWaitCursor = False
    End Sub

    ''' <summary>
    ''' Makes sure a device is connected, then runs the PF12P routine or, for any other state, the
    ''' PF3 one. Clearing the selection and updating the buttons here covers the PF12P routine,
    ''' which does neither itself.
    ''' </summary>
    Private Sub cmdMethodeSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMethodeSpeichern.Click
        Try
            Dim DoAgain As Boolean = ConnectToPhotometer()
            If Not DoAgain Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call PF12PMethodeSpeichern()
            Else
                Call PF3MethodeSpeichern()
            End If
            DataGrid1.ClearSelection()
            Call CheckDataGrids()
            Application.UseWaitCursor = False
        Catch ex As Exception
            Call WriteError("Sub cmdMethodeSpeichern_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected device methods into the database. Each one is appended as a new database
    ''' row, then deleted on the device. Afterwards the right-table rows are removed and the
    ''' database file is rewritten.
    ''' </summary>
    Private Sub cmdMethodeLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMethodeLöschen.Click
        If MyParent.ShowNoRights Then Return
        If MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF3 AndAlso MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF12P Then
            Media.SystemSounds.Hand.Play()
            Exit Sub
        End If
        Dim SaveMessage As String
        Dim DoAgain As Boolean
        Dim r As DataGridViewRow = Nothing
        Try
            If DataGrid2.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count > 1 Then
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeletePhotometerRows")
            Else
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeletePhotometerRow")
            End If
            Dim lngRes As Integer = MyParent.My_Warn_Question_YesNo(SaveMessage)
            If lngRes = DialogResult.No Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Application.UseWaitCursor = True
            Dim i As Integer
            ' One slot per selected row; slots of skipped rows keep 0.
            Dim ImIndex(DataGrid2.SelectedRows.Count - 1) As Integer
            For i = 0 To DataGrid2.SelectedRows.Count - 1
                DoAgain = DataGrid2Selected(i)
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    If DoAgain Then
                        ' The database copy is made before the device delete, so the method
                        ' reaches the PC set before it leaves the device.
                        Call Write_Into_PF12P_XML_DataBase(RightPF12PMethod)
                        r = DataGrid2.SelectedRows(i)
                        ImIndex(i) = CInt(r.Cells(0).Value)
                        Call Delete_From_PF12P(r)
                        ' Also drops the number from _Com1's PF12P list, keeping it in step with
                        ' the device.
                        MyParent._Com1.RemovePF12PMethodFromList(RightPF12PMethod.Nummer)
                        SaveMessage = "frmMethodCenter : User " & MyParent._MNUser.User_Name & " deleted method " & RightPF12PMethod.Name & " from photometer"
                        MyParent._Writer.Save_Message = SaveMessage
                    Else
                        Media.SystemSounds.Hand.Play()
                    End If
                Else
                    If DoAgain Then
                        Call Write_Into_PF3_XML_DataBase(RightPF3Method)
                        r = DataGrid2.SelectedRows(i)
                        ImIndex(i) = CInt(r.Cells(0).Value)
                        Call Delete_From_PF3(r)
                        SaveMessage = "frmMethodCenter : User " & MyParent._MNUser.User_Name & " deleted method " & RightPF3Method.TestName.Item(0) & " from photometer"
                        MyParent._Writer.Save_Message = SaveMessage
                    Else
                        Media.SystemSounds.Hand.Play()
                    End If
                End If
            Next i
            For i = 0 To ImIndex.GetUpperBound(0)
                ' PF3 numbers only count above 1999, which leaves out the 0 of skipped slots. For
                ' PF12P every slot value is passed on.
                If ImIndex(i) > 1999 OrElse MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then RemoveFromRightTable(ImIndex(i))
            Next
            DataGrid2.ClearSelection()
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call Save_PF12P_Database()
            Else
                Call Save_PF3_Database()
            End If
            Call CheckDataGrids()
            Application.UseWaitCursor = False
        Catch ex As Exception
            Call WriteError("Sub cmdMethodeLöschen_Click", ex)
        End Try
    End Sub

    Private Sub cmdBeenden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBeenden.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' After a stop question, a partial multi-selection, more than one row but not all, is handed
    ''' to the row delete. With one row selected, all rows selected or none selected, every listed
    ''' method is deleted on the device and the table is rebuilt.
    ''' </summary>
    Private Sub cmdPhotometerLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPhotometerLöschen.Click
        If MyParent.ShowNoRights Then Return
        If MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF3 AndAlso MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF12P Then
            Media.SystemSounds.Hand.Play()
            Exit Sub
        End If
        Try
            Dim MsgStr As String
            Dim lngRes As Integer = MyParent.My_Stop_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeletePhotometer"))
            If lngRes = DialogResult.Yes Then
                If DataGrid2.SelectedRows.Count > 1 AndAlso DataGrid2.SelectedRows.Count < DataGrid2.Rows.Count Then
                    Call cmdDeletePhotometerRow_Click(sender, e)
                    DataGrid2.Refresh()
                    Exit Sub
                End If
                DataGrid2.ClearSelection()
                ' Runs from the last row up, so removing a row does not shift rows not yet
                ' visited.
                For i As Integer = DataGrid2.Rows.Count - 1 To 0 Step -1
                    Dim r As DataGridViewRow = DataGrid2.Rows(i)
                    If r IsNot Nothing Then
                        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                            Call Delete_From_PF12P(r)
                        Else
                            Call Delete_From_PF3(r)
                        End If
                        ' Removing a row of the bound grid also removes its DataRow from
                        ' RightTable.
                        DataGrid2.Rows.Remove(r)
                        DataGrid2.Refresh()
                    End If
                Next i
                ' PF12P also clears _Com1's method list.
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then MyParent._Com1.RemoveAllPF12PMethodFromList()
                ds2.Tables("RightTable").Rows.Clear()
                DataGrid2.Refresh()
                MsgStr = "   --- all methods deleted from phototmeter by user " & MyParent._MNUser.User_Name
                MyParent._Writer.Save_Message = MsgStr
                MyParent.My_Information(MsgStr)
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    Call Create_PF12P_Table()
                Else
                    Call Create_PF3_Table()
                End If
                Call PrepareBothDatagrids(DataGrid2)
                ' One blank row is added to the rebuilt table; RemoveEmptyLines below removes it
                ' again.
                Dim r2 As DataRow = ds2.Tables("RightTable").NewRow
                ds2.Tables("RightTable").Rows.Add(r2)
            End If
            DataGrid2.ClearSelection()
            Call RemoveEmptyLines(DataGrid2)
        Catch ex As Exception
            Call WriteError("Sub cmdPhotometerLöschen_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A partial multi-selection is handed to the row delete. Otherwise, after a stop question,
    ''' every database row is flagged DELETED and the file is saved. Nothing is physically removed,
    ''' so RestoreDeleted can bring the rows back.
    ''' </summary>
    Private Sub cmdDatenBankLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDatenBankLöschen.Click
        If MyParent.ShowNoRights Then Return
        Try
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count > 1 AndAlso DataGrid1.SelectedRows.Count < DataGrid1.Rows.Count Then
                Call cmdDeleteDatabaseRow_Click(sender, e)
                Exit Sub
            End If
            DataGrid1.ClearSelection()
            Dim MsgStr As String
            Dim lngRes As Integer = MyParent.My_Stop_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeleteDatabase"))
            If lngRes = DialogResult.No Then Exit Sub
            ' Rows with no value in column 0 get numbers from 1000000 upward, so each one can
            ' still be told apart: the first gets 1000000, the second 1000001.
            Dim IdIndex As Integer = 1000000
            For i As Integer = 0 To ds1.Tables("LeftTable").Rows.Count - 1
                If ds1.Tables("LeftTable").Rows(i).Item(0) Is DBNull.Value Then
                    ds1.Tables("LeftTable").Rows(i).Item(0) = IdIndex
                    IdIndex += 1
                End If
                ds1.Tables("LeftTable").Rows(i)("DELETED") = True
            Next i
            ds1.Tables("LeftTable").AcceptChanges()
            ' The grid stays on dv1, whose [DELETED] = False filter now hides every row.
            MsgStr = "   --- all rows in quariria database deleted by user " & MyParent._MNUser.User_Name
            MyParent._Writer.Save_Message = MsgStr
            MyParent.My_Information(MsgStr)
            ' Any state other than PF12P saves to the PF3 path.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call Save_PF12P_Database()
            Else
                Call Save_PF3_Database()
            End If
            DataGrid1.Refresh()
            DataGrid1.ClearSelection()
        Catch ex As Exception
            Call WriteError("Sub cmdDatenBankLöschen_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads each selected device method and appends it to the database. The file is written only
    ''' when _IsCustomerMode is below 0; with 0 or 1 the new rows stay in memory.
    ''' </summary>
    Private Sub cmdCopyToDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyToDatabase.Click
        If MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF3 AndAlso MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF12P Then
            Media.SystemSounds.Hand.Play()
            Exit Sub
        End If
        Try
            If DataGrid2.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Application.UseWaitCursor = True
            Dim i As Integer
            For i = 0 To DataGrid2.SelectedRows.Count - 1
                ' DataGrid2Selected loads the method from the device into the Right* object that
                ' the append reads.
                If DataGrid2Selected(i) Then
                    If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                        Call Write_Into_PF12P_XML_DataBase(RightPF12PMethod)
                    Else
                        Call Write_Into_PF3_XML_DataBase(RightPF3Method)
                    End If
                End If
            Next i
            DataGrid2.ClearSelection()
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                If MyParent._IsCustomerMode < 0 Then Call Save_PF12P_Database()
            Else
                If MyParent._IsCustomerMode < 0 Then Call Save_PF3_Database()
            End If
            Call CheckDataGrids()
            Application.UseWaitCursor = False
        Catch ex As Exception
            Call WriteError("Sub cmdCopyToDatabase_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected methods from the device and from the right table after a stop question.
    ''' It first requires that a right method has been parsed at some point: a PF12P name or PF3
    ''' TestName.
    ''' </summary>
    Private Sub cmdDeletePhotometerRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeletePhotometerRow.Click
        If MyParent.ShowNoRights Then Return
        Dim SaveMessage As String
        Dim r As DataGridViewRow = Nothing
        If MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF3 AndAlso MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF12P Then
            Media.SystemSounds.Hand.Play()
            Exit Sub
        End If
        Try
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                If RightPF12PMethod.Name = Nothing Then
                    Media.SystemSounds.Hand.Play()
                    Exit Sub
                End If
            Else
                If RightPF3Method.TestName Is Nothing Then
                    Media.SystemSounds.Hand.Play()
                    Exit Sub
                End If
            End If
            If DataGrid2.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count > 1 Then
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeletePhotometerRows2")
            Else
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeletePhotometerRow2")
            End If
            Dim lngRes As Integer = MyParent.My_Stop_Question_YesNo(SaveMessage)
            If lngRes = DialogResult.No Then Exit Sub
            ' From the last row up, so removing a row moves none of those still to be deleted.
            Dim Zeilen() As DataGridViewRow = DataGrid2.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(z) z.Index).ToArray()
            For i As Integer = Zeilen.Length - 1 To 0 Step -1
                r = Zeilen(i)
                If r IsNot Nothing Then
                    ' The number is read before the row is deleted, because the row is then
                    ' removed from the table.
                    Dim Nummer As Integer = CInt(r.Cells(0).Value)
                    If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                        Call Delete_From_PF12P(r)
                        SaveMessage = "   --- method " & Nummer.ToString(CI) & " deleted from photometer by user " & MyParent._MNUser.User_Name
                        MyParent._Com1.RemovePF12PMethodFromList(Nummer)
                    Else
                        Call Delete_From_PF3(r)
                        SaveMessage = "   --- method " & Nummer.ToString(CI) & " deleted from photometer by user " & MyParent._MNUser.User_Name
                    End If
                    ' Removes the table row with that number; the bound grid drops it as well.
                    Call RemoveFromRightTable(Nummer)
                    MyParent._Writer.Save_Message = SaveMessage
                    MyParent.My_Information(SaveMessage)
                End If
            Next i
            DataGrid2.ClearSelection()
        Catch ex As Exception
            Call WriteError("Sub cmdDeletePhotometerRow_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Soft-deletes the selected database rows. It needs a left method with a non-zero number
    ''' parsed earlier. The ids are collected before any row is flagged, because flagged rows leave
    ''' dv1 and with it the selection.
    ''' </summary>
    Private Sub cmdDeleteDatabaseRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteDatabaseRow.Click
        If MyParent.ShowNoRights Then Return
        Dim SaveMessage As String = String.Empty
        Dim r As DataGridViewRow = Nothing
        Dim SaveRowsIndexes() As Integer = Nothing
        If MyParent.ShowNoRights Then Return
        Try
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                If LeftPF12PMethod.Nummer = 0 Then
                    Media.SystemSounds.Hand.Play()
                    Exit Sub
                End If
            Else
                If LeftPF3Method.Number = 0 Then
                    Media.SystemSounds.Hand.Play()
                    Exit Sub
                End If
            End If
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count > 1 Then
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeleteDatabaseRows")
            Else
                SaveMessage = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "DeleteDatabaseRow")
            End If
            Dim lngRes As Integer = MyParent.My_Stop_Question_YesNo(SaveMessage)
            If lngRes = DialogResult.No Then Exit Sub
            ReDim SaveRowsIndexes(DataGrid1.SelectedRows.Count - 1)
            SaveRowsIndexes.Initialize()
            Dim IdIndex2 As Integer = 1000000
            For i As Integer = 0 To DataGrid1.SelectedRows.Count - 1
                r = DataGrid1.SelectedRows(i)
                ' Rows without an id get one from 1000000 upward, written through the grid cell
                ' into the row, so the filter below can find them.
                If r.Cells(0).Value Is DBNull.Value Then
                    SaveRowsIndexes(i) = IdIndex2
                    r.Cells(0).Value = IdIndex2
                    IdIndex2 += 1
                Else
                    SaveRowsIndexes(i) = CInt(r.Cells(0).Value)
                End If
            Next i
            DataGrid1.Refresh()
            ds1.Tables("LeftTable").AcceptChanges()
            Using dv As New DataView(ds1.Tables("LeftTable"))
                For i As Integer = 0 To SaveRowsIndexes.GetUpperBound(0)
                    ' Filters the table by id, for example [Method_ID] = 1000000. Only the first
                    ' match is flagged.
                    dv.RowFilter = "[Method_ID] = " & SaveRowsIndexes(i).ToString(CI)
                    If dv.Count > 0 Then
                        dv.Item(0).Row("DELETED") = True
                        SaveMessage = "   --- method " & dv.Item(0).Row.Item(1).ToString & " deleted from pc data base by user " & MyParent._MNUser.User_Name
                        MyParent._Writer.Save_Message = SaveMessage
                        MyParent.My_Information(SaveMessage)
                    End If
                Next i
            End Using
            ' The file for the present device is rewritten with the new flags.
            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Call Save_PF12P_Database()
            Else
                Call Save_PF3_Database()
            End If
            DataGrid1.ClearSelection()
        Catch ex As Exception
            Call WriteError("Sub cmdDeleteDatabaseRow_Click", ex)
        Finally
            SaveRowsIndexes = Nothing
            SaveRowsIndexes = Nothing
            r = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Selects every visible left row; hidden soft-deleted rows are not part of the grid.
    ''' </summary>
    Private Sub cmdAlle1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlle1.Click
        Try
            DataGrid1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DataGrid1.SelectAll()
        Catch ex As Exception
            Call WriteError("Sub cmdAlle1_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting all right rows is refused while no device is known.
    ''' </summary>
    Private Sub cmdAlle2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlle2.Click
        Try
            If MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF3 AndAlso MyParent.Present_Photometer <> frmDataexport.enumPhotometer.PF12P Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            DataGrid2.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DataGrid2.SelectAll()
        Catch ex As Exception
            Call WriteError("Sub cmdAlle2_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the parent's cancel flag; Load clears it again and hides this button.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        MyParent.Break = True
    End Sub

    ''' <summary>
    ''' Needs rows and a selection, then copies the last parsed right method. The click handlers
    ''' parse SelectedRows(0).
    ''' </summary>
    Private Sub cmdCopyRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyRight.Click
        Try
            If DataGrid2.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Call Copy_Method(1)
        Catch ex As Exception
            Call WriteError("Sub cmdCopyRight_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same gate for the left grid, then copies the last parsed left method.
    ''' </summary>
    Private Sub cmdCopyLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyLeft.Click
        Try
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Call Copy_Method(0)
        Catch ex As Exception
            Call WriteError("Sub cmdCopyLeft_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the last parsed left method once rows and a selection exist.
    ''' </summary>
    Private Sub cmdPrintLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintLeft.Click
        Try
            If DataGrid1.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid1.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Call Print_Method(0)
        Catch ex As Exception
            Call WriteError("Sub cmdPrintLeft_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the last parsed right method once rows and a selection exist.
    ''' </summary>
    Private Sub cmdPrintRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintRight.Click
        Try
            If DataGrid2.Rows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            If DataGrid2.SelectedRows.Count < 1 Then
                Media.SystemSounds.Hand.Play()
                Exit Sub
            End If
            Call Print_Method(1)
        Catch ex As Exception
            Call WriteError("Sub cmdPrintRight_Click", ex)
        End Try
    End Sub

#End Region

#Region " Datagrids "

    ''' <summary>
    ''' Every click parses the first selected row into the left method object; the result is
    ''' ignored, and a sound plays when nothing is selected.
    ''' </summary>
    Private Sub DataGrid1_MouseClick(ByVal sender As Object, ByVal e As Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseClick, DataGrid1.MouseDoubleClick
        DataGrid1Selected(0)
    End Sub

    Private Sub DataGrid1_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid1.RowHeaderMouseDoubleClick
        DataGrid1Selected(0)
    End Sub

    Private Sub DataGrid1_RowHeaderMouseClick(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid1.RowHeaderMouseClick
        Try
            DataGrid1Selected(0)
        Catch ex As Exception
            Call WriteError("Sub DataGrid1_RowHeaderMouseClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the given entry of SelectedRows. The number in cell 1 must be 0–49 for PF12P or
    ''' 2000–2999 otherwise, and only then is the left object filled and True returned. An index
    ''' outside the selection plays a sound and returns False.
    ''' </summary>
    Private Function DataGrid1Selected(ByVal Line As Integer) As Boolean
        Dim res As Boolean = False
        Try
            If Line < 0 OrElse Line >= DataGrid1.SelectedRows.Count Then
                Media.SystemSounds.Hand.Play()
                Return res
            End If
            Dim Form As Integer
            Using r As DataGridViewRow = DataGrid1.SelectedRows(Line)
                ' Cells are indexed by column position in the Columns collection, so the user
                ' reordering columns on screen does not change which cell is read.
                Form = CInt(r.Cells(1).Value)
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    If Form > -1 AndAlso Form < 50 Then
                        Call Get_Left_PF12P_Method(r)
                        res = True
                    Else
                        res = False
                    End If
                Else
                    If Form > 1999 AndAlso Form < 3000 Then
                        Call Get_Left_PF3_Method(r)
                        res = True
                    Else
                        res = False
                    End If
                End If
            End Using
            Return res
        Catch ex As Exception
            Call WriteError("Function DataGrid1Selected, Line = " & Line.ToString(CI), ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' For column index 3 and above, a pending edit is committed as soon as the cell becomes dirty,
    ''' so a toggled value reaches the DataRow without the cell being left.
    ''' </summary>
    Private Sub DataGrid1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGrid1.CurrentCellDirtyStateChanged
        If Not LoadIsReady Then Return
        Try
            Dim dgc As DataGridViewCell = DataGrid1.CurrentCell
            ' Raises when there is no current cell; the catch logs it.
            If dgc.ColumnIndex < 3 Then Return
            If DataGrid1.IsCurrentCellDirty Then DataGrid1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Catch ex As Exception
            Call WriteError("Sub Grid1_CurrentCellDirtyStateChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clicks in the right grid parse only while a device is known; the header handlers below parse
    ''' without that check.
    ''' </summary>
    Private Sub DataGrid2_MouseClick(ByVal sender As Object, ByVal e As Windows.Forms.MouseEventArgs) Handles DataGrid2.MouseClick, DataGrid2.MouseDoubleClick
        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 OrElse MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
            Call DataGrid2Selected(0)
        End If
    End Sub

    Private Sub DataGrid2_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid2.RowHeaderMouseDoubleClick
        Call DataGrid2Selected(0)
    End Sub

    Private Sub DataGrid2_RowHeaderMouseClick(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid2.RowHeaderMouseClick
        Call DataGrid2Selected(0)
    End Sub

    ''' <summary>
    ''' Takes the method number from cell 0 of the chosen selected row, checks it against the device
    ''' range and reads that method fresh from the device into a new Right* object. It returns the
    ''' device read's result.
    ''' </summary>
    Private Function DataGrid2Selected(ByVal Line As Integer) As Boolean
        Dim res As Boolean = False
        Try
            If Line < 0 OrElse Line >= DataGrid2.SelectedRows.Count Then
                Media.SystemSounds.Hand.Play()
                Return res
            End If
            Using r As DataGridViewRow = DataGrid2.SelectedRows(Line)
                Dim Form As Integer = CInt(r.Cells(0).Value)
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                    If Form > -1 AndAlso Form < 50 Then
                        RightPF12PMethod = New clsPF12PMethod
                        res = MyParent._Com1.GetPF12PMethodByNumber(RightPF12PMethod, Form)
                    Else
                        res = False
                    End If
                Else
                    If Form > 1999 AndAlso Form < 3000 Then
                        RightPF3Method = New clsPF3Method
                        res = MyParent._Com1.GetPF3MethodByNumber(RightPF3Method, Form)
                    Else
                        res = False
                    End If
                End If
            End Using
            Return res
        Catch ex As Exception
            Call WriteError("Function DataGrid2Selected, Line = " & Line.ToString(CI), ex)
        End Try
        Return res
    End Function

#End Region

#Region " ContextMenu "

    ''' <summary>
    ''' Context-menu items call the button handlers, so the same rights checks, device checks and
    ''' selection checks apply.
    ''' </summary>
    Private Sub cmCopyToPhotomete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmCopyToPhotometer.Click
        Call cmdMethodeSpeichern_Click(sender, e)
    End Sub

    Private Sub cmLoeschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmLoeschen.Click
        Call cmdDeleteDatabaseRow_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Copies the file of the present device; any state other than PF12P uses the PF3 path.
    ''' </summary>
    Private Sub cmCopyDatabaseTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmCopyDatabaseTo.Click
        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
            Call CopyDatabase(False, PF12PMethodenpfad)
        Else
            Call CopyDatabase(False, PF3Methodenpfad)
        End If
    End Sub

    ''' <summary>
    ''' Decrypted copy; CopyDatabase runs the rights check for this variant.
    ''' </summary>
    Private Sub cmCopyDatabaseToAndDecrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmCopyDatabaseToAndDecrypt.Click
        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
            Call CopyDatabase(True, PF12PMethodenpfad)
        Else
            Call CopyDatabase(True, PF3Methodenpfad)
        End If
    End Sub

    Private Sub cmPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmPrint.Click
        Call cmdPrintLeft_Click(sender, e)
    End Sub

    Private Sub cmCopyToClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmCopyToClipBoard.Click
        Call cmdCopyLeft_Click(sender, e)
    End Sub

    Private Sub cm2CopyToDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cm2CopyToDatabase.Click
        Call cmdCopyToDatabase_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The copy-and-delete item runs the whole move from device to database.
    ''' </summary>
    Private Sub cm2CopyAndDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cm2CopyAndDelete.Click
        Call cmdMethodeLöschen_Click(sender, e)
    End Sub

    Private Sub cm2CopyToClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cm2CopyToClipBoard.Click
        Call cmdCopyRight_Click(sender, e)
    End Sub

    Private Sub cm2Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cm2Delete.Click
        Call cmdDeletePhotometerRow_Click(sender, e)
    End Sub

    Private Sub cm2Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cm2Print.Click
        Call cmdPrintRight_Click(sender, e)
    End Sub

    ''' <summary>
    ''' RestoreDeleted checks rights itself and saves for the present device.
    ''' </summary>
    Private Sub cmRestoreDeleted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmRestoreDeleted.Click
        Call RestoreDeleted()
    End Sub

    ''' <summary>
    ''' Recovers the database file of the present device; any state other than PF12P uses the PF3
    ''' path.
    ''' </summary>
    Private Sub cmRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmRecover.Click
        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
            Call RecoverDatabase(PF12PMethodenpfad)
        Else
            Call RecoverDatabase(PF3Methodenpfad)
        End If
    End Sub

#End Region

End Class
