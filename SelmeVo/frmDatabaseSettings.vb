' Lets the user set how measurement data is written to a database: connection string, database and
' table names, connection type, an on/off flag, and a mapping of 22 fixed internal fields to
' database column names, types, lengths and save flags. Load copies the current values from the
' parent frmDataexport, fills the internal field arrays and reads the preset connection ini files.
' It then checks the radio button for the stored type, which fills the preset list, and builds the
' grid table from db_def.ini or from defaults. The user picks a preset, fills placeholders with
' the buttons, and can test the settings: CheckTable validates the grid, then one
' provider-specific check runs a SELECT for each flagged column. OK validates again, writes the
' values back to the parent, saves db_def.ini and closes. Set_My_Parent must be assigned before
' the form loads, because almost every step reads MyParent.
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Management

Partial Friend Class frmDatabaseSettings
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    'Steuervariablen
    Private MyParent As frmDataexport
    ''' <summary>
    ''' Starts at -99 and is overwritten from the parent in Load. The radio handlers set 0 for SQL
    ''' Server, 1 for OLE DB and 3 for ODBC, and cmdOK copies the value back to the parent.
    ''' </summary>
    Private Connection_Type As Int32 = -99
    ''' <summary>
    ''' Seven columns with one row per internal field, bound to the grid. SaveFieldNames and the
    ''' connection checks address its rows by position, so row i belongs to internal field i.
    ''' </summary>
    Private dt As DataTable = Nothing
    ''' <summary>
    ''' Set in Load to ini\db_def.ini under the startup path. ReadFieldNames reads this file and
    ''' SaveFieldNames overwrites it.
    ''' </summary>
    Private DefPath As String = String.Empty

    'Feldbeschreibung
    Private IntName(21), IntType(21) As String
    ''' <summary>
    ''' Together with IntName and IntType, these arrays have upper bound 21, so they hold 22
    ''' entries. Load fills them and they never change afterwards. A length of 0 marks the numeric
    ''' defaults; CheckTable only requires a length of 2 or more for strings.
    ''' </summary>
    Private IntLength(21) As Int32

    'DB-connection
    Private sqlconnection As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' The connection and command fields are filled by the Check_ methods. They are kept on the
    ''' form so that CleanUp can close and dispose them.
    ''' </summary>
    Private sqlcommand As System.Data.SqlClient.SqlCommand
    Private oleconnection As System.Data.OleDb.OleDbConnection
    Private olecommand As System.Data.OleDb.OleDbCommand
    Private odbcconnection As System.Data.Odbc.OdbcConnection
    Private odbccommand As System.Data.Odbc.OdbcCommand
    ''' <summary>
    ''' Parallel arrays: title i belongs to connection string i. lstConnection index i is used to
    ''' look up both. An array stays Nothing when its ini file read returns empty text.
    ''' </summary>
    Private SQLServerStrings(), OracleStrings(), OLEStrings(), ODBCString() As String
    Private SQLServerTitle(), OracleTitle(), OLETitle(), ODBCTitle() As String
    ''' <summary>
    ''' Holds the path picked in cmdSearch_Click; it is reset to empty before each search and on
    ''' error.
    ''' </summary>
    Private DBFileName As String = String.Empty
    ''' <summary>
    ''' Invariant culture, used as the table locale and when formatting the list index in an error
    ''' message.
    ''' </summary>
    Private CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Returns at once if the form is already disposed. Otherwise it hands the table to the
    ''' parent's DisposeObject, closes and disposes any open connections and commands, and drops the
    ''' arrays. After this runs, no method that indexes the arrays or uses MyParent may be called.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Exit Sub
        frmDataexport.DisposeObject(Me.dt)

        'Datenbankconnection
        If Not Me.sqlconnection Is Nothing Then
            Me.sqlconnection.Close()
            Me.sqlconnection.Dispose()
            Me.sqlconnection = Nothing
        End If
        If Not Me.sqlcommand Is Nothing Then Me.sqlcommand.Dispose()

        If Not Me.oleconnection Is Nothing Then
            Me.oleconnection.Close()
            Me.oleconnection.Dispose()
            Me.oleconnection = Nothing
        End If
        If Not Me.olecommand Is Nothing Then
            Me.olecommand.Dispose()
            Me.olecommand = Nothing
        End If

        If Not Me.odbcconnection Is Nothing Then
            Me.odbcconnection.Close()
            Me.odbcconnection.Dispose()
            Me.odbcconnection = Nothing
        End If
        If Not Me.odbccommand Is Nothing Then
            Me.odbccommand.Dispose()
            Me.odbccommand = Nothing
        End If

        ' From here on CI, the field arrays and the preset arrays are Nothing.
        Me.CI = Nothing

        'Feldnamen
        Me.IntName = Nothing
        Me.IntType = Nothing
        Me.IntLength = Nothing
        Me.SQLServerStrings = Nothing
        Me.OracleStrings = Nothing
        Me.OLEStrings = Nothing
        Me.ODBCString = Nothing
        Me.SQLServerTitle = Nothing
        Me.OracleTitle = Nothing
        Me.OLETitle = Nothing
        Me.ODBCTitle = Nothing

        Me.IntName = Nothing
        Me.IntType = Nothing
        Me.IntLength = Nothing
        Me.SQLServerStrings = Nothing
        Me.OracleStrings = Nothing
        Me.OLEStrings = Nothing
        Me.ODBCString = Nothing
        Me.SQLServerTitle = Nothing
        Me.OracleTitle = Nothing
        Me.OLETitle = Nothing
        Me.ODBCTitle = Nothing

        ' Assigning Nothing to an Int32 stores 0.
        Me.Connection_Type = Nothing
        Me.DefPath = String.Empty
        Me.DefPath = Nothing
        Me.MyParent = Nothing
    End Sub


    ''' <summary>
    ''' Builds the message from the Form resource, the form's type name, the Komma resource, the
    ''' caller text and the full exception text, and passes it to the parent's WriteErrorM. The
    ''' empty Catch swallows anything thrown here, including when MyParent is Nothing, so a caller's
    ''' own Catch block never throws again.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim msg As String = My.Resources.Form + Me.GetType.Name + My.Resources.Komma + Caller + ControlChars.CrLf + e.ToString

            Me.MyParent.WriteErrorM(msg, e)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before Show, because Load, _SetText, the file reads and all messages go through
    ''' this reference.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the window title and tooltips, and prefills the user name from the parent's _MNUser so
    ''' that cmdUser_Name can put it into the connection string.
    ''' </summary>
    Friend Sub _SetText()
        ' ** Textzuweisungen der Form Buttons usw.
        Try

            Me.Text = My.Resources.MyName & " -  Database settings"
            Me.txtUser.Text = Me.MyParent._MNUser.User_Name

            ' === Grundlegende Toltips
            Me.ToolTip1.SetToolTip(Me.cmdBeenden, "Closes the window without saving")
            Me.ToolTip1.SetToolTip(Me.cmdOK, "Saves the settings and closes the window")
            Me.ToolTip1.SetToolTip(Me.cmdDB_Name, "Restore example / standard settings")
            Me.ToolTip1.SetToolTip(Me.cmdCheckConnection, "Checks the database connection string, table name and column names")
            Me.ToolTip1.SetToolTip(Me.cmdSearch, "Opens a file browser to look for database file")
            Me.ToolTip1.SetToolTip(Me.cmdCopySchema, "Copies recommended database tabel schema to clipboard")
        Catch ex As Exception
            Me.WriteError("Sub _SetText()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in a set order. The field arrays and preset arrays are filled before the radio
    ''' button is checked, because checking it raises CheckedChanged and fills the list from those
    ''' arrays. DefPath and the table must exist before ReadFieldNames runs. Any exception is logged
    ''' and the rest of Load is skipped.
    ''' </summary>
    Private Sub frmDatabaseSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try

            ' Fixed size, the designer's as scaled to the font; MinimumSize and MaximumSize are set
            ' to it at the end of Load, so the window cannot be resized.

            Me.Connection_Type = Me.MyParent.Connection_Type

            ' === Höhe wegen Titelleiste anpassen
            If Not Me.MyParent.Runs_On_Vista Then Me.Height += 12

            ' === Alle Grundeinstellungen ==============================================
            ' Alle Formularbeschriftungen zuweisen
            Me._SetText()

            'Daten einlsen
            Me.txtConnection.Text = Me.MyParent.Connection_String
            Me.txtTable.Text = Me.MyParent.Table_Name
            Me.txtDatabase.Text = Me.MyParent.DataBase_Name

            ' Same enabling rule as CheckBox1_CheckedChanged. Setting Checked here can also raise
            ' that handler, which leaves the same state.
            If Me.MyParent.Save_To_DB Then
                Me.CheckBox1.Checked = True
                Me.GroupBox1.Enabled = True
                Me.GroupBox2.Enabled = True
                Me.DataGrid.Enabled = True
            Else
                Me.CheckBox1.Checked = False
                Me.GroupBox1.Enabled = False
                Me.GroupBox2.Enabled = False
                Me.DataGrid.Enabled = False
            End If

            'Copy und Save Button freigeben
            Me.MyParent.mnCopyWindow.Enabled = True
            ' The parent's copy and save window menu entries are switched on whenever this form
            ' loads.
            Me.MyParent.mnSaveWindow.Enabled = True

            'Feldbeschreibungen setzen
            Me.IntName(0) = "index" : Me.IntType(0) = "integer" : Me.IntLength(0) = 0
            Me.IntName(1) = "test_number" : Me.IntType(1) = "string" : Me.IntLength(1) = 20
            Me.IntName(2) = "test_name" : Me.IntType(2) = "string" : Me.IntLength(2) = 100
            Me.IntName(3) = "measuring_place" : Me.IntType(3) = "string" : Me.IntLength(3) = 100
            Me.IntName(4) = "measuring_date" : Me.IntType(4) = "string" : Me.IntLength(4) = 20
            Me.IntName(5) = "measuring_time" : Me.IntType(5) = "string" : Me.IntLength(5) = 20
            Me.IntName(6) = "measuring_counter" : Me.IntType(6) = "integer" : Me.IntLength(6) = 0
            Me.IntName(7) = "measuring_value" : Me.IntType(7) = "double" : Me.IntLength(7) = 0
            Me.IntName(8) = "unit" : Me.IntType(8) = "string" : Me.IntLength(8) = 40
            Me.IntName(9) = "remark" : Me.IntType(9) = "string" : Me.IntLength(9) = 100
            Me.IntName(10) = "dilution" : Me.IntType(10) = "integer" : Me.IntLength(10) = 0
            Me.IntName(11) = "operator" : Me.IntType(11) = "string" : Me.IntLength(11) = 100
            Me.IntName(12) = "serial_number" : Me.IntType(12) = "string" : Me.IntLength(12) = 20
            Me.IntName(13) = "digits" : Me.IntType(13) = "integer" : Me.IntLength(13) = 0
            ' The boolean field keeps a default length of 20. CheckTable only checks the 0 to 255
            ' range for non-string types.
            Me.IntName(14) = "send" : Me.IntType(14) = "boolean" : Me.IntLength(14) = 20
            Me.IntName(15) = "std_conc" : Me.IntType(15) = "double" : Me.IntLength(15) = 0
            Me.IntName(16) = "std_conc_de" : Me.IntType(16) = "double" : Me.IntLength(16) = 0
            Me.IntName(17) = "lot_test" : Me.IntType(17) = "string" : Me.IntLength(17) = 20
            Me.IntName(18) = "lot_std" : Me.IntType(18) = "string" : Me.IntLength(18) = 20
            Me.IntName(19) = "iqc_m_counter" : Me.IntType(19) = "integer" : Me.IntLength(19) = 0
            Me.IntName(20) = "iqc_d_counter" : Me.IntType(20) = "integer" : Me.IntLength(20) = 0
            Me.IntName(21) = "absorption" : Me.IntType(21) = "double" : Me.IntLength(21) = 0

            'liST CONNECTING STRINGS
            Me.ReadConnectingStrings()

            'Connection_Type einhängen
            Me.Connection_Type = Me.MyParent.Connection_Type
            ' Only 0, 1 and 3 select a button. Any other stored value, such as -99 or 2, checks no
            ' button: the list stays empty and Connection_Type keeps the parent's value until a
            ' button is clicked.
            Select Case Me.Connection_Type
                Case 0 : Me.rbtSQL_Server.Checked = True
                Case 1 : Me.rbtOLE.Checked = True
                Case 3 : Me.rbtODBC.Checked = True
            End Select

            'Path zuweisen!
            Me.DefPath = Application.StartupPath + "\ini\db_def.ini"

            'Daten in Grid einlesen
            Me.InitializeDataTable()
            ' Needs the table from InitializeDataTable and DefPath set just above; on any problem
            ' it falls back to the default rows.
            Me.ReadFieldNames()

            ' Pinning both limits to the current size stops the user from resizing the window.
            MyBase.MinimumSize = MyBase.Size
            MyBase.MaximumSize = MyBase.Size

        Catch ex As Exception
            Me.WriteError("Sub frmDatabaseSettings_Load", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads four ini files with the same format, one "title~connection string" per CRLF-separated
    ''' line, into the title and string array pairs. One Try covers all four files, so an exception
    ''' in an earlier file leaves the later pairs unread. Fill*List and
    ''' lstConnection_SelectedIndexChanged depend on these arrays.
    ''' </summary>
    Private Sub ReadConnectingStrings()
        ' ** Einlesen der Connecting Strings für Oracle und SQL Server und OLE-Db
        Try
            Dim enc As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            Dim path As String = Application.StartupPath + "\ini\sqlserver_connections.ini"
            Dim text As String = Me.MyParent._Writer.ReadText(path, FileMode.Open, enc)
            Dim connections() As String

            'SQL Server
            If text <> String.Empty Then
                ' Example: the text "A~cs1" CRLF "B~cs2" CRLF gives two lines, upper bound 1,
                ' two-element arrays, title "A" and string "cs1".
                connections = text.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
                If Not connections Is Nothing Then
                    ReDim Me.SQLServerStrings(connections.GetUpperBound(0))
                    ReDim Me.SQLServerTitle(connections.GetUpperBound(0))
                    For i As Integer = 0 To connections.GetUpperBound(0)
                        ' Each line is "title~connection string"; empty lines are left out. A line
                        ' without "~" throws here, and the Catch skips the remaining files.
                        Dim part() As String = connections(i).Split("~")
                        Me.SQLServerTitle(i) = part(0)
                        Me.SQLServerStrings(i) = part(1)
                    Next
                End If
            End If

            'Oracle
            path = Application.StartupPath + "\ini\oracleconnections.ini"
            text = Me.MyParent._Writer.ReadText(path, FileMode.Open, enc)
            ' Resetting here keeps the previous file's lines from being reused when this file is
            ' empty.
            connections = Nothing
            If text <> String.Empty Then
                connections = text.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
                If Not connections Is Nothing Then
                    ReDim Me.OracleStrings(connections.GetUpperBound(0))
                    ReDim Me.OracleTitle(connections.GetUpperBound(0))
                    For i As Integer = 0 To connections.GetUpperBound(0)
                        Dim part() As String = connections(i).Split("~")
                        Me.OracleTitle(i) = part(0)
                        Me.OracleStrings(i) = part(1)
                    Next
                End If
            End If

            'OLE
            path = Application.StartupPath + "\ini\oledb_connections.ini"
            text = Me.MyParent._Writer.ReadText(path, FileMode.Open, enc)
            connections = Nothing
            If text <> String.Empty Then
                connections = text.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
                If Not connections Is Nothing Then
                    ReDim Me.OLEStrings(connections.GetUpperBound(0))
                    ReDim Me.OLETitle(connections.GetUpperBound(0))
                    For i As Integer = 0 To connections.GetUpperBound(0)
                        Dim part() As String = connections(i).Split("~")
                        Me.OLETitle(i) = part(0)
                        Me.OLEStrings(i) = part(1)
                    Next
                End If
            End If

            'ODBC
            path = Application.StartupPath + "\ini\odbcconnections.ini"
            text = Me.MyParent._Writer.ReadText(path, FileMode.Open, enc)
            connections = Nothing
            If text <> String.Empty Then
                connections = text.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
                If Not connections Is Nothing Then
                    ReDim Me.ODBCString(connections.GetUpperBound(0))
                    ReDim Me.ODBCTitle(connections.GetUpperBound(0))
                    For i As Integer = 0 To connections.GetUpperBound(0)
                        Dim part() As String = connections(i).Split("~")
                        Me.ODBCTitle(i) = part(0)
                        Me.ODBCString(i) = part(1)
                    Next
                End If
            End If

        Catch ex As Exception
            Me.WriteError("Sub ReadConnectingStrings", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a fresh table each time it is called. Its column defaults ("string", 100, True)
    ''' apply to rows made with NewRow. The code that follows uses grid column indexes 0 to 6 and
    ''' assumes they match the table columns in the order they are added here.
    ''' </summary>
    Private Sub InitializeDataTable()
        Try
            Me.dt = New DataTable
            Me.dt.Locale = CI

            'Spalten erzeugen
            dt.Clear()
            dt.Columns.Add("No", Type.GetType(My.Resources.SysInt32))

            dt.Columns.Add("Int_Name", Type.GetType(My.Resources.SysStr))
            dt.Columns.Add("Int_Value_Type", Type.GetType(My.Resources.SysStr))

            dt.Columns.Add("DB_Name", Type.GetType(My.Resources.SysStr))
            dt.Columns.Add("DB_Value_Type", Type.GetType(My.Resources.SysStr))
            dt.Columns.Add("Field_Length", Type.GetType(My.Resources.SysInt32))
            dt.Columns.Add("Save_in_DB", Type.GetType(My.Resources.SysBool))

            ' Defaults for DB_Value_Type, Field_Length and Save_in_DB, the three editable value
            ' columns.
            Me.dt.Columns(4).DefaultValue = "string"
            Me.dt.Columns(5).DefaultValue = 100
            Me.dt.Columns(6).DefaultValue = True

            'DataGrid einhängen
            Me.DataGrid.DataSource = Me.dt
            ' Users cannot add or delete rows, so the grid always holds exactly the rows
            ' ReadFieldNames or FelderInitialisieren created. SaveFieldNames relies on there being
            ' 22 of them.
            Me.DataGrid.AllowUserToAddRows = False
            Me.DataGrid.AllowUserToDeleteRows = False
            Me.DataGrid.MultiSelect = False
            Me.DataGrid.AllowUserToOrderColumns = False
            Me.DataGrid.AllowUserToResizeColumns = False
            Me.DataGrid.ReadOnly = False
            Me.DataGrid.ScrollBars = ScrollBars.Both

            'Spaltenbreite anpassen
            Me.DataGrid.Columns(0).Width = 70
            Me.DataGrid.Columns(1).Width = 200
            Me.DataGrid.Columns(2).Width = 100
            Me.DataGrid.Columns(3).Width = 200
            Me.DataGrid.Columns(4).Width = 100
            Me.DataGrid.Columns(5).Width = 90
            Me.DataGrid.Columns(6).Width = 90

            ' Spalten readonly 
            Me.DataGrid.Columns(0).ReadOnly = True
            Me.DataGrid.Columns(1).ReadOnly = True
            Me.DataGrid.Columns(2).ReadOnly = True
            Me.DataGrid.Columns(3).ReadOnly = False
            Me.DataGrid.Columns(4).ReadOnly = False
            Me.DataGrid.Columns(5).ReadOnly = False
            Me.DataGrid.Columns(6).ReadOnly = False

            'Columns Header überschrieben
            Me.DataGrid.Columns(0).HeaderText = "No"
            Me.DataGrid.Columns(1).HeaderText = "Internal Name"
            Me.DataGrid.Columns(2).HeaderText = "Internal Value type"
            Me.DataGrid.Columns(3).HeaderText = "Database Name"
            Me.DataGrid.Columns(4).HeaderText = "Database Value type"
            Me.DataGrid.Columns(5).HeaderText = "Field Length"
            Me.DataGrid.Columns(6).HeaderText = "Save in DB"

        Catch ex As Exception
            Me.WriteError("Sub InitializeDataTable", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the 22 lines in db_def.ini has the form "DBName;DBType;Length;SaveFlag" and supplies
    ''' the editable cells of one row. The internal name and type always come from the arrays, not
    ''' from the file. Content of 50 characters or fewer, a wrong line count, or any parse error all
    ''' lead to FelderInitialisieren.
    ''' </summary>
    Private Sub ReadFieldNames()
        Dim inhalt As String
        Try
            Dim enc As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            inhalt = Me.MyParent._Writer.ReadText(Me.DefPath, FileMode.Open, enc)
            ' Text of 50 characters or fewer, including an empty read, is treated as having no
            ' saved mapping.
            If inhalt.Length > 50 Then
                Dim felder() As String = inhalt.Split(ControlChars.CrLf)
                Dim DRow As DataRow = Nothing
                ' The field file must have exactly 22 lines (upper bound 21); any other count
                ' falls back to the defaults.
                If felder.GetUpperBound(0) <> 21 Then
                    Me.FelderInitialisieren()
                    Exit Sub
                End If
                For i As Integer = 0 To 21
                    ' \n am Ende der Zeile entfernen
                    felder(i) = felder(i).Replace(ControlChars.Lf, String.Empty)
                    ' A line with fewer than four pieces throws on indexing, and the Catch falls
                    ' back to the defaults.
                    Dim part() As String = felder(i).Split(";")
                    DRow = Me.dt.NewRow
                    DRow(0) = i + 1
                    DRow(1) = Me.IntName(i)
                    DRow(2) = Me.IntType(i)

                    DRow(3) = part(0)
                    DRow(4) = part(1)
                    ' Val reads leading digits and ignores the rest: "40abc" gives 40, and text
                    ' with no leading digits gives 0.
                    DRow(5) = CInt(Val(part(2)))
                    ' CBool accepts "True" or "False" in any case, as written by SaveFieldNames;
                    ' other text throws and leads to the defaults.
                    DRow(6) = CBool(part(3))
                    Me.dt.Rows.Add(DRow)
                Next

            Else
                Me.FelderInitialisieren()
            End If
        Catch ex As Exception
            Me.WriteError("Sub ReadFieldNames", ex)
            ' FelderInitialisieren clears any rows added before the failure, so the table never
            ' holds a mix of saved and default rows.
            Me.FelderInitialisieren()
        End Try
    End Sub

    ''' <summary>
    ''' Walks the grid rows in order and stops at the first bad cell: it beeps, selects that cell
    ''' and returns False. Rules: the name is not empty; the type is string, integer, boolean or
    ''' double in any case; the length is 0 to 255, and at least 2 when the type is string; the save
    ''' flag reads True or False. Both cmdOK and cmdCheckConnection run this first.
    ''' </summary>
    Private Function CheckTable() As Boolean
        ' ** Überprüfung der Tabelle mit Angaben
        Dim DRow As System.Windows.Forms.DataGridViewRow
        Dim inhalt As String = String.Empty
        Dim LContent As Int32
        Try

            For i As Int32 = 0 To Me.DataGrid.Rows.Count - 1
                DRow = Me.DataGrid.Rows(i)

                '=== Name der Spalte 3
                inhalt = DRow.Cells(3).Value.ToString
                If inhalt = String.Empty Then
                    Beep()
                    DRow.Cells(3).Selected = True
                    Return False
                End If

                '=== Datentyp der Spalte4
                inhalt = DRow.Cells(4).Value.ToString
                If inhalt = String.Empty Then
                    Beep()
                    DRow.Cells(4).Selected = True
                    Return False
                End If
                inhalt = LCase(inhalt)
                ' The type text is not trimmed, so " string" with a leading space fails this test.
                If inhalt <> "string" AndAlso inhalt <> "integer" AndAlso inhalt <> "boolean" AndAlso inhalt <> "double" Then
                    Beep()
                    DRow.Cells(4).Selected = True
                    Return False
                End If

                '=== Länge der Spalte 5
                inhalt = DRow.Cells(5).Value.ToString
                If inhalt = String.Empty Then
                    Beep()
                    DRow.Cells(5).Selected = True
                    Return False
                End If
                LContent = CInt(DRow.Cells(5).Value)
                ' Example: a length of 300 fails here. A length of 1 passes here but fails the
                ' next test if the type is string.
                If LContent < 0 OrElse LContent > 255 Then
                    Beep()
                    DRow.Cells(5).Selected = True
                    Return False
                End If
                ' This test trims the type before comparing, unlike the type check above.
                If LContent < 2 AndAlso LCase(DRow.Cells(4).Value.ToString.Trim) = "string" Then
                    Beep()
                    DRow.Cells(5).Selected = True
                    Return False
                End If

                '=== Inhalt der Spalte 6
                inhalt = DRow.Cells(6).Value.ToString
                If inhalt = String.Empty Then
                    Beep()
                    DRow.Cells(6).Selected = True
                    Return False
                End If
                ' A Boolean cell's ToString gives "True" or "False", so this test only fails for
                ' other cell contents.
                If LCase(inhalt) <> "true" AndAlso LCase(inhalt) <> "false" Then
                    Beep()
                    DRow.Cells(6).Selected = True
                    Return False
                End If
            Next

            Return True
        Catch ex As Exception
            Me.WriteError("Function CheckTable", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds all 22 rows from the arrays: the database name and type equal the internal ones,
    ''' the length is the default from IntLength, and Save is True. Existing rows are cleared first,
    ''' so it also serves as the fallback after a partly read file.
    ''' </summary>
    Private Sub FelderInitialisieren()
        Try
            If dt.Rows.Count > 0 Then dt.Rows.Clear()
            Dim DRow As DataRow
            For i As Int32 = 0 To 21
                DRow = Me.dt.NewRow
                DRow(0) = i + 1
                DRow(1) = Me.IntName(i)
                DRow(2) = Me.IntType(i)
                DRow(3) = Me.IntName(i)
                DRow(4) = Me.IntType(i)
                DRow(5) = Me.IntLength(i)
                DRow(6) = True

                dt.Rows.Add(DRow)
            Next

        Catch ex As Exception
            Me.WriteError("Sub FelderInitialisierent", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes rows 0 to 21 as "name;type;length;flag" lines, for example "unit;string;40;True". The
    ''' file is created anew each time. Fewer than 22 rows makes the loop throw, and then nothing is
    ''' written.
    ''' </summary>
    Private Sub SaveFieldNames()
        Dim Inhalt As String = String.Empty
        Try
            Dim dr As DataRow
            For i As Int32 = 0 To 21
                dr = dt.Rows(i)
                Inhalt += dr(3).ToString.Trim + ";" + dr(4).ToString.Trim + ";" + dr(5).ToString.Trim + ";" + dr(6).ToString.Trim + ControlChars.CrLf
            Next

            ' Removing the final CRLF leaves exactly 22 lines, the count ReadFieldNames requires
            ' when it reads the file back.
            Inhalt = Inhalt.Substring(0, Inhalt.Length - 2)

            Dim enc As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            Me.MyParent._Writer.SaveText(Inhalt, Me.DefPath, FileMode.Create, enc)

        Catch ex As Exception
            Me.WriteError("Sub SaveFieldNames", ex)
        End Try
    End Sub

    'Connection Liste füllen
    Private Sub FillSQL_ServerList()
        ' Each Fill method clears lstConnection and adds one type's titles in file order, so list
        ' index i matches element i of that type's string array in
        ' lstConnection_SelectedIndexChanged. A Nothing title array leaves the list empty.
        Try
            If Me.lstConnection.Items.Count > 0 Then Me.lstConnection.Items.Clear()
            If Not Me.SQLServerTitle Is Nothing Then
                For i As Int32 = 0 To Me.SQLServerTitle.GetUpperBound(0)
                    Me.lstConnection.Items.Add(Me.SQLServerTitle(i))
                Next
            End If
        Catch ex As Exception
            Me.WriteError("FillSQL_ServerListt", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as FillSQL_ServerList, over the titles read from oracleconnections.ini.
    ''' </summary>
    Private Sub FillOracleList()
        Try
            If Me.lstConnection.Items.Count > 0 Then Me.lstConnection.Items.Clear()
            If Not Me.OracleTitle Is Nothing Then
                For i As Int32 = 0 To Me.OracleTitle.GetUpperBound(0)
                    Me.lstConnection.Items.Add(Me.OracleTitle(i))
                Next
            End If
        Catch ex As Exception
            Me.WriteError("Sub FillOracleList", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, over the OLE DB titles.
    ''' </summary>
    Private Sub FillOLEList()
        Try
            If Me.lstConnection.Items.Count > 0 Then Me.lstConnection.Items.Clear()
            If Not Me.OLETitle Is Nothing Then
                For i As Int32 = 0 To Me.OLETitle.GetUpperBound(0)
                    Me.lstConnection.Items.Add(Me.OLETitle(i))
                Next
            End If
        Catch ex As Exception
            Me.WriteError("Sub FillOLEList", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, over the ODBC titles.
    ''' </summary>
    Private Sub FillODBCList()
        Try
            If Me.lstConnection.Items.Count > 0 Then Me.lstConnection.Items.Clear()
            If Not Me.ODBCTitle Is Nothing Then
                For i As Int32 = 0 To Me.ODBCTitle.GetUpperBound(0)
                    Me.lstConnection.Items.Add(Me.ODBCTitle(i))
                Next
            End If
        Catch ex As Exception
            Me.WriteError("Sub FillODBCList", ex)
        End Try
    End Sub

    'Datenbankverbindungen testen
    Private Sub CheckConnection()
        ' Runs the test for whichever radio button is checked. If none is checked, nothing happens
        ' and no message appears.
        If Me.rbtSQL_Server.Checked Then _
            Me.Check_sqlconnection()
        If Me.rbtOLE.Checked Then _
            Me.Check_oleconnection()
        If Me.rbtODBC.Checked Then _
            Me.Check_odbcconnection()
    End Sub

    ''' <summary>
    ''' Opens a SqlConnection from the trimmed connection text. If that fails, it reports through
    ''' My_Error and jumps to ExitProc, past the outer Catch, so nothing goes to the error log.
    ''' Otherwise it queries each flagged column, reports each failing column, and shows a success
    ''' message only if no column failed. The open connection stays in the field until CleanUp.
    ''' </summary>
    Private Sub Check_sqlconnection()
        Dim Column_err As Int32
        Dim sourcecolumn As String
        Dim sql_select As String
        Dim msg_err As String
        Dim dr As DataRow
        Try
            'Verbindun testen
            Try
                Me.sqlconnection = New System.Data.SqlClient.SqlConnection(Me.txtConnection.Text.Trim)
                Me.sqlconnection.Open()
            Catch exc As Exception
                msg_err = "Unable to connect to MS SQL-Server with present connection string: " + ControlChars.CrLf
                msg_err += exc.ToString
                Me.MyParent.My_Error(msg_err)
                GoTo ExitProc
            End Try
            Column_err = 0
            'Spalten in Datenbank überprüfen
            For i As Int32 = 1 To Me.dt.Rows.Count - 1
                dr = Me.dt.Rows(i)
                If CBool(dr(6)) Then
                    sourcecolumn = dr(3).ToString.Trim
                    ' The column and table text go into the statement unchanged, for example
                    ' "SELECT remark FROM measurements".
                    sql_select = "SELECT " + sourcecolumn + " FROM " + Me.txtTable.Text.Trim
                    Me.sqlcommand = New System.Data.SqlClient.SqlCommand()
                    Me.sqlcommand.CommandType = CommandType.Text
                    Me.sqlcommand.CommandText = sql_select
                    Try
                        Me.sqlcommand.Connection = Me.sqlconnection
                        ' Only whether this throws matters; the returned value is discarded, so an
                        ' empty table still passes.
                        Me.sqlcommand.ExecuteScalar()
                    Catch exc As Exception
                        msg_err = "Unable to find column '" + sourcecolumn + "' : " + ControlChars.CrLf
                        msg_err += exc.ToString
                        Me.MyParent.My_Error(msg_err)
                        Column_err += 1
                    End Try
                End If
            Next
            If Column_err = 0 Then
                msg_err = "MS SQL-Server database connection to " + Me.txtDatabase.Text + " was checked successfully!"
                Me.MyParent.My_Information(msg_err)
            End If
        Catch ex As Exception
            Me.WriteError("Sub Check_sqlconnection", ex)
            msg_err = "An unexpected error occured during MS SQL server database connection: see error log file!" + ControlChars.CrLf
            Me.MyParent.My_Error(msg_err)
        End Try
ExitProc:
    End Sub

    ''' <summary>
    ''' Same steps as Check_sqlconnection, over an OleDbConnection. The SELECT here ends with a
    ''' semicolon.
    ''' </summary>
    Private Sub Check_oleconnection()
        Dim Column_err As Int32
        Dim sourcecolumn As String
        Dim sql_select As String
        Dim msg_err As String
        Dim dr As DataRow
        Try
            Try
                Me.oleconnection = New System.Data.OleDb.OleDbConnection(Me.txtConnection.Text.Trim)
                Me.oleconnection.Open()
            Catch exc As Exception
                msg_err = "Unable to connect to OLE database with present connection string: " + ControlChars.CrLf
                msg_err += exc.ToString
                Me.MyParent.My_Error(msg_err)
                GoTo ExitProc
            End Try
            Column_err = 0
            'Spalten in Datenbank überprüfen
            For i As Int32 = 1 To Me.dt.Rows.Count - 1
                dr = Me.dt.Rows(i)
                If CBool(dr(6)) Then
                    sourcecolumn = dr(3).ToString.Trim
                    sql_select = "SELECT " + sourcecolumn + " FROM " + Me.txtTable.Text.Trim + ";"
                    Me.olecommand = New System.Data.OleDb.OleDbCommand()
                    Me.olecommand.CommandType = CommandType.Text
                    Me.olecommand.CommandText = sql_select
                    Try
                        Me.olecommand.Connection = Me.oleconnection
                        Me.olecommand.ExecuteScalar()
                    Catch exc As Exception
                        msg_err = "Unable to find column '" + sourcecolumn + "' : " + ControlChars.CrLf
                        msg_err += exc.ToString
                        Me.MyParent.My_Error(msg_err)
                        Column_err += 1
                    End Try
                End If
            Next
            If Column_err = 0 Then
                msg_err = "OLE database connection to " + Me.txtDatabase.Text + " was checked successfully!"
                Me.MyParent.My_Information(msg_err)
            End If
        Catch ex As Exception
            Me.WriteError("Sub Check_oleconnection", ex)
            msg_err = "An unexpected error occured during OLE database connection: see error log file!" + ControlChars.CrLf
            Me.MyParent.My_Error(msg_err)
        End Try
ExitProc:
    End Sub

    ''' <summary>
    ''' Same steps again, over an OdbcConnection with the semicolon-terminated SELECT.
    ''' </summary>
    Private Sub Check_odbcconnection()
        Dim Column_err As Int32
        Dim sourcecolumn As String
        Dim sql_select As String
        Dim msg_err As String
        Dim dr As DataRow
        Try
            Try
                Me.odbcconnection = New System.Data.Odbc.OdbcConnection(Me.txtConnection.Text.Trim)
                Me.odbcconnection.Open()
            Catch exc As Exception
                msg_err = "Unable to connect to ODBC database with present connection string: " + ControlChars.CrLf
                msg_err += exc.ToString
                Me.MyParent.My_Error(msg_err)
                GoTo ExitProc
            End Try
            Column_err = 0
            'Spalten in Datenbank überprüfen
            For i As Int32 = 1 To Me.dt.Rows.Count - 1
                dr = Me.dt.Rows(i)
                If CBool(dr(6)) Then
                    sourcecolumn = dr(3).ToString.Trim
                    sql_select = "SELECT " + sourcecolumn + " FROM " + Me.txtTable.Text.Trim + ";"
                    Me.odbccommand = New System.Data.Odbc.OdbcCommand()
                    Me.odbccommand.CommandType = CommandType.Text
                    Me.odbccommand.CommandText = sql_select
                    Try
                        Me.odbccommand.Connection = Me.odbcconnection
                        Me.odbccommand.ExecuteScalar()
                    Catch exc As Exception
                        msg_err = "Unable to find column '" + sourcecolumn + "' : " + ControlChars.CrLf
                        msg_err += exc.ToString
                        Me.MyParent.My_Error(msg_err)
                        Column_err += 1
                    End Try
                End If
            Next
            If Column_err = 0 Then
                msg_err = "ODBC database connection to " + Me.txtDatabase.Text + " was checked successfully!"
                Me.MyParent.My_Information(msg_err)
            End If
        Catch ex As Exception
            Me.WriteError("Sub Check_odbcconnection", ex)
            msg_err = "An unexpected error occured during ODBC database connection: see error log file!" + ControlChars.CrLf
            Me.MyParent.My_Error(msg_err)
        End Try
ExitProc:
    End Sub

    'Suchfunktion zum Suchen des Pfades für die Datenbank
    Private Sub cmdSearch_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdSearch.Click

        ' Cleared first, so a cancelled or failed search leaves no stale path.
        Me.DBFileName = String.Empty
        Try
            Using ofnd As New OpenFileDialog
                Dim results As DialogResult

                ofnd.FileName = String.Empty
                ofnd.CheckPathExists = True
                ofnd.AddExtension = False
                ofnd.CheckFileExists = True
                ofnd.ValidateNames = False
                ofnd.Title = "MN - QUARIRIA Dataexport : Set DataBase path"

                ofnd.InitialDirectory = Application.StartupPath
                ofnd.FilterIndex = 0

                results = ofnd.ShowDialog
                ' Cancel leaves the connection text unchanged.
                If results = Windows.Forms.DialogResult.Cancel OrElse results = Windows.Forms.DialogResult.Abort Then Exit Sub

                Me.DBFileName = ofnd.FileName
            End Using

            ' The error text comes from the parent's language table under the key "NoFile".
            If Not System.IO.File.Exists(Me.DBFileName) Then Me.MyParent.My_Error(Me.MyParent._lang.GetLangVal("clsOriginal", "NoFile")) : Exit Sub

            'Ins Connectionstring einbinden
            If Me.DBFileName <> String.Empty Then
                ' Replaces every "myDataBaseFile" placeholder with the chosen path; without the
                ' placeholder the text stays as it is. If cmdDB_Name ran first, it has already
                ' turned "myDataBaseFile" into the database name followed by "File", and this
                ' replacement no longer matches.
                Me.txtConnection.Text = Me.txtConnection.Text.Replace("myDataBaseFile", Me.DBFileName.Trim).Trim
            End If

        Catch ex As Exception
            Me.WriteError("Sub cmdSearch_Click", ex)
            Me.DBFileName = String.Empty
        End Try

    End Sub



    'Schreibt eventuell den User in den Connection String
    Private Sub cmdUser_Name_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdUser_Name.Click
        ' Replaces every "myUserName" placeholder; an empty user box leaves the text unchanged.
        If Me.txtUser.Text.Trim <> String.Empty Then
            Me.txtConnection.Text = Me.txtConnection.Text.Replace("myUserName", Me.txtUser.Text.Trim).Trim
        End If
    End Sub

    Private Sub cmdPassword_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdPassword.Click
        ' Replaces every "myPassword" placeholder; an empty password box leaves the text
        ' unchanged.
        If Me.txtPassword.Text.Trim <> String.Empty Then
            Me.txtConnection.Text = Me.txtConnection.Text.Replace("myPassword", Me.txtPassword.Text.Trim).Trim
        End If
    End Sub

    Private Sub cmdDB_Name_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdDB_Name.Click
        If Me.txtDatabase.Text.Trim <> String.Empty Then
            ' Also replaces the "myDataBase" part of "myDataBaseFile", so the search button should
            ' be used before this one.
            Me.txtConnection.Text = Me.txtConnection.Text.Replace("myDataBase", Me.txtDatabase.Text.Trim).Trim
        End If
    End Sub

    ''' <summary>
    ''' Closes without passing anything back to the parent or writing db_def.ini.
    ''' </summary>
    Private Sub cmdBeenden_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdBeenden.Click
        ' ** Fensterschließen

        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks the database name, table name and connection text, then the grid. Only when
    ''' everything passes does it copy the values to the parent, write db_def.ini and close. On any
    ''' failure the form stays open with focus or selection on the bad entry. The connection itself
    ''' is not tested here.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdOK.Click
        ' ** Einstellungen speichern
        Try
            If Me.txtDatabase.Text.Trim = String.Empty Then Beep() : Me.txtDatabase.Focus() : Exit Sub
            If Me.txtTable.Text.Trim = String.Empty Then Beep() : Me.txtTable.Focus() : Exit Sub
            ' The length test uses the untrimmed text, so a 14-character string is rejected.
            If Me.txtConnection.Text.Trim = String.Empty OrElse Me.txtConnection.Text.Length < 15 Then Beep() : Me.txtConnection.Focus() : Exit Sub

            If Me.CheckTable Then
                'Datenübertragung
                Me.MyParent.Connection_String = Me.txtConnection.Text
                Me.MyParent.Table_Name = Me.txtTable.Text
                Me.MyParent.DataBase_Name = Me.txtDatabase.Text
                ' If no radio button was ever checked, this writes back the value read from the
                ' parent in Load.
                Me.MyParent.Connection_Type = Me.Connection_Type
                If Me.CheckBox1.Checked Then
                    Me.MyParent.Save_To_DB = True
                Else
                    Me.MyParent.Save_To_DB = False
                End If

                'Feldnamen speichern
                Me.SaveFieldNames()

                Me.Close()
            End If
        Catch ex As Exception
            Me.WriteError("Sub cmdOK_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The database test only runs once the grid passes CheckTable, because the checks read the
    ''' name and flag cells.
    ''' </summary>
    Private Sub cmdCheckConnection_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdCheckConnection.Click
        'Prüfen ob die Spalten vorhanden sind
        If Me.CheckTable Then
            Me.CheckConnection()
        End If
    End Sub

    ''' <summary>
    ''' Builds the recommended schema text, starting with the parent's date string, with one column
    ''' per internal field in the same order as the arrays. Clipboard.SetText replaces whatever the
    ''' clipboard held.
    ''' </summary>
    Private Sub cmdCopySchema_Click(sender As Object, e As EventArgs) Handles cmdCopySchema.Click
        Dim Text As String = Me.MyParent.Get_Date_String + ControlChars.NewLine
        Text += "Recommended database settings for QUARIRIA® Dataexport" + ControlChars.NewLine
        Text += ControlChars.NewLine
        Text += "database name : selmevo" + ControlChars.NewLine
        Text += "table name : measurements" + ControlChars.NewLine
        Text += ControlChars.NewLine
        Text += "columns:" + ControlChars.NewLine
        Text += "index as int; allow zero = false" + ControlChars.NewLine
        Text += "test_number as nvarchar(10); allow zero = true" + ControlChars.NewLine
        Text += "test_name as nvarchar(100); allow zero = false" + ControlChars.NewLine
        Text += "measuring_place as nvarchar(100); allow zero = false" + ControlChars.NewLine
        Text += "measuring_date as nvarchar(20); allow zero = false" + ControlChars.NewLine
        Text += "measuring_time as nvarchar(20); allow zero = false" + ControlChars.NewLine
        Text += "measuring_counter as int; allow zero = true" + ControlChars.NewLine
        Text += "measuring_value as float; allow zero = false" + ControlChars.NewLine
        Text += "unit as nvarchar(40); allow zero = false" + ControlChars.NewLine
        Text += "remark nvarchar(100); allow zero = true" + ControlChars.NewLine
        Text += "dilution int; allow zero = true" + ControlChars.NewLine
        Text += "operator nvarchar(100); allow zero = false" + ControlChars.NewLine
        Text += "serial_number as nvarchar(20); allow zero = false" + ControlChars.NewLine
        Text += "digits as int; allow zero = true" + ControlChars.NewLine
        Text += "send as bit; allow zero = false" + ControlChars.NewLine
        Text += "std_conc as float; allow zero = true" + ControlChars.NewLine
        Text += "std_conc_de as float; allow zero = true" + ControlChars.NewLine
        Text += "lot_test as nvarchar(20); allow zero = true" + ControlChars.NewLine
        Text += "lot_std as nvarchar(20); allow zero = true" + ControlChars.NewLine
        Text += "iqc_m_counter as int; allow zero = true" + ControlChars.NewLine
        Text += "iqc_d_counter as int; allow zero = true" + ControlChars.NewLine
        Text += "absorption as float; allow zero = true" + ControlChars.NewLine
        Clipboard.SetText(Text)
    End Sub

    'Auswahl treffen, ob gespeichert wird.
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Same rule as in Load: the connection groups and the grid can only be edited while saving
        ' to the database is switched on.
        If Me.CheckBox1.Checked Then
            Me.GroupBox1.Enabled = True
            Me.GroupBox2.Enabled = True
            Me.DataGrid.Enabled = True
        Else
            Me.GroupBox1.Enabled = False
            Me.GroupBox2.Enabled = False
            Me.DataGrid.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the button being cleared and the one being set, so the Checked
    ''' test lets only the newly selected button change the type and refill the list.
    ''' </summary>
    Private Sub rbtSQL_Server_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtSQL_Server.CheckedChanged
        If Me.rbtSQL_Server.Checked Then
            Me.Connection_Type = 0
            Me.FillSQL_ServerList()
        End If
    End Sub

    ''' <summary>
    ''' Type 1, with the OLE DB presets.
    ''' </summary>
    Private Sub rbtOLE_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtOLE.CheckedChanged
        If Me.rbtOLE.Checked Then
            Me.Connection_Type = 1
            Me.FillOLEList()
        End If
    End Sub

    ''' <summary>
    ''' Type 3, with the ODBC presets.
    ''' </summary>
    Private Sub rbtODBC_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtODBC.CheckedChanged
        If Me.rbtODBC.Checked Then
            Me.Connection_Type = 3
            Me.FillODBCList()
        End If
    End Sub

    ''' <summary>
    ''' Copies the preset string at the selected index from the array that belongs to the checked
    ''' type. A SelectedIndex of -1 or a Nothing array throws; the error is logged with the index
    ''' and the text box is left unchanged.
    ''' </summary>
    Private Sub lstConnection_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstConnection.SelectedIndexChanged
        Try
            If Me.rbtSQL_Server.Checked Then Me.txtConnection.Text = Me.SQLServerStrings(Me.lstConnection.SelectedIndex)
            If Me.rbtOLE.Checked Then Me.txtConnection.Text = Me.OLEStrings(Me.lstConnection.SelectedIndex)
            If Me.rbtODBC.Checked Then Me.txtConnection.Text = Me.ODBCString(Me.lstConnection.SelectedIndex)
        Catch ex As Exception
            Me.WriteError("Sub lstConnection_SelectedIndexChanged, lstConnection.SelectedIndex = " + Me.lstConnection.SelectedIndex.ToString(CI), ex)
        End Try
    End Sub

End Class
