' Stand-in for the LibreOffice CLI-UNO assemblies (uno.util.Bootstrap, uno.Any and the unoidl.com.sun.star.*
' types), which can't be had here. It holds only the types and members that clsOpenOfficeHelper.vb,
' clsOpenOffice.vb and clsCopyOpenOffice.vb call. No office process is started: Bootstrap.bootstrap() gives an
' in-process component context whose service manager creates the desktop, and the desktop creates (private:
' factory/scalc) or loads (file:/// URL) spreadsheet documents that live in memory.
'
' File format written by XStorable.storeAsURL and read back by loadComponentFromURL (UTF-8 without BOM, LF):
'   [SheetName]              one header line per sheet, in sheet order, followed by
'   cell<TAB>cell<TAB>...    one line per row from row 1 down to the sheet's last used row; field n is column n
'                            (A, B, ...), trailing empty cells are left off, an empty row is an empty line.
'   A value cell is written as its number in invariant culture, round-trip form ("1.5", "-2E-05").
'   A text cell is written as its text with "\" as "\\", TAB as "\t", CR as "\r", LF as "\n" and a leading
'   "[" as "\[". On loading, a field that reads as an invariant number becomes a value cell, any other
'   non-empty field a text cell. Cell properties (NumberFormat, HoriJustify) and number formats are not saved.
Option Strict On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace uno
    ''' <summary>A UNO value; only the boxed value is kept.</summary>
    Public Structure Any
        Private ReadOnly mValue As Object
        Public Sub New(ByVal value As Object)
            mValue = value
        End Sub
        Public ReadOnly Property Value As Object
            Get
                Return mValue
            End Get
        End Property
    End Structure
End Namespace

Namespace uno.util
    Public Class Bootstrap
        ''' <summary>Gives a new in-process component context.</summary>
        Public Shared Function bootstrap() As Global.unoidl.com.sun.star.uno.XComponentContext
            Return New ComponentContext()
        End Function
    End Class
End Namespace

Namespace unoidl.com.sun.star.uno
    Public Class Exception
        Inherits System.Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Interface XComponentContext
        Function getServiceManager() As Global.unoidl.com.sun.star.lang.XMultiServiceFactory
    End Interface
End Namespace

Namespace unoidl.com.sun.star.lang
    Public Interface XMultiServiceFactory
        Function createInstance(ByVal aServiceSpecifier As String) As Object
    End Interface
    Public Interface XComponent
    End Interface
    Public Class Locale
        Public Language As String
        Public Country As String
        Public [Variant] As String
        Public Sub New(ByVal Language As String, ByVal Country As String, ByVal [Variant] As String)
            Me.Language = Language
            Me.Country = Country
            Me.Variant = [Variant]
        End Sub
    End Class
End Namespace

Namespace unoidl.com.sun.star.beans
    ''' <summary>
    ''' This PropertyValue has no members, unlike the UNO struct, which carries Name, Handle, Value
    ''' and State. Argument arrays built from it therefore hold nothing the loader or storeAsURL
    ''' could read.
    ''' </summary>
    Public Class PropertyValue
    End Class
    Public Interface XPropertySet
        Sub setPropertyValue(ByVal aPropertyName As String, ByVal aValue As Global.uno.Any)
    End Interface
End Namespace

Namespace unoidl.com.sun.star.container
    Public Interface XNameAccess
        Function getElementNames() As String()
    End Interface
    Public Interface XNameContainer
        Inherits XNameAccess
        Sub removeByName(ByVal Name As String)
    End Interface
    Public Interface XIndexAccess
        Function getByIndex(ByVal Index As Integer) As Global.uno.Any
    End Interface
    Public Interface XNamed
        Function getName() As String
    End Interface
End Namespace

Namespace unoidl.com.sun.star.frame
    Public Interface XComponentLoader
        Function loadComponentFromURL(ByVal URL As String, ByVal TargetFrameName As String, ByVal SearchFlags As Integer,
                                      ByVal Arguments As Global.unoidl.com.sun.star.beans.PropertyValue()) As Global.unoidl.com.sun.star.lang.XComponent
    End Interface
    Public Interface XStorable
        Sub storeAsURL(ByVal sURL As String, ByVal lArguments As Global.unoidl.com.sun.star.beans.PropertyValue())
    End Interface
End Namespace

Namespace unoidl.com.sun.star.table
    Public Class CellAddress
        Public Column As Integer
        Public Row As Integer
    End Class
    Public Class CellRangeAddress
        Public StartColumn As Integer
        Public StartRow As Integer
        Public EndColumn As Integer
        Public EndRow As Integer
    End Class
    Public Interface XCell
        Sub setValue(ByVal nValue As Double)
    End Interface
    Public Interface XCellRange
        Function getCellByPosition(ByVal nColumn As Integer, ByVal nRow As Integer) As XCell
        Function getCellRangeByName(ByVal aRange As String) As XCellRange
    End Interface
    Public Interface XCellCursor
        Inherits XCellRange
        Sub gotoEnd()
    End Interface
End Namespace

Namespace unoidl.com.sun.star.text
    Public Interface XTextCursor
        Sub gotoStart(ByVal bExpand As Boolean)
        Sub gotoEnd(ByVal bExpand As Boolean)
    End Interface
    Public Interface XText
        Function createTextCursor() As XTextCursor
        Sub insertString(ByVal xRange As XTextCursor, ByVal aString As String, ByVal bAbsorb As Boolean)
        Function getString() As String
    End Interface
End Namespace

Namespace unoidl.com.sun.star.util
    Public Class MalformedNumberFormatException
        Inherits Global.unoidl.com.sun.star.uno.Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Interface XNumberFormats
        Function generateFormat(ByVal nBaseKey As Integer, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale, ByVal bThousands As Boolean,
                                ByVal bRed As Boolean, ByVal nDecimals As Short, ByVal nLeading As Short) As String
        Function queryKey(ByVal aFormat As String, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale, ByVal bScan As Boolean) As Integer
        Function addNew(ByVal aFormat As String, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale) As Integer
    End Interface
    Public Interface XNumberFormatsSupplier
        Function getNumberFormats() As XNumberFormats
    End Interface
End Namespace

Namespace unoidl.com.sun.star.sheet
    Public Interface XSheetCellRange
        Inherits Global.unoidl.com.sun.star.table.XCellRange
        Function getSpreadsheet() As XSpreadsheet
    End Interface
    Public Interface XSheetCellCursor
        Inherits Global.unoidl.com.sun.star.table.XCellCursor, XSheetCellRange
    End Interface
    Public Interface XSpreadsheet
        Inherits XSheetCellRange
        Function createCursorByRange(ByVal aRange As XSheetCellRange) As XSheetCellCursor
    End Interface
    Public Interface XSpreadsheets
        Inherits Global.unoidl.com.sun.star.container.XNameContainer
        Sub insertNewByName(ByVal aName As String, ByVal nPosition As Short)
    End Interface
    Public Interface XSpreadsheetDocument
        Function getSheets() As XSpreadsheets
    End Interface
    Public Interface XCellAddressable
        Function getCellAddress() As Global.unoidl.com.sun.star.table.CellAddress
    End Interface
    Public Interface XCellRangeAddressable
        Function getRangeAddress() As Global.unoidl.com.sun.star.table.CellRangeAddress
    End Interface
End Namespace

' ---------------------------------------------------------------------------------------------------------
' The in-process implementation (not visible outside this assembly).
' ---------------------------------------------------------------------------------------------------------
Namespace uno.util
    Friend Class ComponentContext
        Implements Global.unoidl.com.sun.star.uno.XComponentContext
        Private ReadOnly mManager As New ServiceManager()
        Public Function getServiceManager() As Global.unoidl.com.sun.star.lang.XMultiServiceFactory Implements Global.unoidl.com.sun.star.uno.XComponentContext.getServiceManager
            Return mManager
        End Function
    End Class

    Friend Class ServiceManager
        Implements Global.unoidl.com.sun.star.lang.XMultiServiceFactory
        ''' <summary>Like the real service manager, an unknown service gives Nothing.</summary>
        Public Function createInstance(ByVal aServiceSpecifier As String) As Object Implements Global.unoidl.com.sun.star.lang.XMultiServiceFactory.createInstance
            ' Only the desktop can be created in this stub. LibreOffice's service manager also
            ' creates its many other services, but every other name gives Nothing here.
            If aServiceSpecifier = "com.sun.star.frame.Desktop" Then Return New Desktop()
            Return Nothing
        End Function
    End Class

    Friend Class Desktop
        Implements Global.unoidl.com.sun.star.frame.XComponentLoader
        ''' <summary>Frame, flags and arguments are ignored: there is no window.</summary>
        Public Function loadComponentFromURL(ByVal URL As String, ByVal TargetFrameName As String, ByVal SearchFlags As Integer,
                                             ByVal Arguments As Global.unoidl.com.sun.star.beans.PropertyValue()) As Global.unoidl.com.sun.star.lang.XComponent Implements Global.unoidl.com.sun.star.frame.XComponentLoader.loadComponentFromURL
            If URL = "private:factory/scalc" Then
                Dim doc As New SpreadsheetDoc()
                doc.Sheets.Items.Add(New SheetObj("Sheet1"))
                Return doc
            End If
            Return SpreadsheetDoc.Load(UrlToPath(URL))
        End Function

        ''' <summary>"file:///C:/x/y.ods" gives "C:\x\y.ods" on Windows; "file:////tmp/y.ods" gives "/tmp/y.ods" here.</summary>
        Friend Shared Function UrlToPath(ByVal URL As String) As String
            If URL Is Nothing OrElse Not URL.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then
                Throw New Global.unoidl.com.sun.star.uno.Exception("Unsupported URL: " & URL)
            End If
            Dim p As String = Uri.UnescapeDataString(URL.Substring(5)).TrimStart("/"c)
            If Not (p.Length > 1 AndAlso p(1) = ":"c) Then p = "/" & p
            Return p.Replace("/"c, Path.DirectorySeparatorChar)
        End Function
    End Class

    Friend Class SpreadsheetDoc
        Implements Global.unoidl.com.sun.star.sheet.XSpreadsheetDocument, Global.unoidl.com.sun.star.util.XNumberFormatsSupplier,
                   Global.unoidl.com.sun.star.lang.XComponent, Global.unoidl.com.sun.star.frame.XStorable
        Friend ReadOnly Sheets As New SheetsObj()
        Private ReadOnly mFormats As New NumberFormatsObj()

        Public Function getSheets() As Global.unoidl.com.sun.star.sheet.XSpreadsheets Implements Global.unoidl.com.sun.star.sheet.XSpreadsheetDocument.getSheets
            Return Sheets
        End Function

        Public Function getNumberFormats() As Global.unoidl.com.sun.star.util.XNumberFormats Implements Global.unoidl.com.sun.star.util.XNumberFormatsSupplier.getNumberFormats
            Return mFormats
        End Function

        ''' <summary>
        ''' lArguments is never read in this stub, so a FilterName gives no other format. The sheet
        ''' text form is written whatever the URL's extension. In LibreOffice, the filter in the
        ''' media descriptor decides the stored format.
        ''' </summary>
        Public Sub storeAsURL(ByVal sURL As String, ByVal lArguments As Global.unoidl.com.sun.star.beans.PropertyValue()) Implements Global.unoidl.com.sun.star.frame.XStorable.storeAsURL
            Dim sb As New StringBuilder()
            For Each sheet As SheetObj In Sheets.Items
                sb.Append("["c).Append(sheet.Name).Append("]"c).Append(vbLf)
                ' Last used column of each used row.
                Dim lastCol As New Dictionary(Of Integer, Integer)
                Dim lastRow As Integer = -1
                For Each kv As KeyValuePair(Of Long, CellData) In sheet.Cells
                    If kv.Value.IsEmpty Then Continue For
                    Dim r As Integer = CInt(kv.Key >> 32), c As Integer = CInt(kv.Key And &HFFFFFFFFL)
                    lastCol(r) = If(lastCol.ContainsKey(r), Math.Max(lastCol(r), c), c)
                    lastRow = Math.Max(lastRow, r)
                Next
                For r As Integer = 0 To lastRow
                    Dim fields As New List(Of String)
                    For c As Integer = 0 To If(lastCol.ContainsKey(r), lastCol(r), -1)
                        Dim data As CellData = sheet.GetData(c, r, False)
                        If data Is Nothing OrElse data.IsEmpty Then
                            fields.Add(String.Empty)
                        ElseIf data.Text Is Nothing Then
                            fields.Add(data.Value.ToString("R", CultureInfo.InvariantCulture))
                        Else
                            Dim t As String = data.Text.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
                            If t.StartsWith("[") Then t = "\" & t
                            fields.Add(t)
                        End If
                    Next
                    sb.Append(String.Join(vbTab, fields)).Append(vbLf)
                Next
            Next
            File.WriteAllText(Desktop.UrlToPath(sURL), sb.ToString(), New UTF8Encoding(False))
        End Sub

        ''' <summary>Reads a file written by storeAsURL; any other file is refused.</summary>
        Friend Shared Function Load(ByVal FilePath As String) As SpreadsheetDoc
            If Not File.Exists(FilePath) Then Throw New Global.unoidl.com.sun.star.uno.Exception("Unsupported URL: file not found: " & FilePath)
            Dim text As String = File.ReadAllText(FilePath, Encoding.UTF8)
            If text.EndsWith(vbLf) Then text = text.Substring(0, text.Length - 1)
            Dim lines As String() = text.Split(ChrW(10))
            Dim doc As New SpreadsheetDoc()
            Dim sheet As SheetObj = Nothing
            Dim row As Integer = 0
            For i As Integer = 0 To lines.Length - 1
                Dim line As String = lines(i)
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    sheet = New SheetObj(line.Substring(1, line.Length - 2))
                    doc.Sheets.Items.Add(sheet)
                    row = 0
                ElseIf sheet Is Nothing Then
                    Throw New Global.unoidl.com.sun.star.uno.Exception("Not a document of this stand-in: " & FilePath)
                Else
                    Dim fields As String() = line.Split(ChrW(9))
                    For c As Integer = 0 To fields.Length - 1
                        If fields(c) = String.Empty Then Continue For
                        Dim v As Double
                        If Double.TryParse(fields(c), NumberStyles.Float And Not NumberStyles.AllowLeadingWhite And Not NumberStyles.AllowTrailingWhite,
                                           CultureInfo.InvariantCulture, v) Then
                            sheet.GetData(c, row, True).SetValue(v)
                        Else
                            sheet.GetData(c, row, True).Text = Unescape(fields(c))
                        End If
                    Next
                    row += 1
                End If
            Next
            If sheet Is Nothing Then Throw New Global.unoidl.com.sun.star.uno.Exception("Not a document of this stand-in: " & FilePath)
            Return doc
        End Function

        Private Shared Function Unescape(ByVal s As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i < s.Length - 1 Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "r"c : sb.Append(vbCr)
                        Case "n"c : sb.Append(vbLf)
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

    Friend Class SheetsObj
        Implements Global.unoidl.com.sun.star.sheet.XSpreadsheets, Global.unoidl.com.sun.star.container.XIndexAccess
        Friend ReadOnly Items As New List(Of SheetObj)

        Private Function IndexOf(ByVal Name As String) As Integer
            Return Items.FindIndex(Function(s) s.Name = Name)
        End Function

        Public Function getElementNames() As String() Implements Global.unoidl.com.sun.star.container.XNameAccess.getElementNames
            Return Items.ConvertAll(Function(s) s.Name).ToArray()
        End Function

        ''' <summary>As in Calc: a position past the end appends; an invalid or taken name is refused.</summary>
        Public Sub insertNewByName(ByVal aName As String, ByVal nPosition As Short) Implements Global.unoidl.com.sun.star.sheet.XSpreadsheets.insertNewByName
            If String.IsNullOrEmpty(aName) OrElse aName.IndexOfAny("[]*?:/\".ToCharArray()) >= 0 OrElse IndexOf(aName) >= 0 Then
                Throw New Global.unoidl.com.sun.star.uno.Exception("Cannot insert sheet: " & aName)
            End If
            Items.Insert(Math.Max(0, Math.Min(CInt(nPosition), Items.Count)), New SheetObj(aName))
        End Sub

        ''' <summary>As in Calc, the last remaining sheet cannot be removed.</summary>
        Public Sub removeByName(ByVal Name As String) Implements Global.unoidl.com.sun.star.container.XNameContainer.removeByName
            Dim i As Integer = IndexOf(Name)
            ' An unknown name and a last remaining sheet both raise the base uno Exception in this
            ' stub. Calc raises NoSuchElementException for an unknown name.
            If i < 0 OrElse Items.Count < 2 Then Throw New Global.unoidl.com.sun.star.uno.Exception("Cannot remove sheet: " & Name)
            Items.RemoveAt(i)
        End Sub

        Public Function getByIndex(ByVal Index As Integer) As Global.uno.Any Implements Global.unoidl.com.sun.star.container.XIndexAccess.getByIndex
            ' An index out of range raises the base uno Exception in this stub, where LibreOffice
            ' raises IndexOutOfBoundsException.
            If Index < 0 OrElse Index >= Items.Count Then Throw New Global.unoidl.com.sun.star.uno.Exception("Index out of bounds: " & Index.ToString(CultureInfo.InvariantCulture))
            Return New Global.uno.Any(Items(Index))
        End Function
    End Class

    ''' <summary>Content and properties of one cell.</summary>
    Friend Class CellData
        Friend Value As Double
        Friend HasValue As Boolean
        ''' <summary>Nothing unless the cell holds text.</summary>
        Friend Text As String
        Friend ReadOnly Props As New Dictionary(Of String, Object)
        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Not HasValue AndAlso Text Is Nothing
            End Get
        End Property
        Friend Sub SetValue(ByVal v As Double)
            Value = v : HasValue = True : Text = Nothing
        End Sub
    End Class

    ''' <summary>A rectangular range of a sheet (0-based, inclusive); addresses inside it are relative to its top left.</summary>
    Friend Class RangeObj
        Implements Global.unoidl.com.sun.star.sheet.XSheetCellRange, Global.unoidl.com.sun.star.sheet.XCellRangeAddressable
        Friend Sheet As SheetObj
        Friend C1, R1, C2, R2 As Integer

        Friend Sub New(ByVal Sheet As SheetObj, ByVal C1 As Integer, ByVal R1 As Integer, ByVal C2 As Integer, ByVal R2 As Integer)
            Me.Sheet = Sheet : Me.C1 = C1 : Me.R1 = R1 : Me.C2 = C2 : Me.R2 = R2
        End Sub

        Public Function getCellByPosition(ByVal nColumn As Integer, ByVal nRow As Integer) As Global.unoidl.com.sun.star.table.XCell Implements Global.unoidl.com.sun.star.table.XCellRange.getCellByPosition
            ' A position outside the range raises the base uno Exception in this stub, where Calc
            ' raises IndexOutOfBoundsException.
            If nColumn < 0 OrElse nRow < 0 OrElse nColumn > C2 - C1 OrElse nRow > R2 - R1 Then
                Throw New Global.unoidl.com.sun.star.uno.Exception("Index out of bounds: " & nColumn.ToString(CultureInfo.InvariantCulture) & ", " & nRow.ToString(CultureInfo.InvariantCulture))
            End If
            Return New CellObj(Sheet, C1 + nColumn, R1 + nRow)
        End Function

        ''' <summary>"B3" or "A1:C10" (with or without "$"); a single cell gives a cell object.</summary>
        Public Function getCellRangeByName(ByVal aRange As String) As Global.unoidl.com.sun.star.table.XCellRange Implements Global.unoidl.com.sun.star.table.XCellRange.getCellRangeByName
            Dim parts As String() = aRange.Replace("$", String.Empty).Split(":"c)
            If parts.Length > 2 Then Throw New Global.unoidl.com.sun.star.uno.Exception("Invalid range: " & aRange)
            Dim a As Integer() = ParseCell(parts(0), aRange)
            Dim b As Integer() = If(parts.Length = 2, ParseCell(parts(1), aRange), a)
            Dim x1 As Integer = C1 + Math.Min(a(0), b(0)), y1 As Integer = R1 + Math.Min(a(1), b(1))
            Dim x2 As Integer = C1 + Math.Max(a(0), b(0)), y2 As Integer = R1 + Math.Max(a(1), b(1))
            If x2 > C2 OrElse y2 > R2 Then Throw New Global.unoidl.com.sun.star.uno.Exception("Range outside: " & aRange)
            If x1 = x2 AndAlso y1 = y2 Then Return New CellObj(Sheet, x1, y1)
            Return New RangeObj(Sheet, x1, y1, x2, y2)
        End Function

        ''' <summary>"BA13" gives {52, 12}.</summary>
        Private Shared Function ParseCell(ByVal s As String, ByVal aRange As String) As Integer()
            s = s.Trim().ToUpperInvariant()
            Dim i As Integer = 0, col As Integer = 0, row As Integer
            While i < s.Length AndAlso s(i) >= "A"c AndAlso s(i) <= "Z"c
                col = col * 26 + (AscW(s(i)) - 64)
                i += 1
            End While
            If i = 0 OrElse i > 3 OrElse Not Integer.TryParse(s.Substring(i), NumberStyles.None, CultureInfo.InvariantCulture, row) OrElse row < 1 Then
                Throw New Global.unoidl.com.sun.star.uno.Exception("Invalid range: " & aRange)
            End If
            Return New Integer() {col - 1, row - 1}
        End Function

        Public Function getSpreadsheet() As Global.unoidl.com.sun.star.sheet.XSpreadsheet Implements Global.unoidl.com.sun.star.sheet.XSheetCellRange.getSpreadsheet
            Return Sheet
        End Function

        Public Function getRangeAddress() As Global.unoidl.com.sun.star.table.CellRangeAddress Implements Global.unoidl.com.sun.star.sheet.XCellRangeAddressable.getRangeAddress
            Return New Global.unoidl.com.sun.star.table.CellRangeAddress() With {.StartColumn = C1, .StartRow = R1, .EndColumn = C2, .EndRow = R2}
        End Function
    End Class

    Friend Class SheetObj
        Inherits RangeObj
        Implements Global.unoidl.com.sun.star.sheet.XSpreadsheet, Global.unoidl.com.sun.star.container.XNamed
        Friend Const MaxCol As Integer = 16383
        Friend Const MaxRow As Integer = 1048575
        Friend ReadOnly Name As String
        ''' <summary>Key: row in the high, column in the low 32 bits.</summary>
        Friend ReadOnly Cells As New Dictionary(Of Long, CellData)

        Friend Sub New(ByVal Name As String)
            MyBase.New(Nothing, 0, 0, MaxCol, MaxRow)
            Me.Sheet = Me
            Me.Name = Name
        End Sub

        Friend Function GetData(ByVal col As Integer, ByVal row As Integer, ByVal create As Boolean) As CellData
            Dim key As Long = (CLng(row) << 32) Or col
            Dim data As CellData = Nothing
            If Not Cells.TryGetValue(key, data) AndAlso create Then
                data = New CellData()
                Cells.Add(key, data)
            End If
            Return data
        End Function

        Public Function getName() As String Implements Global.unoidl.com.sun.star.container.XNamed.getName
            Return Name
        End Function

        Public Function createCursorByRange(ByVal aRange As Global.unoidl.com.sun.star.sheet.XSheetCellRange) As Global.unoidl.com.sun.star.sheet.XSheetCellCursor Implements Global.unoidl.com.sun.star.sheet.XSpreadsheet.createCursorByRange
            Dim r As RangeObj = DirectCast(aRange, RangeObj)
            Return New CursorObj(Me, r.C1, r.R1, r.C2, r.R2)
        End Function
    End Class

    Friend Class CursorObj
        Inherits RangeObj
        Implements Global.unoidl.com.sun.star.sheet.XSheetCellCursor

        Friend Sub New(ByVal Sheet As SheetObj, ByVal C1 As Integer, ByVal R1 As Integer, ByVal C2 As Integer, ByVal R2 As Integer)
            MyBase.New(Sheet, C1, R1, C2, R2)
        End Sub

        ''' <summary>The cursor becomes the cell at the end of the used area (last used column, last used row); A1 on an empty sheet.</summary>
        Public Sub gotoEnd() Implements Global.unoidl.com.sun.star.table.XCellCursor.gotoEnd
            Dim maxC As Integer = 0, maxR As Integer = 0
            For Each kv As KeyValuePair(Of Long, CellData) In Sheet.Cells
                If kv.Value.IsEmpty Then Continue For
                maxR = Math.Max(maxR, CInt(kv.Key >> 32))
                maxC = Math.Max(maxC, CInt(kv.Key And &HFFFFFFFFL))
            Next
            C1 = maxC : C2 = maxC : R1 = maxR : R2 = maxR
        End Sub
    End Class

    Friend Class TextCursorObj
        Implements Global.unoidl.com.sun.star.text.XTextCursor
        ''' <summary>Character position in the cell text; a new cursor stands at the start.</summary>
        Friend Position As Integer
        ''' <summary>The other end of the selection; it equals Position when nothing is selected.</summary>
        Friend Anchor As Integer

        Public Sub gotoStart(ByVal bExpand As Boolean) Implements Global.unoidl.com.sun.star.text.XTextCursor.gotoStart
            Position = 0
            If Not bExpand Then Anchor = Position
        End Sub

        ''' <summary>The end is past any text; insertString clamps it to the cell text's length.</summary>
        Public Sub gotoEnd(ByVal bExpand As Boolean) Implements Global.unoidl.com.sun.star.text.XTextCursor.gotoEnd
            Position = Integer.MaxValue
            If Not bExpand Then Anchor = Position
        End Sub
    End Class

    Friend Class CellObj
        Inherits RangeObj
        Implements Global.unoidl.com.sun.star.table.XCell, Global.unoidl.com.sun.star.text.XText,
                   Global.unoidl.com.sun.star.beans.XPropertySet, Global.unoidl.com.sun.star.sheet.XCellAddressable

        Friend Sub New(ByVal Sheet As SheetObj, ByVal Col As Integer, ByVal Row As Integer)
            MyBase.New(Sheet, Col, Row, Col, Row)
        End Sub

        Public Sub setValue(ByVal nValue As Double) Implements Global.unoidl.com.sun.star.table.XCell.setValue
            Sheet.GetData(C1, R1, True).SetValue(nValue)
        End Sub

        Public Function createTextCursor() As Global.unoidl.com.sun.star.text.XTextCursor Implements Global.unoidl.com.sun.star.text.XText.createTextCursor
            Return New TextCursorObj()
        End Function

        ''' <summary>Inserts at the cursor, replacing its selection when bAbsorb is set, and moves the cursor behind the
        ''' inserted text; the cell becomes a text cell (empty text empties it).</summary>
        Public Sub insertString(ByVal xRange As Global.unoidl.com.sun.star.text.XTextCursor, ByVal aString As String, ByVal bAbsorb As Boolean) Implements Global.unoidl.com.sun.star.text.XText.insertString
            Dim cur As TextCursorObj = DirectCast(xRange, TextCursorObj)
            Dim s As String = getString()
            Dim pos As Integer = Math.Min(cur.Position, s.Length)
            If bAbsorb Then
                Dim other As Integer = Math.Min(cur.Anchor, s.Length)
                s = s.Remove(Math.Min(pos, other), Math.Abs(pos - other))
                pos = Math.Min(pos, other)
            End If
            s = s.Insert(pos, If(aString, String.Empty))
            cur.Position = pos + If(aString, String.Empty).Length
            cur.Anchor = cur.Position
            Dim data As CellData = Sheet.GetData(C1, R1, True)
            data.HasValue = False
            data.Text = If(s.Length = 0, Nothing, s)
        End Sub

        ''' <summary>Text of a text cell, the invariant number of a value cell, "" for an empty cell.</summary>
        Public Function getString() As String Implements Global.unoidl.com.sun.star.text.XText.getString
            Dim data As CellData = Sheet.GetData(C1, R1, False)
            If data Is Nothing OrElse data.IsEmpty Then Return String.Empty
            If data.Text IsNot Nothing Then Return data.Text
            ' A value cell always gives its invariant round-trip number here, for example 0.1
            ' gives "0.1" and 1E-05 gives "1E-05". Calc gives the cell's displayed text, formatted
            ' by its number format and locale.
            Return data.Value.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Public Sub setPropertyValue(ByVal aPropertyName As String, ByVal aValue As Global.uno.Any) Implements Global.unoidl.com.sun.star.beans.XPropertySet.setPropertyValue
            ' Any property name is accepted and kept, with no check of name or value type, and
            ' nothing reads it back. LibreOffice throws UnknownPropertyException for a name the
            ' cell does not have.
            Sheet.GetData(C1, R1, True).Props(aPropertyName) = aValue.Value
        End Sub

        Public Function getCellAddress() As Global.unoidl.com.sun.star.table.CellAddress Implements Global.unoidl.com.sun.star.sheet.XCellAddressable.getCellAddress
            Return New Global.unoidl.com.sun.star.table.CellAddress() With {.Column = C1, .Row = R1}
        End Function
    End Class

    ''' <summary>The number format table of one document. Key 0 is "General"; added formats get the next keys.</summary>
    Friend Class NumberFormatsObj
        Implements Global.unoidl.com.sun.star.util.XNumberFormats
        Private ReadOnly mCodes As New List(Of String) From {"General"}
        Private ReadOnly mLocales As New List(Of String) From {String.Empty}

        Private Shared Function LocaleKey(ByVal l As Global.unoidl.com.sun.star.lang.Locale) As String
            If l Is Nothing Then Return String.Empty
            Return l.Language & "-" & l.Country & "-" & l.Variant
        End Function

        ''' <summary>A plain number code: nLeading zeros before the point (at least "#"), nDecimals after it,
        ''' "#,##0" grouping for bThousands, a red negative section for bRed. The base key is not looked at.</summary>
        Public Function generateFormat(ByVal nBaseKey As Integer, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale, ByVal bThousands As Boolean,
                                       ByVal bRed As Boolean, ByVal nDecimals As Short, ByVal nLeading As Short) As String Implements Global.unoidl.com.sun.star.util.XNumberFormats.generateFormat
            ' nLocale is ignored as well as nBaseKey, so the code always uses "." and ",". For
            ' example, nLeading 1, nDecimals 2, bThousands and bRed give
            ' "#,##0.00;[RED]-#,##0.00".
            Dim intPart As String = If(nLeading > 0, New String("0"c, nLeading), "#")
            If bThousands Then intPart = intPart.PadLeft(4, "#"c).Insert(Math.Max(intPart.Length, 4) - 3, ",")
            Dim code As String = intPart & If(nDecimals > 0, "." & New String("0"c, nDecimals), String.Empty)
            If bRed Then code &= ";[RED]-" & code
            Return code
        End Function

        Public Function queryKey(ByVal aFormat As String, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale, ByVal bScan As Boolean) As Integer Implements Global.unoidl.com.sun.star.util.XNumberFormats.queryKey
            ' The table starts with "General" as its only entry, so any other code gives -1 until
            ' addNew has added it. Calc comes with many built-in formats, such as "0.00", already
            ' keyed. Entry 0 matches for any locale.
            For i As Integer = 0 To mCodes.Count - 1
                If mCodes(i) = aFormat AndAlso (i = 0 OrElse mLocales(i) = LocaleKey(nLocale)) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Refuses an empty code, unbalanced brackets or quotes, and a code already in the table.</summary>
        Public Function addNew(ByVal aFormat As String, ByVal nLocale As Global.unoidl.com.sun.star.lang.Locale) As Integer Implements Global.unoidl.com.sun.star.util.XNumberFormats.addNew
            If String.IsNullOrWhiteSpace(aFormat) OrElse aFormat.Split("["c).Length <> aFormat.Split("]"c).Length OrElse
               aFormat.Split(""""c).Length Mod 2 = 0 OrElse queryKey(aFormat, nLocale, False) >= 0 Then
                Throw New Global.unoidl.com.sun.star.util.MalformedNumberFormatException("Malformed or existing number format: " & aFormat)
            End If
            mCodes.Add(aFormat)
            mLocales.Add(LocaleKey(nLocale))
            Return mCodes.Count - 1
        End Function
    End Class
End Namespace
