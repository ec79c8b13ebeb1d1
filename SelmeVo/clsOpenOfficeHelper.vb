' Holds the UNO connection and the loaded spreadsheet document, plus sheet and address helpers
' used by the Calc wrapper. SpreadsheetDocHelper is the entry point: Connect first sets PATH and
' UNO_PATH from the office registry keys, bootstraps the office and keeps its service factory.
' initDocument then loads a URL through the Desktop and stores both the raw component, which
' saving needs, and its spreadsheet view in Get_Document, which the sheet members read. Every
' error goes through WriteError to the parent form, so Set_My_Parent must be assigned before any
' other call. CleanUp drops the held references and marks the instance disposed.
Imports unoidl.com.sun.star.beans
Imports unoidl.com.sun.star.container
Imports unoidl.com.sun.star.frame
Imports unoidl.com.sun.star.lang
Imports unoidl.com.sun.star.registry
Imports unoidl.com.sun.star.sheet
Imports unoidl.com.sun.star.table
Imports unoidl.com.sun.star.text
Imports uno.util

Friend Class clsOpenOfficeHelper
    Implements IMN_Class

#Region " Attributes "

    ''' <summary>
    ''' Supplies the office choice, the message writer and error logging; InitPathes and WriteError
    ''' both dereference it.
    ''' </summary>
    Friend MyParent As frmDataexport = Nothing
    Private ReadOnly CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ' --- new things
    Private mxContext As unoidl.com.sun.star.uno.XComponentContext = Nothing
    ''' <summary>
    ''' Filled by Connect from the bootstrapped context; initDocument creates the Desktop through
    ''' it.
    ''' </summary>
    Private mxMSFactory As unoidl.com.sun.star.lang.XMultiServiceFactory = Nothing
    ''' <summary>
    ''' Kept apart from Get_Document because saving needs the XStorable view of the same loaded
    ''' component.
    ''' </summary>
    Private xcomp As XComponent = Nothing

    ''' <summary>
    ''' Becomes True only once both PATH and UNO_PATH were set, so an incomplete registry lookup is
    ''' tried again on the next Connect.
    ''' </summary>
    Private IsInitialized As Boolean = False
#End Region ' Attributes

#Region " Propertys "

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Property Is_Disposed As Boolean = False

    ''' <summary>
    ''' Default property, so an instance can be indexed as obj(col, row); both arguments are
    ''' zero-based and at most one prefix letter is built, e.g. Column 27, Row 4 gives 27 \ 26 = 1
    ''' so "A", 27 Mod 26 = 1 so "B", and row 4 + 1, giving "AB5".
    ''' </summary>
    Default Friend ReadOnly Property Get_Cell_Address(ByVal Column As Integer, ByVal Row As Integer) As String
        ' --- Convert Column and Row into cell address like BA13
        Get
            Dim ColumnChar As String = String.Empty

            Try
                If Column > 25 Then
                    ColumnChar &= Chr(65 + Column \ 26 - 1)
                End If
                ColumnChar &= Chr(65 + Column Mod 26)

                ColumnChar &= (Row + 1).ToString(CI)
            Catch ex As Exception
                WriteError("Property GetCellAddress, Column = " & Column.ToString(CI) & ", Row = " & Row.ToString(CI), ex)
            End Try

            Get_Cell_Address = ColumnChar
        End Get
    End Property

    ''' <summary>
    ''' Joins the start and end cell of the range, e.g. columns 0 to 2 and rows 0 to 9 give
    ''' "A1:C10"; on failure it returns an empty string.
    ''' </summary>
    Private ReadOnly Property Get_Cell_Range_Address_String(ByVal CellRange As unoidl.com.sun.star.table.CellRangeAddress) As String
        Get
            Try
                Dim strTmp As String = Get_Cell_Address(CellRange.StartColumn, CellRange.StartRow)
                strTmp &= ":"
                strTmp &= Get_Cell_Address(CellRange.EndColumn, CellRange.EndRow)

                Get_Cell_Range_Address_String = strTmp
            Catch ex As Exception
                WriteError("Property Get_Cell_Range_Address_String", ex)
                Get_Cell_Range_Address_String = String.Empty
            End Try
        End Get
    End Property

    Friend Property [Get_Document] As XSpreadsheetDocument = Nothing

    ''' <summary>
    ''' Sheets are reached by zero-based position through XIndexAccess, and the returned uno.Any is
    ''' unwrapped through Value; a bad index or a missing document yields Nothing after logging.
    ''' </summary>
    Friend ReadOnly Property Get_Spread_Sheet(ByVal index As Integer) As XSpreadsheet
        Get
            Try
                Dim oSheets As XSpreadsheets = Me.Get_Document.getSheets
                Dim oNames As String() = oSheets.getElementNames

                Dim ATM As XIndexAccess = CType(oSheets, XIndexAccess)
                Dim Sheet As XSpreadsheet = CType(ATM.getByIndex(index).Value, XSpreadsheet)

                Get_Spread_Sheet = Sheet
            Catch ex As Exception
                WriteError("Property Get_Spread_Sheet, index = " & index.ToString(CI), ex)
                Get_Spread_Sheet = Nothing
            End Try
        End Get
    End Property

    Friend ReadOnly Property Get_Sheet_Count() As Integer
        Get
            Try
                Dim oSheets As XSpreadsheets = Me.Get_Document.getSheets
                Dim oNames As String() = oSheets.getElementNames
                Dim iLength As Integer = oNames.Length

                Get_Sheet_Count = iLength
            Catch ex As Exception
                WriteError("Property Get_Sheet_Count", ex)
                ' -99 signals failure and cannot be mistaken for a real sheet count.
                Get_Sheet_Count = -99
            End Try
        End Get
    End Property

    Friend ReadOnly Property Get_Sheet_Names() As String()
        Get
            Try
                Dim oSheets As XSpreadsheets = Me.Get_Document.getSheets

                Get_Sheet_Names = oSheets.getElementNames
            Catch ex As Exception
                WriteError("Property Get_Sheet_Names", ex)

                ' On failure the caller gets a two-element array whose entries are Nothing, not an
                ' empty array.
                Dim ret(1) As String
                ret.Initialize()

                Get_Sheet_Names = ret
            End Try
        End Get
    End Property

    ''' <summary>
    ''' With WithSheet the sheet name and a dot come first, e.g. "Tabelle1.A1:C10"; on failure
    ''' whatever text was built so far is returned.
    ''' </summary>
    Friend ReadOnly Property Get_Cell_Range_Address_String(ByVal CellRange As unoidl.com.sun.star.sheet.XSheetCellRange, ByVal WithSheet As Boolean) As String
        Get
            Dim strTmp As String = String.Empty

            Try
                ' --- potentially add sheet name
                If WithSheet Then
                    Dim oSheet As XSpreadsheet = CellRange.getSpreadsheet
                    Dim xSheetName As XNamed = CType(oSheet, XNamed)
                    strTmp &= xSheetName.getName & "."
                End If

                ' --- append cell range address as string
                Dim xCR_Add As XCellRangeAddressable = CType(CellRange, XCellRangeAddressable)
                strTmp &= Get_Cell_Range_Address_String(xCR_Add.getRangeAddress)
            Catch ex As Exception
                WriteError("Property GetCellRangeAddressString", ex)
            End Try

            Get_Cell_Range_Address_String = strTmp
        End Get
    End Property

#End Region ' Propertys

#Region " Dispose "

    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Runs at most once, and only when disposing is True; CleanUp also sets the flag, so both
        ' paths end in the same state.
        If Not Me.Is_Disposed Then
            ' --- Anm.: es werden nur die Managed Ressourcen freigegeben
            If disposing Then
                ' --- alle Handles freigeben
                Me.CleanUp()
                ' --- Dispose-Status setzen
                Me.Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' --- nicht ändern, diesen Code in Dispose(ByVal disposing As Boolean) einfügen
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Friend Sub CleanUp() Implements IMN_ALL.CleanUp
        ' The flag is set before clearing, so a repeated call returns at once; only references are
        ' dropped, and the loaded document and office process are not closed here.
        If Me.Is_Disposed Then Exit Sub
        Me.Is_Disposed = True

        mxContext = Nothing
        mxMSFactory = Nothing
        Me.Get_Document = Nothing
        xcomp = Nothing

        MyParent = Nothing
    End Sub

#End Region ' Dispose

#Region " Methods "

    Friend Sub WriteError(ByVal Caller As String, ByRef e As Exception)
        Try
            ' GetType.Name yields the runtime type, so calls made through clsOpenOffice log that
            ' class name; the resources Klasse and Komma frame the caller text.
            Dim strCaller As String = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(strCaller, e)
        Catch ex As unoidl.com.sun.star.uno.Exception
            ' --- do nothing
        End Try
    End Sub
    Private Sub IMN_ALL_WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Me.WriteError(Caller, e)
    End Sub

    Friend Sub New()
        Me.Is_Disposed = False
    End Sub


    ''' <summary>
    ''' A name like "Q1.Sales" is inserted as "Q1_Sales" at position Index; if a sheet of that name
    ''' already exists insertNewByName throws, and the error is logged.
    ''' </summary>
    Friend Sub InsertSpreadsheet2(ByVal sName As String, ByVal Index As Short)
        Try
            ' --- correct sheet name
            sName = sName.Replace(".", "_")

            ' --- do insert new sheet
            Dim xSheets As XSpreadsheets = Me.Get_Document.getSheets
            xSheets.insertNewByName(sName, Index)
        Catch ex As Exception
            WriteError("Sub InsertSpreadsheet2, sName = " & sName & ", Index = " & Index.ToString(CI), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the sheet called TabName, using the same dot replacement as InsertSpreadsheet2,
    ''' and removes every other sheet. The names are read once into an array, so removals do not
    ''' shift the loop, and writing "deleted" changes only that local copy.
    ''' </summary>
    Friend Sub RemoveSheet(ByVal TabName As String)
        Try
            TabName = TabName.Replace(".", "_")

            Dim oSheets As XSpreadsheets = Me.Get_Document.getSheets
            Dim xNam As XNameAccess = CType(oSheets, XNameAccess)
            Dim xNames As String() = xNam.getElementNames

            For i As Integer = 0 To xNames.GetUpperBound(0)
                If TabName <> xNames(i) Then
                    Dim xCnt As XNameContainer = CType(oSheets, XNameContainer)
                    xCnt.removeByName(xNames(i))
                    xNames(i) = "deleted"
                End If
            Next
        Catch ex As Exception
            WriteError("Sub RemoveSheet, TabName = " & TabName, ex)
        End Try
    End Sub

    Friend Sub SpreadsheetDocHelper(ByVal args As String(), ByVal Path As String, ByVal Frame As String)
        ' Order matters: initDocument creates the Desktop through the factory that Connect returns
        ' here.
        Me.mxMSFactory = Connect(args)
        Me.Get_Document = initDocument(Path, Frame)
    End Sub


    Friend Sub SaveODSFile(ByVal Path As String)
        Try
            ' Path must already be a URL; xcomp is the component stored by initDocument, so saving
            ' before a document is loaded throws and is only logged.
            Dim xModel As XStorable = CType(Me.xcomp, XStorable)
            Dim myProps As PropertyValue() = New PropertyValue(0) {}
            xModel.storeAsURL(Path, myProps)
        Catch ex As Exception
            WriteError("Sub RemoveSheet, Path = " & Path, ex)
        End Try
    End Sub

    Private Function Connect(ByVal args As String()) As XMultiServiceFactory
        Try
            ' PATH and UNO_PATH are set before bootstrapping because the office libraries are
            ' located through them.
            Me.InitPathes()

            ' --- get the remote office component context
            Me.mxContext = uno.util.Bootstrap.bootstrap()

            ' --- get the remote office service manager
            Connect = CType(Me.mxContext.getServiceManager(), XMultiServiceFactory)
        Catch ex As Exception
            WriteError("Function Connect, args = " & args.ToString, ex)
            Connect = Nothing
        End Try
    End Function
    Private Sub InitPathes()
        If Not Me.IsInitialized Then
            Dim basekey As String = String.Empty
            Dim cmdkey As String = String.Empty
            Dim oKey As Microsoft.Win32.RegistryKey = Nothing
            Dim strPath As String = String.Empty
            Dim strUnoPath As String = String.Empty

            Try
                Dim OA As clsOfficeAppliactions = MyParent._OfficeApplications
                If OA.UseOpenOffice AndAlso OA.HasOpenOffice Then
                    ' A pointer size of 8 means a 64-bit process, so the 32-bit registry view
                    ' under Wow6432Node is read instead.
                    If System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) = 8 Then
                        basekey = "SOFTWARE\Wow6432Node\OpenOffice.org\"
                    Else
                        basekey = "SOFTWARE\OpenOffice.org\"
                    End If

                    cmdkey = basekey + "Layers\URE\1"
                End If

                If Not OA.UseOpenOffice AndAlso OA.HasLibreOffice Then
                    If System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) = 8 Then
                        basekey = "SOFTWARE\Wow6432Node\LibreOffice\"
                    Else
                        basekey = "SOFTWARE\LibreOffice\"
                    End If

                    ' LibreOffice keeps its URE entry under "Layers_", while OpenOffice uses
                    ' "Layers".
                    cmdkey = basekey + "Layers_\URE\1"
                End If
                OA = Nothing

                ' When neither office matched the settings, the OpenOffice keys are used as a
                ' fallback.
                If basekey = String.Empty Then
                    If System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) = 8 Then
                        basekey = "SOFTWARE\Wow6432Node\OpenOffice.org\"
                    Else
                        basekey = "SOFTWARE\OpenOffice.org\"
                    End If

                    cmdkey = basekey + "Layers\URE\1"
                End If


                ' The current user hive is tried first to cover per-user installs, and the local
                ' machine hive below only if the key is missing there.
                oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cmdkey)

                ' --- Office settings for "Nur für mich"
                Try
                    If oKey Is Nothing Then
                        oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(cmdkey)
                    End If

                    If Not oKey Is Nothing Then
                        strPath = CType(oKey.GetValue("UREINSTALLLOCATION"), String)
                        ' The URE install location plus "bin" is the folder appended to PATH.
                        strPath = System.IO.Path.Combine(strPath, "bin")
                    End If
                Catch ex As Exception
                    WriteError("Sub InitPathes(I), basekey = " & basekey, ex)
                End Try
                If Not oKey Is Nothing Then
                    oKey.Close()
                End If

                cmdkey = basekey + "UNO\InstallPath"
                oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cmdkey)

                ' --- Office settings for "Nur für mich"
                Try
                    If oKey Is Nothing Then
                        oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(cmdkey)
                    End If

                    If Not oKey Is Nothing Then
                        ' Reads the default value of UNO\InstallPath, which becomes UNO_PATH.
                        strUnoPath = CType(oKey.GetValue(Nothing), String)
                    End If
                Catch ex As Exception
                    WriteError("Sub InitPathes(II), basekey = " & basekey, ex)
                End Try
                If Not oKey Is Nothing Then
                    oKey.Close()
                End If

                If strPath <> String.Empty Then
                    ' The bin folder is appended after the existing PATH; the change applies to
                    ' this process and processes it starts, not to the system.
                    Dim NewPath As String = String.Format(CI, "{0};{1}", Environment.GetEnvironmentVariable("PATH"), strPath)
                    System.Environment.SetEnvironmentVariable("PATH", NewPath)
                    MyParent._Writer.Save_Message = " --- changed environment variable PATH to " & NewPath

                    If strUnoPath <> String.Empty Then
                        System.Environment.SetEnvironmentVariable("UNO_PATH", strUnoPath)

                        Me.IsInitialized = True
                        MyParent._Writer.Save_Message = " --- changed environment variable UNO_PATH to " & strUnoPath
                    End If
                End If
            Catch ex As Exception
                WriteError("Sub InitPathes(III), basekey = " & basekey, ex)
            End Try
        End If
    End Sub

    Private Function initDocument(ByVal Path As String, ByVal Frame As String) As XSpreadsheetDocument
        initDocument = Nothing

        Try
            ' --- get the Desktop which implements the XComponentLoader interface
            Dim xComponentLoader As XComponentLoader = CType(Me.mxMSFactory.createInstance("com.sun.star.frame.Desktop"), XComponentLoader)
            Dim args(0) As PropertyValue

            ' Frame "_blank" opens a new frame and search flags 0 add no extra options; a loaded
            ' document that is not a spreadsheet fails the cast below, so Nothing is returned
            ' while xcomp still refers to it.
            Me.xcomp = xComponentLoader.loadComponentFromURL(Path, Frame, 0, args)

            ' --- Access the spreadsheet interface.
            initDocument = CType(xcomp, XSpreadsheetDocument)
        Catch ex As Exception
            WriteError("Function initDocument, Path = " & Path & ", Frame = " & Frame, ex)
        End Try
    End Function

#End Region ' Methods

#Region " Enums "

    ''' <summary>
    ''' Values match CellHoriJustify LEFT = 1 through BLOCK = 4, so SetCellHorizontalAlignment can
    ''' pass them unchanged.
    ''' </summary>
    Friend Enum enumHAlign
        Left = 1
        Middle = 2
        Right = 3
        Block = 4
    End Enum

#End Region ' Enums
End Class
