' Copies the marked rows of a DataGridView into an in-memory DataSet and saves it as one XML file
' in a chosen encoding. Each row goes into a table whose name is built from the values of up to
' three sort columns. Each table is created on first use as an empty clone of a reference table
' definition. Before CopyGridToXML is called, the parent form, the reference definition and the
' grid with its sort columns and direction must all be set. The export also relies on the parent
' form's GetFirstTrue, CheckTabname and writer helpers.
Imports System.Threading.Thread
Imports System.Globalization.CultureInfo
Friend Class clsCopyXML
    Implements IMN_Class

#Region "Interface members Fields"
    Private MyParent As frmDataexport
#End Region 'Interface members Fields

#Region "Properties"
    ''' <summary>
    ''' Invariant culture is used as the DataSet locale, so the data is not tied to the user's
    ''' regional settings.
    ''' </summary>
    Private ReadOnly CI As System.Globalization.CultureInfo
    Private ds As System.Data.DataSet
    Private refdt As System.Data.DataTable
    Private dt As System.Data.DataTable
    Private dr As System.Data.DataRow
    Private dgv As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Three grid column indices that are joined into the table name. A value of -1 means the slot
    ''' is not used.
    ''' </summary>
    Private SortierSpalte() As Integer
    Private IstInverse As Boolean
    Private strEncoding As String

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property
#Region "Interface member Properties"
    Friend Property Is_Disposed As Boolean
#End Region 'Interface member Properties

    ''' <summary>
    ''' Setting the grid also stores the sort columns and the row direction. This single assignment
    ''' configures the whole row walk.
    ''' </summary>
    Friend WriteOnly Property Get_Online_Data_Grid(SortColumns() As Integer, IsInverse As Boolean) As System.Windows.Forms.DataGridView
        Set(value As System.Windows.Forms.DataGridView)
            IstInverse = IsInverse
            SortierSpalte = SortColumns
            dgv = value
        End Set
    End Property
    ''' <summary>
    ''' Only the structure of this table is used. GetTable clones it for every new table name.
    ''' </summary>
    Friend WriteOnly Property Get_Ref_Table_Definition As DataTable
        Set(value As DataTable)
            refdt = value
        End Set
    End Property

#End Region 'Properties

#Region "Destructor C#"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If (Not Me.Is_Disposed) Then
            If (disposing) Then
                Me.CleanUp()
                ' Alle Variablen, Objekt, Forms aus dem Speicher loeschen
                Me.Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region 'Destructor C#

#Region "Clean up afert work"
    Private Overloads Sub CleanUp() Implements IMN_ALL.CleanUp
        If (Me.Is_Disposed = True) Then
            Return
        Else
            Me.Is_Disposed = True
        End If

        If (dr Is Nothing) Then
        Else
            dr = Nothing
        End If
        dt = Nothing
        refdt = Nothing
        ds = Nothing
        strEncoding = String.Empty
        strEncoding = Nothing
        SortierSpalte = Nothing
        SortierSpalte = Nothing
        MyParent = Nothing
    End Sub
#End Region 'Clean up afert work

#Region "Write errors"
    Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        Try
            Dim Message As String = Nothing
            Message = My.Resources.Resources.Klasse + Me.GetType.Name + My.Resources.Resources.Komma + Caller & vbNewLine & e.ToString()
            Me.MyParent.WriteErrorM(Message, e)
        Catch ex As Exception
        End Try
    End Sub
#End Region 'Write errors

    ''' <summary>
    ''' An encoding name shorter than four characters after trimming falls back to the default
    ''' encoding resource.
    ''' </summary>
    Friend Sub New(myEncoding As String)
        'Class initialize, werte und objekte vordefinieren, 
        'debugging hilfen aktivieren usw 
        MyParent = Nothing
        CI = System.Globalization.CultureInfo.InvariantCulture
        ds = Nothing
        refdt = Nothing
        dt = Nothing
        dr = Nothing
        dgv = Nothing
        strEncoding = My.Resources.Resources.EncWindows1252
        Is_Disposed = False
        strEncoding = myEncoding
        If strEncoding.Trim.Length < 4 Then
            strEncoding = My.Resources.Resources.EncWindows1252
        End If
        ds = New System.Data.DataSet With {.Locale = CI}
        ds.Locale = CI
        Is_Disposed = False
    End Sub

    ''' <summary>
    ''' Returns False early, before the wait cursor is set, when GetFirstTrue reports -99.
    ''' </summary>
    Friend Function CopyGridToXML(Pfad As String) As Boolean
        Dim rtc As Boolean = False
        Try
            Dim LastSpaltenAnzahl As Integer = MyParent.GetFirstTrue(IstInverse, dgv)
            If LastSpaltenAnzahl = -99 Then
                Return False
            End If
            System.Windows.Forms.Application.UseWaitCursor = True

            Dim Inverse As Integer = 0
            Dim row As Integer = 0
            Dim aRow As Integer = 0

            MyParent.ToolStripProgressBar1.Minimum = 0
            MyParent.ToolStripProgressBar1.Maximum = dgv.Rows.Count
            MyParent.ToolStripProgressBar1.Value = 0
            MyParent.ToolStripProgressBar1.Visible = True
            MyParent.StatusStrip1.Refresh()

            ' With IstInverse the rows run from the last index down to 0. Otherwise they run from
            ' 0 up to the last index.
            If IstInverse = True Then
                Inverse = -1
                row = dgv.Rows.Count - 1
                aRow = 0
            Else
                Inverse = 1
                row = 0
                aRow = dgv.Rows.Count - 1
            End If

            ' The timestamp name is built once before the loop, so every row without sort columns
            ' lands in the same table.
            Dim Zeitname As String = "A_" & Format(Date.Now, My.Resources.Resources.DF)
            For r As Integer = row To aRow Step Inverse
                Dim Tabellenname As String = String.Empty
                For s As Integer = 0 To 2
                    ' Non-negative sort indices are joined with underscores. For example, indices
                    ' {2, -1, 5} with cell values "A" and "B" give "A_B".
                    If SortierSpalte(s) > -1 Then
                        If Tabellenname = String.Empty Then
                            Tabellenname = dgv.Rows(r).Cells(SortierSpalte(s)).Value.ToString()
                        Else
                            Tabellenname &= "_" & dgv.Rows(r).Cells(SortierSpalte(s)).Value.ToString()
                        End If
                    End If
                Next s
                If Tabellenname = String.Empty Then
                    ' Without sort columns, the name comes from the time the export started. It is
                    ' built once, so all such rows go to the same table.
                    Tabellenname = Zeitname
                End If
                ' The parent form normalises the raw name before it is used as a DataSet table
                ' name.
                Tabellenname = MyParent.CheckTabname(Tabellenname)

                ' Only rows whose cell 10 is true are copied. Every row still moves the progress
                ' bar.
                If CBool(dgv.Rows(r).Cells(10).Value) Then
                    dt = Me.GetTable(Tabellenname)
                    dr = dt.NewRow()
                    ' Cells are copied by position, so the grid's column order must match the
                    ' reference table's column order. DBNull cells leave the new row's default
                    ' value in place.
                    For c As Integer = 0 To dt.Columns.Count - 1
                        If dgv.Columns(c).Visible = True Then
                        End If
                        If Not (dgv.Rows(r).Cells(c).Value Is DBNull.Value) Then
                            dr(c) = dgv.Rows(r).Cells(c).Value
                        End If
                    Next c
                    dt.Rows.Add(dr)
                End If

                ' The bar wraps to 0 at its maximum instead of exceeding it.
                If MyParent.ToolStripProgressBar1.Value < MyParent.ToolStripProgressBar1.Maximum Then
                    MyParent.ToolStripProgressBar1.Value += 1
                Else
                    MyParent.ToolStripProgressBar1.Value = 0
                End If
                MyParent.StatusStrip1.Refresh()
            Next r

            Dim moEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(strEncoding)
            ' The DataSet is saved first, then the encoding declaration is added to the same file.
            ' The second call needs the file the first one wrote.
            MyParent._Writer.DS_Save_XML(Pfad, ds, moEncoding)
            MyParent._Writer.XML_Insert_Encoding(Pfad, moEncoding)
            System.Windows.Forms.Application.UseWaitCursor() = False
            rtc = True
        Catch ex As Exception
            WriteError("Function CopyGridToXML, Pfad = " & Pfad, ex)
            System.Windows.Forms.Application.UseWaitCursor() = False
            MyParent.ToolStripProgressBar1.Visible = False
        End Try
        MyParent.StatusStrip1.Refresh()
        Return rtc
    End Function

    ''' <summary>
    ''' Creates an empty clone of the reference table under this name only if the DataSet lacks it,
    ''' then returns the table stored in the DataSet. Later rows with the same name therefore reuse
    ''' one table.
    ''' </summary>
    Private Function GetTable(TabName As String) As System.Data.DataTable
        Try
            If Not (ds.Tables.Contains(TabName)) Then
                dt = refdt.Clone()
                dt.TableName = TabName
                ds.Tables.Add(dt)
            End If
        Catch ex As Exception
            WriteError("Function GetTable, TabName = " & TabName, ex)
        End Try
        Return ds.Tables(TabName)
    End Function

End Class
