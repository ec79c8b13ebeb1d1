' Shows the parent's GUID table in a read-only, fixed-size grid and lets the user find a row by
' typing a GUID. The parent form must be handed in through Set_My_Parent before the form loads,
' because loading, text setup, grid setup and error reporting all read it. Loading sizes the form,
' sets its title, enables two of the parent's menu items, then binds and configures the grid. If
' the parent has no GUID table yet, it is created and opened first. The OK button then searches
' that same table and selects the matching grid row.
Imports System.Windows.Forms

Friend Class frmGUID
    Implements IMN_Form
    Dim MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' A disposed form is skipped, so the parent reference is only cleared while the form is
        ' still alive.
        If Me.IsDisposed Then Exit Sub

        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' Any failure while passing the error to the parent is swallowed, so reporting never
        ' throws back into the handler that called it.
        Try
            Dim My_Message As String = My.Resources.Form & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(My_Message, e)
        Catch fe As Exception
        End Try
    End Sub

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmGUID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The height gets 12 extra pixels when the parent reports it is not running on Vista,
            ' for example 400 becomes 412.
            Me.Width = 880
            Me.Height = 400

            If MyParent.Runs_On_Vista = False Then
                Me.Height += 12
            End If


            _SetText()

            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True

            PrepareDatagrid()

            ' Setting the minimum and maximum to the current size after the grid is prepared locks
            ' the form at that size.
            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size

        Catch ex As Exception
            WriteError("Sub frmGUID_Load", ex)
        End Try
    End Sub


    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal("frmGUID", "Me.Text")

        Catch ex As Exception
            Dim My_Message As String = "frmFarbe, Sub Set_Text" & vbNewLine
            My_Message &= ex.ToString
            MyParent._Writer.Save_Error(My_Message)
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub

    Private Sub PrepareDatagrid()
        Try
            ' The parent creates and opens the GUID file first, so the grid is not bound to
            ' Nothing.
            If MyParent.dt_GUID Is Nothing Then
                MyParent._Writer.Save_Message = " - no GUID database detected"
                MyParent.My_Information(" - no GUID database detected")
                MyParent.MakeGUIDFile()
                MyParent.OpenGUIDDB()
            End If

            DataGrid2.DataSource = MyParent.dt_GUID

            DataGrid2.AllowUserToAddRows = False 'Neue Zeilen hinzufügen verboten
            DataGrid2.AllowUserToDeleteRows = False 'Etriges löschen verboten
            DataGrid2.ReadOnly = True 'Editieren verboten
            DataGrid2.MultiSelect = False 'Mehrfachauswahl verboten
            DataGrid2.AllowUserToOrderColumns = False
            DataGrid2.AllowUserToResizeColumns = False

            ' Widths and headers address columns by position, so the table needs at least seven
            ' columns in this order. Column 6 holds the GUID that cmdOK matches against.
            DataGrid2.Columns(0).Width = 60
            DataGrid2.Columns(1).Width = 100
            DataGrid2.Columns(2).Width = 100
            DataGrid2.Columns(3).Width = 80
            DataGrid2.Columns(4).Width = 70
            DataGrid2.Columns(5).Width = 100
            DataGrid2.Columns(6).Width = 280


            ' Column 0 can be sorted by clicking its header, so grid order may differ from table
            ' order.
            DataGrid2.Columns(0).SortMode = DataGridViewColumnSortMode.Automatic

            DataGrid2.Columns(0).HeaderText = MyParent._lang.GetLangVal(My.Resources.Photometer, "Zähler")
            DataGrid2.Columns(1).HeaderText = MyParent._lang.GetLangVal(My.Resources.General, "Probe")
            DataGrid2.Columns(2).HeaderText = MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Column2")
            DataGrid2.Columns(3).HeaderText = MyParent._lang.GetLangVal(My.Resources.General, "Datum")
            DataGrid2.Columns(4).HeaderText = MyParent._lang.GetLangVal(My.Resources.Photometer, "Zeit")
            DataGrid2.Columns(5).HeaderText = MyParent._lang.GetLangVal(My.Resources.General, "Anwender")
            DataGrid2.Columns(6).HeaderText = "GUID"


            DataGrid2.Refresh()
        Catch ex As Exception
            WriteError("Sub PrepareDatagrid", ex)
        End Try
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If txtGUID.Text = String.Empty Then
                Beep()
                Exit Sub
            End If

            Dim NewRow As DataRow
            Dim Found As Boolean = False

            ' The table is scanned in order, and the first row whose column 6 text equals the
            ' input exactly (case-sensitive) wins.
            For lc1 As Integer = 0 To MyParent.dt_GUID.Rows.Count - 1
                NewRow = MyParent.dt_GUID.Rows(lc1)
                If txtGUID.Text = NewRow.Item(6).ToString Then
                    ' The grid row is found by comparing its bound DataRow by reference, not by
                    ' index, so the right row is selected even after the grid has been sorted.
                    For Each GridRow As DataGridViewRow In DataGrid2.Rows
                        Dim RowView As DataRowView = TryCast(GridRow.DataBoundItem, DataRowView)
                        If RowView IsNot Nothing AndAlso RowView.Row Is NewRow Then
                            GridRow.Selected = True
                            Exit For
                        End If
                    Next
                    Found = True
                    Exit For
                End If
            Next

            ' Both empty input and a GUID that is not found only produce a beep, with no message.
            If Found = False Then
                Beep()
                Exit Sub
            End If


        Catch ex As Exception
            WriteError("Sub cmdOK_Click", ex)
        End Try
    End Sub

End Class
