''' <summary>
''' Shows the parent form's sample-place table in a grid where only the third column can be edited,
''' and hands the table back to the parent when OK is clicked. Set_My_Parent must be called before
''' the form loads, because loading, localized texts, error reporting and OK all go through the
''' parent. Loading fixes the window size, binds the table, sets localized column headers and
''' enables the parent's copy and save menus. The delete button blanks the third-column value of the
''' selected row or cell.
''' </summary>
Friend Class frmProbenorte
    Implements IMN_Form

    Private MyParent As frmDataexport = Nothing
    Private dt As DataTable = Nothing

    ''' <summary>IMN_Form: Eigenschaft  (analog für alle Formulare)</summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport     'Für den Zugriff auf alle Menüs.
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    ''' <summary>IMN_All: Speicherbereinigung ! im Hauptmenü gemeinsames Löschen der Objekte über Liste ! </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp

        ' An already disposed form returns at once, so the table and parent reference are released
        ' only while the form still exists.
        If Me.IsDisposed = True Then Exit Sub
        frmDataexport.DisposeObject(dt)
        MyParent = Nothing
    End Sub

    ''' <summary>IMN_All: Fehlerroutine, gemeinsame Fehlersammlung in der Start Datei</summary>
    Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        Try
            Dim str As String = My.Resources.Form & Me.GetType.Name & My.Resources.Komma _
            & Caller & vbNewLine & e.ToString
            ' The form name and caller are put in front of the exception text before it goes to
            ' the parent. Any failure while reporting, including an unset parent, is swallowed.
            MyParent.WriteErrorM(str, e)
        Catch ex As Exception
            'Fehler können auftreten, wenn Excel nicht vorhanden ist.
        End Try
    End Sub

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmProbenorte_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Width = 540             'Festlegung aufgrund des Inhaltes
        Me.Height = 370
        Try
            ' Outside Vista the height grows by 12, for example 370 becomes 382, before the size
            ' is frozen below.
            If MyParent.Runs_On_Vista = False Then
                Me.Height = Me.Height + 12

            End If
            Me._SetText()
            dt = MyParent.Get_Sample_Place_Table
            Grid1.DataSource = dt
            ' This expects at least three columns. With fewer, an exception jumps to the handler,
            ' so the menus below stay disabled.
            Grid1.Columns(1).Width = 100
            Grid1.Columns(2).Width = 220
            Grid1.Columns(0).ReadOnly = True
            Grid1.Columns(1).ReadOnly = True
            Grid1.Columns(0).Visible = False
            Grid1.Columns(2).ReadOnly = False
            Grid1.Columns(0).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmProbenorte, "TableColumn_1")
            Grid1.Columns(1).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmProbenorte, "TableColumn_2")
            Grid1.Columns(2).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmProbenorte, "TableColumn_3")
            Grid1.AllowUserToAddRows = False
            Grid1.AllowUserToDeleteRows = False
            Grid1.AllowUserToOrderColumns = False

            'Datenübernahme ist OK, --> also Menüs freigeben
            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True
            ' Equal minimum and maximum sizes stop resizing. They are set after the height
            ' adjustment so that adjustment is kept.
            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size
        Catch ex As Exception
            WriteError("Sub frmProbenorte_Load", ex)
        End Try

    End Sub


    ''' <summary>Formularsprachabhängiger Text und Labels</summary>
    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "mnProbeorte")
            ToolTip1.SetToolTip(cmdAbbrechen, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))
            ToolTip1.SetToolTip(cmdLöschen, MyParent._lang.GetLangVal(My.Resources.frmDataexport, "cmdLoeschen"))
            ToolTip1.SetToolTip(cmdOK, MyParent._lang.GetLangVal(My.Resources.frmEinstellungen, "ToolTip cmdOK"))
            'Labels
            GroupBox1.Text = String.Empty
        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Übernahme der veränderten Probenorte
        MyParent.Get_Sample_Place_Table = dt
        Me.Close()
    End Sub

    Private Sub cmdLöschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        Try
            ' A single selected full row gets its third-column value blanked.
            If Grid1.SelectedRows.Count = 1 Then
                Grid1.SelectedRows(0).Cells(2).Value = String.Empty
            End If
            ' A single selected cell is blanked only if it is in the editable third column.
            If Grid1.SelectedCells.Count = 1 Then
                If Grid1.SelectedCells(0).ColumnIndex = 2 Then
                    Grid1.SelectedCells(0).Value = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteError("Sub cmdLöschen_Click", ex)
        End Try

    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        ' Closes without handing the table back to the parent.
        Me.Close()
    End Sub

End Class
