' Stand-in for the LibreOffice CLI-UNO types (work in progress)
Namespace unoidl.com.sun.star.sheet
    Public Interface XSpreadsheetDocument : End Interface
    Public Interface XSpreadsheet : End Interface
    Public Interface XSheetCellRange : End Interface
    Public Interface XSheetCellCursor : End Interface
End Namespace
Namespace unoidl.com.sun.star.uno
    Public Interface XComponentContext : End Interface
End Namespace
Namespace unoidl.com.sun.star.table
    Public Class CellRangeAddress : End Class
    Public Interface XCellRange : End Interface
    Public Interface XCellCursor : End Interface
    Public Interface XCell : End Interface
End Namespace
Namespace unoidl.com.sun.star.lang
    Public Interface XMultiServiceFactory : End Interface
    Public Interface XComponent : End Interface
End Namespace
Namespace unoidl.com.sun.star.text
    Public Interface XTextCursor : End Interface
End Namespace
