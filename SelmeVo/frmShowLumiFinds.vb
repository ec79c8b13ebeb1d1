''' <summary>
''' Shows stored measurement runs from a DataTable in a grid and lets the user pick one. The caller
''' must set the parent form before showing, because loading, column headers and error logging all
''' go through it, and then assign the table. On OK, the chosen row's grid index and its FirstRow,
''' LastRow and IsATP cells are copied into the public properties, and the result becomes OK. The
''' quit button gives Cancel, and CleanUp disposes the table through the parent and resets the
''' properties to zero.
''' </summary>
Friend Class frmShowLumiFinds
    Implements IMN_Form
    Private MyParent As frmDataexport = Nothing
    Private dt As DataTable = Nothing
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' -99 means nothing has been picked yet, while CleanUp resets these values to 0 instead.
    ''' </summary>
    Friend Property Row_Index As Integer = -99
    Friend Property End_Row As Integer = -99
    Friend Property Is_ATP As Boolean = False
    Friend Property Start_Row As Integer = -99

    Friend WriteOnly Property Get_Data_Table As DataTable
        Set(value As DataTable)
            dt = value
            ' A table with no rows is never bound, so the grid stays empty and OK reports that no
            ' rows are selected.
            If dt IsNot Nothing AndAlso dt.Rows.Count >= 1 Then
                Grid1.DataSource = dt
                SetGrid()
            End If
        End Set
    End Property

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Me.IsDisposed Then Exit Sub
        frmDataexport.DisposeObject(dt)
        Row_Index = 0
        End_Row = 0
        Is_ATP = False
        Start_Row = 0
    End Sub

    Private Sub WriteError(caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' Any exception here is swallowed, so reporting an error can never throw, even when
        ' MyParent is Nothing.
        Try
            Dim myerror As String = My.Resources.Form & Me.GetType.Name & My.Resources.Komma & caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(myerror, e)
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub frmShowLumiFinds_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.MyName & " - Lumi-10 Memory Results"
        ' MyParent must already be set, or Load throws a NullReferenceException.
        Label1.Text = MyParent._lang.GetLangVal("frmLumi", "ExperimentWaehlen")
    End Sub

    Private Sub cmdBeenden_Click(sender As Object, e As EventArgs) Handles cmdBeenden.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            ' This branch covers a selected cell instead of a whole row and takes the row of the
            ' first selected cell. The next If handles exactly one selected row, so at most one of
            ' the two branches runs.
            If Grid1.SelectedRows.Count < 1 OrElse Grid1.SelectedRows.Count > 1 Then
                If Grid1.SelectedCells.Count < 1 Then
                    MyParent.My_Error(MyParent._lang.GetLangVal("frmLumi", "NoRowsSelected"))
                    Exit Sub
                End If
                Row_Index = Grid1.SelectedCells(0).RowIndex
                ' CInt or CBool throw on DBNull or bad values. The exception is caught and logged,
                ' the dialog stays open, and the properties may be only partly updated.
                End_Row = CInt(Grid1.Rows(Row_Index).Cells("LastRow").Value)
                Start_Row = CInt(Grid1.Rows(Row_Index).Cells("FirstRow").Value)
                Is_ATP = CBool(Grid1.Rows(Row_Index).Cells("IsATP").Value)
                ' For a form shown with ShowDialog, setting DialogResult ends the dialog without
                ' calling Close.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            If Grid1.SelectedRows.Count = 1 Then
                Row_Index = Grid1.SelectedRows(0).Index
                End_Row = CInt(Grid1.SelectedRows(0).Cells("LastRow").Value)
                Start_Row = CInt(Grid1.SelectedRows(0).Cells("FirstRow").Value)
                Is_ATP = CBool(Grid1.SelectedRows(0).Cells("IsATP").Value)
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            WriteError("Sub cmdOK_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Showing the form binds the table anew and makes new columns, so the settings are made again.
    ''' </summary>
    Private Sub Grid1_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles Grid1.DataBindingComplete
        ' SetGrid also runs from Get_Data_Table, so its settings are applied more than once and
        ' must stay repeatable.
        SetGrid()
    End Sub

    Private Sub SetGrid()
        Try
            Grid1.AllowDrop = False
            Grid1.AllowUserToAddRows = False
            Grid1.AllowUserToDeleteRows = False
            Grid1.MultiSelect = False
            ' The grid needs at least eight columns. With fewer, the indexer throws, the error is
            ' logged, and none of the later settings are applied.
            Grid1.Columns(5).Visible = False
            Grid1.Columns(6).Visible = False
            Grid1.Columns(7).Visible = False
            Grid1.Columns(0).Width = 120
            Grid1.Columns(1).Width = 120
            Grid1.Columns(2).Width = 120
            Grid1.Columns(3).Width = 120
            Grid1.Columns(4).Width = 120
            Grid1.Columns(0).ReadOnly = True
            Grid1.Columns(1).ReadOnly = True
            Grid1.Columns(2).ReadOnly = True
            Grid1.Columns(3).ReadOnly = True
            Grid1.Columns(4).ReadOnly = True
            ' Header texts come from the parent's language lookup, with the section name taken
            ' from the resources.
            Grid1.Columns(0).HeaderText = MyParent._lang.GetLangVal(My.Resources.General, "Datum")
            Grid1.Columns(1).HeaderText = MyParent._lang.GetLangVal(My.Resources.Photometer, "Zeit")
            Grid1.Columns(2).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Assay")
            Grid1.Columns(3).HeaderText = MyParent._lang.GetLangVal(My.Resources.Photometer, "Ort")
            Grid1.Columns(4).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmLumi, "Ergebnis")
        Catch ex As Exception
            WriteError("Sub SetGrid", ex)
        End Try
    End Sub

End Class
