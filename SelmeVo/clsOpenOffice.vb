' Drives one Calc spreadsheet through UNO: it opens a file or a new empty document, selects a
' worksheet by index, and writes numbers, text, number formats and alignment into cells addressed
' by name. It can also read the last used row and save the document under a new path. Open must
' run first, since it fills Get_Document and the loaded component in the base class. Setting
' Active_Sheet then fills xSheet, which every cell method reads. Cell methods reuse the shared
' xCell and cursor fields as scratch, so calls on one instance must not overlap. Errors are logged
' through WriteError and swallowed, so callers get default results.
Imports unoidl.com.sun.star.sheet
Imports unoidl.com.sun.star.table
Imports unoidl.com.sun.star.text
Imports unoidl.com.sun.star.util

Friend Class clsOpenOffice
    Inherits clsOpenOfficeHelper

#Region " Attributes "

    ''' <summary>
    ''' Stays Nothing until Active_Sheet is set; SetCellValue checks for that and returns quietly,
    ''' while the other cell methods throw inside their Try and log the error.
    ''' </summary>
    Private xSheet As XSpreadsheet = Nothing
    Private xCell As XCell = Nothing
    Private xCellRange As XCellRange = Nothing
    Private xSheetCellRange As XSheetCellRange = Nothing
    Private xCellText As XText = Nothing
    Private xTextCursor As XTextCursor = Nothing
    Private xCursor As XCellCursor = Nothing
    Private xSheetCellCursor As XSheetCellCursor = Nothing
    Private SheetIndex As Integer = 0
    Private ThisThread As System.Threading.Thread = System.Threading.Thread.CurrentThread
    ''' <summary>
    ''' Captured from the thread that creates the instance, so Land and Sprache below follow that
    ''' thread's culture at construction time, not at call time.
    ''' </summary>
    Private OriginalCulture As System.Globalization.CultureInfo = ThisThread.CurrentCulture
    ''' <summary>
    ''' Expects a name like "de-DE", which gives Land "DE" and Sprache "de". A shorter name gives an
    ''' empty Land.
    ''' </summary>
    Private Land As String = If(OriginalCulture.Name.Length > 3, OriginalCulture.Name.Substring(3), String.Empty)
    ''' <summary>
    ''' Together with Land this forms the Locale used for number format lookup, e.g. culture "de-DE"
    ''' gives Locale("de", "DE", "").
    ''' </summary>
    Private Sprache As String = OriginalCulture.TwoLetterISOLanguageName
    ''' <summary>
    ''' Invariant culture, used only to turn numbers into text for log messages so they read the
    ''' same on every machine.
    ''' </summary>
    Private CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

#End Region ' Attributes

#Region " Propertys "

    ''' <summary>
    ''' Zero-based sheet index; each assignment reloads xSheet through Get_Spread_Sheet, and an
    ''' index with no sheet leaves xSheet Nothing after an error is logged.
    ''' </summary>
    Friend Property Active_Sheet() As Integer
        Get
            Return SheetIndex
        End Get
        Set(ByVal value As Integer)
            SheetIndex = value
            Me.xSheet = Me.Get_Spread_Sheet(SheetIndex)
        End Set
    End Property

    Friend ReadOnly Property Get_Last_Row() As Integer
        Get
            Dim iMax As Integer = 0

            Try
                ' The cursor starts at A1 and gotoEnd moves it to the bottom-right cell of the
                ' used area; the cell at cursor-relative (0,0) is then that cell, so its
                ' zero-based row is the result, e.g. data in A1:D20 gives 19.
                Me.xCellRange = Me.xSheet.getCellRangeByName("A1")
                Me.xSheetCellRange = CType(Me.xCellRange, XSheetCellRange)
                Me.xSheetCellCursor = Me.xSheet.createCursorByRange(xSheetCellRange)
                Me.xCursor = CType(Me.xSheetCellCursor, XCellCursor)
                Me.xCursor.gotoEnd()
                Me.xCell = Me.xCursor.getCellByPosition(0, 0)
                Dim xCurCell As XCellAddressable = CType(Me.xCell, XCellAddressable)
                Dim stPos As unoidl.com.sun.star.table.CellAddress = xCurCell.getCellAddress
                iMax = stPos.Row
            Catch ex As Exception
                ' Any failure leaves iMax at 0, which is also the result for a sheet whose used
                ' area is only row 1.
                WriteError("Property GetLastRow", ex)
            End Try

            Get_Last_Row = iMax
        End Get
    End Property

#End Region ' Propertys

#Region " Methods "

    Friend Sub New()
        Me.CI = System.Globalization.CultureInfo.InvariantCulture
    End Sub

    Friend Sub SaveAs(ByVal Path As String)
        ' Open and Open(Path) load the document; this stores that same document under the
        ' converted file URL.
        Dim URL As String = PathConverter(Path)
        SaveODSFile(URL)
    End Sub

    Friend Sub Open(ByVal Path As String)
        Try
            Dim Frame As String = "_blank" 'Nur leeres Fenster aufmachen
            Dim URL As String = PathConverter(Path)

            OpenCalc(URL, Frame)
        Catch ex As Exception
            WriteError("Sub Open, Path = " & Path, ex)
        End Try
    End Sub

    Friend Sub Open()
        Try
            Dim Frame As String = "_blank" 'Nur leeres Fenster aufmachen
            ' This URL asks the office Desktop for a new empty Calc document instead of loading a
            ' file.
            Dim URL As String = "private:factory/scalc"

            OpenCalc(URL, Frame)
        Catch ex As Exception
            WriteError("Sub Open", ex)
        End Try
    End Sub

    Friend Sub SetCellFormat(ByVal CellName As String, ByVal Decimals As Integer)
        Try
            ' Number formats are kept per document, so the format key is looked up or created
            ' there and then assigned to the cell.
            Dim xNumberFS As XNumberFormatsSupplier = CType(Me.Get_Document, XNumberFormatsSupplier)
            Dim numberF As XNumberFormats = xNumberFS.getNumberFormats

            Dim newLocale As unoidl.com.sun.star.lang.Locale = New unoidl.com.sun.star.lang.Locale(Sprache, Land, String.Empty)
            xCell = CType(Me.xSheet.getCellRangeByName(CellName), XCell)

            Dim xPropertySet As unoidl.com.sun.star.beans.XPropertySet = CType(xCell, unoidl.com.sun.star.beans.XPropertySet)

            Dim intNum As Integer = 0
            Dim strFormat As String = String.Empty

            Try
                ' The format code is built with no thousands separator, no red negatives, the
                ' given number of decimals and one leading zero; queryKey returns -1 for an
                ' unknown code, so addNew registers it once and later calls reuse the same key.
                strFormat = numberF.generateFormat(100, newLocale, False, False, CType(Decimals, Int16), CType(1, Int16))
                intNum = numberF.queryKey(strFormat, newLocale, False)
                If intNum = -1 Then intNum = numberF.addNew(strFormat, newLocale)
            Catch ex As unoidl.com.sun.star.util.MalformedNumberFormatException
                WriteError("Sub SetCellFormat(I), unoidl.com.sun.star.util.MalformedNumberFormatException, CellName = " & CellName & ", Decimals = " & Decimals.ToString(CI) & vbNewLine & ex.ToString, Nothing)
                ' -1 marks failure, so the cell keeps whatever format it had.
                intNum = -1
            End Try

            If intNum <> -1 Then xPropertySet.setPropertyValue("NumberFormat", New uno.Any(intNum))
        Catch ex As Exception
            WriteError("Sub SetCellFormat(II), CellName = " & CellName & ", Decimals = " & Decimals.ToString(CI), ex)
        End Try
    End Sub

    Friend Sub SetCellHorizontalAlignment(ByVal CellName As String, ByVal Align As clsOpenOfficeHelper.enumHAlign)
        Try
            xCell = CType(Me.xSheet.getCellRangeByName(CellName), XCell)

            Dim xPropertySet As unoidl.com.sun.star.beans.XPropertySet = CType(xCell, unoidl.com.sun.star.beans.XPropertySet)
            ' The enum is passed as its integer value; enumHAlign 1 to 4 line up with
            ' CellHoriJustify LEFT, CENTER, RIGHT and BLOCK.
            xPropertySet.setPropertyValue("HoriJustify", New uno.Any(CInt(Align)))
        Catch ex As Exception
            WriteError("Sub SetCellFormatLeft, CellName = " & CellName, ex)
        End Try
    End Sub

    Friend Sub SetCellValue(ByVal Name As String, ByVal Value As Double)
        Try
            If Me.xSheet Is Nothing Then Exit Sub

            ' Taking position (0,0) of the named range means Name may be a single cell such as
            ' "B3" or a range such as "B3:D5", and in both cases only B3 is written.
            Me.xCell = Me.xSheet.getCellRangeByName(Name).getCellByPosition(0, 0)
            Me.xCell.setValue(Value)
        Catch ex As Exception
            WriteError("Sub SetCellValue, Name = " & Name & ", Value = " & Value.ToString(CI), ex)
        End Try
    End Sub

    Friend Sub SetCellText(ByVal Name As String, ByVal Value As String)
        Try
            Me.xCell = Me.xSheet.getCellRangeByName(Name).getCellByPosition(0, 0)
            Me.xCellText = CType(Me.xCell, XText)
            ' The cursor is spread from start to end so the insert below replaces all existing
            ' cell text instead of adding to it.
            Me.xTextCursor = Me.xCellText.createTextCursor
            Me.xTextCursor.gotoStart(False)
            Me.xTextCursor.gotoEnd(True)
            ' True means the inserted text replaces the cursor's selection.
            Me.xCellText.insertString(xTextCursor, Value, True)
        Catch ex As Exception
            WriteError("Sub SetCellText, Name = " & Name & ", Value = " & Value.ToString, ex)
        End Try
    End Sub

    Private Function PathConverter(ByVal Pfad As String) As String
        PathConverter = String.Empty

        Try
            'Backslashes durch Slashes ersetzen, dann file:/// voranstellen
            Try
                PathConverter = Pfad.Replace("\", "/")
                PathConverter = ("file:///" & PathConverter).Trim
            Catch ex As unoidl.com.sun.star.uno.Exception
                ' --- do nothing
            End Try
        Catch ex As Exception
            WriteError("Function PathConverter, Pfad = " & Pfad, ex)
        End Try
    End Function

    Private Sub OpenCalc(ByVal Pfad As String, ByVal Frame As String)
        Try
            ' Connect uses args only in its error message, so an empty array is enough.
            Dim args As String() = New String() {}
            SpreadsheetDocHelper(args, Pfad, Frame)
        Catch ex As Exception
            WriteError("Function PathConverter, Pfad = " & Pfad & ", Frame = " & Frame, ex)
        End Try
    End Sub

#End Region ' Methods

End Class
