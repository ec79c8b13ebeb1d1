''' <summary>
''' IMN_ALL: what every class and window of the program binds: the clean-up of its own objects,
''' the error report to the main window, and Dispose through IDisposable.
''' </summary>
Friend Interface IMN_ALL
    Inherits IDisposable
    Sub CleanUp()
    Sub WriteError(ByVal Caller As String, ByRef e As Exception)
End Interface

''' <summary>IMN_Class: a working class of the program, set up with Set_My_Parent.</summary>
Friend Interface IMN_Class
    Inherits IMN_ALL
End Interface

''' <summary>IMN_Form: a child window of the main window, set up with Set_My_Parent.</summary>
Friend Interface IMN_Form
    Inherits IMN_ALL
End Interface

''' <summary>IMN_DataClass: a class that only holds data; it cleans up but reports no errors.</summary>
Friend Interface IMN_DataClass
    Inherits IDisposable
    Sub CleanUp()
End Interface

''' <summary>IMN_ParentForm: the main window, which holds the child windows and the error log.</summary>
Friend Interface IMN_ParentForm
End Interface
