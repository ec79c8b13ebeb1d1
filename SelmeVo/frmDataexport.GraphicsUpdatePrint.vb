Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Text
Imports System.IO

Partial Friend Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

#Region "interface IMN_ParentForm implementation"

#End Region

#Region "picture click events"
    ''' <summary>
    ''' Handles the Click event of the mnSaveGraphic control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub mnSaveGraphic_Click(sender As Object, e As EventArgs) _
        Handles mnSaveGraphic.Click
        ' Nothing when neither graphics window is open or shows an image. The bitmap is not
        ' disposed here because GetGraphic returns the image that is still displayed.
        Dim bmp As Bitmap = GetGraphic()
        If bmp Is Nothing Then Exit Sub
        SaveBitmap(bmp)
    End Sub

    ''' <summary>
    ''' The graphic of the open calibration window, else of the open BioTox window; Nothing if none.
    ''' </summary>
    Private Function GetGraphic() As Bitmap
        Dim bmp As Bitmap = Nothing
        ' A CheckOpenWindow result above -99 is taken to mean the window is open. The statistics
        ' window wins, and the second window is only consulted while no bitmap has been found.
        If CheckOpenWindow(NameOf(frmStatistik)) > -99 Then
            If StatistikFenster.Picture1.Image IsNot Nothing Then
                ' The cast returns the PictureBox's own Image object, not a copy, so callers must
                ' not dispose it.
                bmp = CType(StatistikFenster.Picture1.Image, Bitmap)
            End If
        End If
        If CheckOpenWindow(NameOf(cmdNeu)) > -99 AndAlso bmp Is Nothing Then
            If LumiFenster.Picture1.Image IsNot Nothing Then
                bmp = CType(LumiFenster.Picture1.Image, Bitmap)
            End If
        End If
        Return bmp
    End Function

    ''' <summary>
    ''' Handles the Click event of the mnCopyWindow control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub mnCopyWindowClick(sender As Object, e As EventArgs) _
        Handles mnCopyWindow.Click
        ' GetFormImage creates a new bitmap on every call. It is therefore disposed after it has
        ' been handed to the clipboard.
        Dim bmp As Bitmap = GetFormImage()
        If bmp Is Nothing Then Exit Sub
        Clipboard.SetImage(bmp)
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Handles the Click event of the mnSaveWindow control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub mnSaveWindowClick(sender As Object, e As EventArgs) _
        Handles mnSaveWindow.Click
        ' This is the same capture as the copy command, written to a file instead. SaveBitmap does
        ' not dispose its argument, so disposal happens here.
        Dim bmp As Bitmap = GetFormImage()
        If bmp Is Nothing Then Exit Sub
        SaveBitmap(bmp)
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the bitmap.
    ''' </summary>
    ''' <param name="bmp">The BMP.</param>
    Private Sub SaveBitmap(ByRef bmp As Bitmap)

        Try
            Dim lfext As String
            Dim FileName As String = String.Empty

            ' The dialog neither prompts before overwriting nor checks paths. Existence is tested
            ' further down, after the extension has been fixed, so an existing file is refused
            ' instead of replaced.
            Using sfd As New SaveFileDialog
                sfd.FileName = String.Empty
                sfd.InitialDirectory = GraphicSavePfad
                sfd.OverwritePrompt = False
                sfd.CheckPathExists = False
                sfd.AddExtension = False
                sfd.CheckFileExists = False
                sfd.ValidateNames = True
                sfd.Title = _lang.GetLangVal(My.Resources.frmDataexport, "SaveImage")
                sfd.Filter = My.Resources.Resources.DialogFilterImage
                sfd.DefaultExt = My.Resources.Resources.ExtJPG
                sfd.FilterIndex = 1
                Dim result As DialogResult = sfd.ShowDialog()
                ' Cancel or Abort ends the save silently. An empty or blank name only beeps.
                If result = DialogResult.Cancel OrElse result = DialogResult.Abort Then
                    Exit Sub
                End If
                FileName = sfd.FileName
                If FileName.Trim = String.Empty Then
                    Beep()
                    Exit Sub
                End If

                ' The last four characters are lower-cased for comparison with the extension
                ' expected by the chosen filter entry.
                lfext = LCase$(FileName.Substring(FileName.Length - 4))

                ' FilterIndex is 1-based and, per the case comments, follows png, jpg, gif, tif,
                ' bmp, wmf. A missing or different extension is appended, not replaced. For
                ' example, "plot" with index 2 becomes "plot.jpg", and "plot.png" with index 2
                ' becomes "plot.png.jpg".
                Select Case sfd.FilterIndex
                    Case 1  'save png
                        If lfext <> ".png" Then _
                            FileName &= ".png"
                    Case 2  'save jpg
                        If lfext <> ".jpg" Then _
                            FileName &= ".jpg"
                    Case 3  'save gif
                        If lfext <> ".gif" Then _
                            FileName &= ".gif"
                    Case 4  'save tif
                        If lfext <> ".tif" Then _
                            FileName &= ".tif"
                    Case 5  'save bmp
                        If lfext <> ".bmp" Then _
                            FileName &= ".bmp"
                    Case 6  'save wmf
                        If lfext <> ".wmf" Then _
                            FileName &= ".wmf"
                End Select

                ' An existing file is never replaced. The user gets an error box and has to start
                ' the save again from the menu.
                If File.Exists(FileName) Then
                    Beep()
                    MsgBox = New clsTopMostMessageBox
                    MsgBox.Show(_lang.GetLangVal(My.Resources.General, "FileExists"),
                                        _lang.GetLangVal(My.Resources.General, "MessageBox Fehler"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else
                    ' Keeps the folder part of the path, cut at the last backslash or slash, so
                    ' the next save dialog opens there. It is only updated for a name that is
                    ' about to be written.
                    GraphicSavePfad = FileName.Substring(0, FileName.LastIndexOfAny({"\"c, "/"c}))
                End If
            End Using

            If FileName = String.Empty Then
                Beep()
                MsgBox = New clsTopMostMessageBox
                MsgBox.Show(_lang.GetLangVal(My.Resources.frmDataexport, "MessageBox NoPath"),
                 _lang.GetLangVal(My.Resources.General, "MessageBox Hinweis"), MessageBoxButtons.OK,
                 MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The format is taken again from the last three characters of the final name, so it
            ' matches whatever extension was appended above. Example: "C:\x\plot.tif" yields "tif"
            ' and ImageFormat.Tiff. Any ending not listed beeps and nothing is written.
            Dim Ext As String = LCase$(FileName.Substring(FileName.Length - 3))

            Dim iFor As Imaging.ImageFormat = Imaging.ImageFormat.Png
            Select Case Ext
                Case "gif"
                    iFor = Imaging.ImageFormat.Gif
                Case "jpg"
                    iFor = Imaging.ImageFormat.Jpeg
                Case "tif"
                    iFor = Imaging.ImageFormat.Tiff
                Case "bmp"
                    iFor = Imaging.ImageFormat.Bmp
                Case "wmf"
                    iFor = Imaging.ImageFormat.Wmf
                Case "png"
                    iFor = Imaging.ImageFormat.Png
                Case Else
                    Beep()
                    Exit Sub
            End Select

            ' Errors from writing, such as a missing folder or denied access, end in the Catch and
            ' go to WriteError.
            bmp.Save(FileName, iFor)
        Catch ex As Exception
            WriteError("Sub SaveBitmap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Captures the active MDI child window as bitmap.
    ''' </summary>
    ''' <returns>System.Drawing.Bitmap.</returns>
    Private Function GetFormImage() As Bitmap
        Dim FormImage As Bitmap = Nothing
        ' Only the active MDI child is captured. Without one, the result is Nothing and both
        ' callers simply return.
        Dim SelectedForm As Form = Me.ActiveMdiChild
        If SelectedForm Is Nothing Then Return FormImage
        ' The rectangle uses the form's outer Width and Height, so DrawToBitmap renders the window
        ' including its border and caption.
        Dim OrgRect As New Rectangle(0, 0, SelectedForm.Width, SelectedForm.Height)
        FormImage = New Bitmap(SelectedForm.Width, SelectedForm.Height)
        SelectedForm.DrawToBitmap(FormImage, OrgRect)
        Return FormImage
    End Function

#End Region

    ''' <summary>
    ''' Handles the Click event of the MnInfoUpdate control.
    ''' Starts the update management.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub mnInfoUpdate_Click(sender As Object, e As EventArgs) _
        Handles mnInfoUpdate.Click

        ' The info menu stays disabled for the whole synchronous update run, so the update cannot
        ' be started again while one is in progress.
        mnInfo.Enabled = False
        MakeUpdate(False)
        mnInfo.Enabled = True

    End Sub

    ''' <summary>
    ''' IsSecondUpdate selects second-stage behaviour: a different notice text, no Yes/No question,
    ''' the fourth line of the version file as download source when it exists, and update_log_2.txt
    ''' instead of update_log_1.txt as the log.
    ''' </summary>
    Private Sub MakeUpdate(IsSecondUpdate As Boolean)
        ' The protocol is written in Finally, so a log file is produced even when the method
        ' leaves early through Exit Try or Exit Sub.
        Dim sbProtocol As New Text.StringBuilder(10000)
        Dim FileName As String = System.Windows.Forms.Application.StartupPath & "\update_log_1.txt"
        Dim FileName2 As String = System.Windows.Forms.Application.StartupPath & "\update_log_2.txt"
        Dim sNetwStatus As String = String.Empty
        Try
            ' Without a connection nothing else runs. The log file then holds only the end line
            ' added in Finally.
            If Is_Internet_Connected(sNetwStatus) = False Then Exit Try
            sbProtocol.Append(" - start sub MakeUpdate" & vbNewLine)
            sbProtocol.Append(" - network status = " & sNetwStatus & vbNewLine)
            sbProtocol.Append(" - IsSecondUpdate = " & IsSecondUpdate.ToString & vbNewLine)
            If IsSecondUpdate Then
                MN_Message.txtLabel.Text = _lang.GetLangVal(My.Resources.General, "SecondUpdateInfo") & ", STEP 1"
            Else
                MN_Message.txtLabel.Text = _lang.GetLangVal("frmUVIS", "UpdateInfo")
            End If
            ' Moves the caret to the end of the notice text in the message window.
            MN_Message.txtLabel.SelectionStart = MN_Message.txtLabel.Text.Length
            Me.MN_Message.Text = _lang.GetLangVal(My.Resources.General, "MessageBox Hinweis")
            System.Media.SystemSounds.Asterisk.Play()
            MN_Message.BringToFront()
            MN_Message.Show()
            MN_Message.Refresh()
            ' DoEvents lets the message window paint before the blocking download of the version
            ' file begins.
            Application.DoEvents()

            ' The parent is handed to the internet helper before its first use.
            _Internet = New cls_Internet With {.Set_My_Parent = Me}
            Dim comUVISText As String = String.Empty
            ' Both branches fetch the same version file. The staff flag only adds a protocol line.
            If _MNUser.IsStaff Then
                sbProtocol.Append(" - staff update" & vbNewLine)
                comUVISText = _Internet.GetHTMLText(HttpPfadDataexportVersion, "text/plain")
                sbProtocol.Append(" - found update info " & HttpPfadDataexportVersion & vbNewLine)
            Else
                comUVISText = _Internet.GetHTMLText(HttpPfadDataexportVersion, "text/plain")
                sbProtocol.Append(" - found update info " & HttpPfadDataexportVersion & vbNewLine)
            End If

            'wartefenster
            CloseWartenFenster()

            Dim UpdateMsg As String = String.Empty

            If comUVISText <> String.Empty Then
                Dim lineUVISText() As String = comUVISText.Split(Chr(13))

                'first check new version
                sbProtocol.Append(" - update info :" & vbNewLine)

                ' A version file with fewer than two lines is treated as "no update" and only the
                ' no-update box is shown.
                If lineUVISText.Length > 1 Then
                    For i As Integer = 0 To lineUVISText.GetUpperBound(0)
                        lineUVISText(i) = lineUVISText(i).Replace(Chr(10), String.Empty)
                        sbProtocol.Append(lineUVISText(i) & vbNewLine)
                    Next
                    sbProtocol.Append(vbCrLf)
                    sbProtocol.Append(vbCrLf)
                    ' The notice window is hidden before the question or the no-update box
                    ' appears, so it does not stay on top of them.
                    MN_Message.Hide()
                    If IstNeuer(lineUVISText(0).Substring(2), _Version.ProductVersion) Then
                        sbProtocol.Append(" - old application version :" & _Version.ProductVersion & vbNewLine)
                        UpdateMsg = lineUVISText(0) & Chr(13) & Chr(10)
                        UpdateMsg &= lineUVISText(1) & Chr(13) & Chr(10)
                        UpdateMsg &= _lang.GetLangVal("frmUVIS", "NewVersion")

                        ' Only the first stage asks. Answering No ends the update without
                        ' downloading; the protocol is still saved by Finally.
                        If IsSecondUpdate = False Then
                            MsgBox = New clsTopMostMessageBox
                            Dim answer As DialogResult = MsgBox.Show(UpdateMsg, _lang.GetLangVal(My.Resources.General,
                                                                       "Messagebox Hinweis"), MessageBoxButtons.YesNo,
                                           MessageBoxIcon.Information)
                            If _Internet IsNot Nothing Then _Internet.Dispose()
                            If answer = DialogResult.No Then Exit Sub
                        End If
                    Else
                        ShowNoBox()
                        Exit Sub
                    End If

                    sbProtocol.Append(" - start download update file: " & lineUVISText(0) & vbNewLine)

                    clsRemoteControl.Sleep(2)
                    ' The updater gets this form as parent and is disposed by Using once its
                    ' protocol has been read.
                    Using uvis As New clsUpdate
                        uvis.Set_My_Parent = Me
                        If IsSecondUpdate _
                            AndAlso lineUVISText.GetUpperBound(0) > 2 Then

                            sbProtocol.Append(" - download update file : " & lineUVISText(3) & vbNewLine)
                            uvis.GetHTTPZip(lineUVISText(3), IsSecondUpdate)
                        Else

                            sbProtocol.Append(" - download update file : " & lineUVISText(2) & vbNewLine)
                            uvis.GetHTTPZip(lineUVISText(2), IsSecondUpdate)
                        End If

                        sbProtocol.Append(vbCrLf)
                        sbProtocol.Append(vbCrLf)
                        ' The updater's own protocol is embedded between blank lines, so one log
                        ' file covers both parts of the run.
                        sbProtocol.Append(uvis.GetProtocoll)
                        sbProtocol.Append(vbCrLf)
                        sbProtocol.Append(vbCrLf)
                    End Using
                Else
                    ShowNoBox()
                    Exit Sub
                End If
                ' The no-update box is also shown after a completed download.
                ShowNoBox()
                MN_Message.Hide()
            Else
                ShowNoBox()
                MN_Message.Hide()
                Exit Sub
            End If
        Catch ex As Exception
            WriteError("Sub MakeUpdate", ex)
            sbProtocol.Append(" - error in sub MakeUpdate" & vbNewLine)
            If _Internet IsNot Nothing Then _Internet.Dispose()
        Finally
            sbProtocol.Append(" - end sub MakeUpdate" & vbNewLine)
            ' The log is written with the encoding named by the EncWindows1252 resource.
            ' FileMode.Create replaces the previous log of the same stage.
            Dim protocolEncoding As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            If IsSecondUpdate Then
                _Writer.SaveText(sbProtocol.ToString, FileName2, FileMode.Create, protocolEncoding)
            Else
                _Writer.SaveText(sbProtocol.ToString, FileName, FileMode.Create, protocolEncoding)
            End If

            sbProtocol.Clear()
        End Try
    End Sub

    Private Sub mnInfo2_Click(sender As Object, e As EventArgs) _
            Handles btnInfo.Click, mnInfo2.Click

        mnInfo.Enabled = False
        ' The info dialog is modal and disposed by Using. The menu is re-enabled only after the
        ' dialog closes.
        Using frm As New frmInfo
            frm.Set_My_Parent = Me
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.ShowDialog()
        End Using
        mnInfo.Enabled = True

    End Sub

    ''' <summary>
    ''' Print_s the protocol.
    ''' </summary>
    ''' <param name="Protocol">The protocol.</param>
    ''' <param name="Name">The name.</param>
    ''' <param name="Pre">if set to <c>true</c> [pre].</param>
    Friend Sub Print_Protocol(Protocol As String, Name As String, Pre As Boolean)
        ' PrinterName stays empty on the preview path, so the logged message then ends without a
        ' printer name.
        Dim PrinterName As String = String.Empty
        Try
            ' Resets the paging state read by PrintDocument2_PrintPage. AktuelleZeile is the index
            ' of the next protocol line to print, and Seite is the number of the page being
            ' rendered.
            AktuelleZeile = 0
            Seite = 0

            Dim result As DialogResult
            ' These fields carry the protocol text and its name to the page handler, which only
            ' receives event arguments.
            PrintProtocol = Protocol
            PrintProtocolName = Name
            If Pre Then
                Using PrintPreview As New PrintPreviewDialog
                    PrintPreview.UseAntiAlias = True
                    PrintPreview.Document = PrintDocument2
                    result = PrintPreview.ShowDialog()
                End Using
            Else
                Using PrintBox As New PrintDialog
                    PrintBox.Document = PrintDocument2
                    result = PrintBox.ShowDialog
                    PrinterName = PrintBox.PrinterSettings.PrinterName
                End Using
            End If

            ' Cancel or Abort from either dialog ends without printing. Any other result goes on
            ' to Print below, after the preview as well as after the print dialog.
            If result = DialogResult.Cancel OrElse result = DialogResult.Abort Then
                Exit Sub
            End If
        Catch ex As Exception
            WriteError("Sub Print_Protocol", ex)
            Exit Sub
        End Try
        ' This call lies outside the Try, so exceptions from printing are not passed to
        ' WriteError.
        PrintDocument2.Print()
        _Writer.Save_Message = "   - protocol " & Name & " printed on " & PrinterName
    End Sub

    Private Sub PrintDocument2_BeginPrint(sender As Object, e As Drawing.Printing.PrintEventArgs) _
        Handles PrintDocument2.BeginPrint
        ' Rendering a preview runs the page handler through every page and leaves AktuelleZeile at
        ' the end. Resetting here makes each print run start again at the first line and page 1.
        AktuelleZeile = 0
        Seite = 0
    End Sub

    ''' <summary>
    ''' PrintDoc2s the print page.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="Drawing.Printing.PrintPageEventArgs"/> instance containing the event data.</param>
    Private Sub PrintDocument2_PrintPage(sender As System.Object, ByVal e As Drawing.Printing.PrintPageEventArgs) _
        Handles PrintDocument2.PrintPage
        ' Runs once per page. It draws the header, then protocol lines from AktuelleZeile on until
        ' the footer zone is reached, then the footer. HasMorePages tells the framework whether to
        ' call it again.
        Try
            PrintDocument2.DocumentName = PrintProtocolName
            PrintDocument2.DefaultPageSettings.Margins.Top = 0
            PrintDocument2.DefaultPageSettings.Margins.Left = 0
            PrintDocument2.DefaultPageSettings.Margins.Right = 25 + 700

            ' Texts are printed in the protocol language. Finally switches back with
            ' SetFormLanguage whether or not the page succeeded.
            SetProtocolLanguage()

            ' Same line splitting as for the version file: split on CR, then remove LF from each
            ' line.
            Dim Lines() As String = PrintProtocol.Split(Chr(13))
            Dim FName As String = String.Empty
            Dim info As String = String.Empty

            Dim i As Integer = 0
            For i = 0 To Lines.GetUpperBound(0)
                Lines(i) = Lines(i).Replace(Chr(10), String.Empty)
            Next

            Dim pic As Image = My.Resources._mn
            Dim imgBar As Rectangle = Nothing
            Dim TextMitte As Double = 0
            Using brush As New SolidBrush(Color.Black)
                Dim FontTitleHeight As Double
                Using work As New Font(My.Resources.Arial, 12, FontStyle.Bold Or FontStyle.Italic)
                    ' The measured height of the sample text "TEST" serves as the line height for
                    ' each font size used below.
                    FontTitleHeight = e.Graphics.MeasureString("TEST", work).Height
                End Using
                Using font9 As New Font(My.Resources.Arial, 9, FontStyle.Regular)
                    Dim FontHeight9 As Double = e.Graphics.MeasureString("TEST", font9).Height
                    Dim FontHeight10 As Double
                    Using work As New Font(My.Resources.Arial, 10, FontStyle.Regular)
                        FontHeight10 = e.Graphics.MeasureString("TEST", work).Height
                    End Using
                    Dim iWidth As Integer = e.MarginBounds.Width
                    If iWidth < 500 Then iWidth = 727 - 25 - 25 - 25 - 25

                    Dim PageNo As Integer = 0

                    'paper
                    Dim sFirma(3) As String
                    Dim baX As Integer = 0
                    Dim baY As Integer = 0

                    ' The logo width is a percentage of 787 units, the page width used throughout
                    ' this layout. The height keeps the image's aspect ratio. Example: ImageSize
                    ' 50 and a 400x200 image give width CInt(393.5) = 394 and height
                    ' 200/400*787*50/100 = 196.75, rounded to 197.
                    Dim PicWidth As Integer = CInt(787 * _Customer.ImageSize / 100)
                    Dim PicHeight As Integer
                    ' The customer's own image replaces the built-in letterhead whenever one is
                    ' set.
                    If _Customer.Image IsNot Nothing Then
                        pic = _Customer.Image
                    Else
                        pic = My.Resources._letter_head
                    End If
                    PicHeight = CInt(CDbl(pic.Height) / CDbl(pic.Width) _
                                                                    * 787 * _Customer.ImageSize / 100)
                    ' sFirma holds the four footer lines. The customer's lines are used as soon as
                    ' the first one is filled; otherwise, language texts are used.
                    If _Customer.Z1L <> String.Empty Then
                        sFirma(0) = _Customer.Z1L
                        sFirma(1) = _Customer.Z1R
                        sFirma(2) = _Customer.Z2
                        sFirma(3) = _Customer.Z3
                    Else
                        sFirma(0) = _lang.GetLangVal("PR", "Firma1")
                        sFirma(1) = _lang.GetLangVal("PR", "Firma2")
                        sFirma(2) = _lang.GetLangVal("PR", "Firma3")
                        sFirma(3) = _lang.GetLangVal(My.Resources.General, "Companyemail")
                    End If


                    Dim x As Double = 0
                    Dim y As Double = 0

                    ' Seite counts calls across the print run. On page 1 the total page count is
                    ' worked out before drawing, so every footer can show "page n / total".
                    If Seite = 0 Then AnzahlSeiten = 1
                    Seite += 1

                    Using work As New Font(My.Resources.Arial, 16, FontStyle.Bold)
                        Dim FontTitleLine As Double = e.Graphics.MeasureString("TEST", work).Height
                        'only first page
                        If Seite = 1 Then
                            PageNo = 0
                            AnzahlSeiten = 1
                            'get the guid from org file for doc identification
                            If FileGuid = String.Empty Then
                                ' The document GUID is fetched once and reused for later pages and
                                ' print runs while FileGuid stays filled.
                                FileGuid = WriteGUID("OpenOriginalFile", "NoGuidInFile")
                            End If

                            'Y-Positon
                            y = 190 + 3 * FontTitleHeight + 2 * FontTitleLine
                            ' Simulates the body layout from the second line on, starting at the
                            ' body top below the header. Each line adds one 10-point height.
                            ' Whenever y reaches the footer zone, six 9-point heights above the
                            ' bottom margin, a page is counted and y restarts at the body top.
                            For i = 1 To Lines.GetUpperBound(0)
                                If y >= e.MarginBounds.Bottom - 6 * FontHeight9 Then
                                    AnzahlSeiten += 1
                                    y = 190 + 3 * FontTitleHeight + 2 * FontTitleLine
                                Else
                                    FName = String.Empty
                                    info = String.Empty
                                    If FName = String.Empty Then
                                        y += FontHeight10
                                    Else
                                        y += FontHeight10 * 2
                                    End If
                                End If
                            Next
                        End If
                        PageNo += 1
                        If PageNo > AnzahlSeiten Then Exit Sub

                        ' ImagePosition 0 puts the logo at the left edge, 1 centres it and 2
                        ' aligns it right within 787 units. With width 394, centring gives
                        ' CInt(196.5) = 196 and right alignment gives 393.
                        If _Customer.ImagePosition = 0 Then 'left
                            baX = 0
                            baY = 0
                        End If
                        If _Customer.ImagePosition = 1 Then 'center
                            baX = CInt((787 - PicWidth) / 2)
                            baY = 0
                        End If
                        If _Customer.ImagePosition = 2 Then 'right
                            baX = 787 - PicWidth
                            baY = 0
                        End If
                        If _Customer.ImagePosition = 3 Then 'dont show
                            baX = 0
                            baY = 0
                        End If
                        imgBar = New Rectangle(baX, baY, PicWidth, PicHeight)
                        ScaleImage(e.Graphics, pic, imgBar)

                        'report header
                        y = 190
                        ' The report header is drawn on every page, starting at y = 190 below the
                        ' logo area. It holds the title at x = 60 and the date at x = 610.
                        x = 25 + 35

                        e.Graphics.DrawString(_lang.GetLangVal("PR", "Bericht"), work, brush, CType(x, Single), CType(y, Single))
                        x = 545 + 65
                        Using work3 As New Font(My.Resources.Arial, 12, FontStyle.Bold)
                            e.Graphics.DrawString(Get_Date_String, work3, brush, CType(x, Single), CType(y, Single))
                            y += 2 * FontTitleHeight
                        End Using
                        x = 25 + 35
                        Using work1 As New Font(My.Resources.Arial, 12, FontStyle.Bold Or FontStyle.Italic)
                            e.Graphics.DrawString("QUARIRIA", work, brush, CType(x, Single), CType(y, Single))
                            ' The registered sign follows the measured width of the title word,
                            ' raised by 5 units. The third word is placed after the width of a
                            ' longer sample string.
                            x = 25 + 35 + e.Graphics.MeasureString("QUARIRIA", work).Width - 11
                            e.Graphics.DrawString("®  ", work1, brush, CType(x, Single), CType(y - 5, Single))
                            x += e.Graphics.MeasureString("®  UV", work1).Width - 7
                            e.Graphics.DrawString("Dataexport", work, brush, CType(x, Single), CType(y, Single))
                            x = 25 + 35
                            ' After the header, y sits at the body top, the same start value the
                            ' page count above assumes.
                            y += FontTitleLine + FontTitleHeight
                        End Using
                    End Using

                    ' The loop continues at the line where the previous page stopped.
                    ' AktuelleZeile is advanced after each drawn line, so the next call resumes
                    ' exactly there.
                    Using work4 As New Font(My.Resources.Arial, 9, FontStyle.Bold)
                        'detail
                        For i = AktuelleZeile To Lines.GetUpperBound(0)
                            ' Footer zone reached: the footer is drawn on this page, HasMorePages
                            ' is set and the handler returns. Line i has not been drawn yet, so it
                            ' opens the next page.
                            If y >= e.MarginBounds.Bottom - 6 * FontHeight9 Then
                                y = e.MarginBounds.Bottom - 5 * FontHeight9
                                If _Customer.Position = 0 Then
                                    x = 25 + 35
                                End If
                                If _Customer.Position = 1 Then
                                    ' The first footer line is sFirma(0) in bold followed by two
                                    ' spaces, then sFirma(1) in regular type. Their combined width
                                    ' is what gets aligned.
                                    TextMitte = e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                                    TextMitte += e.Graphics.MeasureString(sFirma(1), font9).Width
                                    TextMitte = (787 - TextMitte) / 2
                                    x = TextMitte
                                End If
                                If _Customer.Position = 2 Then
                                    TextMitte = e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                                    TextMitte += e.Graphics.MeasureString(sFirma(1), font9).Width
                                    TextMitte = (727 - TextMitte)
                                    x = TextMitte
                                End If
                                e.Graphics.DrawString(sFirma(0), work4, brush, CType(x, Single), CType(y, Single))
                                x += e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                                e.Graphics.DrawString(sFirma(1), font9, brush, CType(x, Single), CType(y, Single))
                                ' Footer lines are spaced 1.2 times the 9-point line height.
                                y += 1.2 * FontHeight9

                                If _Customer.Position = 0 Then
                                    x = 25 + 35
                                End If
                                If _Customer.Position = 1 Then
                                    TextMitte = e.Graphics.MeasureString(sFirma(2), font9).Width
                                    TextMitte = (787 - TextMitte) / 2
                                    x = TextMitte
                                End If
                                If _Customer.Position = 2 Then
                                    TextMitte = e.Graphics.MeasureString(sFirma(2), font9).Width
                                    TextMitte = (727 - TextMitte)
                                    x = TextMitte
                                End If
                                e.Graphics.DrawString(sFirma(2), font9, brush, CType(x, Single), CType(y, Single))
                                y += 1.2 * FontHeight9

                                If _Customer.Position = 0 Then
                                    x = 25 + 35
                                End If
                                Using fontit9 As New Font(My.Resources.Arial, 9, FontStyle.Bold Or FontStyle.Italic)
                                    If _Customer.Position = 1 Then
                                        TextMitte = e.Graphics.MeasureString(sFirma(3), fontit9).Width
                                        TextMitte = (787 - TextMitte) / 2
                                        x = TextMitte
                                    End If
                                    If _Customer.Position = 2 Then
                                        TextMitte = e.Graphics.MeasureString(sFirma(3), fontit9).Width
                                        TextMitte = (727 - TextMitte)
                                        x = TextMitte
                                    End If
                                    e.Graphics.DrawString(sFirma(3), fontit9, brush, CType(x, Single), CType(y, Single))
                                End Using
                                x = 25 + 35
                                ' The bottom block is anchored to the bottom margin: the document
                                ' ID or time at MarginBounds.Bottom, and computer and user names
                                ' one 10-point height above it.
                                y = e.MarginBounds.Bottom
                                'id guid, datum, time
                                Using font8 As New Font(My.Resources.Arial, 8, FontStyle.Regular)
                                    If Use_GUID Then
                                        e.Graphics.DrawString("Document ID : " & FileGuid, font8, brush, CType(x, Single), CType(y, Single))
                                    Else
                                        e.Graphics.DrawString(Get_Time_String, font8, brush, CType(x, Single), CType(y, Single))
                                    End If
                                    x = 25 + 35
                                    y = e.MarginBounds.Bottom - FontHeight10
                                    info = _MNUser.Computer_Name & "\" & _MNUser.User_Name
                                    e.Graphics.DrawString(info, font8, brush, CType(x, Single), CType(y, Single))
                                    ' The page label's x is computed from the width of a fixed
                                    ' template string, so its starting point does not shift with
                                    ' the digits of the actual page numbers.
                                    TextMitte = e.Graphics.MeasureString(" Seite  10/10 ", font8).Width
                                    x = 727 - TextMitte
                                    info = _lang.GetLangVal("Print", "Seite") & " " & Seite.ToString(CI) & " / " & AnzahlSeiten.ToString(CI)
                                    e.Graphics.DrawString(info, font8, brush, CType(x, Single), CType(y, Single))
                                End Using
                                e.HasMorePages = True
                                Exit Sub
                            Else
                                FName = String.Empty
                                info = String.Empty
                                Using font10 As New Font(My.Resources.Arial, 10, FontStyle.Regular)
                                    If FName = String.Empty Then
                                        e.Graphics.DrawString(Lines(i), font10, brush, CType(x, Single), CType(y, Single))
                                        y += FontHeight10
                                    Else
                                        e.Graphics.DrawString(FName, font10, brush, CType(x, Single), CType(y, Single))
                                        y += FontHeight10
                                        e.Graphics.DrawString(info, font10, brush, CType(x, Single), CType(y, Single))
                                        y += FontHeight10
                                    End If
                                End Using
                                AktuelleZeile = CInt(i + 1)
                            End If
                        Next
                        'impressum
                        y = e.MarginBounds.Bottom - 5 * FontHeight9
                        ' Reached only when all remaining lines fit on this page. The same footer
                        ' is drawn as on a page break, starting five 9-point heights above the
                        ' bottom margin.
                        If _Customer.Position = 0 Then
                            x = 25 + 35
                        End If
                        If _Customer.Position = 1 Then
                            TextMitte = e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                            TextMitte += e.Graphics.MeasureString(sFirma(1), font9).Width
                            TextMitte = (787 - TextMitte) / 2
                            x = TextMitte
                        End If
                        If _Customer.Position = 2 Then
                            TextMitte = e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                            TextMitte += e.Graphics.MeasureString(sFirma(1), font9).Width
                            TextMitte = (727 - TextMitte)
                            x = TextMitte
                        End If
                        e.Graphics.DrawString(sFirma(0), work4, brush, CType(x, Single), CType(y, Single))
                        x += e.Graphics.MeasureString(sFirma(0) & "  ", work4).Width
                        e.Graphics.DrawString(sFirma(1), font9, brush, CType(x, Single), CType(y, Single))
                        y += 1.2 * FontHeight9

                        If _Customer.Position = 0 Then
                            x = 25 + 35
                        End If
                        If _Customer.Position = 1 Then
                            TextMitte = e.Graphics.MeasureString(sFirma(2), font9).Width
                            TextMitte = (787 - TextMitte) / 2
                            x = TextMitte
                        End If
                        If _Customer.Position = 2 Then
                            TextMitte = e.Graphics.MeasureString(sFirma(2), font9).Width
                            TextMitte = (727 - TextMitte)
                            x = TextMitte
                        End If
                        e.Graphics.DrawString(sFirma(2), font9, brush, CType(x, Single), CType(y, Single))
                        y += 1.2 * FontHeight9

                        If _Customer.Position = 0 Then x = 25 + 35
                        Using fontit9 As New Font(My.Resources.Arial, 9, FontStyle.Bold Or FontStyle.Italic)
                            If _Customer.Position = 1 Then
                                TextMitte = e.Graphics.MeasureString(sFirma(3), fontit9).Width
                                TextMitte = (787 - TextMitte) / 2
                                x = TextMitte
                            End If
                            If _Customer.Position = 2 Then
                                TextMitte = e.Graphics.MeasureString(sFirma(3), fontit9).Width
                                TextMitte = (727 - TextMitte)
                                x = TextMitte
                            End If
                            e.Graphics.DrawString(sFirma(3), fontit9, brush, CType(x, Single), CType(y, Single))
                        End Using

                        x = 25 + 35
                        y = e.MarginBounds.Bottom
                        'id guid, datum, time
                        Using font8 As New Font(My.Resources.Arial, 8, FontStyle.Regular)
                            If Use_GUID Then
                                e.Graphics.DrawString("Document ID : " & FileGuid, font8, brush, CType(x, Single), CType(y, Single))
                            Else
                                e.Graphics.DrawString(Get_Time_String, font8, brush, CType(x, Single), CType(y, Single))
                            End If
                            x = 25 + 35
                            y = e.MarginBounds.Bottom - FontHeight10
                            info = _MNUser.Computer_Name & "\" & _MNUser.User_Name
                            e.Graphics.DrawString(info, font8, brush, CType(x, Single), CType(y, Single))
                            TextMitte = e.Graphics.MeasureString(" Seite  10/10 ", font8).Width
                            x = 727 - TextMitte
                            info = _lang.GetLangVal("Print", "Seite") & " " & Seite.ToString(CI) & " / " & AnzahlSeiten.ToString(CI)
                            e.Graphics.DrawString(info, font8, brush, CType(x, Single), CType(y, Single))

                            ' Clearing HasMorePages ends the print or preview run after this page.
                            e.HasMorePages = False
                            Exit Sub
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            WriteError("Sub PrintDocument2_PrintPage", ex)
        Finally
            ' Runs after every page, including failed ones, so the form returns to its own
            ' language between pages.
            SetFormLanguage()
        End Try
    End Sub


End Class
