' Stand-in for the Microsoft.Office.Interop.Excel assembly: there is no Excel on these machines.
' It holds only the types and members clsCopyExcel calls. Workbooks and their cells live in memory;
' Workbook.SaveAs/Save write a workbook to its file in this plain text form (UTF-8), which
' Workbooks.Open reads back:
'   [Sheet name]            one header line per sheet, in sheet order
'   A<TAB>B<TAB>C           then one line per row from row 1 to the last row holding a value;
'                           cells from column A on, separated by tabs; an empty cell or row is empty
' A cell is written as: a number in invariant culture ("3.25"), TRUE / FALSE for a Boolean, text as
' it is. Text that would read back as something else (a number, TRUE/FALSE, or text that starts with
' ' or [) gets a leading apostrophe, as one would type it in Excel. Inside text, \ tab CR LF are
' written as \\ \t \r \n. Only values are kept: number formats, alignment and column widths are not.
' As in Excel, a leading apostrophe in a value that is set marks text and is not part of the value,
' numbers are kept as Double, and setting "" or Nothing empties the cell.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
    End Enum

    Public Class Application

        Public Property Visible As Boolean = False
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks

        Public ReadOnly Property Version As String
            Get
                Return "16.0"
            End Get
        End Property

        Public Sub New()
            Workbooks = New Workbooks()
        End Sub

        ''' <summary>Closes every open workbook without saving.</summary>
        Public Sub Quit()
            Workbooks.List.Clear()
        End Sub

    End Class

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks

        Friend ReadOnly List As New List(Of Workbook)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>1-based, as in Excel.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
            Get
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one empty sheet "Sheet1".</summary>
        Public Function Add() As Workbook
            Dim wb As New Workbook(Me)
            wb.Sheets.Add()
            List.Add(wb)
            Return wb
        End Function

        ''' <summary>Reads a file written by SaveAs (format at the top of this file).</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb As New Workbook(Me) With {.FullPath = Path.GetFullPath(Filename)}
            Dim sh As Worksheet = Nothing
            Dim row As Integer = 0
            For Each line As String In File.ReadAllLines(wb.FullPath, Encoding.UTF8)
                If line.StartsWith("[", StringComparison.Ordinal) AndAlso line.EndsWith("]", StringComparison.Ordinal) Then
                    sh = New Worksheet(wb, line.Substring(1, line.Length - 2))
                    wb.Sheets.List.Add(sh)
                    row = 0
                ElseIf sh IsNot Nothing Then
                    row += 1
                    Dim fields() As String = line.Split(ControlChars.Tab)
                    For col As Integer = 1 To fields.Length
                        sh.SetValue(row, col, ParseField(fields(col - 1)))
                    Next
                Else
                    Throw New InvalidDataException("not a workbook file (no [sheet] line first): " & Filename)
                End If
            Next
            If wb.Sheets.Count = 0 Then Throw New InvalidDataException("workbook file holds no sheet: " & Filename)
            List.Add(wb)
            Return wb
        End Function

        Private Shared Function ParseField(ByVal f As String) As Object
            Dim d As Double
            If f.Length = 0 Then Return Nothing
            If f.StartsWith("'", StringComparison.Ordinal) Then Return Unescape(f.Substring(1))
            If f = "TRUE" Then Return True
            If f = "FALSE" Then Return False
            If Double.TryParse(f, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return Unescape(f)
        End Function

        Private Shared Function Unescape(ByVal s As String) As String
            If s.IndexOf("\"c) < 0 Then Return s
            Dim sb As New StringBuilder(s.Length)
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : sb.Append(ControlChars.Tab)
                        Case "r"c : sb.Append(ControlChars.Cr)
                        Case "n"c : sb.Append(ControlChars.Lf)
                        Case Else : sb.Append(s(i))
                    End Select
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

    End Class

    Public Class Workbook

        Friend ReadOnly Owner As Workbooks
        Friend FullPath As String = Nothing
        Friend SheetNo As Integer = 0
        Friend ActiveSheet As Worksheet = Nothing

        ''' <summary>Sheets and Worksheets are the same collection here (there are no chart sheets).</summary>
        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Friend Sub New(ByVal owner As Workbooks)
            Me.Owner = owner
            Sheets = New Sheets(Me)
        End Sub

        ''' <summary>Writes to the file the workbook was opened from or last saved as.</summary>
        Public Sub Save()
            If FullPath Is Nothing Then Throw New InvalidOperationException("This workbook has no file yet: use SaveAs.")
            WriteFile(FullPath)
        End Sub

        ''' <summary>Writes the text form (see the top of this file) whatever FileFormat says; the other arguments have no effect here.</summary>
        Public Sub SaveAs(ByVal Filename As Object,
                          Optional ByVal FileFormat As Object = Nothing,
                          Optional ByVal Password As Object = Nothing,
                          Optional ByVal WriteResPassword As Object = Nothing,
                          Optional ByVal ReadOnlyRecommended As Object = Nothing,
                          Optional ByVal CreateBackup As Object = Nothing,
                          Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange,
                          Optional ByVal ConflictResolution As Object = Nothing,
                          Optional ByVal AddToMru As Object = Nothing,
                          Optional ByVal TextCodepage As Object = Nothing,
                          Optional ByVal TextVisualLayout As Object = Nothing,
                          Optional ByVal Local As Object = Nothing)
            Dim p As String = Path.GetFullPath(CStr(Filename))
            WriteFile(p)
            FullPath = p
        End Sub

        ''' <summary>Closes without saving.</summary>
        Public Sub Close()
            Owner.List.Remove(Me)
        End Sub

        Private Sub WriteFile(ByVal p As String)
            Dim lines As New List(Of String)
            For Each sh As Worksheet In Sheets.List
                lines.Add("[" & sh.Name & "]")
                lines.AddRange(sh.ToLines())
            Next
            File.WriteAllLines(p, lines, New UTF8Encoding(False))
        End Sub

    End Class

    Public Class Sheets

        Friend ReadOnly List As New List(Of Worksheet)
        Private ReadOnly Book As Workbook

        Friend Sub New(ByVal book As Workbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>1-based, as in Excel.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>Appends a new empty sheet "SheetN" at the end and activates it.</summary>
        Public Function Add() As Worksheet
            Dim n As String
            Do
                Book.SheetNo += 1
                n = "Sheet" & Book.SheetNo.ToString(CultureInfo.InvariantCulture)
            Loop While IndexOf(n) > 0
            Dim sh As New Worksheet(Book, n)
            List.Add(sh)
            sh.Activate()
            Return sh
        End Function

        ''' <summary>1-based index of the sheet with this name (case-insensitive, as in Excel), 0 if none.</summary>
        Friend Function IndexOf(ByVal n As String) As Integer
            Return List.FindIndex(Function(s) String.Equals(s.Name, n, StringComparison.OrdinalIgnoreCase)) + 1
        End Function

    End Class

    Public Class Worksheet

        Private ReadOnly Book As Workbook
        Private mName As String
        Private ReadOnly mCells As New Dictionary(Of Long, Cell)
        Private Const MaxCol As Integer = 16384
        Private Const KeyBase As Long = MaxCol + 1

        Friend Class Cell
            Public Value As Object
            Public NumberFormat As Object
            Public HorizontalAlignment As Object
        End Class

        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible

        Friend Sub New(ByVal book As Workbook, ByVal name As String)
            Me.Book = book
            mName = name
        End Sub

        ''' <summary>As in Excel, a name must be 1 to 31 characters without : \ / ? * [ ] and not used by another sheet of the workbook.</summary>
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                Dim other As Integer = Book.Sheets.IndexOf(value)
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 _
                   OrElse (other > 0 AndAlso Book.Sheets(other) IsNot Me) Then
                    Throw New ArgumentException("Invalid or duplicate sheet name: " & value)
                End If
                mName = value
            End Set
        End Property

        ''' <summary>A single cell by its A1 address ("A1", "AB12").</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                Dim a As String = CStr(Cell1).Trim().ToUpperInvariant()
                Dim i As Integer = 0
                Dim col As Long = 0
                Dim row As Integer
                While i < a.Length AndAlso a(i) >= "A"c AndAlso a(i) <= "Z"c
                    col = col * 26 + (AscW(a(i)) - AscW("A"c) + 1)
                    i += 1
                End While
                If i = 0 OrElse col > MaxCol OrElse Not Integer.TryParse(a.Substring(i), NumberStyles.None, CultureInfo.InvariantCulture, row) OrElse row < 1 Then
                    Throw New ArgumentException("Not a cell address: " & CStr(Cell1))
                End If
                Return New Range(Me, row, CInt(col))
            End Get
        End Property

        ''' <summary>All columns of the sheet.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 0, 0)
            End Get
        End Property

        Public Sub Activate()
            Book.ActiveSheet = Me
        End Sub

        ''' <summary>Removes the sheet from its workbook; a workbook keeps at least one sheet.</summary>
        Public Sub Delete()
            If Book.Sheets.Count < 2 Then Throw New InvalidOperationException("A workbook must contain at least one sheet.")
            Book.Sheets.List.Remove(Me)
        End Sub

        Friend Function GetCell(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As Cell
            Dim c As Cell = Nothing
            Dim k As Long = row * KeyBase + col
            If Not mCells.TryGetValue(k, c) AndAlso create Then
                c = New Cell()
                mCells.Add(k, c)
            End If
            Return c
        End Function

        ''' <summary>Stores a value the way Excel does (see the top of this file).</summary>
        Friend Sub SetValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            If TypeOf value Is String Then
                Dim s As String = CStr(value)
                If s.StartsWith("'", StringComparison.Ordinal) Then s = s.Substring(1)
                value = If(s.Length = 0, Nothing, s)
            ElseIf value IsNot Nothing Then
                Select Case Type.GetTypeCode(value.GetType())
                    Case TypeCode.SByte To TypeCode.Decimal
                        value = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                End Select
            End If
            If value Is Nothing Then
                Dim c As Cell = GetCell(row, col, False)
                If c IsNot Nothing Then c.Value = Nothing
            Else
                GetCell(row, col, True).Value = value
            End If
        End Sub

        ''' <summary>The rows of the text form, row 1 to the last row holding a value.</summary>
        Friend Function ToLines() As List(Of String)
            Dim rows As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))
            Dim lastRow As Integer = 0
            For Each kv As KeyValuePair(Of Long, Cell) In mCells
                If kv.Value.Value Is Nothing Then Continue For
                Dim r As Integer = CInt(kv.Key \ KeyBase)
                If Not rows.ContainsKey(r) Then rows.Add(r, New SortedDictionary(Of Integer, Object))
                rows(r).Add(CInt(kv.Key Mod KeyBase), kv.Value.Value)
                lastRow = Math.Max(lastRow, r)
            Next
            Dim lines As New List(Of String)
            For r As Integer = 1 To lastRow
                Dim sb As New StringBuilder()
                If rows.ContainsKey(r) Then
                    Dim lastCol As Integer = rows(r).Keys.Max()
                    For c As Integer = 1 To lastCol
                        If c > 1 Then sb.Append(ControlChars.Tab)
                        If rows(r).ContainsKey(c) Then sb.Append(FormatField(rows(r)(c)))
                    Next
                End If
                lines.Add(sb.ToString())
            Next
            Return lines
        End Function

        Private Shared Function FormatField(ByVal v As Object) As String
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
            Dim s As String = Convert.ToString(v, CultureInfo.InvariantCulture)
            Dim d As Double
            Dim e As String = s.Replace("\", "\\").Replace(ControlChars.Tab, "\t").Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n")
            If s.StartsWith("'", StringComparison.Ordinal) OrElse s.StartsWith("[", StringComparison.Ordinal) OrElse s = "TRUE" OrElse s = "FALSE" _
               OrElse Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                Return "'" & e
            End If
            Return e
        End Function

    End Class

    Public Class Range

        Private ReadOnly Sheet As Worksheet
        Private ReadOnly Row As Integer
        Private ReadOnly Col As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal col As Integer)
            Me.Sheet = sheet
            Me.Row = row
            Me.Col = col
        End Sub

        Private Function GetCell(ByVal create As Boolean) As Worksheet.Cell
            If Row < 1 Then Throw New NotSupportedException("Only single cells hold values here.")
            Return If(Sheet.GetCell(Row, Col, create), New Worksheet.Cell())
        End Function

        ''' <summary>Nothing for an empty cell; else a String, Double or Boolean.</summary>
        Public Property Value As Object
            Get
                Return GetCell(False).Value
            End Get
            Set(ByVal v As Object)
                If Row < 1 Then Throw New NotSupportedException("Only single cells hold values here.")
                Sheet.SetValue(Row, Col, v)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return GetCell(False).NumberFormat
            End Get
            Set(ByVal v As Object)
                GetCell(True).NumberFormat = v
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return GetCell(False).HorizontalAlignment
            End Get
            Set(ByVal v As Object)
                GetCell(True).HorizontalAlignment = v
            End Set
        End Property

        ''' <summary>Column widths are not kept in the text form, so there is nothing to fit.</summary>
        Public Sub AutoFit()
        End Sub

    End Class

End Namespace
