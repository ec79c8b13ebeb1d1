' Manages a list of letterhead addresses, each made of a two-part first row, two more text rows
' and a logo image, and previews the result in a PictureBox. The addresses are rows in the first
' table of the parent form's address DataSet. Load fills the list and restores the saved layout,
' and selecting an entry copies its row into the controls and swaps the logo. DrawImage rebuilds
' the preview in three steps: it clears a fresh bitmap, draws the three text rows at the bottom
' and then scales the logo on top. Saving goes through CheckAddress and SaveDataset, which writes
' the row, rewrites the XML file and pushes the values into the parent's customer object. The
' flags IsNewAddress, IsChangedAddress, IsSaved and HasChanged2 decide whether FormClosing asks
' before the window closes.
#Region "Imports"
Imports System.Data
Imports System.Math
Imports System.Globalization

#End Region

Friend Class frmAdressverwaltung
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "Declarations"
    ''' <summary>
    ''' Set to True only in Shown. Control events that fire while Load sets checkboxes, radio
    ''' buttons and the slider therefore do not count as user changes in HasChanged2.
    ''' </summary>
    Private LoadIsReady As Boolean = False
    ''' <summary>
    ''' Must be set through Set_My_Parent before the form is shown, because Load dereferences it at
    ''' once. Almost every method reads or writes parent state through it.
    ''' </summary>
    Private MyParent As frmDataexport
    ''' <summary>
    ''' Holds the parent's own DataSet object, not a copy, so rows added, edited or removed here
    ''' change the parent's data directly.
    ''' </summary>
    Private ds As DataSet = Nothing
    Private dt As DataTable = Nothing
    ''' <summary>
    ''' Scratch row shared by several methods; each one assigns it before use, so it carries no
    ''' meaning between calls.
    ''' </summary>
    Private dr As DataRow = Nothing
    ''' <summary>
    ''' The three fonts match the preview rows: bold for the name part of row one, regular for the
    ''' rest of row one and row two, bold italic for row three.
    ''' </summary>
    Private ReadOnly Font8Normal As New Font(My.Resources.Arial, 8, FontStyle.Regular)
    Private ReadOnly Font8Bold As New Font(My.Resources.Arial, 8, FontStyle.Bold)
    Private ReadOnly Font8BoldItalic As New Font(My.Resources.Arial, 8, FontStyle.Bold Or FontStyle.Italic)
    Private ReadOnly brush As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Graphics object on the bitmap that was created last. DrawString replaces it with one on the
    ''' current preview image before drawing, and DrawImage then paints the logo through it.
    ''' </summary>
    Private btgr As Graphics = Nothing
    Private bmp As Bitmap = Nothing
    ''' <summary>
    ''' Folder of the image picked last in this window, used as the starting folder the next time
    ''' the open dialog is shown.
    ''' </summary>
    Private LastImagePath As String = String.Empty
    ''' <summary>
    ''' New sets this flag and clears IsChangedAddress, and Edit does the opposite. Because of this,
    ''' the new-address and the changed-address branches of Save do not both run in one click.
    ''' </summary>
    Private IsNewAddress As Boolean = False
    Private IsChangedAddress As Boolean = False
    ''' <summary>
    ''' White bitmap that takes the logo's place in the preview and in the customer object while
    ''' chkNoLogo is checked.
    ''' </summary>
    Private EmptyImage As Image = Nothing
    ''' <summary>
    ''' Logo currently shown, also handed to MyParent._Customer.Image. When a new file is opened or
    ''' another address is selected, the previous image is disposed after the replacement is in
    ''' place.
    ''' </summary>
    Private FullImage As Image = Nothing
    Private IsSaved As Boolean = False
    ''' <summary>
    ''' Set by the layout controls and txtImage once Shown has run, and cleared only by a successful
    ''' Save, so FormClosing can tell that unsaved preview settings exist.
    ''' </summary>
    Private HasChanged2 As Boolean = False
    ''' <summary>
    ''' Invariant culture, used so that numbers in labels and log messages look the same whatever
    ''' the user's regional settings are.
    ''' </summary>
    Private CI As CultureInfo = Nothing
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Write-only hook through which the parent hands itself over; it has to run before Load.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property
    Friend Sub New()
        InitializeComponent()
        CI = CultureInfo.InvariantCulture
    End Sub
#End Region

#Region "Load / Shown"
    ''' <summary>
    ''' The window gets a fixed size: the size limits set at the end lock it. Load prepares the
    ''' blank logo, texts, buttons, the language list and the slider, and restores saved addresses
    ''' and layout only when the table has rows. Any exception ends Load early and is logged through
    ''' WriteError.
    ''' </summary>
    Private Sub frmAdressverwaltung_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Width = 755
        Me.Height = 605
        ' Example: when Runs_On_Vista is False the window becomes 605 + 12 = 617 pixels high.
        If Not MyParent.Runs_On_Vista Then Me.Height += 12
        Try
            ' The True branch builds a fixed 300 x 50 blank, because the False branch reads
            ' FullImage, which is not loaded yet at this point.
            Call InitialzeEmptyImage(True)
            Call _SetText()
            ' Save, Edit and Delete start disabled. Edit and Delete are enabled below only when
            ' the stored customer index is above 0.
            cmdSaveAddress.Enabled = False
            cmdBearbeiten.Enabled = False
            cmdDeleteAddress.Enabled = False
            Dim ar() As String = MyParent._lang.LangList
            lstLanguage.Items.Clear()
            For k As Integer = 0 To ar.Length - 1
                lstLanguage.Items.Add(ar(k))
            Next
            MyParent.mnCopyWindow.Enabled = True
            MyParent.mnSaveWindow.Enabled = True
            ' The slider sets the logo width as a percentage of the preview width, from 10 % to
            ' 150 %. Minimum and Maximum are set before Value, so 100 lies inside the range when
            ' it is assigned.
            TrackBar1.Minimum = 10
            TrackBar1.SmallChange = 1
            TrackBar1.LargeChange = 10
            TrackBar1.Maximum = 150
            TrackBar1.Value = 100
            lblProzent.Text = "100 %"
            TrackBar1.Enabled = False
            ' Checking page mode raises its handler, which forces 100 %, disables the slider and
            ' draws a first preview.
            rbtImgPage.Checked = True
            ds = MyParent.ds_Adresse
            dt = ds.Tables(0)
            If dt.Rows.Count > 0 Then
                ' FillLists selects the flagged row. That raises lstZ1L_SelectedIndexChanged,
                ' which loads the row's texts, layout codes and logo into the controls before the
                ' customer's values below are applied.
                Call FillLists()
                If MyParent._Customer.Index > 0 Then
                    cmdBearbeiten.Enabled = True
                    cmdDeleteAddress.Enabled = True
                End If
                lstLanguage.Text = MyParent.Protocol_Language
                ' Position codes: 0 is left, 1 is centered and 2 is right text alignment. Any
                ' other value leaves the checkboxes unchanged.
                Select Case MyParent._Customer.Position
                    Case 0 : chkLeft.Checked = True
                    Case 1 : chkCenter.Checked = True
                    Case 2 : chkRight.Checked = True
                End Select
                ' A stored ImageSize outside 10 to 150 makes this assignment throw. The Catch then
                ' skips the rest of Load, including the tooltips and the size lock.
                TrackBar1.Value = MyParent._Customer.ImageSize
                lblProzent.Text = MyParent._Customer.ImageSize & " %"
                ' ImagePosition codes: 0 is left, 1 is centered, 2 is right and 3 is full page
                ' width. A radio button that actually changes state triggers its own redraw.
                Select Case MyParent._Customer.ImagePosition
                    Case 0 : rbtImgLeft.Checked = True
                    Case 1 : rbtImgCenter.Checked = True
                    Case 2 : rbtImgRight.Checked = True
                    Case 3 : rbtImgPage.Checked = True
                End Select
                Call DrawImage()
            End If
            ' Use_Logo is the parent's switch for printing a logo; the checkbox shows its inverse.
            If MyParent.Use_Logo Then
                chkNoLogo.Checked = False
            Else
                chkNoLogo.Checked = True
            End If
            ToolTip1.InitialDelay = 500
            ToolTip1.ReshowDelay = 100
            ToolTip1.AutoPopDelay = 5000
            Call SetToolTips()
            ' Setting the minimum and maximum to the current size stops the user from resizing the
            ' window.
            Me.MinimumSize = Me.Size
            Me.MaximumSize = Me.Size
        Catch ex As Exception
            Call WriteError("Sub frmAdressverwaltung_Load", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only from this point on do control events count as user changes.
    ''' </summary>
    Private Sub frmAdressverwaltung_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        LoadIsReady = True
    End Sub
#End Region

#Region "_SetText"
    ''' <summary>
    ''' Looks up each caption from the frmAdresse language section by control-name key, through the
    ''' parent's language object. lblPixel is cleared until an image size is known.
    ''' </summary>
    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "Me.Text")
            GroupBox3.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "GroupBox3")
            GroupBox2.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "GroupBox2")
            GroupBox1.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "GroupBox1")
            Label1.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "Label1")
            Label2.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "Label2")
            Label3.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "Label3")
            Label4.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "Label4")
            chkNoLogo.Text = MyParent._lang.GetLangVal(My.Resources.frmAdresse, "chkNoLogo")
            lblPixel.Text = String.Empty
        Catch Ex As Exception
            Call WriteError("Sub _SetText()", Ex)
        End Try
    End Sub
    ''' <summary>
    ''' Tooltips come from the frmAdressverwaltung section, except the close button, which uses a
    ''' General text. PictureBox1 to PictureBox4 reuse the texts of the four logo-position radio
    ''' buttons in the same order.
    ''' </summary>
    Private Sub SetToolTips()
        Try
            ToolTip1.SetToolTip(cmdNewAddress, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdNewAddress"))
            ToolTip1.SetToolTip(cmdBearbeiten, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdBearbeiten"))
            ToolTip1.SetToolTip(cmdSaveAddress, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdSaveAddress"))
            ToolTip1.SetToolTip(cmdDeleteAddress, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdDeleteAddress"))
            ToolTip1.SetToolTip(cmdOK, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdOK"))
            ToolTip1.SetToolTip(cmdClose, MyParent._lang.GetLangVal(My.Resources.General, "CloseWindow"))
            ToolTip1.SetToolTip(cmdOpenImage, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdOpenImage"))
            ToolTip1.SetToolTip(chkLeft, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "chkLeft"))
            ToolTip1.SetToolTip(chkCenter, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "chkCenter"))
            ToolTip1.SetToolTip(chkRight, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "chkRight"))
            ToolTip1.SetToolTip(rbtImgLeft, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgLeft"))
            ToolTip1.SetToolTip(rbtImgCenter, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgCenter"))
            ToolTip1.SetToolTip(rbtImgRight, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgRight"))
            ToolTip1.SetToolTip(rbtImgPage, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgPage"))
            ToolTip1.SetToolTip(PictureBox1, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgLeft"))
            ToolTip1.SetToolTip(PictureBox2, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgCenter"))
            ToolTip1.SetToolTip(PictureBox3, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgRight"))
            ToolTip1.SetToolTip(PictureBox4, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "rbtImgPage"))
            ToolTip1.SetToolTip(cmdTestPrint, MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "cmdTestPrint"))
        Catch ex As Exception
            Call WriteError("Sub SetToolTips", ex)
        End Try
    End Sub
#End Region

#Region "Buttons"
    ''' <summary>
    ''' Lets the user pick a logo file, loads it as FullImage and resizes the blank image to match.
    ''' It then chooses a layout from the logo width: page mode when the logo is at least as wide as
    ''' the preview, otherwise centered, both at 100 %.
    ''' </summary>
    Private Sub cmdOpenImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpenImage.Click
        Dim Filename As String = String.Empty
        Try
            Using MyFile As New OpenFileDialog
                MyFile.FileName = String.Empty
                MyFile.CheckPathExists = False
                MyFile.AddExtension = False
                MyFile.CheckFileExists = False
                MyFile.ValidateNames = True
                ' Starting folder: the folder used last in this window, otherwise Logo_Save_Path
                ' if it exists, otherwise the parent's Data_Path.
                If LastImagePath = String.Empty Then
                    If IO.Directory.Exists(MyParent.Logo_Save_Path) = True Then
                        MyFile.InitialDirectory = MyParent.Logo_Save_Path
                    Else
                        MyFile.InitialDirectory = frmDataexport.Data_Path
                    End If
                Else
                    MyFile.InitialDirectory = LastImagePath
                End If
                MyFile.Title = MyParent._lang.GetLangVal(My.Resources.frmDataexport, "SaveFileDialog Dataexport Open")
                MyFile.Filter = My.Resources.DialogFilterImage
                MyFile.FilterIndex = 0
                Dim dlres As DialogResult = MyFile.ShowDialog
                ' Cancel or Abort leaves everything unchanged. Leaving inside the Using block
                ' still disposes the dialog.
                If dlres = DialogResult.Cancel OrElse dlres = DialogResult.Abort Then Exit Sub
                Filename = MyFile.FileName
                LastImagePath = IO.Path.GetDirectoryName(Filename)
            End Using
            ' CheckFileExists is off, so the dialog can return a name that does not exist; such a
            ' name is ignored here without a message.
            If IO.File.Exists(Filename) = False Then Exit Sub
            ' The old image is disposed only after the customer object points at the new one, so
            ' nothing keeps drawing a disposed image.
            Dim OldImage As Image = FullImage
            FullImage = Image.FromFile(Filename)
            ' Sizes the blank image to the new logo, so it must run after FullImage is loaded.
            Call InitialzeEmptyImage(False)
            MyParent._Customer.Image = FullImage
            If OldImage IsNot Nothing Then OldImage.Dispose()
            ' Example: with a 600 px wide preview, a 2000 px wide logo switches to page mode,
            ' while a 400 px logo is centered at 100 %. Setting Value from code does not raise
            ' Scroll; the DrawImage call below draws the final state.
            If FullImage.Width >= Pic.Image.Width Then
                rbtImgPage.Checked = True
                TrackBar1.Value = 100
            Else
                rbtImgCenter.Checked = True
                TrackBar1.Value = 100
            End If
            ' The full path ends up in column 5 of the row on save and is reloaded from there when
            ' the entry is selected.
            txtImage.Text = Filename
            Call DrawImage()
        Catch ex As Exception
            Call WriteError("Sub cmdOpenImage_Click", ex)
        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Starts a new entry: clears the fields, unlocks the texts and the image picker, and defaults
    ''' to centered text. Edit is disabled so that the mode stays "new" until the entry is saved.
    ''' </summary>
    Private Sub cmdNewAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewAddress.Click
        lstZ1L.Text = String.Empty
        txtZ1R.Text = String.Empty
        txtZ2.Text = String.Empty
        txtZ3.Text = String.Empty
        txtImage.Text = String.Empty
        txtZ1R.Enabled = True
        txtZ2.Enabled = True
        txtZ3.Enabled = True
        txtImage.Enabled = True
        cmdBearbeiten.Enabled = False
        cmdOpenImage.Enabled = True
        IsNewAddress = True
        IsChangedAddress = False
        IsSaved = False
        chkCenter.Checked = True
        cmdSaveAddress.Enabled = True
        lstZ1L.Focus()
    End Sub
    ''' <summary>
    ''' Validates the fields first; on failure CheckAddress has already focused the first bad field
    ''' and only a sound plays. After a save the fields are locked again and Edit is enabled.
    ''' </summary>
    Private Sub cmdSaveAddress_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveAddress.Click
        Try
            If CheckAddress() Then
                If IsNewAddress Then
                    ' The typed name is added and selected before its row exists. The selection
                    ' handler sees an index past the last row and exits early, so the typed values
                    ' stay in the controls for SaveDataset.
                    lstZ1L.Items.Add(lstZ1L.Text)
                    lstZ1L.SelectedIndex = lstZ1L.Items.Count - 1
                    Call SaveDataset(True)
                    ' Writes an audit message through the parent's writer, naming the user and the
                    ' address.
                    Dim sx As String = "frmAdressverwaltung : User " & MyParent._MNUser.User_Name & " created new address " & lstZ1L.Text
                    MyParent._Writer.Save_Message = sx
                End If
                If IsChangedAddress Then
                    Dim sx As String = "frmAdressverwaltung : User " & MyParent._MNUser.User_Name & " edited new address " & lstZ1L.Text
                    MyParent._Writer.Save_Message = sx
                    Call SaveDataset(False)
                End If
                ' Redraws so that the preview shows the layout just stored.
                Call DrawImage()
                cmdSaveAddress.Enabled = False
                txtZ1R.Enabled = False
                txtZ2.Enabled = False
                txtZ3.Enabled = False
                txtImage.Enabled = False
                cmdOpenImage.Enabled = False
                cmdBearbeiten.Enabled = True
                ' After a successful save, FormClosing asks nothing until the next change.
                IsSaved = True
                HasChanged2 = False
            Else
                System.Media.SystemSounds.Hand.Play()
            End If
        Catch ex As Exception
            Call WriteError("Sub cmdSaveAddress_Click", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected row after a rights check and a yes/no question. Index 0 and "nothing
    ''' selected" (-1) are refused with a sound. The row is found by list position, so this relies
    ''' on the list positions matching the row positions.
    ''' </summary>
    Private Sub cmdDeleteAddress_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteAddress.Click
        Try
            Dim index As Integer = lstZ1L.SelectedIndex
            If index > 0 Then
                If MyParent.ShowNoRights Then Exit Sub
                Dim gr As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmAdresse, "MessageBoxAdresseLoeschen"))
                If gr = MsgBoxResult.Yes Then
                    ' Removes the row only if it exists; the list is rebuilt and the fields are
                    ' cleared after a Yes in either case.
                    If dt.Rows.Count - 1 >= index Then
                        dr = dt.Rows(lstZ1L.SelectedIndex)
                        Dim sx As String = "frmAdressverwaltung : User " & MyParent._MNUser.User_Name & " deleted address " & dr("Row1L").ToString
                        MyParent._Writer.Save_Message = sx
                        ' The row is removed from the shared table first, and the whole table is
                        ' then written back to the file.
                        dt.Rows.Remove(dr)
                        Call SaveDataTable()
                    End If
                    ' The rebuilt list selects whichever remaining row carries the flag in column
                    ' 8; with none flagged, nothing is selected.
                    Call FillLists()
                    lstZ1L.Text = String.Empty
                    txtZ1R.Text = String.Empty
                    txtZ2.Text = String.Empty
                    txtZ3.Text = String.Empty
                    txtImage.Text = String.Empty
                End If
            Else
                Media.SystemSounds.Asterisk.Play()
            End If
        Catch ex As Exception
            Call WriteError("Sub cmdDeleteAddress_Click", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the controls into a row by column position: 1 name, 2 to 4 the text rows, 5 image
    ''' path, 6 language, 7 text alignment, 8 selection flag, 9 slider percent, 10 logo position,
    ''' plus Use_Logo by name. It then saves the file, updates the customer object and refreshes the
    ''' parent's preview, in that order.
    ''' </summary>
    Private Sub SaveDataset(ByVal IsNewRow As Boolean)
        Try
            If IsNewRow Then
                dr = dt.NewRow
                ' The id is counted before the row is added. Example: with 3 rows, the new row
                ' gets 4.
                dr(0) = dt.Rows.Count + 1
            Else
                ' An existing row is chosen by the selected list position; no selection, or a
                ' position past the last row, logs an error and saves nothing.
                If lstZ1L.SelectedIndex > -1 Then
                    If lstZ1L.SelectedIndex > dt.Rows.Count - 1 Then
                        Call Media.SystemSounds.Exclamation.Play()
                        MyParent._Writer.Save_Error("frmAdressverwaltung, Sub SaveDataset, lstZ1L.SelectedIndex > dt.Rows.Count - 1 !!! Index = " & lstZ1L.SelectedIndex.ToString(CI))
                        Exit Sub
                    Else
                        dr = dt.Rows(lstZ1L.SelectedIndex)
                    End If
                Else
                    Call Media.SystemSounds.Exclamation.Play()
                    MyParent._Writer.Save_Error("frmAdressverwaltung, Sub SaveDataset, lstZ1L.SelectedIndex = -1 !!!")
                    Exit Sub
                End If
            End If
            dr(1) = lstZ1L.Text
            dr(2) = txtZ1R.Text
            dr(3) = txtZ2.Text
            dr(4) = txtZ3.Text
            dr(5) = txtImage.Text
            dr(6) = lstLanguage.Text
            ' Later checks overwrite earlier ones: with Left and Right both checked, 2 is stored.
            ' CheckAddress requires at least one box, so a value is set whenever Save reaches this
            ' point.
            If chkLeft.Checked Then
                dr(7) = 0
            End If
            If chkCenter.Checked Then
                dr(7) = 1
            End If
            If chkRight.Checked Then
                dr(7) = 2
            End If
            ' Column 8 marks the one row that the next start and FillLists select.
            For Each Zeile As DataRow In dt.Rows
                Zeile(8) = False
            Next
            ' For a new row the flag is set before Add, so the loop above has cleared only the
            ' existing rows.
            dr(8) = True
            dr(9) = TrackBar1.Value
            If rbtImgLeft.Checked Then
                dr(10) = 0
            End If
            If rbtImgCenter.Checked Then
                dr(10) = 1
            End If
            If rbtImgRight.Checked Then
                dr(10) = 2
            End If
            If rbtImgPage.Checked Then
                dr(10) = 3
            End If
            If chkNoLogo.Checked Then MyParent.Use_Logo = False Else MyParent.Use_Logo = True
            dr("Use_Logo") = MyParent.Use_Logo
            ' An existing row is edited in place; only a new row is added to the table.
            If IsNewRow Then dt.Rows.Add(dr)
            ' Each of the three calls has its own Try, so a failing customer update or preview
            ' refresh does not undo the file that was already written.
            Call SaveDataTable()
            Call FillCustomer()
            Call MyParent.Protocol_Preview()
        Catch ex As Exception
            Call WriteError("Sub SaveDataset, IsNewRow = " & IsNewRow.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the file at the parent's Address_Path and writes the whole DataSet there again
    ''' through the parent's writer. If writing fails after the delete, the error is logged and no
    ''' older copy remains at that path.
    ''' </summary>
    Private Sub SaveDataTable()
        Try
            Dim path As String = MyParent.Address_Path
            If IO.File.Exists(path) Then IO.File.Delete(path)
            MyParent._Writer.DS_Save_XML(path, ds, Nothing)
        Catch ex As Exception
            Call WriteError("Sub SaveDataTable", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the current entry into change mode: the texts and the image picker are unlocked,
    ''' and Save is enabled.
    ''' </summary>
    Private Sub cmdBearbeiten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBearbeiten.Click
        IsNewAddress = False
        IsChangedAddress = True
        IsSaved = False
        txtZ1R.Enabled = True
        txtZ2.Enabled = True
        txtZ3.Enabled = True
        txtImage.Enabled = True
        cmdOpenImage.Enabled = True
        cmdSaveAddress.Enabled = True
    End Sub
    Private Sub cmdTestPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTestPrint.Click
        ' The comparison is true only when Ctrl is the sole modifier held, so Ctrl+Shift takes the
        ' False branch.
        If Control.ModifierKeys = Keys.Control Then
            Call MyParent.Print_Protocol(String.Empty, Me.Text, True)
        Else
            Call MyParent.Print_Protocol(String.Empty, Me.Text, False)
        End If
    End Sub
    ''' <summary>
    ''' Validates the fields, clears the selection flag on every row, saves the selected row (which
    ''' sets its flag again) and closes. When no entry is selected, SaveDataset logs an error and
    ''' stores nothing, but the form still closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Try
            If CheckAddress() Then
                For k As Integer = 0 To dt.Rows.Count - 1
                    dr = dt.Rows(k)
                    dr(8) = False
                Next
                Call SaveDataset(False)
                Me.Close()
            Else
                System.Media.SystemSounds.Asterisk.Play()
            End If
        Catch Ex As Exception
            Call WriteError("Sub cmdOK_Click", Ex)
        End Try
    End Sub
#End Region

#Region "Assigns"
    ''' <summary>
    ''' Copies the selected row into the controls, locks the fields and loads the stored logo, or
    ''' the built-in letterhead when the path does not exist. It then disposes the previous logo,
    ''' redraws, and enables Edit and Delete only for entries after the first.
    ''' </summary>
    Private Sub lstZ1L_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstZ1L.SelectedIndexChanged
        Try
            ' An index past the last row occurs right after Save has added a typed name whose row
            ' does not exist yet.
            If lstZ1L.SelectedIndex > dt.Rows.Count - 1 Then
                Call Media.SystemSounds.Exclamation.Play()
                MyParent._Writer.Save_Error("frmAdressverwaltung, Sub lstZ1L_SelectedIndexChanged : Index > dt.Rows.Count - 1 !!! Index = " & lstZ1L.SelectedIndex.ToString(CI))
                Exit Sub
            End If
            If lstZ1L.SelectedIndex = -1 Then
                Call Media.SystemSounds.Exclamation.Play()
                MyParent._Writer.Save_Error("frmAdressverwaltung, Sub lstZ1L_SelectedIndexChanged : Index = -1 !!!")
                Exit Sub
            End If
            dr = dt.Rows(lstZ1L.SelectedIndex)
            txtZ1R.Text = dr(2).ToString
            txtZ2.Text = dr(3).ToString
            txtZ3.Text = dr(4).ToString
            txtImage.Text = dr(5).ToString
            lstLanguage.Text = dr(6).ToString
            ' A DBNull in column 7, 9 or 10 makes CInt throw. The Catch then logs it, leaving the
            ' controls partly filled from the new row.
            Select Case CInt(dr(7))
                Case 0 : chkLeft.Checked = True
                Case 1 : chkCenter.Checked = True
                Case 2 : chkRight.Checked = True
            End Select
            txtZ1R.Enabled = False
            txtZ2.Enabled = False
            txtZ3.Enabled = False
            txtImage.Enabled = False
            cmdOpenImage.Enabled = False
            Select Case CInt(dr(10))
                Case 0 : rbtImgLeft.Checked = True
                Case 1 : rbtImgCenter.Checked = True
                Case 2 : rbtImgRight.Checked = True
                Case 3 : rbtImgPage.Checked = True
            End Select
            ' The stored percentage must lie between 10 and 150, or the assignment throws.
            TrackBar1.Value = CInt(dr(9))
            ' The new image is assigned before the old one is disposed, so the customer object
            ' never holds a disposed image.
            Dim OldImage As Image = FullImage
            If IO.File.Exists(txtImage.Text.Trim) Then
                FullImage = Image.FromFile(txtImage.Text.Trim)
                MyParent._Customer.Image = FullImage
            Else
                FullImage = My.Resources._letter_head
                MyParent._Customer.Image = FullImage
            End If
            If OldImage IsNot Nothing Then OldImage.Dispose()
            Call DrawImage()
            If lstZ1L.SelectedIndex > 0 Then
                cmdBearbeiten.Enabled = True
                cmdDeleteAddress.Enabled = True
            Else
                cmdBearbeiten.Enabled = False
                cmdDeleteAddress.Enabled = False
            End If
            ' Unchecking raises chkNoLogo_CheckedChanged, which puts FullImage back and redraws.
            ' FillLists sets the box again afterwards from the row's Use_Logo value.
            chkNoLogo.Checked = False
        Catch ex As Exception
            Call WriteError("Sub lstZ1L_SelectedIndexChanged, lstZ1L.SelectedIndex = " & lstZ1L.SelectedIndex.ToString(CI), ex)
        End Try
    End Sub
    ''' <summary>
    ''' These are checkboxes, not radio buttons, so several can be checked at once. DrawString,
    ''' SaveDataset and FillCustomer evaluate them in the order left, center, right, so the last
    ''' checked one wins. Any change, unchecking included, counts as a user change after Shown.
    ''' </summary>
    Private Sub chkLeft_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkLeft.CheckedChanged
        If chkLeft.Checked Then Call DrawImage()
        If LoadIsReady Then HasChanged2 = True
    End Sub
    Private Sub chkCenter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCenter.CheckedChanged
        If chkCenter.Checked Then Call DrawImage()
        If LoadIsReady Then HasChanged2 = True
    End Sub
    Private Sub chkRight_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRight.CheckedChanged
        If chkRight.Checked Then Call DrawImage()
        If LoadIsReady Then HasChanged2 = True
    End Sub
    ''' <summary>
    ''' Acts only when the button becomes checked. Left, center and right unlock the slider and
    ''' refresh the percentage label before redrawing.
    ''' </summary>
    Private Sub rbtImgLeft_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtImgLeft.CheckedChanged
        If rbtImgLeft.Checked Then
            TrackBar1.Enabled = True
            lblProzent.Text = TrackBar1.Value.ToString(CI) & " %"
            Call DrawImage()
            If LoadIsReady Then HasChanged2 = True
        End If
    End Sub
    Private Sub rbtImgCenter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtImgCenter.CheckedChanged
        If rbtImgCenter.Checked Then
            TrackBar1.Enabled = True
            lblProzent.Text = TrackBar1.Value.ToString(CI) & " %"
            Call DrawImage()
            If LoadIsReady Then HasChanged2 = True
        End If
    End Sub
    Private Sub rbtImgRight_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtImgRight.CheckedChanged
        If rbtImgRight.Checked Then
            TrackBar1.Enabled = True
            lblProzent.Text = TrackBar1.Value.ToString(CI) & " %"
            Call DrawImage()
            If LoadIsReady Then HasChanged2 = True
        End If
    End Sub
    ''' <summary>
    ''' Page mode fixes the logo at 100 % of the preview width and locks the slider.
    ''' </summary>
    Private Sub rbtImgPage_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtImgPage.CheckedChanged
        If rbtImgPage.Checked Then
            TrackBar1.Value = 100
            lblProzent.Text = "100 %"
            TrackBar1.Enabled = False
            Call DrawImage()
            If LoadIsReady Then HasChanged2 = True
        End If
    End Sub
    ''' <summary>
    ''' Scroll fires only for user moves, not when Value is set from code, so the label is refreshed
    ''' here and in the radio handlers.
    ''' </summary>
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar1.Scroll
        lblProzent.Text = TrackBar1.Value.ToString(CI) & " %"
        Call DrawImage()
        If LoadIsReady Then HasChanged2 = True
    End Sub
    ''' <summary>
    ''' Copies the current controls into the parent's customer object and language. The first entry
    ''' (index 0) always gets the built-in letterhead image. Other entries get the file at txtImage,
    ''' or the letterhead when the file is missing. A checked chkNoLogo finally replaces the image
    ''' with the blank one.
    ''' </summary>
    Private Sub FillCustomer()
        Try
            MyParent._Customer.Index = lstZ1L.SelectedIndex
            MyParent.Protocol_Language = lstLanguage.Text
            MyParent._Customer.Z1L = lstZ1L.Text
            MyParent._Customer.Z1R = txtZ1R.Text
            MyParent._Customer.Z2 = txtZ2.Text
            MyParent._Customer.Z3 = txtZ3.Text
            MyParent._Customer.Image_Name = txtImage.Text
            If lstZ1L.SelectedIndex <> 0 Then
                If IO.File.Exists(txtImage.Text.Trim) Then
                    FullImage = Image.FromFile(txtImage.Text.Trim)
                    MyParent._Customer.Image = FullImage
                Else
                    FullImage = My.Resources._letter_head
                    MyParent._Customer.Image = FullImage
                End If
            Else
                FullImage = My.Resources._letter_head
                MyParent._Customer.Image = FullImage
            End If
            ' Same precedence as in SaveDataset: with Left and Right both checked, Position ends
            ' up as 2.
            If chkLeft.Checked Then MyParent._Customer.Position = 0
            If chkCenter.Checked Then MyParent._Customer.Position = 1
            If chkRight.Checked Then MyParent._Customer.Position = 2
            MyParent._Customer.ImageSize = TrackBar1.Value
            If rbtImgLeft.Checked Then MyParent._Customer.ImagePosition = 0
            If rbtImgCenter.Checked Then MyParent._Customer.ImagePosition = 1
            If rbtImgRight.Checked Then MyParent._Customer.ImagePosition = 2
            If rbtImgPage.Checked Then MyParent._Customer.ImagePosition = 3
            If chkNoLogo.Checked Then
                MyParent.Use_Logo = False
                MyParent._Customer.Image = EmptyImage
            Else
                MyParent.Use_Logo = True
            End If
        Catch ex As Exception
            Call WriteError("Sub FillCustomer", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the fields in screen order and focuses the first one that fails. It returns True only
    ''' when every check passes and False on any exception.
    ''' </summary>
    Private Function CheckAddress() As Boolean
        Try
            ' An empty right part of row one is replaced by one space, so it passes the checks and
            ' is stored as that space.
            If txtZ1R.Text = String.Empty Then
                txtZ1R.Text = " "
            End If
            ' With nothing selected, the entry is accepted only while New or Edit mode is active.
            If lstZ1L.SelectedIndex < 0 And IsChangedAddress = False And IsNewAddress = False Then
                lstZ1L.Focus()
                Return False
            End If
            If lstZ1L.Text = String.Empty Then
                lstZ1L.Focus()
                Return False
            End If
            If txtZ2.Text = String.Empty Then
                txtZ2.Focus()
                Return False
            End If
            If txtZ3.Text = String.Empty Then
                txtZ3.Focus()
                Return False
            End If
            ' An image path is required unless No Logo is checked.
            If txtImage.Text = String.Empty Then
                If chkNoLogo.Checked = False Then
                    txtImage.Focus()
                    Return False
                End If
            End If
            ' Except for the first entry, which uses the built-in letterhead, the path must name
            ' an existing file unless No Logo is checked. A new entry also takes this check, since
            ' its index is not 0.
            If lstZ1L.SelectedIndex <> 0 Then
                If IO.File.Exists(txtImage.Text.Trim) = False Then
                    If chkNoLogo.Checked = False Then
                        txtImage.Focus()
                        Return False
                    End If
                End If
            End If
            ' At least one alignment box must be checked, or the text position would be undefined.
            If chkLeft.Checked = False AndAlso chkCenter.Checked = False AndAlso chkRight.Checked = False Then
                chkCenter.Focus()
                Return False
            End If
        Catch Ex As Exception
            Call WriteError("Function CheckAddress", Ex)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Draws the three text rows near the bottom edge of the preview. The vertical positions are
    ''' measured in bold line heights h from the image height H: H - 4h, H - 2.5h and H - h.
    ''' Example: with H = 200 and h = 13, the rows start at 148, 167.5 and 187. The margin is 5 px
    ''' on the left or right; centered rows use (W - w) / 2.
    ''' </summary>
    Private Sub DrawString()
        Try
            ' The previous Graphics is released before a new one is made on the current preview
            ' image.
            If btgr IsNot Nothing Then btgr.Dispose()
            btgr = Graphics.FromImage(Pic.Image)
            Dim x As Single = 0
            Dim y As Single = 0
            Dim w As Single = 0
            Dim str As String = lstZ1L.Text
            y = Pic.Image.Height - 4 * btgr.MeasureString(str, Font8Bold).Height
            If chkLeft.Checked Then x = 5
            If chkCenter.Checked Then
                str = lstZ1L.Text & " "
                ' Row one's bold name, a space and the regular text are measured together, so the
                ' pair is aligned as one unit.
                w = btgr.MeasureString(str, Font8Bold).Width
                str = txtZ1R.Text
                w += btgr.MeasureString(str, Font8Normal).Width
                ' Example: with W = 600 and a combined width of 80 + 120 = 200, the row starts at
                ' x = 200.
                w = (Pic.Image.Width - w) / 2
                x = w
            End If
            If chkRight.Checked Then
                str = lstZ1L.Text & " "
                w = btgr.MeasureString(str, Font8Bold).Width
                str = txtZ1R.Text
                w += btgr.MeasureString(str, Font8Normal).Width
                ' Example: 600 - 5 - 200 = 395, which leaves a 5 px right margin.
                w = Pic.Image.Width - 5 - w
                x = w
            End If
            str = lstZ1L.Text
            btgr.DrawString(str, Font8Bold, brush, x, y)
            ' Advances past the name plus one space, so the regular text follows on the same line.
            x += btgr.MeasureString(str & " ", Font8Bold).Width
            str = txtZ1R.Text
            btgr.DrawString(str, Font8Normal, brush, x, y)
            y = CSng(Pic.Image.Height - 2.5 * btgr.MeasureString(str, Font8Bold).Height)
            If chkLeft.Checked Then x = 5
            If chkCenter.Checked Then
                str = txtZ2.Text
                w = btgr.MeasureString(str, Font8Normal).Width
                w = (Pic.Image.Width - w) / 2
                x = w
            End If
            If chkRight.Checked Then
                str = txtZ2.Text
                w = btgr.MeasureString(str, Font8Normal).Width
                w = Pic.Image.Width - 5 - w
                x = w
            End If
            str = txtZ2.Text
            btgr.DrawString(str, Font8Normal, brush, x, y)
            y = Pic.Image.Height - btgr.MeasureString(str, Font8Bold).Height
            If chkLeft.Checked Then x = 5
            If chkCenter.Checked Then
                str = txtZ3.Text
                w = btgr.MeasureString(str, Font8BoldItalic).Width
                w = (Pic.Image.Width - w) / 2
                x = w
            End If
            If chkRight.Checked Then
                str = txtZ3.Text
                w = btgr.MeasureString(str, Font8BoldItalic).Width
                w = Pic.Image.Width - 5 - w
                x = w
            End If
            str = txtZ3.Text
            btgr.DrawString(str, Font8BoldItalic, brush, x, y)
        Catch Ex As Exception
            Call WriteError("Sub DrawString", Ex)
        End Try
    End Sub
    ''' <summary>
    ''' With True it builds a fixed 300 x 50 white bitmap. With False it builds a white bitmap the
    ''' size of FullImage, so the blank logo has the same size as the real one. The result becomes
    ''' EmptyImage, and lblPixel shows the customer image's size unless No Logo is checked.
    ''' </summary>
    Private Sub InitialzeEmptyImage(ByVal IsLoad As Boolean)
        Try
            If IsLoad Then
                bmp = New Bitmap(300, 50)
            Else
                bmp = New Bitmap(FullImage.Width, FullImage.Height)
            End If
            btgr = Graphics.FromImage(bmp)
            btgr.Clear(Color.White)
            EmptyImage = bmp
            If chkNoLogo.Checked Then
                lblPixel.Text = String.Empty
            Else
                lblPixel.Text = MyParent._Customer.Image.Width.ToString(CI) & " x " & MyParent._Customer.Image.Height.ToString(CI) & " px"
            End If
        Catch ex As Exception
            Call WriteError("Sub InitialzeEmptyImage, IsLoad = " & IsLoad.ToString, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the preview with a new white bitmap the size of the PictureBox. The old preview is
    ''' disposed only after the PictureBox holds the new one. All layout math in DrawString and
    ''' DrawImage uses this bitmap's size.
    ''' </summary>
    Private Sub ClearImage()
        Try
            Dim OldPreview As Image = Pic.Image
            If btgr IsNot Nothing Then btgr.Dispose()
            bmp = New Bitmap(Pic.Width, Pic.Height)
            btgr = Graphics.FromImage(bmp)
            btgr.Clear(Color.White)
            Pic.Image = bmp
            If OldPreview IsNot Nothing Then OldPreview.Dispose()
            If chkNoLogo.Checked Then
                lblPixel.Text = String.Empty
            Else
                lblPixel.Text = MyParent._Customer.Image.Width.ToString(CI) & " x " & MyParent._Customer.Image.Height.ToString(CI) & " px"
            End If
        Catch Ex As Exception
            Call WriteError("Sub ClearImage", Ex)
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the whole preview. The text is drawn first and the logo afterwards, so a logo tall
    ''' enough to reach the text rows covers them.
    ''' </summary>
    Private Sub DrawImage()
        Try
            Call ClearImage()
            Call DrawString()
            ' The width is the slider percentage of the preview width, and the height keeps the
            ' logo's aspect ratio. Example: a 600 px preview at 50 % gives a width of 300. A 1000
            ' x 250 logo then gives a height of 250 / 1000 x 600 x 50 / 100 = 75.
            Dim LogoBreite As Integer = CInt(Pic.Image.Width * TrackBar1.Value / 100)
            Dim LogoHoehe As Integer = CInt(MyParent._Customer.Image.Height / MyParent._Customer.Image.Width * Pic.Image.Width * TrackBar1.Value / 100)
            Dim X As Integer = 0
            Dim Y As Integer = 0
            'Links
            If rbtImgLeft.Checked Then
                X = 0
                Y = 0
            End If
            'Zentriert
            If rbtImgCenter.Checked Then
                ' Example: (600 - 300) / 2 = 150. CInt rounds halves to even, so (600 - 301) / 2 =
                ' 149.5 becomes 150.
                X = CInt((Pic.Image.Width - LogoBreite) / 2)
                Y = 0
            End If
            'Rechts
            If rbtImgRight.Checked Then
                X = Pic.Image.Width - LogoBreite
                Y = 0
            End If
            ' The slider is fixed at 100 here, so the logo fills the full width from the top-left
            ' corner.
            If rbtImgPage.Checked Then
                X = 0
                Y = 0
            End If
            ' The height is carried in the rectangle, but ScaleImage works out its own height from
            ' the width.
            Dim rect As New Rectangle(X, Y, LogoBreite, LogoHoehe)
            Call ScaleImage(btgr, MyParent._Customer.Image, rect)
        Catch ex As Exception
            Call WriteError("Sub DrawImage", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Works out the image's physical size in inches from its resolution, then scales it so the
    ''' drawn width equals rect.Width; the height follows by the same factor. Example: a 1000 x 250
    ''' px image at 96 dpi is about 10.42 x 2.60 inches. A 300 px target width gives a factor of
    ''' 28.8 and a 300 x 75 drawing.
    ''' </summary>
    Private Sub ScaleImage(ByRef grfx As Graphics, ByVal img As Image, ByVal rect As Rectangle)
        Try
            'grfx = Graphics for panel for making picture box
            'img = basic global picture object
            'rect = picture Rectangle
            Dim szf As New SizeF(img.Width / img.HorizontalResolution, img.Height / img.VerticalResolution)
            Dim scale As Single = rect.Width / szf.Width
            szf.Width = szf.Width * scale
            szf.Height = szf.Height * scale
            grfx.DrawImage(img, CSng(rect.X), CSng(rect.Y), szf.Width, szf.Height)
            grfx.DrawImage(img, CSng(rect.X), CSng(rect.Y), szf.Width, szf.Height)
        Catch ex As Exception
            Call WriteError("Sub ScaleImage", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Swaps the customer image between the blank image and the loaded logo, then redraws. After
    ''' Shown the swap counts as a user change.
    ''' </summary>
    Private Sub chkNoLogo_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNoLogo.CheckedChanged
        If chkNoLogo.Checked Then
            MyParent._Customer.Image = EmptyImage
        Else
            MyParent._Customer.Image = FullImage
        End If
        Call DrawImage()
        If LoadIsReady Then HasChanged2 = True
    End Sub
    ''' <summary>
    ''' Any change after Shown counts, including text set by code when another address is selected.
    ''' </summary>
    Private Sub txtImage_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtImage.TextChanged
        If LoadIsReady Then HasChanged2 = True
    End Sub
    ''' <summary>
    ''' Rebuilds the name list from the table. A row without a name gets no list entry. DBNull
    ''' values in columns 2 to 5 and 8 are written back into the table as empty text or False.
    ''' </summary>
    Private Sub FillLists()
        Try
            lstZ1L.Items.Clear()
            For r As Integer = 0 To dt.Rows.Count - 1
                dr = dt.Rows(r)
                If dr(1) Is System.DBNull.Value Then
                    Continue For
                End If
                If dr(8) Is System.DBNull.Value Then
                    dr(8) = False
                End If
                If dr(2) Is System.DBNull.Value Then
                    dr(2) = String.Empty
                End If
                If dr(3) Is System.DBNull.Value Then
                    dr(3) = String.Empty
                End If
                If dr(4) Is System.DBNull.Value Then
                    dr(4) = String.Empty
                End If
                If dr(5) Is System.DBNull.Value Then
                    dr(5) = String.Empty
                End If
                lstZ1L.Items.Add(dr(1).ToString)
                ' If several rows carry the flag, the last one wins. Its Use_Logo column is written
                ' with the row (SaveDataset, and the default row of the first start).
                If CBool(dr(8)) Then
                    ' Setting the index raises lstZ1L_SelectedIndexChanged, which loads the row.
                    ' The assignments below then set the fields again, and set chkNoLogo after the
                    ' handler has unchecked it.
                    lstZ1L.SelectedIndex = r
                    txtZ1R.Text = dr(2).ToString
                    txtZ2.Text = dr(3).ToString
                    txtZ3.Text = dr(4).ToString
                    txtImage.Text = dr(5).ToString
                    ' A DBNull in Use_Logo makes CBool throw, which ends the listing through the
                    ' Catch.
                    If CBool(dr("Use_Logo")) Then
                        chkNoLogo.Checked = False
                        MyParent.Use_Logo = True
                    Else
                        chkNoLogo.Checked = True
                        MyParent.Use_Logo = False
                    End If
                End If
            Next
        Catch ex As Exception
            Call WriteError("Sub FillLists", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Asks before closing when layout settings have changed, or when New or Edit mode has not
    ''' ended with a save. "No" keeps the window open; "Yes" closes it without saving.
    ''' </summary>
    Private Sub frmAdressverwaltunbg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Me.IsDisposed = False Then
                If HasChanged2 OrElse ((IsChangedAddress OrElse IsNewAddress) AndAlso IsSaved = False) Then
                    Dim gr As Integer = MyParent.My_Warn_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmAdressverwaltung, "Geändert"))
                    If gr = MsgBoxResult.No Then e.Cancel = True
                End If
            End If
        Catch Ex As Exception
            Call WriteError("Sub frmAdressverwaltunbg_FormClosing", Ex)
        End Try
    End Sub

#Region "IMN_FormX Member"
    ''' <summary>
    ''' Entsorgt alle Objekte und Variablen des Formulars.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' Does nothing on a disposed form. Otherwise it releases the fonts, the bitmap, the brush
        ' and the Graphics through the parent's DisposeObject and drops every reference, the
        ' parent included.
        If Me.IsDisposed Then Exit Sub
        ds = Nothing : dt = Nothing : dr = Nothing : LoadIsReady = False
        Call frmDataexport.DisposeObject(Font8Normal) : Call frmDataexport.DisposeObject(Font8Bold) : Call frmDataexport.DisposeObject(Font8BoldItalic)
        Call frmDataexport.DisposeObject(bmp) : Call frmDataexport.DisposeObject(brush) : Call frmDataexport.DisposeObject(btgr)
        LastImagePath = String.Empty : LastImagePath = Nothing
        IsNewAddress = False : IsChangedAddress = False : EmptyImage = Nothing : FullImage = Nothing : IsSaved = False : CI = Nothing
        HasChanged2 = False : MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Schreibt einen Fehlereintrag.
    ''' </summary>
    ''' <param name="Caller">Die fehlerauslösende Methode.</param>
    ''' <param name="e">Die Ausnahme.</param>
    ''' <remarks></remarks>
    Private Sub WriteError(ByVal Caller As String, ByRef e As System.Exception) Implements IMN_ALL.WriteError
        ' Builds a message from a resource prefix, this form's type name, the caller and the full
        ' exception text, and hands it to the parent's error writer. Failures while reporting are
        ' swallowed, so reporting cannot throw out of the Catch blocks that call it.
        Try
            Dim s As String = My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller _
                              & vbNewLine & e.ToString
            MyParent.WriteErrorM(s, e)
        Catch ex As Exception

        End Try

    End Sub
#End Region


End Class
