' TEMPORARY: replaced by the Excel stand-in in stubs/
Namespace Excel
    Friend Class Application
    End Class
    Friend Class ApplicationClass : Inherits Application
    End Class
    Friend Class Workbook
    End Class
    Friend Class Worksheet
    End Class
End Namespace
