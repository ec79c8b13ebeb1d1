' Exports data to Excel through COM interop, either a DataSet written one table per worksheet or
' the rows of a grid written onto one sheet or onto sheets grouped by up to three sort columns.
' Assigning the parent form starts Excel once, hidden, to read its version and set Has_EXCEL, then
' closes it. The grid export either reuses a running Excel whose first sheet's A1 matches the
' grid's first column, appending and saving in place, or starts its own Excel and saves to a
' chosen path. The fields EApp, wb and sh carry the current application, workbook and sheet
' between methods, so SetCell and the copy loops write to whatever sheet sh last pointed at. The
' constructor switches the thread culture to en-US, and CleanUp restores the culture saved there.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Collection
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Reflection

Imports System.Threading

Friend Class clsCopyExcel
  Implements IMN_Class

  ''' <summary>
  ''' This setter is where Has_EXCEL, Excel_Version and Excel_Version_Name get their values.
  ''' FindExcel writes its status messages through MyParent, so the parent must be stored before
  ''' FindExcel runs.
  ''' </summary>
  Friend WriteOnly Property Set_My_Parent() As frmDataexport

    Set(ByVal value As frmDataexport)

      MyParent = value
      FindExcel()

    End Set

  End Property

#Region "private Variables"

  Private MyParent As frmDataexport = Nothing
  ''' <summary>
  ''' Every row number that goes into a cell address is formatted with this culture, so an address
  ''' like "A12" does not depend on the thread culture.
  ''' </summary>
  Private Shadows ReadOnly CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

  Private EApp As Excel.Application = Nothing
  Private wb As Excel.Workbook = Nothing
  Private sh As Excel.Worksheet = Nothing

  ''' <summary>
  ''' Holds the id of the Excel process last examined by the append search in CopyGridToEXCEL. Only
  ''' the check for a value above zero reads it.
  ''' </summary>
  Private ProcessID As Integer = 0
  ''' <summary>
  ''' This is the first sheet row CopyGridToExcelNoSort writes to. It is 2 under a freshly written
  ''' header, or GetLastExcelRow's result when appending.
  ''' </summary>
  Private Start As Integer = 0
  Private SheetNo As Integer = 0

  Private ThisThread As System.Threading.Thread = Nothing
  Private OriginalCulture As System.Globalization.CultureInfo = Nothing

  Private ExRow As DataRow = Nothing
  Private ExDataSet As DataSet = Nothing
  Private ExTable2 As DataTable = Nothing

  Private ReadOnly ExcelBeenden As Boolean = False

  Private dgv As System.Windows.Forms.DataGridView = Nothing

  ''' <summary>
  ''' These are grid column indices whose values, joined with "_", name the target sheet. Up to
  ''' three entries are read, negative entries are skipped, and a negative first entry means no
  ''' grouping. When the first entry is 0 or more, the array needs at least three elements.
  ''' </summary>
  Private SortierSpalte() As Integer
  Private IstInverse As Boolean


  ''' <summary>
  ''' This is True once this instance has created its own Excel.ApplicationClass. MakeNewExcel and
  ''' CopyGridToEXCEL create a new instance only while it is False, and CloseExcel resets it.
  ''' </summary>
  Private ExcelIsCreated As Boolean = False
#End Region

#Region "IMN_ALL Routines"

  Friend Property Is_Disposed As Boolean = False

#End Region

#Region "Properties"

  Friend Property Save_To_File As String = String.Empty

  ''' <summary>
  ''' This default write-only property takes the grid plus its sort settings in one assignment. It
  ''' has to be set before CopyGridToEXCEL, which reads all three values.
  ''' </summary>
  Default Friend WriteOnly Property Get_Online_Data_Grid(ByVal SortColumns() As Integer, ByVal IsInverse As Boolean) As System.Windows.Forms.DataGridView
    Set(ByVal value As System.Windows.Forms.DataGridView)

      IstInverse = IsInverse
      SortierSpalte = SortColumns
      dgv = value

    End Set
  End Property

  Friend Property Has_EXCEL As Boolean = False

  Friend Property Excel_Version As String = String.Empty

  Friend Property Excel_Version_Name As String = String.Empty

#End Region

#Region "Dispose"

  ''' <summary>
  ''' Runs CleanUp once, on an explicit Dispose only. A second call finds Is_Disposed already True
  ''' and does nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)

    If Not Me.Is_Disposed Then

      If disposing Then

        Me.CleanUp()
        Me.Is_Disposed = True

      End If

    End If

  End Sub

  Friend Sub Dispose()

    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.

    Dispose(True)

    System.GC.SuppressFinalize(Me)

  End Sub

  Private Sub IDisposable_Dispose() Implements IDisposable.Dispose

    Me.Dispose()

  End Sub

  ''' <summary>
  ''' Is_Disposed is set first, so a repeated call returns at once. This ends the wait cursor and
  ''' puts back the thread culture captured in the constructor. It drops the held references but
  ''' does not call CloseExcel.
  ''' </summary>
  Private Overloads Sub CleanUp() Implements IMN_ALL.CleanUp

    If Is_Disposed Then Exit Sub
    Is_Disposed = True

    SheetNo = Nothing
    ProcessID = Nothing

    ExcelIsCreated = Nothing

    Me.Excel_Version = String.Empty
    Me.Excel_Version_Name = String.Empty

    Me.Save_To_File = String.Empty

    Me.Excel_Version = Nothing
    Me.Excel_Version_Name = Nothing
    Me.Save_To_File = Nothing

    Me.ExTable2 = Nothing
    Me.ExRow = Nothing
    Me.ExDataSet = Nothing

    Me.dgv = Nothing

    Me.SortierSpalte = Nothing

    Me.SortierSpalte = Nothing

    Application.UseWaitCursor = False

    ' This undoes the en-US switch made in the constructor. ThisThread is still set here because
    ' it is cleared only on the next step.
    Me.ThisThread.CurrentCulture = OriginalCulture

    Me.ThisThread = Nothing
    Me.OriginalCulture = Nothing

    Me.MyParent = Nothing

  End Sub

#End Region

#Region "EXCELApp handling"

  ''' <summary>
  ''' The sheet reference is dropped before the workbook is closed and Excel quits. Any error is
  ''' swallowed, so callers such as FindExcel's Finally block never see an exception from here.
  ''' </summary>
  Private Sub CloseExcel()

    Try

      If Not wb Is Nothing Then
        If Not sh Is Nothing Then

          sh = Nothing

        End If 'Not sh Is Nothing Then

        Try
          ' If closing the workbook fails, the failure is ignored so that Quit and the release of
          ' the application object below still run.
          Call wb.Close()
        Catch ex As Exception

        End Try
        wb = Nothing
      End If 'Not wb Is Nothing Then

      If Not EApp Is Nothing Then
        EApp.Quit()
        Me.MyParent.FinalReleaseAnyComObject(EApp)
      End If 'Not EApp Is Nothing Then

      EApp = Nothing

      ExcelIsCreated = False

    Catch ex As Exception


    End Try

  End Sub

  ''' <summary>
  ''' Builds one message from a resource prefix, the runtime class name, the caller text and the
  ''' full exception, then passes it to the parent's error writer. A failure while logging is
  ''' swallowed, so error handling never raises a second exception.
  ''' </summary>
  Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError

    Try

      Dim meldung As String = My.Resources.Resources.Klasse & Me.GetType().Name & My.Resources.Resources.Komma & Caller & vbCrLf & e.ToString
      Me.MyParent.WriteErrorM(meldung, e)

    Catch ex As Exception

    End Try

  End Sub

#End Region

#Region "Constructor FindExcel and File open"

  ''' <summary>
  ''' The current thread and its culture are saved here so that CleanUp, and the Finally block of
  ''' CopyGridToEXCEL, can restore them. DisposeEXCELApplication is only stored.
  ''' </summary>
  Friend Sub New(ByVal DisposeEXCELApplication As Boolean)

    Try

      ThisThread = System.Threading.Thread.CurrentThread()
      OriginalCulture = ThisThread.CurrentCulture

      Me.Is_Disposed = False

      ThisThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

      ExcelBeenden = DisposeEXCELApplication

    Catch ex As Exception

      Call WriteError("Sub New, DisposeEXCELApplication = " & DisposeEXCELApplication.ToString, ex)

      Application.UseWaitCursor = False

      MyParent._Writer.Save_Message = "   --- error during EXCEL search"
      Me.Has_EXCEL = False

    End Try

  End Sub

#End Region

#Region "Search for EXCEL installation"

  ''' <summary>
  ''' Probes for an installed Excel by starting a hidden instance and reading its version, then
  ''' always shuts the instance down again in Finally. Has_EXCEL starts out False, so any exception
  ''' on the way leaves it False.
  ''' </summary>
  Friend Sub FindExcel()

    Try

      Me.Has_EXCEL = False

      ThisThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

      If Not EApp Is Nothing Then
        CloseExcel()
      End If

      EApp = New Excel.ApplicationClass()
      ExcelIsCreated = True

      If Not EApp Is Nothing Then
        EApp.Visible = False

        Me.Excel_Version = EApp.Version.Trim

        ' Val reads the leading number of the version string, so "16.0" gives 16. Versions below
        ' 11 count as unusable, and 11 and above set Has_EXCEL.
        If Val(Me.Excel_Version.Trim) < 11 Then

          MyParent._Writer.Save_Message = " - EXCEl Version Info : found wrong version " & Me.Excel_Version
          Me.Has_EXCEL = False

        Else

          MyParent._Writer.Save_Message = " - EXCEl Version Info : found version" & Me.Excel_Version
          Me.Has_EXCEL = True

        End If

        Me.Excel_Version_Name = "MS EXCEL "

        ' Only the listed major versions get a year suffix. Any other value, such as 13, leaves
        ' Excel_Version_Name empty while Has_EXCEL can still be True. For example, "14.0" gives
        ' "MS EXCEL 2010".
        Select Case Val(Me.Excel_Version.Trim)

          Case Is = 7
            Me.Excel_Version_Name &= "95"

          Case Is = 8
            Me.Excel_Version_Name &= "97"

          Case Is = 9
            Me.Excel_Version_Name &= "2000"

          Case Is = 10
            Me.Excel_Version_Name &= "2002"

          Case Is = 11
            Me.Excel_Version_Name &= "2003"

          Case Is = 12
            Me.Excel_Version_Name &= "2007"

          Case Is = 14
            Me.Excel_Version_Name &= "2010"

          Case Is = 15
            Me.Excel_Version_Name &= "2013"

          Case Is = 16
            Me.Excel_Version_Name &= "2016"

          Case Is = 17
            Me.Excel_Version_Name &= "2018"

          Case Else
            Me.Excel_Version_Name = String.Empty

        End Select

      Else

        MyParent._Writer.Save_Message = " - EXCEl Version Info : no application found"
        Me.Has_EXCEL = False

      End If


    Catch ex As Exception

      MyParent._Writer.Save_Message = "   --- error during EXCEL search, no EXCEL application found"
      Me.Has_EXCEL = False

    Finally

      ' The probe instance is closed whether the check succeeded or failed. Later exports
      ' therefore start their own Excel through MakeNewExcel or CopyGridToEXCEL.
      CloseExcel()

      EApp = Nothing

    End Try

  End Sub

  ''' <summary>
  ''' Shows this instance's Excel, creating it if needed, and opens LoadPath when it is not blank. A
  ''' blank path just leaves an empty visible Excel. Errors are logged, not raised.
  ''' </summary>
  Friend Sub FileOpenEXCELApplication(ByVal LoadPath As String)

    Try

      Call MakeNewExcel()

      If LoadPath.Trim <> String.Empty Then

        Call Me.EApp.Workbooks.Open(LoadPath)

      End If

    Catch ex As Exception

      Call WriteError("Sub OpenEXCELApplication, LoadPath = " & LoadPath, ex)

    End Try

  End Sub

  ''' <summary>
  ''' A new Excel is created only when none exists. An application that is already held is reused
  ''' and made visible.
  ''' </summary>
  Private Sub MakeNewExcel()

    Try

      If ExcelIsCreated = False Then
        If EApp Is Nothing Then
          EApp = New Excel.ApplicationClass()
          ExcelIsCreated = True
        End If 'EApp Is Nothing
      End If 'ExcelIsCreated = False

      EApp.Visible = True

    Catch ex As Exception

      Call WriteError("Sub MakeNewExcel", ex)

    End Try

  End Sub

#End Region

#Region "Copy DataSet to EXCEL"

  ''' <summary>
  ''' Writes each table of eds to the worksheet with the same 1-based position: a header in row 1,
  ''' then one row per DataRow from row 2. After that it autofits all sheets and saves to
  ''' Save_To_File when that is set. It returns True whenever no exception escapes the outer Try,
  ''' including when the parent reports no Excel and nothing is written. An error while saving is
  ''' logged but still returns True.
  ''' </summary>
  Friend Overloads Function CopyToExcel(ByRef eds As DataSet) As Boolean

    Try

      Dim es As String = String.Empty
      Me.ExDataSet = eds

      Application.UseWaitCursor = True

      If MyParent._OfficeApplications.Has_ExcelOffice = True Then

        Call MakeNewExcel()

        If EApp.Workbooks.Count < 1 Then

          EApp.Workbooks.Add()

        End If

        ' Data always goes into the first open workbook, which may be one already held by EApp.
        wb = EApp.Workbooks.Item(1)

        ' This ensures the workbook has at least one sheet per table before any table is written,
        ' so wb.Sheets(i) below exists for every table index.
        For iwc As Integer = 1 To Me.ExDataSet.Tables.Count

          If wb.Sheets.Count < iwc Then

            wb.Sheets.Add()

          End If 'wb.Sheets.Count < iwc

        Next iwc

        With Me.ExDataSet

          For i As Int32 = 1 To .Tables.Count

            ExTable2 = .Tables(i - 1)

            ' An empty table writes nothing, and the sheet at its position keeps its existing name
            ' and content.
            If ExTable2.Rows.Count > 0 Then

              Dim ustring As String = MyParent._lang.CorrectChars(ExTable2.TableName)

              sh = wb.Sheets(i)

              sh.Visible = Excel.XlSheetVisibility.xlSheetVisible
              sh.Activate()

              sh.Name = ustring

              For iz As Int32 = 0 To ExTable2.Columns.Count - 1

                ' The leading apostrophe makes Excel store each header as text.
                es = (frmDataexport.GetCellString(iz) & "1").Trim

                sh.Range(es).Value = "'" & ExTable2.Columns(iz).ColumnName

              Next iz

              For iz As Int32 = 0 To ExTable2.Rows.Count - 1

                ExRow = ExTable2.Rows(iz)

                For izz As Int32 = 0 To ExTable2.Columns.Count - 1

                  ' The DataRow at index iz lands on sheet row iz + 2, so the first data row (iz =
                  ' 0) is row 2, under the header.
                  es = (frmDataexport.GetCellString(izz) & (iz + 2).ToString(CI)).Trim

                  ' Cell handling depends on the column's DataType, compared with types named by
                  ' resources. String values get the apostrophe text prefix. Decimal, Double and
                  ' Single values share one rule, Int32 has its own format, and any other type
                  ' leaves the cell empty.
                  If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysStr) Then

                    sh.Range(es).Value = "'" & ExRow.Item(izz).ToString

                  Else

                    If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysBool) Then

                      sh.Range(es).Value = CBool(ExRow.Item(izz))

                    End If

                    If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysDec) Then


                      ' A value equal to -999999 is not written, so the cell stays blank. A number
                      ' format from Value_Columns is still applied to it.
                      If Not CDbl(ExRow.Item(izz)) = -999999 Then

                        sh.Range(es).Value = CDbl(ExRow.Item(izz))

                      End If

                      ' A column whose index appears in the parent's Value_Columns gets the
                      ' decimal format built from Table_Digits. All other numeric columns keep
                      ' Excel's default format.
                      If Not MyParent.Value_Columns Is Nothing Then

                        Dim found As Boolean = False
                        Dim iorz As Integer
                        For iorz = 0 To MyParent.Value_Columns.GetUpperBound(0)
                          If izz = MyParent.Value_Columns(iorz) Then found = True
                        Next iorz

                        If found = True Then sh.Range(es).NumberFormat = frmDataexport.GetDecimalFormat(MyParent.Table_Digits)

                      End If

                    End If

                    If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysDbl) Then

                      If Not CDbl(ExRow.Item(izz)) = -999999 Then

                        sh.Range(es).Value = CDbl(ExRow.Item(izz))

                      End If

                      If Not MyParent.Value_Columns Is Nothing Then

                        Dim found As Boolean = False
                        Dim iorz As Integer
                        For iorz = 0 To MyParent.Value_Columns.GetUpperBound(0)
                          If izz = MyParent.Value_Columns(iorz) Then found = True
                        Next iorz

                        If found = True Then sh.Range(es).NumberFormat = frmDataexport.GetDecimalFormat(MyParent.Table_Digits)

                      End If

                    End If

                    If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysSng) Then

                      If Not CSng(ExRow.Item(izz)) = -999999 Then

                        sh.Range(es).Value = CSng(ExRow.Item(izz))

                      End If

                      If Not MyParent.Value_Columns Is Nothing Then

                        Dim found As Boolean = False
                        Dim iorz As Integer
                        For iorz = 0 To MyParent.Value_Columns.GetUpperBound(0)
                          If izz = MyParent.Value_Columns(iorz) Then found = True
                        Next iorz

                        If found = True Then sh.Range(es).NumberFormat = frmDataexport.GetDecimalFormat(MyParent.Table_Digits)

                      End If

                    End If

                    If ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysInt32) Then

                      If Not CInt(ExRow.Item(izz)) = -999999 Then

                        sh.Range(es).Value = CInt(ExRow.Item(izz))

                      End If

                      ' Int32 cells always get the integer format "0", whether a value was written
                      ' or not.
                      sh.Range(es).NumberFormat = "0"

                    End If

                  End If 'ExTable2.Columns(izz).DataType Is Type.GetType(My.Resources.Resources.SysStr) Then

                Next izz

              Next iz

            End If 'ExTable2.Rows.Count > 0

          Next 'i As Int32 = 1 To .Tables.Count

        End With

        ' Every sheet is autofitted, including sheets that were not written.
        If wb.Worksheets.Count > 0 Then

          For i As Integer = 1 To wb.Sheets.Count

            sh = wb.Worksheets.Item(i)
            sh.Columns.AutoFit()

          Next

        End If

        Try

          If Not Me.Save_To_File = String.Empty Then

            ' An existing file at the target path is handed to the parent's MoveFile before
            ' SaveAs, so SaveAs writes to a path that no longer holds that file.
            If System.IO.File.Exists(Me.Save_To_File) Then

              MyParent.MoveFile(Me.Save_To_File)


            End If

            wb.SaveAs(Save_To_File,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value,
                        Excel.XlSaveAsAccessMode.xlNoChange,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value,
                        Missing.Value)

          End If


        Catch ex As Exception

          Call WriteError("Sub CopyToEXCEL, Exception 1, eds.DataSetName = " & eds.DataSetName, ex)

        End Try

      End If

      Application.UseWaitCursor = False
      MyParent.ToolStripProgressBar1.Visible = False

      Return True

    Catch ex As Exception

      Call WriteError("Sub CopyToEXCEL, Exception 2, eds.DataSetName = " & eds.DataSetName, ex)

      Application.UseWaitCursor = False

      Return False

    End Try

  End Function

#End Region

#Region "Copy DataGridView to EXCEL"

  ''' <summary>
  ''' Scans column A from row 2 for the first run of three empty cells at rows ia, ia+1 and ia+2,
  ''' and returns ia + 1, one past the first empty row. For example, with A2 to A5 filled, the run
  ''' starts at A6 and the result is 7. The result is -99 for no sheet, and -1 when no run is found
  ''' within 55000 rows or a read fails. An empty cell reads as Nothing, and VB's string "=" treats
  ''' that as equal to String.Empty.
  ''' </summary>
  Private Function GetLastExcelRow(ByRef s As Excel.Worksheet) As Integer

    If s Is Nothing Then Return -99

    Try

      Dim AzAdd As String
      Dim AzAddOne As String
      Dim AzAddTwo As String
      Dim AzAddOneStr As String
      Dim AzAddTwoStr As String
      Dim AzAddThreeStr As String

      For ia As Integer = 2 To 55000

        AzAdd = ("A" & (ia).ToString(CI).Trim).Trim
        AzAddOne = ("A" & (ia + 1).ToString(CI).Trim).Trim
        AzAddTwo = ("A" & (ia + 2).ToString(CI).Trim).Trim

        AzAddOneStr = CStr(s.Range(AzAdd).Value)
        AzAddTwoStr = CStr(s.Range(AzAddOne).Value)
        AzAddThreeStr = CStr(s.Range(AzAddTwo).Value)

        If AzAddOneStr = String.Empty Then
          If AzAddTwoStr = String.Empty Then
            If AzAddThreeStr = String.Empty Then

              Return ia + 1

            End If 'AzAddThreeStr = String.Empty
          End If 'AzAddTwoStr = String.Empty
        End If 'AzAddOneStr = String.Empty

      Next ia

      Return -1

    Catch ex As Exception
      Call WriteError("Function GetLastExcelRow", ex)
      Return -1
    End Try

  End Function

  ''' <summary>
  ''' Writes localized header texts into row 1. The names come from the Lumi list or the standard
  ''' list, depending on the parent's last photometer. Grid columns named "deleted", hidden columns
  ''' and column 10 are skipped. Columns after 10 shift left by one, so grid column 11 lands in the
  ''' column of index 10. IHeadStr is indexed by grid column, so it needs an entry for every written
  ''' column.
  ''' </summary>
  Private Sub WriteHeaderText(ByRef s As Excel.Worksheet)

    If s Is Nothing Then Exit Sub

    Try

      Dim ix As Integer
      Dim IHeadStr() As String = Nothing

      If MyParent.Last_Photometer = frmDataexport.enumPhotometer.Lumi Then
        MyParent._Writer.Initialize_Lumi_XML_Names(IHeadStr, MyParent._lang.Sprache)
      Else
        MyParent._Writer.Initialize_XML_Names(IHeadStr, MyParent._lang.Sprache)
      End If

      Dim es As String = String.Empty

      For i As Int32 = 0 To dgv.Columns.Count - 1

        If dgv.Columns(i).Name <> "deleted" Then

          If dgv.Columns(i).Visible = True Then

            If Not i = 10 Then

              ix = i

              If i > 10 Then

                ix -= 1

              End If

              es = (frmDataexport.GetCellString(ix) & "1").Trim

              s.Range(es).Value = IHeadStr(i)

              Try
                s.Range(es).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
              Catch exi As Exception

              End Try

            End If 'Not i = 10
          End If 'dgv.Columns(i).Visible = True Then
        End If 'dgv.Columns(i).Name <> "deleted" Then

      Next i

    Catch ex As Exception

      Call WriteError("Sub WriteHeaderText", ex)

    End Try

  End Sub

  ''' <summary>
  ''' Exports the grid's selected rows. First it decides whether to append into an already-open
  ''' workbook or to write into its own Excel, and from that sets Append, do_save and SaveSheets. It
  ''' then writes through the no-sort or sorted copy and saves. Thread culture, cursor and progress
  ''' bar are restored in Finally, and Excel is left visible. The return value comes from the copy
  ''' method. It is False when there is no first row, no path, or an exception.
  ''' </summary>
  Friend Function CopyGridToEXCEL(ByVal Pfad As String,
                                  ByVal Append As Boolean) As Boolean

    Dim wo As String = String.Empty
    Dim MyOrder As String = String.Empty

    Dim eProcess() As System.Diagnostics.Process

    Dim ThisRet As Boolean = False

    Dim Sheetname As String = String.Empty
    Dim rw As DataGridViewRow = Nothing

    Dim irows As Integer = 0
    Dim ai As Integer = 0
    Dim fertig As Integer = 0

    Dim BeCarefull As Boolean = True
    Dim found As Boolean = False

    Dim do_save As Boolean = True
    Dim SaveSheets As Boolean = True

    Dim ik As Integer = 0

    ' A result of -99 means there is no row to start from, so the export stops before any Excel
    ' work.
    Dim ErsteZeile As Integer = My.Forms.frmDataexport.GetFirstTrue(IstInverse, dgv)

    If ErsteZeile = -99 Then Return False

    ThisThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

    Try

      Dim CellAddress As String = String.Empty
      Dim exSheetname As String

      Application.UseWaitCursor = True

      ' Attaching to a running Excel is attempted only when Append is requested and at least one
      ' process named "Excel" exists. Every other case sets BeCarefull and goes down the
      ' own-instance path.
      eProcess = System.Diagnostics.Process.GetProcessesByName("Excel")

      Dim amax As Integer = eProcess.GetUpperBound(0)

      If amax > -1 Then

        If Append = True Then

          For a As Integer = 0 To amax

            ProcessID = eProcess(a).Id

            If ProcessID > 0 Then

              ' GetActiveObject returns the running Excel application registered with COM. That
              ' object is inspected on every pass, whichever process id was read.
              EApp = CType(System.Runtime.InteropServices.Marshal.GetActiveObject("Excel.Application"), Excel.Application)

              Dim AnzahlTreffer As Integer
              If EApp.Workbooks.Count > 0 Then

                ' Sized Count + 1 so that Treffer can be indexed with the 1-based workbook numbers.
                Dim Treffer(EApp.Workbooks.Count) As Integer
                Treffer.Initialize()

                AnzahlTreffer = 0

                For ik = 1 To EApp.Workbooks.Count

                  wb = CType(EApp.Workbooks.Item(ik), Excel.Workbook)

                  If wb.Sheets.Count > 0 Then

                    sh = CType(wb.Sheets.Item(1), Excel.Worksheet)

                    CellAddress = "A1"

                    Dim sname As String = String.Empty
                    If sh.Range(CellAddress).Value Is Nothing Then
                      sname = "x"
                    Else
                      sname = sh.Range(CellAddress).Value.ToString

                    End If

                    ' A workbook counts as a match when A1 of its first sheet equals the grid's
                    ' first column name or header text. An empty A1 compares as "x". Exactly one
                    ' match clears BeCarefull and ends the process loop. No match, or several,
                    ' shows a message and keeps BeCarefull set.
                    If sname = dgv.Columns(0).Name Then
                      Treffer(ik) = 1
                      AnzahlTreffer += Treffer(ik)
                    ElseIf sname = dgv.Columns(0).HeaderText Then
                      Treffer(ik) = 1
                      AnzahlTreffer += Treffer(ik)
                    End If

                  End If 'wb.Sheets.Count > 0 Then

                Next ik

                If AnzahlTreffer < 1 Then

                  MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.Resources.frmOnline, "EXCELAPPOpen3"))
                  BeCarefull = True

                Else

                  If AnzahlTreffer = 1 Then

                    For ik = 1 To EApp.Workbooks.Count

                      If Treffer(ik) = 1 Then

                        BeCarefull = False

                      End If

                    Next ik

                  Else

                    MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.Resources.frmOnline, "EXCELAPPOpen4"))
                    BeCarefull = True

                  End If 'AnzahlTreffer = 1 Then

                End If 'AnzahlTreffer < 1 Then

              Else

                BeCarefull = True

              End If 'EApp.Workbooks.Count > 0 Then

            End If 'ProcessID > 0 Then

            If BeCarefull = False Then

              Exit For

            End If 'BeCarefull = False Then

          Next

        Else 'Append = True Then

          BeCarefull = True

        End If 'Append = True Then

      Else 'amax > -1 Then

        BeCarefull = True

      End If 'amax > -1 Then

      ' This branch uses an Excel this instance owns. It is created here if needed, and the target
      ' path comes from Pfad or the save dialog. A path to a missing file turns Append off, so a
      ' fresh workbook is built instead.
      If BeCarefull = True Then

        If ExcelIsCreated = False Then

          If Not EApp Is Nothing Then
            CloseExcel()
          End If

          EApp = New Excel.ApplicationClass()
          ExcelIsCreated = True

        End If

        do_save = True

        If Pfad Is Nothing Then

          MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.Resources.frmOnline, "EXCELAPPOpen4"))
          Pfad = Me.GetPath

        End If

        If Pfad.Trim.Length < 2 Then

          Pfad = Me.GetPath

        End If

        ' An empty path means the dialog was cancelled or failed. Returning here still runs the
        ' Finally block.
        If Pfad = String.Empty Then Return False

        If IO.File.Exists(Pfad) = False Then

          Append = False

        End If

      Else

        ' The matched running Excel is reused. Rows are appended to its first workbook, and the
        ' workbook is later saved in place rather than through SaveAs.
        do_save = False
        Append = True

      End If 'BeCarefull = True Then

      wo = EApp.Version.Trim

      If Append = True Then

        If do_save = True Then

          ' When appending with its own Excel, the existing file is opened. Setting found stops
          ' the .xlsx rename further down.
          wb = EApp.Workbooks.Open(Pfad)

          found = True

        Else

          ' If a workbook has to be added, clearing SaveSheets makes the sorted path use SaveAs
          ' with Pfad instead of Save.
          If EApp.Workbooks.Count < 1 Then
            EApp.Workbooks.Add()
            SaveSheets = False
          End If


          wb = EApp.Workbooks.Item(1)

        End If 'do_save = True Then

        If EApp.Workbooks.Count = 0 Then

          EApp.Workbooks.Add()
          SaveSheets = False

        End If

        If wb.Sheets.Count = 0 Then

          wb.Sheets.Add()

        End If

        sh = CType(wb.Sheets.Item(1), Excel.Worksheet)

        ' Writing continues from GetLastExcelRow's result. If that result passes 55000, a message
        ' is shown and ThisRet is set to False, and execution continues to the copy below.
        Start = GetLastExcelRow(sh)

        If Start > 55000 Then

          MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.Resources.frmOnline, "Greater 55000"))
          Application.UseWaitCursor = False
          MyParent.ToolStripProgressBar1.Visible = False
          ThisThread.CurrentCulture = OriginalCulture
          ThisRet = False

        End If

      Else 'Append = True Then

        If do_save = True Then

          EApp.Workbooks.Add()
          wb = EApp.Workbooks.Item(1)

        Else

          If EApp.Workbooks.Count < 1 Then
            EApp.Workbooks.Add()
          End If

          wb = EApp.Workbooks.Item(1)

        End If


        ' Before a fresh export, every sheet except the first is deleted. DisplayAlerts is off
        ' during the deletions so that Excel's confirmation prompts do not appear.
        SheetNo = wb.Sheets.Count

        If SheetNo > 1 Then

          EApp.DisplayAlerts = False

          For iw As Integer = SheetNo To 1 Step -1

            sh = wb.Sheets.Item(iw)
            sh.Visible = Excel.XlSheetVisibility.xlSheetVisible
            sh.Activate()

            If iw > 1 Then

              sh.Delete()

            End If

          Next iw

          EApp.DisplayAlerts = True

        End If

        sh = CType(wb.Sheets.Item(1), Excel.Worksheet)

        Call WriteHeaderText(sh)

        rw = Me.dgv.Rows(ErsteZeile)

        ' With no sort column the sheet is named from a date string. Otherwise the values of the
        ' sort columns in the first selected row are joined with "_". An empty result falls back
        ' to a date format from resources.
        If SortierSpalte(0) < 0 Then

          Sheetname = MyParent.CheckTabname(My.Forms.frmDataexport.Get_Date_String)

        Else

          For iw As Int32 = 0 To 2

            If SortierSpalte(iw) > -1 Then

              exSheetname = rw.Cells.Item(SortierSpalte(iw)).Value.ToString.Trim

              If Sheetname = String.Empty Then

                Sheetname = Sheetname & exSheetname

              Else

                Sheetname = Sheetname & "_" & exSheetname

              End If

            End If

          Next iw

          Sheetname = Sheetname.Replace("N.N.", "NN")

        End If

        If Sheetname = String.Empty Then Sheetname = Format(Now, My.Resources.Resources.DF)

        Sheetname = MyParent._lang.CorrectChars(MyParent.CheckTabname(Sheetname)).Trim

        ' Excel limits sheet names to 31 characters, so longer names are cut.
        If Sheetname.Length > 31 Then
          Sheetname = Sheetname.Substring(0, 31)
        End If

        sh.Name = Sheetname

        MyOrder = Sheetname
        Start = 2

      End If 'Append = True Then

      If do_save = True Then
        ' The ".xls" extension is extended to ".xlsx" for Excel 12 or later when the file was not
        ' opened from disk. For example, version "16.0" with "run.xls" saves as "run.xlsx".
        If Val(wo) > 11.9 Then
          If found = False Then
            If Pfad.Length > 4 Then
              If Pfad.Substring(Pfad.Length - 4) = ".xls" Then
                Pfad &= "x"
              End If
            End If
          End If
        End If
      End If

      ' An inverse export walks the grid from the last row down to row 0 (step -1). Otherwise it
      ' walks from row 0 up to the last row.
      If IstInverse = True Then

        ai = -1
        irows = dgv.Rows.Count - 1
        fertig = 0

      Else

        ai = 1
        irows = 0
        fertig = dgv.Rows.Count - 1

      End If

      MyParent.ToolStripProgressBar1.Minimum = 0
      MyParent.ToolStripProgressBar1.Maximum = dgv.Rows.Count
      MyParent.ToolStripProgressBar1.Value = 0
      MyParent.ToolStripProgressBar1.Visible = True

      MyParent.StatusStrip1.Refresh()

      ' With no sort column, everything goes onto the first sheet. A reused workbook is saved in
      ' place unless a workbook had to be added, and an owned one uses SaveAs to Pfad.
      If SortierSpalte(0) < 0 Then

        ThisRet = Me.CopyGridToExcelNoSort(irows, fertig, ai)

        If do_save = False Then

          If SaveSheets = True Then

            wb.Save()

          End If

        Else

          If Pfad <> String.Empty Then

            wb.SaveAs(Pfad,
                      FileFormat:=Missing.Value,
                      Password:=Missing.Value,
                      WriteResPassword:=Missing.Value,
                      ReadOnlyRecommended:=Missing.Value,
                      CreateBackup:=Missing.Value,
                      AccessMode:=Excel.XlSaveAsAccessMode.xlNoChange,
                      ConflictResolution:=Missing.Value,
                      AddToMru:=Missing.Value,
                      TextCodepage:=Missing.Value,
                      TextVisualLayout:=Missing.Value)

          End If 'Pfad <> String.Empty Then

        End If 'do_save = False Then

      Else 'SortierSpalte(0) < 0 Then

        ' The sorted path saves with SaveAs when it owns the workbook. A reused workbook is saved
        ' in place, or through SaveAs to Pfad when a workbook had to be added.
        ThisRet = CopyGridToExcelSorted(MyOrder, irows, fertig, ai)

        If do_save Then

          If Pfad <> String.Empty Then

            wb.SaveAs(Pfad,
                Password:=Missing.Value,
                WriteResPassword:=Missing.Value,
                ReadOnlyRecommended:=Missing.Value,
                CreateBackup:=Missing.Value,
                AccessMode:=Excel.XlSaveAsAccessMode.xlNoChange,
                ConflictResolution:=Missing.Value,
                AddToMru:=Missing.Value,
                TextCodepage:=Missing.Value,
                TextVisualLayout:=Missing.Value)

          End If 'Pfad <> String.Empty Then

        Else ' do_save Then

          If SaveSheets = True Then

            wb.Save()

          Else

            If Pfad <> String.Empty Then

              wb.SaveAs(Pfad,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value,
                  Excel.XlSaveAsAccessMode.xlNoChange,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value,
                  Missing.Value)

            End If 'Pfad <> String.Empty Then

          End If

        End If 'do_save

      End If 'SortierSpalte(0) < 0 Then


    Catch ex As Exception

      Call WriteError("Function CopyGridToEXCEL, part B", ex)

      Application.UseWaitCursor = False
      MyParent.ToolStripProgressBar1.Visible = False
      Return False

    Finally

      ' This runs after every return above, including the early exits. Thread culture, cursor and
      ' progress bar are restored, and any Excel still held is made visible for the user.
      MyParent.StatusStrip1.Refresh()

      eProcess = Nothing

      eProcess = Nothing

      Application.UseWaitCursor = False
      MyParent.ToolStripProgressBar1.Visible = False
      ThisThread.CurrentCulture = OriginalCulture
      Application.DoEvents()

      If Not rw Is Nothing Then

        rw.Dispose()
        rw = Nothing

      End If

      If Not EApp Is Nothing Then

        EApp.Visible = True

      End If


    End Try

    Return ThisRet

  End Function

  ''' <summary>
  ''' Shows the parent's save dialog. The filter index is 2 when the configured extension contains
  ''' "xlsx" and 1 otherwise. After OK, the chosen file name and path are recorded on the parent. A
  ''' cancel or an error returns String.Empty, which CopyGridToEXCEL treats as an abort.
  ''' </summary>
  Private Function GetPath() As String

    Try

      Dim s1 As String = MyParent._lang.GetLangVal(My.Resources.Resources.frmOnline, "FileDialog EXCEL")
      Dim s2 As String = My.Resources.Resources.DialogFilterXLSX
      Dim s3 As String = My.Forms.frmDataexport.GetEXCELExtension()
      Dim ic As Integer = 1

      If LCase(s3).IndexOf("xlsx", StringComparison.CurrentCulture) > -1 Then
        ic = 2
      End If

      Dim pres As frmDataexport.OpenPathResult = MyParent._Writer.GetSavePath(s1, s2, s3, MyParent.Export_Data_Path, "", ic, True)

      If pres.Result = DialogResult.OK Then

        MyParent.Last_File_Name = MyParent._Writer.Last_File
        MyParent.Last_File_Path = pres.Path

        Return pres.Path

      End If

      Return String.Empty

    Catch ex As Exception

      Call WriteError("Function GetPath", ex)
      Return String.Empty

    End Try

  End Function

  ''' <summary>
  ''' Writes every row whose column 10 is True onto the current sheet sh, from row Start downward.
  ''' Written rows stay contiguous in both directions. Errors inside the loop are logged and end the
  ''' loop, and the autofit pass below still runs.
  ''' </summary>
  Private Function CopyGridToExcelNoSort(ByVal sta As Integer,
                                         ByVal ende As Integer,
                                         ByVal ste As Integer) As Boolean

    Dim ax As String
    Dim sv As Integer = 0
    Dim k As Integer = 0
    Dim k_new As Integer

    Try

      For i As Int32 = sta To ende Step ste

        ' Column 10 acts as the row filter. Rows where it is False are not written and only
        ' increase sv, the count of skipped rows.
        If CBool(dgv.Rows(i).Cells(10).Value) Then

          If IstInverse = True Then
            ' k is the zero-based output position with skipped rows removed. For example, going
            ' forward with Start = 2, grid row 5 after two skipped rows gives k = 3 and lands in
            ' row 5. Going inverse, sta - i counts down from the last grid row instead.
            k = sta - i - sv
          Else
            k = i - sv
          End If

          ax = "A" & (k + Start).ToString(CI)

          If dgv.Rows(i).Cells(0).Value Is DBNull.Value Then

            sh.Range(ax).Value = "' "

          Else

            sh.Range(ax).Value = "'" & dgv.Rows(i).Cells(0).Value.ToString

          End If

          Try
            sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
          Catch ex As Exception

          End Try

          ' Column A is formatted as text so that the first-column value keeps its exact
          ' characters.
          sh.Range(ax).NumberFormat = "@"

          For j As Int32 = 0 To dgv.Columns.Count - 1

            If dgv.Columns(j).Visible = True Then

              If Not j = 10 Then

                k_new = j

                If j > 10 Then

                  k_new -= 1

                End If

                ax = (frmDataexport.GetCellString(k_new) & (k + Start).ToString(CI)).Trim

                Call SetCell(ax, i, j)

                Try
                  sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                Catch ex As Exception

                End Try

                ' Column 6 takes its number format from the decimal count in column 9 of the same
                ' row, unless column 9 holds a String or Boolean.
                If j = 6 Then

                  Dim dezi As String = String.Empty

                  If Not dgv.Rows(i).Cells(9).ValueType Is Type.GetType(My.Resources.Resources.SysStr) Then
                    If Not dgv.Rows(i).Cells(9).ValueType Is Type.GetType(My.Resources.Resources.SysBool) Then

                      dezi = frmDataexport.GetDecimalFormat(dgv.Rows(i).Cells(9).Value)

                    End If
                  End If

                  If Not dezi = String.Empty Then
                    sh.Range(ax).NumberFormat = dezi
                  End If

                End If

              End If 'Not j = 10 Then

            End If 'dgv.Columns(j).Visible = True Then

          Next j

          Try
            sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
          Catch ex As Exception

          End Try

          ' In inverse mode the progress value is converted so that it still rises from 0 toward
          ' Rows.Count.
          If IstInverse = True Then

            MyParent.ToolStripProgressBar1.Value = dgv.Rows.Count - i

          Else

            MyParent.ToolStripProgressBar1.Value = i

          End If

          MyParent.StatusStrip1.Refresh()

        Else

          sv += 1

        End If

      Next i

    Catch ex As Exception

      Call WriteError("Function CopyGridToExcelNoSort, part A, k = " & k.ToString(CI), ex)

    End Try

    Try

      If wb.Worksheets.Count > 0 Then

        For i As Integer = 1 To wb.Sheets.Count

          sh = wb.Worksheets.Item(i)
          sh.Columns.AutoFit()

        Next

      End If

      Return True

    Catch ex As Exception

      Call WriteError("Function CopyGridToExcelNoSort", ex)

    End Try

    Return False

  End Function

  ''' <summary>
  ''' Like the no-sort copy, but each selected row goes to the sheet named by GetTabName. Unknown
  ''' names get a new sheet with a header, and rows are placed per sheet. Existing sheets continue
  ''' below their last filled row.
  ''' </summary>
  Private Function CopyGridToExcelSorted(ByVal StartName As String,
                                         ByVal sta As Integer,
                                         ByVal ende As Integer,
                                         ByVal ste As Integer) As Boolean

    Dim GoBack() As Integer
    Dim SheetIndex As Integer
    Dim iname As New Dictionary(Of String, Integer)

    Dim k_new As Integer = 0

    Try

      ' GoBack holds, per sheet name in the order of first use, the last row written; it starts at
      ' -1, so the first row of a name looks up the sheet's first empty row (row 2 below a new
      ' header, or below the rows already there). It counts valid rows only, so skipped rows leave
      ' no gap. It must grow whenever a sheet is added.
      ReDim GoBack(0)
      GoBack(0) = -1

      If wb.Sheets.Count > 1 Then

        ReDim GoBack(wb.Sheets.Count - 1)

        For isq As Integer = 0 To wb.Sheets.Count - 1
          GoBack(isq) = -1
        Next

      End If

      For i As Int32 = sta To ende Step ste

        If CBool(dgv.Rows(i).Cells(10).Value) Then

          Dim NewSheetName As String = GetTabName(i)

          ' HasWorkbookTabName returns a 1-based sheet position, 0 when the name is not found, and
          ' -1 when there is no workbook or no sheets. Only a positive value reuses a sheet.
          SheetIndex = HasWorkbookTabName(NewSheetName)
          If SheetIndex > 0 Then

            sh = wb.Sheets.Item(SheetIndex)
            sh.Name = NewSheetName

          Else

            sh = wb.Sheets.Add()

            Me.WriteHeaderText(sh)

            sh.Name = NewSheetName

            ReDim Preserve GoBack(wb.Sheets.Count - 1)
            GoBack(wb.Sheets.Count - 1) = -1

            SheetIndex = HasWorkbookTabName(NewSheetName)

          End If 'SheetIndex > 0 Then

          ' iname numbers the sheet names 1, 2, 3 in the order they first occur in this run. That
          ' number, minus one, is the GoBack slot for the name, independent of where Excel placed
          ' the sheet.
          If Not iname.ContainsKey(NewSheetName) Then
            iname.Add(NewSheetName, iname.Count + 1)
          End If

          SheetIndex = iname(NewSheetName)

          ' For example, a fresh sheet gets its first row in A2 (the lookup) and its next in A3.
          GoBack(SheetIndex - 1) += 1

          ' A counter that reaches 0 on its first use is replaced by the first empty row.
          ' GetLastExcelRow returns one past that row, which is why one is subtracted.
          If GoBack(SheetIndex - 1) = 0 Then

            GoBack(SheetIndex - 1) = GetLastExcelRow(sh) - 1

          End If

          Dim ax As String = "A" & GoBack(SheetIndex - 1).ToString(CI)

          If dgv.Rows(i).Cells(0).Value Is DBNull.Value Then

            sh.Range(ax).Value = "' "

          Else

            sh.Range(ax).Value = "'" & dgv.Rows(i).Cells(0).Value.ToString

          End If

          Try
            sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
          Catch ex As Exception

          End Try

          For j As Int32 = 0 To dgv.Columns.Count - 1

            If dgv.Columns(j).Visible = True Then

              If Not j = 10 Then

                k_new = j

                If j > 10 Then

                  k_new -= 1

                End If

                ax = (frmDataexport.GetCellString(k_new) & GoBack(SheetIndex - 1).ToString(CI)).Trim

                Call SetCell(ax, i, j)

                Try
                  sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                Catch ex As Exception

                End Try

                If j = 6 Then

                  Dim dezi As String = String.Empty

                  If Not dgv.Rows(i).Cells(9).ValueType Is Type.GetType(My.Resources.Resources.SysStr) Then
                    If Not dgv.Rows(i).Cells(9).ValueType Is Type.GetType(My.Resources.Resources.SysBool) Then

                      dezi = frmDataexport.GetDecimalFormat(dgv.Rows(i).Cells(9).Value)

                    End If
                  End If

                  If Not dezi = String.Empty Then
                    sh.Range(ax).NumberFormat = dezi
                  End If

                End If

              End If 'j <> 10

            End If 'dgv.Columns(j).Visible = True Then

          Next j

          Try
            sh.Range(ax).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
          Catch ex As Exception
            Call WriteError("Sub SaveEXCEL, part eee", ex)
          End Try

        End If 'CBool(dgv.Rows(i).Cells(10).Value) Then

        ' Unlike the no-sort copy, progress advances for skipped rows as well.
        If IstInverse = True Then

          MyParent.ToolStripProgressBar1.Value = dgv.Rows.Count - i

        Else

          MyParent.ToolStripProgressBar1.Value = i

        End If

        MyParent.StatusStrip1.Refresh()

      Next i

      EApp.Visible = True

      If wb.Worksheets.Count > 0 Then

        For ik As Integer = 1 To wb.Sheets.Count

          sh = wb.Worksheets.Item(ik)
          sh.Columns.AutoFit()

        Next

      End If

      Return True

    Catch ex As Exception

      Call WriteError("Function CopyGridToExcelSorted", ex)

    Finally

      GoBack = Nothing

      GoBack = Nothing
      k_new = Nothing

      iname.Clear()
      iname = Nothing

    End Try

    Return False

  End Function

  ''' <summary>
  ''' Writes one grid cell into the sheet cell Zelle, according to the cell's ValueType. A DBNull
  ''' string becomes a text blank, a DBNull Boolean clears the cell, and a DBNull number becomes 0.
  ''' Any other type is left untouched. It returns False after logging an error.
  ''' </summary>
  Private Function SetCell(ByVal Zelle As String,
                           ByVal Zeile As Integer,
                           ByVal j As Integer) As Boolean

    Try

      If dgv.Rows(Zeile).Cells(j).Value Is DBNull.Value Then

        Select Case dgv.Rows(Zeile).Cells(j).ValueType

          Case Is = Type.GetType(My.Resources.Resources.SysStr)

            sh.Range(Zelle).Value = "' "

          Case Is = Type.GetType(My.Resources.Resources.SysBool)

            sh.Range(Zelle).Value = Nothing

          Case Is = Type.GetType(My.Resources.Resources.SysInt32)

            sh.Range(Zelle).Value = 0

          Case Is = Type.GetType(My.Resources.Resources.SysSng)

            sh.Range(Zelle).Value = 0

          Case Is = Type.GetType(My.Resources.Resources.SysDbl)

            sh.Range(Zelle).Value = 0

          Case Else

        End Select

      Else

        Select Case dgv.Rows(Zeile).Cells(j).ValueType

          Case Is = Type.GetType(My.Resources.Resources.SysStr)

            ' The apostrophe prefix makes Excel keep the value as text rather than converting it.
            sh.Range(Zelle).Value = "'" & dgv.Rows(Zeile).Cells(j).Value.ToString

          Case Is = Type.GetType(My.Resources.Resources.SysBool)

            sh.Range(Zelle).Value = CBool(dgv.Rows(Zeile).Cells(j).Value)

          Case Is = Type.GetType(My.Resources.Resources.SysInt32)

            sh.Range(Zelle).Value = CInt(dgv.Rows(Zeile).Cells(j).Value)

          Case Is = Type.GetType(My.Resources.Resources.SysSng)

            sh.Range(Zelle).Value = CSng(dgv.Rows(Zeile).Cells(j).Value)

          Case Is = Type.GetType(My.Resources.Resources.SysDbl)

            sh.Range(Zelle).Value = CDbl(dgv.Rows(Zeile).Cells(j).Value)

          Case Else

        End Select

      End If

      Return True

    Catch ex As Exception

      Call WriteError("Function CopyGridToExcelSorted", ex)

    End Try

    Return False

  End Function

  ''' <summary>
  ''' Joins the values of the sort columns in the given row with "_" and replaces "N.N." with "NN".
  ''' The result is passed through the parent's CheckTabname and CorrectChars and then trimmed. It
  ''' uses the same rules as the sheet name that CopyGridToEXCEL gives the first row, so the first
  ''' row's name matches that sheet.
  ''' </summary>
  Private Function GetTabName(ByVal RowIndex As Integer) As String

    Dim ThisName As String = String.Empty

    For a As Int32 = 0 To 2

      If SortierSpalte(a) > -1 Then

        Dim ThisValue As String = dgv.Rows(RowIndex).Cells(SortierSpalte(a)).Value.ToString

        If ThisName = String.Empty Then

          ThisName = ThisValue

        Else

          ThisName = ThisName & "_" & ThisValue

        End If

      End If

    Next a

    ThisName = ThisName.Replace("N.N.", "NN")

    GetTabName = MyParent._lang.CorrectChars(MyParent.CheckTabname(ThisName)).Trim

  End Function

  ''' <summary>
  ''' Matches names after trimming both sides. The position returned is 1-based, so it can be used
  ''' directly with wb.Sheets.Item.
  ''' </summary>
  Private Function HasWorkbookTabName(ByVal myName As String) As Integer

    If wb Is Nothing Then Return -1

    If wb.Sheets.Count < 1 Then Return -1

    Dim iz As Integer
    Dim iws As Excel.Worksheet

    For iz = 1 To wb.Sheets.Count

      iws = wb.Sheets.Item(iz)


      If iws.Name.Trim = myName.Trim Then

        Return iz

      End If 'iws.Name.Trim = myName.Trim Then

    Next

    Return 0

  End Function

#End Region


End Class
