''' <summary>
''' Senden an LIMS: die markierten Zeilen (send) gehen einzeln über clsSendToLIMS an das Ziel, das im
''' LIMS-Fenster (frmLIMS) eingestellt ist: Datei, serielle Schnittstelle oder TCP/IP. Sind Zusatzfelder
''' eingestellt, fragt frmAddFenster ihre Werte für jede Zeile ab. Ein clsSendToLIMS dient dem Fenster,
''' solange es offen ist (sein Dateizähler, seine TCP-Verbindung); andere Einstellungen der Schnittstelle oder
''' Verbindung geben ein neues.
''' </summary>
Partial Friend Class frmOnline

    Friend WithEvents btnLIMS As New ToolStripButton With {.Name = "btnLIMS", .DisplayStyle = ToolStripItemDisplayStyle.Text}
    Private LIMSSender As clsSendToLIMS = Nothing
    Private LIMSVerbindung As String = String.Empty

    Private Sub frmOnline_LIMS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            pnlExport.Items.Add(btnLIMS)
            btnLIMS.Text = MyParent._lang.GetLangVal(My.Resources.General, "SendToLIS")
        Catch ex As Exception
            WriteError("Sub frmOnline_LIMS_Load", ex)
        End Try
    End Sub

    Private Sub btnLIMS_Click(sender As Object, e As EventArgs) Handles btnLIMS.Click
        Try
            If MyParent._LIMS.Type = 0 Then Return
            If LIMSSender IsNot Nothing AndAlso LIMSVerbindung <> GetLIMSVerbindung() Then
                LIMSSender.Dispose()
                LIMSSender = Nothing
            End If
            If LIMSSender Is Nothing Then
                LIMSVerbindung = GetLIMSVerbindung()
                LIMSSender = New clsSendToLIMS With {.Set_My_Parent = MyParent}
            End If
            Dim Zeilen As DataTable = Get_Marked_Rows()
            For Each dr As DataRow In Zeilen.Rows
                If MyParent._LIMS.AdditionalFields > 0 Then
                    Using Abfrage As New frmAddFenster With {.Set_My_Parent = MyParent}
                        Abfrage.ShowDialog()
                    End Using
                    LIMSSender.Get_Additional_Fields = MyParent.Get_LIMS_Fields
                End If
                LIMSSender.Get_Data_Set = GetLIMSRecord(dr)
                LIMSSender.SendData()
            Next
            MyParent._Writer.Save_Message = "   - " & Zeilen.Rows.Count.ToString(CI) & " online rows sent to LIMS, type = " & MyParent._LIMS.Type.ToString(CI)
        Catch ex As Exception
            WriteError("Sub btnLIMS_Click", ex)
        End Try
    End Sub

    ''' <summary>Die Einstellungen, mit denen clsSendToLIMS.Set_My_Parent die Schnittstelle einrichtet oder die Verbindung aufbaut.</summary>
    Private Function GetLIMSVerbindung() As String
        With MyParent._LIMS
            Return String.Join("|", .Type, .COMPort, .Baud, .DBits, .SBits, .Parity, .HandShake, .EnableDTR, .EnableRTS, .Server, .TCP_Port)
        End With
    End Function

    Private Sub frmOnline_LIMS_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If LIMSSender IsNot Nothing Then LIMSSender.Dispose()
        LIMSSender = Nothing
    End Sub

    ''' <summary>
    ''' Die 13 Felder, die clsSendToLIMS.SendData erwartet (STID, STName, STSampleID, STValue, STQuality,
    ''' STUnit, STLot, STDate, STTime, STPOLot, STPODate, STPOID, STReagentID), aus einer Zeile des Rasters:
    ''' Nummer, Name, Ort, Wert (mit den Digits der Zeile), STAT, Einheit, Datum, Zeit. Was das Raster
    ''' nicht hat, bleibt leer.
    ''' </summary>
    Private Function GetLIMSRecord(ByVal dr As DataRow) As String()
        Dim Feld() As String = Enumerable.Repeat(String.Empty, 13).ToArray
        Feld(0) = Convert.ToString(dr(0), CI)
        Feld(1) = Convert.ToString(dr(1), CI)
        Feld(2) = Convert.ToString(dr(2), CI)
        If dr(6) IsNot DBNull.Value Then
            Feld(3) = If(dr(9) Is DBNull.Value, CDbl(dr(6)).ToString(CI), CDbl(dr(6)).ToString(frmDataexport.GetDecimalFormat(dr(9)), CI))
        End If
        Feld(4) = Convert.ToString(dr(14), CI)
        Feld(5) = Convert.ToString(dr(7), CI)
        Feld(7) = Convert.ToString(dr(3), CI)
        Feld(8) = Convert.ToString(dr(4), CI)
        Return Feld
    End Function

End Class
