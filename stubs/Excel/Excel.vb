' Stand-in for Microsoft.Office.Interop.Excel (work in progress)
Namespace Microsoft.Office.Interop.Excel
    Public Class Application
    End Class
    Public Class ApplicationClass : Inherits Application
    End Class
    Public Class Workbook
    End Class
    Public Class Worksheet
    End Class
End Namespace
