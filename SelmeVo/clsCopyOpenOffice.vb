' Exports data into an OpenOffice spreadsheet through the clsOpenOffice wrapper and saves it to a
' file. CopyToOpenOffice writes each non-empty DataTable of a DataSet to its own sheet.
' CopyGridToOpenOffice writes the valid rows of a DataGridView, either into one sheet or spread
' over sheets named after the sort columns' values. Set_My_Parent must be assigned first, because
' it creates the wrapper and loads the localized test column name. For a grid export,
' Get_Online_Data_Grid must supply the grid and sort settings. The constructor switches the thread
' culture to en-US, and CleanUp restores the culture captured there.
Imports SelmeVo.clsOpenOfficeHelper

Friend Class clsCopyOpenOffice
    Implements IMN_Class

#Region "Sub Dispose()"
    ''' <summary>
    ''' Runs CleanUp only on an explicit dispose, and only while Is_Disposed is still False, so
    ''' repeated Dispose calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Is_Disposed = False) Then
            If (disposing) Then
                '=================================================================================
                ' Code zur Bereinigung einfügen
                '=================================================================================
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub
#End Region

#Region "Sub Dispose() implements IDisposable.Dispose"
    ''' <summary>
    ''' Disposes with disposing = True and removes the object from the finalizer queue.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Variables"
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Invariant culture used wherever row numbers are turned into cell addresses, so an address
    ''' like "A12" never picks up culture-specific digit grouping.
    ''' </summary>
    Private CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    Private ExRow As DataRow = Nothing
    Private ExTable2 As DataTable = Nothing
    Private ExDataSet As DataSet = Nothing
    ''' <summary>
    ''' Thread and culture are captured in New and put back by CleanUp, which undoes the en-US
    ''' switch made for the export.
    ''' </summary>
    Private ReadOnly ThisThread As Threading.Thread = Nothing
    Private ReadOnly OriginalCulture As Globalization.CultureInfo = Nothing
    Private oo As clsOpenOffice = Nothing
    Private Speicherort As String = String.Empty
    Private dgv As DataGridView = Nothing
    ''' <summary>
    ''' Up to three grid column indices that name the target sheets; a negative entry is ignored,
    ''' and a negative first entry selects the unsorted export. GetTabName reads indices 0 to 2, so
    ''' the array needs at least three elements.
    ''' </summary>
    Private SortierSpalte() As Integer
    Private IstInverse As Boolean
    ''' <summary>
    ''' Row offset for the unsorted export: 1 for a new document, or the last used row plus 2 when
    ''' appending.
    ''' </summary>
    Private Start As Integer = 1
    ''' <summary>
    ''' Localized column header; when grid column 3 carries this name, Double cells are written
    ''' without format or alignment.
    ''' </summary>
    Private TestColumn As String = String.Empty
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must run before any export, since it creates the wrapper object oo and resolves TestColumn
    ''' through the parent's language service.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            oo = New clsOpenOffice() With {.Set_My_Parent = MyParent}
            TestColumn = MyParent._lang.GetLangVal(My.Resources.XML_Photometer, "Grenze_1", MyParent._lang.Sprache)
        End Set
    End Property

    ''' <summary>
    ''' Feld, das angibt ob Objekt aus dem Speicher entfernt wurde
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Is_Disposed() As Boolean

    Friend WriteOnly Property Save_To_File As String
        Set(ByVal value As String)
            Speicherort = value
        End Set
    End Property

    ''' <summary>
    ''' A parameterized write-only property that stores the grid, its sort columns and the direction
    ''' in one assignment; CopyGridToOpenOffice depends on all three.
    ''' </summary>
    Friend WriteOnly Property Get_Online_Data_Grid(ByVal SortColumns() As Integer, ByVal IsInverse As Boolean) As DataGridView
        Set(value As DataGridView)
            IstInverse = IsInverse
            SortierSpalte = SortColumns
            dgv = value
        End Set
    End Property

#End Region

#Region "Sub CleanUp()"
    ''' <summary>
    ''' Restores the thread culture and releases references; it disposes oo, so it expects
    ''' Set_My_Parent to have created the wrapper.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True
        ' Clears the wait cursor and pumps pending messages so the UI shows the normal cursor
        ' again.
        Application.UseWaitCursor = False
        Application.DoEvents()
        '=================================================================================
        ' Code zur Bereinigung einfügen
        '=================================================================================
        ThisThread.CurrentCulture = OriginalCulture
        ExRow = Nothing
        ExTable2 = Nothing
        ExDataSet = Nothing
        oo.Dispose()
        oo = Nothing
        dgv = Nothing
        SortierSpalte = Nothing
        SortierSpalte = Nothing
        Speicherort = String.Empty
        Speicherort = Nothing
        IstInverse = Nothing
        CI = Nothing
        TestColumn = String.Empty
        TestColumn = Nothing
        Start = Nothing
        MyParent = Nothing
    End Sub
#End Region

#Region "Sub WriteError(Caller, e)"
    ''' <summary>
    ''' Builds a message from the class name, the caller and the exception text, and passes it to
    ''' the parent's WriteErrorM; only UNO exceptions raised while doing so are swallowed.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim ErrString = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma _
                            & Caller & vbNewLine & e.ToString

            MyParent.WriteErrorM(ErrString, e)
        Catch ex As unoidl.com.sun.star.uno.Exception
        End Try
    End Sub
#End Region

#Region "Sub New()"
    Friend Sub New()
        Is_Disposed = False
        Try
            Is_Disposed = False
            ThisThread = Threading.Thread.CurrentThread
            OriginalCulture = ThisThread.CurrentCulture
            ' Switches the thread to en-US for the export, so CDbl and numeric text use a dot as
            ' the decimal separator; CleanUp switches back.
            ThisThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Catch ex As Exception
            WriteError("Sub New", ex)
            Application.UseWaitCursor = False
        End Try
    End Sub
#End Region

#Region "Function CopyToOpenOffice(ByRef eds As DataSet) As Boolean"
    ''' <summary>
    ''' Opens a new document and writes one sheet per non-empty table, with column names in row 1
    ''' and data from row 2. It returns True even if saving fails, because the inner Try only logs
    ''' save errors; False means writing the data failed.
    ''' </summary>
    Friend Function CopyToOpenOffice(ByRef eds As DataSet) As Boolean
        Try
            ExDataSet = eds
            Application.UseWaitCursor = True
            oo.Open()
            Dim ExCellString As String = String.Empty
            For i = 0 To ExDataSet.Tables.Count - 1
                ExTable2 = ExDataSet.Tables(i)
                If ExTable2.Rows.Count > 0 Then
                    Dim TabName As String = MyParent._lang.CorrectChars(ExTable2.TableName)
                    ' Only for table index 0: a sheet with the table name is inserted at position
                    ' 1 and then removed by that name before sheet 0 is activated, so the first
                    ' table is written into the document's existing first sheet.
                    If i = 0 Then
                        oo.InsertSpreadsheet2(TabName, 1)
                        oo.RemoveSheet(TabName)
                        oo.Active_Sheet = 0
                    End If
                    ' Adds a sheet at position i when the document has fewer than i + 1 sheets;
                    ' for example, with one sheet, table 1 gets a new sheet at index 1.
                    If oo.Get_Sheet_Count < (i + 1) Then
                        oo.InsertSpreadsheet2(TabName, CShort(i))
                    End If
                    oo.Active_Sheet = i

                    For x = 0 To ExTable2.Columns.Count - 1
                        ' GetCellString supplies the column part of the address for zero-based
                        ' column x, and the header always goes in row 1.
                        ExCellString = (frmDataexport.GetCellString(x) & "1").Trim
                        oo.SetCellText(ExCellString, ExTable2.Columns(x).ColumnName)
                    Next

                    For y = 0 To ExTable2.Rows.Count - 1
                        ExRow = ExTable2.Rows(y)
                        For x = 0 To ExTable2.Columns.Count - 1
                            ' Data row y lands in sheet row y + 2, so the first DataRow (y = 0)
                            ' goes directly below the header.
                            ExCellString = (frmDataexport.GetCellString(x) & (y + 2).ToString(CI)).Trim
                            If ExTable2.Columns(x).DataType Is Type.GetType(My.Resources.SysStr) Then
                                oo.SetCellText(ExCellString, ExRow(x).ToString)
                            Else
                                If ExTable2.Columns(x).DataType Is Type.GetType(My.Resources.SysBool) Then
                                    oo.SetCellText(ExCellString, ExRow(x).ToString)
                                Else
                                    ' Non-string, non-boolean columns are converted with CDbl; the
                                    ' value -999999.0 is not written and leaves the cell empty. A
                                    ' DBNull here makes CDbl throw, which ends the export through
                                    ' the outer Catch.
                                    If CDbl(ExRow(x)) <> -999999.0 Then
                                        oo.SetCellValue(ExCellString, CDbl(ExRow(x)))
                                    End If
                                End If
                                ' For non-string columns whose index appears in the parent's
                                ' Value_Columns, the parent's digit format is applied after the
                                ' value is written.
                                If MyParent.Value_Columns IsNot Nothing Then
                                    Dim IsValueColumn As Boolean = False
                                    For zy = 0 To MyParent.Value_Columns.GetUpperBound(0)
                                        If x = MyParent.Value_Columns(zy) Then
                                            IsValueColumn = True
                                        End If
                                    Next
                                    If IsValueColumn Then
                                        oo.SetCellFormat(ExCellString, MyParent.GetFormatDigits)
                                    End If
                                End If
                            End If

                        Next
                    Next
                End If
            Next

            Try
                ' An empty path skips saving. An existing file at the path is first handed to the
                ' parent's MoveFile, then the document is saved there.
                If Speicherort <> String.Empty Then
                    If System.IO.File.Exists(Speicherort) Then
                        MyParent.MoveFile(Speicherort)
                    End If
                    oo.SaveAs(Speicherort)
                End If
            Catch ex As Exception
                WriteError("Function CopyToOpenOffice(I), eds.Tables.Count" & eds.Tables.Count.ToString(CI), ex)
            End Try

            Return True
        Catch ex As Exception
            WriteError("Function CopyToOpenOffice(II), eds.Tables.Count" & eds.Tables.Count.ToString(CI), ex)
            ' Only the failure path resets the wait cursor here; on success it stays until CleanUp
            ' runs.
            Application.UseWaitCursor = False
            Return False
        End Try
    End Function
#End Region

#Region "Sub WriteOpenHeaderText()"
    ''' <summary>
    ''' Writes visible grid column names into row 1 of the active sheet, skipping any column named
    ''' "deleted" and grid column 10, the validity flag. Columns after 10 move one place left to
    ''' close the gap, so grid column 11 becomes sheet column index 10.
    ''' </summary>
    Private Sub WriteOpenHeaderText()
        Try
            Dim n As Integer
            Dim Cell As String = String.Empty

            For h = 0 To dgv.Columns.Count - 1
                If dgv.Columns(h).Name <> "deleted" AndAlso _
                    dgv.Columns(h).Visible Then
                    If h <> 10 Then
                        n = h
                        If h > 10 Then n -= 1
                        Cell = (frmDataexport.GetCellString(n) & "1").Trim
                        oo.SetCellText(Cell, dgv.Columns(h).Name.ToString)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteError("Sub WriteOpenHeaderText", ex)
        End Try
    End Sub
#End Region

#Region "Function CopyGridToOpenOffice(ByVal Pfad As String) As Boolean"
    ''' <summary>
    ''' Returns True only when the rows were copied and a non-empty Pfad was saved; every other
    ''' outcome returns False. Append writes into the existing file at Pfad instead of a new
    ''' document.
    ''' </summary>
    Friend Function CopyGridToOpenOffice(ByVal Pfad As String, ByVal Append As Boolean) As Boolean
        Dim FirstTrue As Integer = MyParent.GetFirstTrue(IstInverse, dgv)
        ' GetFirstTrue returns -99 to signal that nothing can be exported, so the method stops
        ' before touching the progress bar or the document.
        If FirstTrue = -99 Then Return False
        Application.UseWaitCursor = True
        MyParent.ToolStripProgressBar1.Minimum = 0
        MyParent.ToolStripProgressBar1.Maximum = dgv.Rows.Count
        MyParent.ToolStripProgressBar1.Value = 0
        MyParent.ToolStripProgressBar1.Visible = True
        MyParent.StatusStrip1.Refresh()
        Start = 1
        ' A fresh wrapper is created for every grid export and replaces the one built in
        ' Set_My_Parent.
        oo = New clsOpenOffice() With {.Set_My_Parent = MyParent}

        Dim forStep As Integer
        Dim MySortStart As Integer
        Dim MySortEnd As Integer

        ' Inverse order walks the grid from the last row down to row 0 with step -1; otherwise it
        ' runs from 0 upward.
        If IstInverse Then
            forStep = -1
            MySortStart = dgv.Rows.Count - 1
            MySortEnd = 0
        Else
            forStep = 1
            MySortStart = 0
            MySortEnd = dgv.Rows.Count - 1
        End If

        Try
            If Append Then
                oo.Open(Pfad)
                oo.Active_Sheet = 0
                ' When appending, output starts two rows below the last used row of sheet 0. Past
                ' row 55000 the user is warned and nothing is written.
                Start = oo.Get_Last_Row + 2
                If Start > 55000 Then
                    MyParent.My_Warnung(MyParent._lang.GetLangVal(My.Resources.frmOnline, "Greater55000"))
                    Application.UseWaitCursor = False
                    MyParent.ToolStripProgressBar1.Visible = False
                    Return False
                End If
            Else
                oo.Open()
                Dim oRow As DataGridViewRow
                Dim TabName As String = String.Empty
                oRow = dgv.Rows(0)
                ' The first tab name comes from the parent's date string when unsorted, or from
                ' row 0's sort values when sorted.
                If SortierSpalte(0) < 0 Then
                    TabName = MyParent.CheckTabname(MyParent.Get_Date_String)
                Else
                    TabName = GetTabName(0)
                End If
                ' The same insert-then-remove sequence as in CopyToOpenOffice; UNO exceptions from
                ' it are ignored so the export continues on sheet 0.
                Try
                    oo.InsertSpreadsheet2(TabName, 1)
                    oo.RemoveSheet(TabName)
                Catch ex As unoidl.com.sun.star.uno.Exception
                End Try

                oo.Active_Sheet = 0

                'Header schreiben:
                WriteOpenHeaderText()
            End If

            Dim IsCopied As Boolean = False
            ' A negative first sort column means every valid row goes to one sheet; otherwise rows
            ' are split into sheets by GetTabName.
            If SortierSpalte(0) < 0 Then
                IsCopied = CopyGridNoSort(MySortStart, MySortEnd, forStep)
            Else
                IsCopied = CopyGridSorted(MySortStart, MySortEnd, forStep)
            End If

            'Und speichern:
            If IsCopied Then
                ' The progress bar is hidden and the cursor reset only on this success branch.
                If Pfad <> String.Empty Then
                    oo.SaveAs(Pfad)
                    Application.UseWaitCursor = False
                    MyParent.ToolStripProgressBar1.Visible = False
                    Application.DoEvents()
                    Return True
                End If
            End If

        Catch ex As Exception
            WriteError("Function CopyGridToOpenOffice, Pfad = " & Pfad & ", Append = " & Append.ToString(CI), ex)
            Application.UseWaitCursor = False
        End Try

        Return False
    End Function
#End Region

#Region "Function CopyGridNoSort(sta As Integer, ende As Integer, ste As Integer) As Boolean"
    ''' <summary>
    ''' Writes valid rows, those whose column 10 is True, one under another with no gaps. n counts
    ''' the skipped rows so that later rows move up by that many.
    ''' </summary>
    Private Function CopyGridNoSort(sta As Integer, ende As Integer, ste As Integer) As Boolean
        Try
            Dim ExCellString As String
            Dim n As Integer = 0
            Dim x As Integer
            Dim y As Integer = 0
            Dim IsPStufen As Boolean = False
            If dgv.Columns(3).Name = TestColumn Then IsPStufen = True

            ' Forward example with Start = 1: row 0 is valid (y = 0, sheet row 2), row 1 is
            ' invalid (n becomes 1), and row 2 gives y = 1, sheet row 3. Inverse: sta - i counts
            ' up from 0 as i falls, so the first row visited gets y = 0.
            For i = sta To ende Step ste
                If IstInverse Then
                    y = sta - i - n
                Else
                    y = CInt(i) - n
                End If

                'Wenn die Zeile gültig ist:
                If CBool(dgv.Rows(i).Cells(10).Value) Then
                    ' Column 0 always goes to column A, so the column loop below starts at 1.
                    ExCellString = "A" & ((CInt(y) + CInt(Start) + 1)).ToString(CI)
                    If dgv.Rows(i).Cells(0).Value IsNot DBNull.Value Then
                        oo.SetCellText(ExCellString, dgv.Rows(i).Cells(0).Value.ToString)
                    End If

                    For h = 1 To dgv.Columns.Count - 1
                        If dgv.Columns(h).Visible Then
                            x = h
                            ' Grid columns after 10 shift left by one, matching the header layout
                            ' written by WriteOpenHeaderText.
                            If h > 10 Then x -= 1
                            ExCellString = (frmDataexport.GetCellString(x) & (CInt(y) + CInt(Start) + 1).ToString(CI)).Trim

                            ' Type decides the handling: strings become left-aligned text, Int32
                            ' values become numbers with format 0 right-aligned, and Doubles
                            ' become numbers. Unless the grid is the one marked by TestColumn,
                            ' Doubles are right-aligned, and column 6 also gets the integer from
                            ' the same row's column 9 as its format argument. DBNull cells are
                            ' left empty.
                            If dgv.Columns(h).ValueType.Equals(Type.GetType("System.String")) Then
                                If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                    oo.SetCellText(ExCellString, dgv.Rows(i).Cells(h).Value.ToString)
                                    oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Left)
                                End If
                            End If

                            If dgv.Columns(h).ValueType.Equals(Type.GetType("System.Int32")) Then
                                If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                    Dim z As Double = CDbl(dgv.Rows(i).Cells(h).Value)
                                    oo.SetCellValue(ExCellString, z)
                                    oo.SetCellFormat(ExCellString, 0)
                                    oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Right)
                                End If
                            End If
                            If dgv.Columns(h).ValueType.Equals(Type.GetType("System.Double")) Then
                                If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                    Dim z As Double = CDbl(dgv.Rows(i).Cells(h).Value)
                                    oo.SetCellValue(ExCellString, z)
                                    If Not IsPStufen Then
                                        If (h = 6) Then
                                            oo.SetCellFormat(ExCellString, CInt(dgv.Rows(i).Cells(9).Value))
                                        End If
                                        oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Right)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The bar tracks the grid index i, so in inverse order it counts down from the
                    ' row count.
                    MyParent.ToolStripProgressBar1.Value = i
                    MyParent.StatusStrip1.Refresh()
                Else
                    n += 1
                End If
            Next
            Return True
        Catch ex As Exception
            WriteError("Function CopyGridNoSort, Start = " & Start.ToString(CI), ex)
        End Try
        Return False
    End Function
#End Region

#Region "Function CopyGridSorted(sta As Integer, ende As Integer, ste As Integer) As Boolean"
    ''' <summary>
    ''' Sends each valid row to a sheet named after its sort values, creating the sheet with a
    ''' header when the name is new. CurrentRows holds a per-sheet row counter, indexed through
    ''' SheetTag.
    ''' </summary>
    Private Function CopyGridSorted(sta As Integer, ende As Integer, ste As Integer) As Boolean
        Dim SheetIndex As Integer
        Try

            Dim ExCellString As String = String.Empty
            Dim LastRows() As Integer
            Dim CurrentRows() As Integer
            Dim SheetTag As New Dictionary(Of String, Integer)
            Dim x As Integer = 0
            Dim IsPStufen As Boolean = False
            If dgv.Columns(3).Name = TestColumn Then IsPStufen = True

            ' With a single sheet, as in a fresh document, CurrentRows(0) stays 0, so the first
            ' row for that sheet asks GetLastOORow where to begin. With more sheets, every counter
            ' starts at 1.
            ReDim CurrentRows(0)
            ReDim LastRows(0)
            CurrentRows(0) = 0
            LastRows(0) = 0
            If oo.Get_Sheet_Count > 1 Then
                ReDim CurrentRows(oo.Get_Sheet_Count - 1)
                ReDim LastRows(oo.Get_Sheet_Count)

                For h = 0 To oo.Get_Sheet_Count - 1
                    CurrentRows(h) = 1
                    LastRows(h) = 0
                Next
            End If

            For i = sta To ende Step ste
                If CBool(dgv.Rows(i).Cells(10).Value) Then
                    Dim ActualSortValue As String = GetTabName(i)
                    SheetIndex = HasOOTabName(ActualSortValue)

                    Dim oSheet As Short
                    If SheetIndex > -1 Then
                        oo.Active_Sheet = CShort(SheetIndex)
                    Else
                        ' A new sheet is appended after the existing ones, gets the header, and
                        ' the arrays grow so that its counter slot exists.
                        oSheet = CShort(oo.Get_Sheet_Count)
                        oo.InsertSpreadsheet2(ActualSortValue, oSheet)
                        oo.Active_Sheet = oSheet
                        WriteOpenHeaderText()
                        ReDim Preserve CurrentRows(oo.Get_Sheet_Count - 1)
                        CurrentRows(oo.Get_Sheet_Count - 1) = 1
                        ReDim Preserve LastRows(oo.Get_Sheet_Count - 1)
                        LastRows(oo.Get_Sheet_Count - 1) = 0
                        SheetIndex = HasOOTabName(ActualSortValue)
                    End If
                    ' SheetTag stores, when a name is first seen, the index of the current last
                    ' sheet; for a sheet just appended, that is its own position.
                    If Not SheetTag.ContainsKey(ActualSortValue) Then
                        SheetTag.Add(ActualSortValue, oo.Get_Sheet_Count - 1)
                    End If
                    SheetIndex = SheetTag(ActualSortValue)
                    'Gibt es den Tabulator? Nein: NIcht da: Dann ist es der erste Einrtag, zähler auf 1 und LastRow = GetLastOORow() setzen.
                    'Ja: Zähler Höher setzen und neue Zeile Einfügen.
                    ' GetLastOORow gives the first empty row plus one, so the row written below is
                    ' the first empty one.
                    If CurrentRows(SheetIndex) = 0 Then
                        ' Example: with only a header, GetLastOORow finds A2 to A4 empty and
                        ' returns 3, so the counter becomes 1 and the row is written to row 2.
                        CurrentRows(SheetIndex) = GetLastOORow() - 2
                    Else
                        CurrentRows(SheetIndex) += 1
                    End If

                    ExCellString = "A" & (CurrentRows(SheetIndex) - LastRows(SheetIndex)).ToString(CI)

                    For h = 0 To dgv.Columns.Count - 1
                        If dgv.Columns(h).Visible Then
                            ' Grid column 10 is the validity flag and is not exported; later
                            ' columns shift left as in the header.
                            If h <> 10 Then
                                x = h
                                If h > 10 Then x -= 1
                                ' The row number is rows counted for this sheet plus one. A
                                ' new sheet's first valid row has CurrentRows 2, so it lands in
                                ' row 3.
                                ExCellString = (frmDataexport.GetCellString(x) & (CurrentRows(SheetIndex) + 1).ToString(CI)).Trim
                                'Und die Daten der Zellen:
                                If dgv.Columns(h).ValueType.Equals(Type.GetType("System.String")) Then
                                    If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                        oo.SetCellText(ExCellString, dgv.Rows(i).Cells(h).Value.ToString)
                                        oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Left)
                                    End If
                                End If

                                If dgv.Columns(h).ValueType.Equals(Type.GetType("System.Int32")) Then
                                    If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                        Dim z As Double = CDbl(dgv.Rows(i).Cells(h).Value)
                                        oo.SetCellValue(ExCellString, z)
                                        oo.SetCellFormat(ExCellString, 0)
                                        oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Right)
                                    End If
                                End If

                                If dgv.Columns(h).ValueType.Equals(Type.GetType("System.Double")) Then
                                    If dgv.Rows(i).Cells(h).Value IsNot DBNull.Value Then
                                        Dim z As Double = CDbl(dgv.Rows(i).Cells(h).Value)
                                        oo.SetCellValue(ExCellString, z)
                                        If Not IsPStufen Then
                                            If h = 6 Then
                                                oo.SetCellFormat(ExCellString, CInt(dgv.Rows(i).Cells(9).Value))
                                            End If
                                            oo.SetCellHorizontalAlignment(ExCellString, enumHAlign.Right)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Progress and the cursor reset below follow the same pattern as the unsorted
                    ' copy, but here success also hides the bar.
                    MyParent.ToolStripProgressBar1.Value = i
                    MyParent.StatusStrip1.Refresh()
                Else
                    ' A skipped row adds to the skip count of the sheet used by the most recent
                    ' valid row.
                    If SheetIndex > -1 Then
                        LastRows(SheetIndex) += 1
                    End If
                End If
            Next
            Application.UseWaitCursor = False
            MyParent.ToolStripProgressBar1.Visible = False
            MyParent.StatusStrip1.Refresh()
            Return True
        Catch ex As Exception
            WriteError("Function CopyGridUnsorted, Start = " & Start.ToString(CI), ex)
        End Try
        Return False
    End Function
#End Region

#Region "Function GetTabName(ByVal RowIndex As Integer) As String"
    ''' <summary>
    ''' Joins the values of up to three sort columns with "_", for example "A" and "B" giving "A_B",
    ''' and replaces "N.N." with "NN". The parent's CheckTabname and CorrectChars then adjust the
    ''' result, which is trimmed. A DBNull cell contributes an empty string.
    ''' </summary>
    Private Function GetTabName(ByVal RowIndex As Integer) As String
        Dim res As String = String.Empty
        For zy = 0 To 2
            If SortierSpalte(zy) > -1 Then
                Dim ActualSortValue As String = dgv.Rows(RowIndex).Cells(SortierSpalte(zy)).Value.ToString
                If res = String.Empty Then
                    res = ActualSortValue
                Else
                    res = res & "_" & ActualSortValue
                End If
            End If
        Next
        res = res.Replace("N.N.", "NN")
        Return MyParent._lang.CorrectChars(MyParent.CheckTabname(res)).Trim
    End Function
#End Region

#Region "Function HasOOTabName(ByVal myName As String) As Integer"
    ''' <summary>
    ''' Returns the index of the first sheet whose trimmed name equals the trimmed myName, or -1
    ''' when there is no wrapper, no sheet or no match.
    ''' </summary>
    Private Function HasOOTabName(ByVal myName As String) As Integer
        If oo Is Nothing Then Return -1
        If oo.Get_Sheet_Count < 1 Then Return -1
        Dim s() As String = oo.Get_Sheet_Names()
        For i = 0 To s.GetUpperBound(0)
            If s(i).Trim = myName.Trim Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

#Region "Function GetLastOORow() As Integer"
    ''' <summary>
    ''' Scans column A of the active sheet from row 2 for three consecutive empty cells and returns
    ''' the row of the second one. For example, with data in A2 to A5, the scan stops at x = 6 and
    ''' returns 7. It returns -1 after row 55000 or on error.
    ''' </summary>
    Private Function GetLastOORow() As Integer
        Try
            Dim oCell As unoidl.com.sun.star.table.XCell
            Dim TestCell1 As String
            Dim TestCell2 As String
            Dim TestCell3 As String
            Dim TestText1 As String
            Dim TestText2 As String
            Dim TestText3 As String
            Dim x As Integer = 2
            Do
                TestCell1 = ("A" & x.ToString(CI).Trim).Trim
                ' The named range is reduced to its single cell with getCellByPosition(0, 0), and
                ' the cell is read as XText to get its displayed string.
                oCell = oo.Get_Spread_Sheet(oo.Active_Sheet).getCellRangeByName(TestCell1).getCellByPosition(0, 0)
                Dim oText As unoidl.com.sun.star.text.XText = CType(oCell, unoidl.com.sun.star.text.XText)
                TestText1 = oText.getString()

                TestCell2 = ("A" & (x + 1).ToString(CI).Trim).Trim
                oCell = oo.Get_Spread_Sheet(oo.Active_Sheet).getCellRangeByName(TestCell2).getCellByPosition(0, 0)
                oText = CType(oCell, unoidl.com.sun.star.text.XText)
                TestText2 = oText.getString()

                TestCell3 = ("A" & (x + 2).ToString(CI).Trim).Trim
                oCell = oo.Get_Spread_Sheet(oo.Active_Sheet).getCellRangeByName(TestCell3).getCellByPosition(0, 0)
                oText = CType(oCell, unoidl.com.sun.star.text.XText)
                TestText3 = oText.getString()

                ' Requiring three empty cells lets gaps of up to two empty rows in column A pass
                ' without being taken as the end of the data.
                If TestText1 = String.Empty AndAlso
                    TestText2 = String.Empty AndAlso
                    TestText3 = String.Empty Then
                    Return (x + 1)
                End If
                x += 1
            Loop Until x > 55000
        Catch ex As Exception
            WriteError("Function GetLastOORow", ex)
        End Try
        Return (-1)
    End Function
#End Region

End Class
