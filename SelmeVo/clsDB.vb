' Writes the rows of a DataTable into a database table over SQL Server, OLE DB or ODBC, with one
' parameterized INSERT per row. A definition of 22 column slots (name, type, length, send flag)
' gets defaults in the constructor and can be replaced from an ini file when the parent form is
' assigned through Set_My_Parent. That assignment must come before any save, because the table
' name, connection string, connection type, file reader and error logging all come from the
' parent. Each Save_*_Row method checks the column count, then the matching private method opens a
' connection, builds each statement with GetSQLCommandFromDataRow and MakeValue, and reports the
' outcome as a message string.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Globalization
Imports System.IO
Imports System.Text

Friend Class clsDB
    Implements IDisposable
    Implements IMN_Class
    ''' <summary>
    ''' Set through Set_My_Parent. Until then, every member that reads from the parent throws, and
    ''' WriteError drops its message without a trace.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing

    'SQL Server
    Private sqlConnect As SqlConnection = Nothing
    ''' <summary>
    ''' Commands are recreated for each row, so these fields hold only the last one, which CleanUp
    ''' disposes.
    ''' </summary>
    Private sqlCOM As SqlCommand = Nothing
    'OLE
    Private oleConnect As OleDbConnection = Nothing
    Private oleCOM As OleDbCommand = Nothing
    'ODBC
    Private odbcConnect As OdbcConnection = Nothing
    Private odbcCOM As OdbcCommand = Nothing

    ''' <summary>
    ''' Four parallel arrays indexed by slot 0..21. DataTable column i is described by slot i+1, so
    ''' slot 0 never governs a column during a save, and a table must have 21 columns.
    ''' </summary>
    Private FieldNames(21) As String
    Private FieldType(21) As String
    Private SendTo(21) As Boolean
    Private FieldLength(21) As Integer
    Private DefPath As String = String.Empty
    ''' <summary>
    ''' Returned by the Save_*_Row methods when the column count check fails.
    ''' </summary>
    Private FehlerAntwort As String = String.Empty

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            ' The definition file path is fixed relative to the program folder. ReadTableDef needs
            ' both this path and the parent's file reader, so the parent is stored first.
            DefPath = Application.StartupPath & "\ini\db_def.ini"
            ReadTableDef()
        End Set
    End Property

    ''' <summary>
    ''' Invariant culture keeps parameter names and formatted numbers independent of the machine's
    ''' locale.
    ''' </summary>
    Private CI As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Set by CleanUp. Both Dispose and CleanUp check it so that release runs once.
    ''' </summary>
    Friend Property Is_Disposed() As Boolean


    ''' <summary>
    ''' Only a disposing call does any work. With disposing False, nothing happens and Is_Disposed
    ''' stays False.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Me.Is_Disposed Then Return
        If disposing Then
            ' Code to dispose the managed resources of the class
            Me.CleanUp()
            Me.Is_Disposed = True
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Sets Is_Disposed before releasing anything, so a later Dispose or a second CleanUp returns
    ''' at once. After the arrays are set to Nothing, the column checks in Save_*_Row throw, which
    ''' is logged, and the methods return an empty string.
    ''' </summary>
    Public Sub CleanUp() Implements IMN_Class.CleanUp
        If Me.Is_Disposed Then Return
        Me.Is_Disposed = True
        Me.FieldNames = Nothing
        Me.FieldType = Nothing
        Me.FieldLength = Nothing
        Me.SendTo = Nothing
        If Me.sqlConnect IsNot Nothing Then Me.sqlConnect.Dispose()
        If Me.sqlCOM IsNot Nothing Then Me.sqlCOM.Dispose()
        'OLE
        If Me.oleConnect IsNot Nothing Then Me.oleConnect.Dispose()
        If Me.oleCOM IsNot Nothing Then Me.oleCOM.Dispose()
        'ODBC
        If Me.odbcConnect IsNot Nothing Then Me.odbcConnect.Dispose()
        If Me.odbcCOM IsNot Nothing Then Me.odbcCOM.Dispose()
        Me.FieldNames = Nothing
        Me.FieldType = Nothing
        Me.SendTo = Nothing
        Me.FieldLength = Nothing
        Me.DefPath = String.Empty
        Me.FehlerAntwort = String.Empty
        Me.DefPath = Nothing
        Me.FehlerAntwort = Nothing
        Me.CI = Nothing
        Me.MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Prefixes the message with resource texts, the class name and the caller, then hands it to
    ''' the parent's logger. Any failure here, such as a missing parent while the constructor runs,
    ''' is swallowed, so logging never raises.
    ''' </summary>
    Public Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_Class.WriteError
        Try
            Dim Msg As String = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma & Caller & ControlChars.NewLine & e.ToString
            Me.MyParent.WriteErrorM(Msg, e)
        Catch ex As Exception

        End Try
    End Sub

    'allgemeine Unterprogram, die immer ausgefuehrt werden sollen
    Friend Sub New()
        MyBase.New()
        ' Defaults cover slots 0..17 only. Slots 18..21 keep Nothing, 0 and False, so with the
        ' built-in definition, table columns 17..20 are not sent.
        Me.Is_Disposed = False
        Me.FehlerAntwort = "The number of table columns does not correspond to the defined column numbers!"
        Try
            Me.FieldNames(0) = "index"
            Me.FieldType(0) = "integer"
            Me.FieldLength(0) = 0
            Me.SendTo(0) = True
            Me.FieldNames(1) = "test_number"
            Me.FieldType(1) = "string"
            Me.FieldLength(1) = 10
            Me.SendTo(1) = True
            Me.FieldNames(2) = "test_name"
            Me.FieldType(2) = "string"
            Me.FieldLength(2) = 100
            Me.SendTo(2) = True
            Me.FieldNames(3) = "measuring_place"
            Me.FieldType(3) = "string"
            Me.FieldLength(3) = 100
            Me.SendTo(3) = True
            Me.FieldNames(4) = "measuring_date"
            Me.FieldType(4) = "string"
            Me.FieldLength(4) = 20
            Me.SendTo(4) = True
            Me.FieldNames(5) = "measuring_time"
            Me.FieldType(5) = "string"
            Me.FieldLength(5) = 20
            Me.SendTo(5) = True
            Me.FieldNames(6) = "measuring_counter"
            Me.FieldType(6) = "integer"
            Me.FieldLength(6) = 0
            Me.SendTo(6) = True
            Me.FieldNames(7) = "measuring_value"
            Me.FieldType(7) = "double"
            Me.FieldLength(7) = 0
            Me.SendTo(7) = True
            Me.FieldNames(8) = "unit"
            Me.FieldType(8) = "string"
            Me.FieldLength(8) = 40
            Me.SendTo(8) = True
            Me.FieldNames(9) = "remark"
            Me.FieldType(9) = "string"
            Me.FieldLength(9) = 100
            Me.SendTo(9) = True
            Me.FieldNames(10) = "digits"
            Me.FieldType(10) = "integer"
            Me.FieldLength(10) = 0
            Me.SendTo(10) = True
            Me.FieldNames(11) = "operator"
            Me.FieldType(11) = "string"
            Me.FieldLength(11) = 100
            Me.SendTo(11) = True
            Me.FieldNames(12) = "computer_name"
            Me.FieldType(12) = "string"
            Me.FieldLength(12) = 100
            Me.SendTo(12) = True
            Me.FieldNames(13) = "type"
            Me.FieldType(13) = "integer"
            Me.FieldLength(13) = 0
            Me.SendTo(13) = True
            Me.FieldNames(14) = "stat"
            Me.FieldType(14) = "integer"
            Me.FieldLength(14) = 0
            Me.SendTo(14) = True
            Me.FieldNames(15) = "a"
            Me.FieldType(15) = "double"
            Me.FieldLength(15) = 0
            Me.SendTo(15) = True
            Me.FieldNames(16) = "dilution"
            Me.FieldType(16) = "integer"
            Me.FieldLength(16) = 0
            Me.SendTo(16) = True
            Me.FieldNames(17) = "est"
            Me.FieldType(17) = "double"
            Me.FieldLength(17) = 0
            Me.SendTo(17) = True
        Catch ex As Exception
            Call Me.WriteError("Sub New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns FehlerAntwort unless the first row has exactly 21 items: an upper bound of 20,
    ''' matching the arrays' 21 minus 1. A table without rows makes Rows(0) throw; that is logged
    ''' and yields an empty string, as does any other exception.
    ''' </summary>
    Friend Function Save_SQL_Server_Row(ByVal dt As DataTable) As String
        Try
            'Checken ob Spaltenanzahl stimmt
            If dt.Rows(0).ItemArray.GetUpperBound(0) = Me.FieldNames.GetUpperBound(0) - 1 Then
                Return Me.SaveSQLServerRow(dt)
            Else
                Return Me.FehlerAntwort
            End If
        Catch ex As Exception
            Call Me.WriteError("Function Save_SQL_Server_Row(I)", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Same column check as Save_SQL_Server_Row, leading to the OLE DB path.
    ''' </summary>
    Friend Function Save_OLE_Row(ByVal dt As DataTable) As String
        Try
            'Checken ob Spaltenanzahl stimmt
            If dt.Rows(0).ItemArray.GetUpperBound(0) = Me.FieldNames.GetUpperBound(0) - 1 Then
                Return Me.SaveOLERow(dt)
            Else
                Return Me.FehlerAntwort
            End If
        Catch ex As Exception
            Call Me.WriteError("Function Save_OLE_Row(III)", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Same column check, leading to the ODBC path.
    ''' </summary>
    Friend Function Save_ODBC_Row(ByVal dt As DataTable) As String
        Try
            'Checken ob Spaltenanzahl stimmt
            If dt.Rows(0).ItemArray.GetUpperBound(0) = Me.FieldNames.GetUpperBound(0) - 1 Then
                Return Me.SaveODBCRow(dt)
            Else
                Return Me.FehlerAntwort
            End If
        Catch ex As Exception
            Call Me.WriteError("Function Save_ODBC_Row(III)", ex)
            Return String.Empty
        End Try
    End Function

    'Datendefinition lesen
    Private Sub ReadTableDef()
        ' Each line of the file reads name;type;length;sendflag. For example,
        ' "unit;string;40;True" makes a slot a string column of length 40 that is sent.
        Try
            Dim Inhalt As String
            Dim Zeilen() As String
            Dim Teile() As String
            Dim en1 As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            Inhalt = Me.MyParent._Writer.ReadText(Me.DefPath, FileMode.Open, en1)
            ' Contents of 50 characters or fewer are ignored, and the constructor's defaults stay.
            If Inhalt.Length > 50 Then
                Zeilen = Inhalt.Split(Chr(13))
                ' The file needs exactly 22 entries (slots 0..21), i.e. 21 CRs. A line break
                ' after the last entry adds a 23rd element, and then the whole file is ignored.
                If Zeilen.GetUpperBound(0) = 21 Then
                    'korrekte Anzahl
                    For i As Integer = 0 To Zeilen.GetUpperBound(0)
                        ' Splitting on CR leaves the LF of each CRLF pair at the start of the next
                        ' line, so it is removed before the line is split into parts.
                        Zeilen(i) = Zeilen(i).Replace(Chr(10), String.Empty)
                        Teile = Zeilen(i).Split(";"c)
                        Me.FieldNames(i) = Teile(0)
                        Me.FieldType(i) = Teile(1)
                        ' A line with fewer than four parts, or with a non-numeric length or flag,
                        ' throws here. The loop then stops: slots already read keep the file's
                        ' values and the rest keep their defaults.
                        Me.FieldLength(i) = CInt(Teile(2))
                        Me.SendTo(i) = CBool(Teile(3))
                    Next
                End If
            End If
        Catch ex As Exception
            Call Me.WriteError("Sub ReadTableDef", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Without a command, Named is False, so the text gets "?" markers and no parameters are
    ''' created.
    ''' </summary>
    Private Function GetSQLCommandFromDataRow(ByVal row As DataRow) As String
        Return Me.GetSQLCommandFromDataRow(row, Nothing)
    End Function

    Private Function GetSQLCommandFromDataRow(ByVal row As DataRow, ByVal cmd As IDbCommand) As String
        Dim Res As String = "INSERT INTO " & Me.MyParent.Table_Name.Trim & " ("
        Dim Part1 As String = String.Empty
        Dim Part2 As String = String.Empty
        Dim Named As Boolean = TypeOf cmd Is SqlCommand
        Try
            For i As Integer = 0 To row.ItemArray.GetUpperBound(0)
                ' Empty or DBNull cells become "---". MakeValue turns that into -99 for numbers
                ' and 0 for booleans, and keeps it as text for strings.
                Dim Wert As String = String.Empty
                'Teil1 erstellen
                If Me.SendTo(i + 1) Then
                    Part1 &= Me.FieldNames(i + 1) & ", "
                    'Teil2 erstellen
                    If row(i) Is DBNull.Value Then
                        Wert = "---"
                    Else
                        'Fehler beim Konvertieren (DBNULL)
                        Wert = row(i).ToString.Trim
                        If Wert = String.Empty Then
                            Wert = "---"
                        End If
                    End If
                    Dim Value As Object = Me.MakeValue(Wert, i)
                    ' The name uses the column index, not a running count, so skipped columns
                    ' leave gaps, e.g. @p1 followed by @p3.
                    Dim ParName As String = "@p" & i.ToString(CI)
                    If Named Then
                        Part2 &= ParName & ", "
                    Else
                        Part2 &= "?, "
                    End If
                    If cmd IsNot Nothing Then
                        Dim par As IDbDataParameter = cmd.CreateParameter()
                        par.ParameterName = ParName
                        par.Value = Value
                        cmd.Parameters.Add(par)
                    End If
                End If
            Next
            ' Drops the trailing ", " from each list. If no slot is flagged, the lists are empty
            ' and Substring throws; the error is logged and the statement comes back with empty
            ' parentheses.
            Part1 = Part1.Substring(0, Part1.Length - 2)
            Part2 = Part2.Substring(0, Part2.Length - 2)
        Catch ex As Exception
            ' Errors rethrown by MakeValue also land here, and the partly built statement is still
            ' returned to the caller.
            Call Me.WriteError("Function GetSQLCommandFromDataRow", ex)
        End Try
        Res &= Part1 & ") VALUES ("
        Res &= Part2 & ");"
        Return Res
    End Function

    ''' <summary>
    ''' Renders one value as an SQL literal followed by ", ", using the same type rules as
    ''' MakeValue. Val reads only the leading number and always uses a dot as the decimal point:
    ''' "12,5" in a double column becomes "12.5", then 12.5, giving "12.5, ". In an integer column,
    ''' "12.5" gives 12.5 and CInt rounds to even, giving "12, ". Text gets its single quotes
    ''' doubled. Errors return an empty string.
    ''' </summary>
    Private Function MakePart3(ByVal Wert As String, ByVal i As Integer) As String
        Try
            Wert = Wert.Trim
            If Me.FieldType(i + 1) = "boolean" Then
                If Wert = "---" Then
                    Return "0, "
                ElseIf LCase(Wert) = "true" OrElse Wert = "1" OrElse Wert = "-1" Then
                    Return "1, "
                ElseIf LCase(Wert) = "false" OrElse Wert = "0" Then
                    Return "0, "
                Else
                    ' Any other text is left to CBool. Numeric text other than zero counts as
                    ' True; non-numeric text throws, so the function returns an empty string.
                    If CBool(Wert) Then
                        Return "1, "
                    Else
                        Return "0, "
                    End If
                End If
            ElseIf Me.FieldType(i + 1) = "integer" Then
                If Wert = "---" Then Wert = "-99"
                Wert = CInt(Val(Wert)).ToString(CI).Trim
                Return Wert & ", "
            ElseIf Me.FieldType(i + 1) = "double" Then
                If Wert = "---" Then Wert = "-99"
                Wert = Wert.Replace(",", ".")
                Wert = Val(Wert).ToString(CI).Trim
                'Falls trotzdem falscher Punkt auf deutschen Rechnern
                Wert = Wert.Replace(",", ".")
                Return Wert & ", "
            Else
                Return "'" & Wert.Replace("'", "''") & "', "
            End If
        Catch ex As Exception
            Call Me.WriteError("Function MakePart3", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Turns a cell's text into the parameter value according to the slot type. Booleans become
    ''' Integer 1 or 0; integers go through Val and CInt, with "---" read as -99; doubles swap ","
    ''' for "." and return Val's Double. Any other type, including an unknown one, returns the
    ''' trimmed text.
    ''' </summary>
    Private Function MakeValue(ByVal Wert As String, ByVal i As Integer) As Object
        Try
            Wert = Wert.Trim
            If Me.FieldType(i + 1) = "boolean" Then
                If Wert = "---" Then
                    Return 0
                ElseIf LCase(Wert) = "true" OrElse Wert = "1" OrElse Wert = "-1" Then
                    Return 1
                ElseIf LCase(Wert) = "false" OrElse Wert = "0" Then
                    Return 0
                Else
                    If CBool(Wert) Then
                        Return 1
                    Else
                        Return 0
                    End If
                End If
            ElseIf Me.FieldType(i + 1) = "integer" Then
                If Wert = "---" Then Wert = "-99"
                Return CInt(Val(Wert))
            ElseIf Me.FieldType(i + 1) = "double" Then
                If Wert = "---" Then Wert = "-99"
                Wert = Wert.Replace(",", ".")
                Return Val(Wert)
            Else
                Return Wert
            End If
        Catch ex As Exception
            Call Me.WriteError("Function MakeValue", ex)
            ' Rethrows after logging, so GetSQLCommandFromDataRow's catch also sees the failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works only when the parent's Connection_Type is 0. It opens one connection, then creates,
    ''' fills and executes a new command for each row. No transaction wraps the loop, so rows
    ''' inserted before a failure remain in the table.
    ''' </summary>
    Private Function SaveSQLServerRow(ByVal tb As DataTable) As String
        Try
            'Connection erzeugen
            If Me.MyParent.Connection_Type = 0 Then
                Me.sqlConnect = New SqlConnection(Me.MyParent.Connection_String)
                If Me.sqlConnect IsNot Nothing Then  'Verbindung wurde hergestellt
                    Me.sqlConnect.Open()
                    'alle Zeilen einzeln kopieren und speichern
                    Dim SQLCommand As String
                    Dim row As Data.DataRow
                    For i As Integer = 0 To tb.Rows.Count - 1
                        row = tb.Rows(i)
                        'Insert ausfuehren
                        Me.sqlCOM = New SqlCommand
                        'SQL-Statement erstellen
                        SQLCommand = Me.GetSQLCommandFromDataRow(row, Me.sqlCOM)
                        Me.sqlCOM.CommandType = CommandType.Text
                        Me.sqlCOM.CommandText = SQLCommand
                        Me.sqlCOM.Connection = Me.sqlConnect
                        Me.sqlCOM.ExecuteNonQuery()
                        ' Lets the form process pending messages between rows, so the window stays
                        ' responsive during long exports.
                        Application.DoEvents()
                    Next
                End If
            End If
        Catch ex As Exception
            ' Unlike the OLE DB and ODBC paths, this failure is not passed to WriteError. The full
            ' exception text is returned only inside the message.
            Dim e2 As String = ex.ToString
            If Me.sqlConnect IsNot Nothing Then Me.sqlConnect.Close()
            Return "Data table not saved in SQL-Server database:" & ControlChars.NewLine & e2
        End Try
        ' Reached only when every row was inserted. The connection object stays in the field,
        ' where CleanUp can dispose it.
        Me.sqlConnect.Close()
        Return "Data table saved in SQL-Server database!"
    End Function

    ''' <summary>
    ''' Same flow as SaveSQLServerRow, but for Connection_Type 1 with OleDbCommand and positional
    ''' markers. On failure, the error is also logged before the message is returned.
    ''' </summary>
    Private Function SaveOLERow(ByVal dt As DataTable) As String
        Dim SQLCommand As String
        Dim myRow As DataRow
        Dim ConnectString As String = Me.MyParent.Connection_String
        Try
            If Me.MyParent.Connection_Type = 1 Then
                'neue Connection generieren
                Me.oleConnect = New OleDbConnection(ConnectString)
                If Me.oleConnect IsNot Nothing Then
                    Me.oleConnect.Open()
                    For i As Integer = 0 To dt.Rows.Count - 1
                        myRow = dt.Rows(i)
                        'Ausfuehren
                        Me.oleCOM = New OleDbCommand
                        SQLCommand = Me.GetSQLCommandFromDataRow(myRow, Me.oleCOM)
                        Me.oleCOM.CommandType = CommandType.Text
                        Me.oleCOM.CommandText = SQLCommand
                        Me.oleCOM.Connection = Me.oleConnect
                        Me.oleCOM.ExecuteNonQuery()
                        Application.DoEvents()
                    Next
                End If
            End If
        Catch ex As Exception
            Dim e2 As String = ex.ToString
            Call Me.WriteError("Function SaveSQLServerRow(I)", ex)
            If Me.oleConnect IsNot Nothing Then Me.oleConnect.Close()
            Return "Data table not saved in OLE database:" & ControlChars.NewLine & e2
        End Try
        Me.oleConnect.Close()
        Return "Data table saved in OLE database!"
    End Function

    ''' <summary>
    ''' Same flow for Connection_Type 3 through ODBC, with positional markers and logging on
    ''' failure.
    ''' </summary>
    Private Function SaveODBCRow(ByVal dt As DataTable) As String
        Try
            Dim SQLCommand As String
            Dim myRow As DataRow
            If Me.MyParent.Connection_Type = 3 Then
                Me.odbcConnect = New OdbcConnection(Me.MyParent.Connection_String)
                If Me.odbcConnect IsNot Nothing Then
                    Me.odbcConnect.Open()
                    For i As Integer = 0 To dt.Rows.Count - 1
                        myRow = dt.Rows(i)
                        'Ausfuehren
                        Me.odbcCOM = New OdbcCommand
                        SQLCommand = Me.GetSQLCommandFromDataRow(myRow, Me.odbcCOM)
                        Me.odbcCOM.CommandType = CommandType.Text
                        Me.odbcCOM.CommandText = SQLCommand
                        Me.odbcCOM.Connection = Me.odbcConnect
                        Me.odbcCOM.ExecuteNonQuery()
                        Application.DoEvents()
                    Next
                End If
            End If
        Catch ex As Exception
            Dim e2 As String = ex.ToString
            Call Me.WriteError("Function SaveODBCRow(I)", ex)
            If Me.odbcConnect IsNot Nothing Then Me.odbcConnect.Close()
            Return "Data table not saved in ODBC database:" & ControlChars.NewLine & e2
        End Try
        Me.odbcConnect.Close()
        Return "Data table saved in ODBC database!"
    End Function

End Class
