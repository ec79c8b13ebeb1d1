' TEMPORARY: replaced by the UNO stand-in in stubs/
Namespace Global.unoidl.com.sun.star.sheet
    Friend Interface XSpreadsheetDocument : End Interface
    Friend Interface XSpreadsheet : End Interface
    Friend Interface XSheetCellRange : End Interface
    Friend Interface XSheetCellCursor : End Interface
End Namespace
Namespace Global.unoidl.com.sun.star.uno
    Friend Interface XComponentContext : End Interface
End Namespace
Namespace Global.unoidl.com.sun.star.table
    Friend Class CellRangeAddress : End Class
    Friend Interface XCellRange : End Interface
    Friend Interface XCellCursor : End Interface
    Friend Interface XCell : End Interface
End Namespace
Namespace Global.unoidl.com.sun.star.lang
    Friend Interface XMultiServiceFactory : End Interface
    Friend Interface XComponent : End Interface
End Namespace
Namespace Global.unoidl.com.sun.star.text
    Friend Interface XTextCursor : End Interface
End Namespace
