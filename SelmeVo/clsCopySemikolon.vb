' Exports a DataTable as semicolon-separated text and shows progress on the parent export form
' while it runs. The constructor switches the current thread to the en-US culture, so values are
' written as text in that format; CleanUp puts the saved culture back. Set_My_Parent must be set
' before Set_Export_Table is read, because reading that property runs the whole export and uses
' the parent's progress bar and file writer. The export result is True only when a target path was
' set and the write did not throw.
Imports System.Globalization.CultureInfo
Imports System.Threading.Thread
Imports System.Text

Friend Class clsCopySemikolon
    Implements IMN_Class

#Region "Interface members Fields"
    Private MyParent As frmDataexport
#End Region 'Interface members Fields

#Region "Properties"
    ''' <summary>
    ''' The thread and culture are captured in New so that CleanUp can restore the same thread's
    ''' culture after the export.
    ''' </summary>
    Private ThisThread As System.Threading.Thread
    Private OriginalCulture As System.Globalization.CultureInfo
    Private ExRow As DataRow
    Private ExTable As DataTable

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Property Save_To_File As String
    Friend Property Append_Text As Boolean
    Friend Property Inverse_Rows As Boolean

    ''' <param name="exdt">Name of the export table</param>
    ''' <returns>Whether function has worked correctly 
    ''' <para>TRUE = all worked fine
    ''' </para>
    ''' <para>FALSE= something went wrong
    ''' </para>
    ''' </returns>
    Friend ReadOnly Property Set_Export_Table(exdt As Data.DataTable) As Boolean
        Get
            ' Reading this property runs the export. An empty table returns False without touching
            ' the parent form or the target file.
            ExTable = exdt
            If ExTable.Rows.Count > 0 Then
                Return CopyToSemikolon()
            Else
                Return False
            End If
        End Get
    End Property

#Region "Interface member Properties"
    Friend Property Is_Disposed As Boolean
#End Region 'Interface member Properties

#End Region 'Properties

#Region "Destructor C#"
    ''' <summary>
    ''' CleanUp already sets Is_Disposed, so a second Dispose call finds the flag set and does
    ''' nothing.
    ''' </summary>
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
    ''' <summary>
    ''' Resets the wait cursor and restores the culture that New replaced, then drops all references
    ''' including the parent form.
    ''' </summary>
    Private Overloads Sub CleanUp() Implements IMN_ALL.CleanUp
        If (Me.Is_Disposed = True) Then
            Return
        Else
            Me.Is_Disposed = True
        End If
        System.Windows.Forms.Application.UseWaitCursor = False
        System.Windows.Forms.Application.DoEvents()
        ThisThread.CurrentCulture = OriginalCulture
        ExRow = Nothing
        ExTable = Nothing
        ThisThread = Nothing
        OriginalCulture = Nothing
        Me.Inverse_Rows = Nothing
        Me.Append_Text = Nothing
        Me.Save_To_File = String.Empty
        Me.Save_To_File = Nothing
        MyParent = Nothing
    End Sub
#End Region 'Clean up afert work

#Region "Write errors"
    ''' <summary>
    ''' Errors go to the parent form's error log. A failure while reporting, such as a parent that
    ''' is Nothing, is swallowed so it cannot hide the original exception.
    ''' </summary>
    Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        Try
            Dim Message As String = Nothing
            Message = My.Resources.Resources.Klasse + Me.GetType.Name + My.Resources.Resources.Komma + Caller & vbNewLine & e.ToString()
            Me.MyParent.WriteErrorM(Message, e)
        Catch ex As Exception
        End Try
    End Sub
#End Region 'Write errors

    Friend Sub New()
        'Class initialize, werte und objekte vordefinieren, 
        'debugging hilfen aktivieren usw 
        MyParent = Nothing
        ThisThread = Nothing
        OriginalCulture = Nothing
        ExRow = Nothing
        ExTable = Nothing
        Save_To_File = String.Empty
        Append_Text = Nothing
        Inverse_Rows = Nothing
        Is_Disposed = Nothing
        Try
            ' The original culture is stored before en-US is set. Without that, CleanUp would have
            ' nothing to restore.
            ThisThread = System.Threading.Thread.CurrentThread
            OriginalCulture = ThisThread.CurrentCulture
            Is_Disposed = False
            ThisThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Catch ex As Exception
            WriteError("Sub New", ex)
        End Try
    End Sub

#Region "Work routines"
    ''' <summary>
    ''' Builds the whole file in memory: a header line, then one line per row whose column 10 is
    ''' true, walked forward or backward. It then writes or appends the text in one call to the
    ''' parent's writer.
    ''' </summary>
    Private Function CopyToSemikolon() As Boolean
        Dim Rtc As Boolean = False
        Try
            System.Windows.Forms.Application.UseWaitCursor() = True
            MyParent.ToolStripProgressBar1.Minimum = 0
            MyParent.ToolStripProgressBar1.Maximum = ExTable.Rows.Count
            MyParent.ToolStripProgressBar1.Value = 0
            MyParent.ToolStripProgressBar1.Visible = True
            MyParent.StatusStrip1.Refresh()

            Dim sb As New StringBuilder(50000)
            Dim strZeile As String = String.Empty
            ' The header lists every column name except "deleted", trimmed, each followed by a
            ' semicolon. The data lines below skip the same column, so fields stay aligned with
            ' the header.
            For c As Integer = 0 To ExTable.Columns.Count - 1
                If Not (ExTable.Columns(c).ColumnName = "deleted") Then sb.Append(ExTable.Columns(c).ColumnName.ToString.Trim & ";")
            Next c
            ' Cuts the final semicolon off the whole buffer and ends the line. For example,
            ' columns A, deleted, B give "A;B;", which becomes "A;B" plus CRLF.
            strZeile = sb.ToString.Substring(0, sb.Length - 1) & vbCrLf
            sb.Remove(0, sb.ToString.Length)
            sb.Append(strZeile)

            Dim counter As Integer = 0
            ' With Inverse_Rows the loop runs from the last index down to 0 with step -1. For 5
            ' rows that is 4, 3, 2, 1, 0.
            Dim Stop_Ind As Integer = ExTable.Rows.Count - 1
            Dim Inverse As Integer = 1
            If Inverse_Rows = True Then
                counter = ExTable.Rows.Count - 1
                Stop_Ind = 0
                Inverse = -1
            End If

            For r As Integer = counter To Stop_Ind Step Inverse
                ExRow = ExTable.Rows(r)
                ' Only rows whose column 10 converts to True are written. Every row still advances
                ' the progress bar.
                If CBool(ExRow.Item(10)) Then
                    For e As Integer = 0 To ExRow.ItemArray.GetUpperBound(0)
                        If Not (ExTable.Columns(e).ColumnName = "deleted") Then
                            ' A DBNull field writes nothing but still gets its separator, so the
                            ' field count per line stays the same.
                            If Not (ExRow(e) Is DBNull.Value) Then
                                sb.Append(ExRow(e).ToString.Trim)
                            End If
                            sb.Append(";")
                        End If
                    Next e
                    ' Removes this row's trailing separator in the same way as the header. Values
                    ' "x" and "y" become "x;y" plus CRLF.
                    strZeile = sb.ToString.Substring(0, sb.Length - 1) & vbCrLf
                    sb.Remove(0, sb.ToString.Length)
                    sb.Append(strZeile)
                End If
                ' Once the bar reaches its maximum it wraps to 0 instead of throwing on a value
                ' above Maximum.
                If MyParent.ToolStripProgressBar1.Value < MyParent.ToolStripProgressBar1.Maximum Then
                    MyParent.ToolStripProgressBar1.Value += 1
                Else
                    MyParent.ToolStripProgressBar1.Value = 0
                End If
                MyParent.StatusStrip1.Refresh()
            Next r


            Try
                ' With no target path nothing is written and Rtc stays False.
                If Save_To_File <> String.Empty Then
                    ' Appending puts two blank line breaks before the new block, header included,
                    ' so it is set apart from the existing content.
                    If Append_Text = True AndAlso IO.File.Exists(Save_To_File) = True Then
                        MyParent._Writer.SaveText(vbCrLf & vbCrLf & sb.ToString(), Save_To_File, System.IO.FileMode.Append, System.Text.Encoding.GetEncoding(My.Resources.Resources.EncWindows1252))
                    Else
                        ' An existing file is first copied to a ".old" backup and deleted, so the
                        ' Create write starts from an empty file.
                        If IO.File.Exists(Save_To_File) = True Then
                            MoveFile()
                        End If
                        MyParent._Writer.SaveText(sb.ToString(), Save_To_File, System.IO.FileMode.Create, System.Text.Encoding.GetEncoding(My.Resources.Resources.EncWindows1252))
                    End If
                    Rtc = True
                End If
            Catch ex As Exception
                WriteError("Sub CopyToSemikolon, Exception 1", ex)
            End Try

            System.Windows.Forms.Application.UseWaitCursor() = False
            MyParent.ToolStripProgressBar1.Visible = False
            ' On success the cursor and progress bar are reset here. The code after the outer Try
            ' only runs when an exception was caught.
            Return Rtc
        Catch ex As Exception
            WriteError("Sub CopyToSemikolon, Exception 2", ex)
            MyParent.ToolStripProgressBar1.Visible = False
            System.Windows.Forms.Application.UseWaitCursor() = False
        End Try
        System.Windows.Forms.Application.UseWaitCursor() = False
        MyParent.ToolStripProgressBar1.Visible = False
        MyParent.StatusStrip1.Refresh()
        Return Rtc
    End Function

    ''' <summary>
    ''' Copies the target to the same name plus ".old", overwriting any earlier backup, then deletes
    ''' the target. Errors are logged, not thrown, so the write that follows still runs.
    ''' </summary>
    Private Sub MoveFile()
        Try
            Dim Schiebemich As String = Save_To_File & ".old"
            ' An existing "data.csv.old" is replaced by the copy before "data.csv" is
            ' deleted.
            IO.File.Copy(Save_To_File, Schiebemich, True)
            IO.File.Delete(Save_To_File)
        Catch ex As Exception
            WriteError("Sub MoveFile, Speicherort = " & Save_To_File, ex)
        End Try
    End Sub
#End Region

End Class
