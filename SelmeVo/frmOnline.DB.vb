''' <summary>
''' Export der markierten Zeilen in die Datenbank der Datenbank-Einstellungen (frmDatabaseSettings)
''' über clsDB, mit dem Anbieter, den Connection_Type nennt (0 SQL-Server, 1 OLE DB, 3 ODBC). Der
''' Knopf btnDB in pnlExport exportiert nur bei eingeschaltetem Save_To_DB.
''' </summary>
Partial Friend Class frmOnline

    Friend WithEvents btnDB As New ToolStripButton With {.Name = "btnDB"}

    ''' <summary>
    ''' clsDB nimmt Zeilen mit 21 Spalten in der Reihenfolge der internen Namen der Datenbank-Einstellungen
    ''' (test_number ... absorption). Je Spalte die Rasterspalte: -1 = hat das Raster nicht (bleibt leer),
    ''' -2 = Seriennummer des Photometers.
    ''' </summary>
    Private ReadOnly DBSpalten() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 8, 17, 11, -2, 9, 10, -1, -1, -1, -1, -1, -1, 15}

    Private Sub frmOnline_Load_DB(sender As Object, e As EventArgs) Handles MyBase.Load
        pnlExport.Items.Add(btnDB)
    End Sub

    Private Sub btnDB_Click(sender As Object, e As EventArgs) Handles btnDB.Click
        Try
            Dim Markiert As DataTable = Get_Marked_Rows()
            If Not MyParent.Save_To_DB OrElse Markiert.Rows.Count = 0 Then
                ExportEnde(False, String.Empty)
                Return
            End If
            Dim Zeilen As New DataTable With {.Locale = CI}
            For i As Integer = 0 To DBSpalten.GetUpperBound(0)
                Zeilen.Columns.Add("c" & i.ToString(CI))
            Next
            For Each dr As DataRow In Markiert.Rows
                Dim Neu As DataRow = Zeilen.NewRow()
                For i As Integer = 0 To DBSpalten.GetUpperBound(0)
                    If DBSpalten(i) = -2 Then
                        Neu(i) = MyParent._Photometer.Seriennummer
                    ElseIf DBSpalten(i) > -1 Then
                        Neu(i) = dr(DBSpalten(i))
                    End If
                Next
                Zeilen.Rows.Add(Neu)
            Next
            Dim Antwort As String = String.Empty
            Using DB As New clsDB With {.Set_My_Parent = MyParent}
                Select Case MyParent.Connection_Type
                    Case 0 : Antwort = DB.Save_SQL_Server_Row(Zeilen)
                    Case 1 : Antwort = DB.Save_OLE_Row(Zeilen)
                    Case 3 : Antwort = DB.Save_ODBC_Row(Zeilen)
                End Select
            End Using
            ' clsDB antwortet mit einem Text; leer, wenn es selbst scheiterte (dann steht es im Fehlerprotokoll).
            If Antwort.StartsWith("Data table saved", StringComparison.Ordinal) Then
                ExportEnde(True, MyParent.DataBase_Name & "." & MyParent.Table_Name)
                MyParent.My_Information(Antwort)
            ElseIf Antwort = String.Empty Then
                ExportEnde(False, String.Empty)
            Else
                MyParent.My_Error(Antwort)
            End If
        Catch ex As Exception
            WriteError("Sub btnDB_Click", ex)
        End Try
    End Sub

End Class
