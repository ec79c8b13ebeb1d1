' Sets up the data-export form's device profile, exclusion list, protocol letterhead and interface
' texts. SetPhotometer builds a device description from Last_Photometer and switches menus and
' buttons to match it; DisableMenu is its helper for models without sample-place editing. The
' exclusion list is either read from or written to a file path, and CreateNewCom then hands it to
' a newly built remote-control object, so the list must be filled before that call.
' InitializeAddress writes a default address table, InitializeCustomer_1 copies the same defaults
' into _Customer, and InitializeCustomer_2 loads the selected row of an existing table.
' Protocol_Preview paints _Customer as the form background, and _SetText applies localized texts
' here and in every open child window.
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Drawing2D
Imports System.Threading.Thread
Imports System.Text

Partial Friend Class frmDataexport
    Inherits Form

#Region "Version 5"
    ''' <summary>
    ''' Replaces _Photometer with a fresh device object configured for Last_Photometer, then sets
    ''' the enabled and visible state of the measuring, statistics and method menus from it. Errors
    ''' are logged through WriteError and leave the controls in whatever state they had reached.
    ''' </summary>
    Private Sub SetPhotometer()
        Try
            ' These items are made visible first so each call starts from the same menu layout;
            ' the Linus branch and DisableMenu then hide items again for the models that lack
            ' them.
            mnMethode.Visible = True
            mnProbeorte.Visible = True
            ToolStripSeparator16.Visible = True
            ' A new object is created on every call, so settings from a previously chosen model
            ' never carry over; a model with no Case below keeps the clsGerät defaults.
            _Photometer = New clsGerät
            With _Photometer
                .PhotometerType = Last_Photometer
                Select Case Last_Photometer
                    ' The D500 branch sets no baud rate, wait time or USB flag, so those stay at
                    ' the clsGerät defaults.
                    Case enumPhotometer.D500
                        .Text = "500 D"
                        .Photometer = "500_D"
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"

                    Case enumPhotometer.D400
                        .Text = "400 D"
                        .Photometer = "400_D"
                        .Wartezeit = 1
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"

                    Case enumPhotometer.D350
                        .Text = "350 D"
                        .Photometer = "350_D"
                        .Wartezeit = 1
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"

                    Case enumPhotometer.D300
                        .Baudrate = 9600
                        .Text = "300 D"
                        .Photometer = "300_D"
                        .Wartezeit = 3
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"

                    Case enumPhotometer.D250
                        .Baudrate = 9600
                        .Text = "250 D"
                        .Photometer = "250_D"
                        .Wartezeit = 3
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"

                    ' This model also turns off online measurement and method creation, which the
                    ' code after the Select turns into disabled buttons and menu items.
                    Case enumPhotometer.Lumi
                        .Baudrate = 38400
                        .Separator = vbTab
                        .Text = "BioFix Lumi-10"
                        .Photometer = "Lumi-10"
                        .Wartezeit = 2
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"
                        .AllowOnlineMeasurement = False
                        .AllowMethodCreation = False
                        DisableMenu()

                    Case enumPhotometer.Linus
                        .Baudrate = 9600
                        .Text = "LINUS"
                        .Photometer = "LINUS"
                        .Wartezeit = 3
                        .IstUSB = False
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"
                        mnMethode.Visible = False

                    Case enumPhotometer.PF12
                        .Text = "PF-12"
                        .Photometer = "PF-12"
                        .Seriennummer = "---"
                        .Version = "---"
                        .SoftwareVersion = "---"
                        .AllowOnlineMeasurement = False

                    ' PF-3 and PF-12 plus get a start sequence of STX, "X" and ETX and a wait time
                    ' of 1.2. They set no serial number or version fields, so those keep the
                    ' clsGerät defaults.
                    Case enumPhotometer.PF3
                        .Startzeichen = Chr(2) & "X" & Chr(3)
                        .Text = "PF-3"
                        .Photometer = "PF-3"
                        .Wartezeit = 1.2
                        .AllowOnlineMeasurement = False
                        DisableMenu()

                    Case enumPhotometer.PF12P
                        .Startzeichen = Chr(2) & "X" & Chr(3)
                        .Text = "PF-12 plus"
                        .Photometer = "PF-12 plus"
                        .Wartezeit = 1.2
                        .AllowOnlineMeasurement = False
                        DisableMenu()
                End Select
            End With

            ' When AllowOnlineMeasurement is False, as it is for Lumi, PF-12, PF-3 and PF-12 plus,
            ' the online menu, the measure button and the statistics button are disabled.
            If Not _Photometer.AllowOnlineMeasurement Then
                mnOnline.Enabled = False
                btnMessen.Enabled = False
                btnStatistik.Enabled = False
            Else
                mnOnline.Enabled = True
                btnMessen.Enabled = True
                btnStatistik.Enabled = True
            End If

            ' This runs after DisableMenu. DisableMenu shows the method center for Lumi, but this
            ' check hides it again, so only PF-3 and PF-12 plus end with it visible.
            If Last_Photometer = enumPhotometer.PF12P OrElse Last_Photometer = enumPhotometer.PF3 Then
                mnMethodCenter.Visible = True
            Else
                mnMethodCenter.Visible = False
            End If

            ' btnStatistik is assigned a second time here, so its final state follows
            ' AllowMethodCreation rather than the online check above. For example, Lumi sets both
            ' flags to False, so the button stays disabled.
            mnMethode.Enabled = _Photometer.AllowMethodCreation
            btnStatistik.Enabled = mnMethode.Enabled

        Catch ex As Exception
            WriteError("Sub SetPhotometer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called from the Lumi, PF-3 and PF-12 plus branches. It hides sample-place editing and its
    ''' separator and clears Change_Sample_Place. The method-center visibility it sets is decided
    ''' again by SetPhotometer after the Select.
    ''' </summary>
    Private Sub DisableMenu()
        mnProbeorte.Visible = False
        mnMethodCenter.Visible = True
        ToolStripSeparator16.Visible = False
        Change_Sample_Place = False
    End Sub

    ''' <summary>
    ''' Reads the exclusion list from Pfad into Exclusions, one entry per line. Splitting on CR and
    ''' then removing LF accepts both CRLF and CR-only line ends, while a file using LF alone yields
    ''' a single entry. An empty file gives one empty-string entry. On a read error, Exclusions
    ''' stays as it was and the error is logged.
    ''' </summary>
    Private Sub LoadExclusionPath(ByVal Pfad As String)
        Try
            ' The encoding name comes from a resource, and CreateExclusionPath uses the same
            ' encoding, so a file written there reads back unchanged.
            Dim EncWin1252 As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)

            Dim _Load As String = _Writer.ReadText(Pfad, FileMode.Open, EncWin1252)
            Exclusions = _Load.Split(ChrW(13))
            For I As Integer = 0 To Exclusions.GetUpperBound(0)
                Exclusions(I) = Exclusions(I).Replace(ChrW(10), String.Empty)
            Next

        Catch ex As Exception
            WriteError("Sub LoadExclusionPath, Pfad = " & Pfad.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the default five-entry exclusion list to Pfad, where FileMode.Create overwrites any
    ''' existing file. It then fills Exclusions with the same entries, so the caller does not need
    ''' to run LoadExclusionPath afterwards.
    ''' </summary>
    Private Sub CreateExclusionPath(ByVal Pfad As String)
        Try
            Dim EncWin1252 As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252)

            ' The entries are joined with CRLF and have no trailing line break. Read back by
            ' LoadExclusionPath, this gives exactly the five entries and no empty last element.
            Dim _Save As String = "Mobile Broadband Module" & ChrW(13) & ChrW(10) & "UMTS" & ChrW(13) & ChrW(10) & "ISDN" & ChrW(13) & ChrW(10) & "Tooth" & ChrW(13) & ChrW(10) & "IR"
            _Writer.SaveText(_Save, Pfad, FileMode.Create, EncWin1252)

            ' ReDim with an upper bound of 4 gives five slots. If SaveText throws, this step is
            ' skipped and Exclusions keeps its earlier contents.
            ReDim Exclusions(4)
            Exclusions(0) = "Mobile Broadband Module"
            Exclusions(1) = "UMTS"
            Exclusions(2) = "ISDN"
            Exclusions(3) = "Tooth"
            Exclusions(4) = "IR"

        Catch ex As Exception
            WriteError("Sub CreateExclusionPath, Pfad = " & Pfad.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Paints a 522×230 preview of the protocol header from _Customer: the logo, three text lines
    ''' and a language line. It then makes the preview the form's background. The previous
    ''' background bitmap is disposed only after the new one is assigned.
    ''' </summary>
    Friend Sub Protocol_Preview()
        Try
            Dim oldImage As Image = MyBackgroundImage
            MyBackgroundImage = New Bitmap(522, 230)
            Using bgg As Graphics = Graphics.FromImage(MyBackgroundImage)

            Using DrawFont1 As Font = New Font(My.Resources.Arial, 8, FontStyle.Bold)
                Using DrawFont1ItalicBold As Font = New Font(My.Resources.Arial, 8, FontStyle.Bold Or FontStyle.Italic)
                    Using DrawFont1Italic As Font = New Font(My.Resources.Arial, 8, FontStyle.Regular)
                        Using DrawBrush As SolidBrush = New SolidBrush(Color.Black)

                            bgg.Clear(Color.White)

                            With _Customer
                                ' The logo width is a percentage of the 522-pixel canvas, and the
                                ' height keeps the image's aspect ratio. For example, a 400×200
                                ' image at ImageSize 50 gives a width of 261 and a height of
                                ' 200/400×522×50/100 = 130.5, which CInt rounds to even, giving
                                ' 130.
                                Dim _width As Integer = CInt(522 * .ImageSize / 100)
                                Dim _Height As Integer = CInt(.Image.Height / .Image.Width * 522 * .ImageSize / 100)

                                Dim _Posx As Integer = 0
                                Dim _Posy As Integer = 0

                                ' ImagePosition 1 centres the logo on the top edge and 2
                                ' right-aligns it; 0, 3 and any other value leave it at the
                                ' top-left corner. For example, a width of 261 centred gives
                                ' (522−261)/2 = 130.5, which rounds to 130.
                                If .ImagePosition = 0 Then
                                    _Posx = 0
                                    _Posy = 0
                                End If

                                If .ImagePosition = 1 Then
                                    _Posx = CInt((522 - _width) / 2)
                                    _Posy = 0
                                End If

                                If .ImagePosition = 2 Then
                                    _Posx = 522 - _width
                                    _Posy = 0
                                End If

                                If .ImagePosition = 3 Then
                                    _Posx = 0
                                    _Posy = 0
                                End If

                                Dim DestRect As New Rectangle(_Posx, _Posy, _width, _Height)

                                ' When the logo is turned off, _Customer.Image itself is replaced
                                ' by a blank white bitmap of the same size. The layout keeps the
                                ' same logo area, but _Customer holds the blank image from then
                                ' on.
                                If Not .Use_Logo Then
                                    Using B As New Bitmap(.Image.Width, .Image.Height)
                                        Using g = Graphics.FromImage(B)
                                            g.Clear(Color.White)
                                        End Using
                                        .Image = DirectCast(B.Clone, Image)
                                    End Using
                                End If

                                ScaleImage(bgg, .Image, DestRect)

                                'Zentral mit Text2 (Z1L, Z1R)
                                Dim _PosY1a As Integer = 0
                                ' The three text lines are placed upwards from the bottom edge:
                                ' the first at 230 minus four line heights, the second at 230
                                ' minus 2.5 and the third at 230 minus one. With a 14-pixel line
                                ' height they start at y 174, 195 and 216. Position 0 sets a
                                ' 5-pixel left margin, 1 centres the line and 2 right-aligns it
                                ' against 517.
                                Dim _Text As String = .Z1L

                                'Zentral Z2L
                                _Posy = CInt(230 - (4 * bgg.MeasureString(_Text, DrawFont1).Height))

                                'Zentralzeile2 - Links
                                If .Position = 0 Then _Posx = 5

                                'Zentralzeile2 - Zentral
                                If .Position = 1 Then
                                    ' The first line has two parts, Z1L in bold followed by a
                                    ' space and then Z1R in regular, so the combined width of both
                                    ' is measured for centring. For example, widths of 100 and 80
                                    ' give x = (522−180)/2 = 171.
                                    _Text = .Z1L & " "
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1).Width)
                                    _Text = .Z1R
                                    _PosY1a = CInt(_PosY1a + bgg.MeasureString(_Text, DrawFont1Italic).Width)
                                    _PosY1a = CInt((522 - _PosY1a) / 2)
                                    _Posx = _PosY1a
                                End If

                                'Zentralzeile2 - Rechts
                                If .Position = 2 Then
                                    _Text = .Z1L & " "
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1).Width)
                                    _Text = .Z1R
                                    _PosY1a = CInt(_PosY1a + bgg.MeasureString(_Text, DrawFont1Italic).Width())
                                    _PosY1a = 517 - _PosY1a
                                    _Posx = _PosY1a
                                End If

                                ' Z1R starts where Z1L plus one space ends, so both parts sit on
                                ' one line with a single gap.
                                _Text = .Z1L
                                bgg.DrawString(_Text, DrawFont1, DrawBrush, _Posx, _Posy)
                                _Posx = CInt(_Posx + bgg.MeasureString((_Text & " "), DrawFont1).Width)
                                _Text = .Z1R
                                bgg.DrawString(_Text, DrawFont1Italic, DrawBrush, _Posx, _Posy)

                                'Z2L
                                _Posy = CInt(230 - 2.5 * bgg.MeasureString(_Text, DrawFont1).Height)

                                'Continue with Text3 (Z2L)
                                If .Position = 0 Then _Posx = 5

                                'Zentralzeile2 - Zentral
                                If .Position = 1 Then
                                    _Text = .Z2
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1Italic).Width)
                                    _PosY1a = CInt((522 - _PosY1a) / 2)
                                    _Posx = _PosY1a
                                End If

                                'Zentralzeile2 - Rechts
                                If .Position = 2 Then
                                    _Text = .Z2
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1Italic).Width())
                                    _PosY1a = 517 - _PosY1a
                                    _Posx = _PosY1a
                                End If

                                ' Z2 is drawn in the regular font, the same font its width is
                                ' measured in above.
                                _Text = .Z2
                                bgg.DrawString(_Text, DrawFont1Italic, DrawBrush, _Posx, _Posy)
                                _Posy = CInt(230 - bgg.MeasureString(_Text, DrawFont1).Height)

                                'Continue with footer (Z3L)
                                If .Position = 0 Then _Posx = 5

                                'Zentralzeile2 - Zentral
                                If .Position = 1 Then
                                    _Text = .Z3
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1ItalicBold).Width)
                                    _PosY1a = CInt((522 - _PosY1a) / 2)
                                    _Posx = _PosY1a
                                End If

                                'Zentralzeile2 - Rechts
                                If .Position = 2 Then
                                    _Text = .Z3
                                    _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1ItalicBold).Width())
                                    _PosY1a = 517 - _PosY1a
                                    _Posx = _PosY1a
                                End If

                                ' The footer line Z3 uses the bold-italic font, the same font
                                ' measured for its alignment.
                                _Text = .Z3
                                bgg.DrawString(_Text, DrawFont1ItalicBold, DrawBrush, _Posx, _Posy)

                                'Continue with language (footer)
                                _Posy = 115
                                ' The language label is always centred horizontally at y 115,
                                ' regardless of Position.
                                _Text = _lang.GetLangVal(My.Resources.General, "Protocol language") & " : " & .Language
                                _PosY1a = CInt(bgg.MeasureString(_Text, DrawFont1).Width)
                                _PosY1a = CInt((522 - _PosY1a) / 2)
                                _Posx = _PosY1a
                                bgg.DrawString(_Text, DrawFont1ItalicBold, DrawBrush, _Posx, _Posy)

                            End With

                            Me.BackgroundImage = MyBackgroundImage
                        End Using
                    End Using
                End Using
            End Using
            End Using
            ' Disposal comes after Me.BackgroundImage points to the new bitmap; disposing the old
            ' one first would leave the form painting a disposed image.
            If oldImage IsNot Nothing Then oldImage.Dispose()

        Catch ex As Exception
            WriteError("Sub Protocol_Preview", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the remote-control object. The old one is disposed before the new one is created,
    ''' and the new one receives this form and the current Exclusions array, so the exclusion list
    ''' must be loaded or created beforehand.
    ''' </summary>
    Friend Sub CreateNewCom()
        Try
            If _Com1 IsNot Nothing Then _Com1.Dispose()
            _Com1 = Nothing
            ' Pending window messages are processed twice between disposing the old object and
            ' creating the new one.
            Application.DoEvents()
            Application.DoEvents()
            _Com1 = New clsRemoteControl
            With _Com1
                .Set_My_Parent = Me
                .Set_Exclusions = Exclusions
            End With

        Catch ex As Exception
            WriteError("Sub CreateNewCom", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears ds_Adresse and builds a twelve-column address table with one default row. It saves
    ''' the table with its schema to Address_Path, which keeps the column types when the file is
    ''' read back, and then loads the same defaults into _Customer.
    ''' </summary>
    Private Sub InitializeAddress()
        Try
            ds_Adresse.Clear()

            dtAdresse = New DataTable
            dtAdresse.Locale = CI
            'Set column names
            dtAdresse.Columns.Add("Index", Type.GetType(My.Resources.SysInt32))
            dtAdresse.Columns.Add("Row1L", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Row1R", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Row2", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Row3", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Image", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Language", Type.GetType(My.Resources.SysStr))
            dtAdresse.Columns.Add("Position", Type.GetType(My.Resources.SysInt32))
            dtAdresse.Columns.Add("Selected", Type.GetType(My.Resources.SysBool))
            dtAdresse.Columns.Add("ImageSize", Type.GetType(My.Resources.SysInt32))
            dtAdresse.Columns.Add("ImagePosition", Type.GetType(My.Resources.SysInt32))
            dtAdresse.Columns.Add("Use_Logo", Type.GetType(My.Resources.SysBool))

            ' The default row sits at index 0, is marked Selected and has image path "---", which
            ' InitializeCustomer_2 treats as the built-in letterhead. Its values match those set
            ' by InitializeCustomer_1, so _Customer and the file agree.
            Dim newRow As DataRow = dtAdresse.NewRow
            newRow.Item(0) = 1
            newRow.Item(1) = _lang.GetLangVal("PR", "Firma1")
            newRow.Item(2) = _lang.GetLangVal("PR", "Firma2")
            newRow.Item(3) = _lang.GetLangVal("PR", "Firma3")
            newRow.Item(4) = _lang.GetLangVal(My.Resources.General, "Companyemail")
            newRow.Item(5) = "---"
            newRow.Item(6) = Language
            newRow.Item(7) = 1
            newRow.Item(8) = True
            newRow.Item(9) = 100
            newRow.Item(10) = 3
            newRow.Item(11) = True

            dtAdresse.Rows.Add(newRow)

            ds_Adresse.Tables.Add(dtAdresse)
            ds_Adresse.WriteXml(Address_Path, XmlWriteMode.WriteSchema)
            InitializeCustomer_1()

        Catch ex As Exception
            WriteError("Sub InitializeAddress", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills _Customer with the built-in letterhead and localized default texts. It serves as the
    ''' fallback whenever the address table is empty, the selected image file is missing, or no
    ''' usable row is found.
    ''' </summary>
    Private Sub InitializeCustomer_1()
        Try
            With _Customer
                .Image = My.Resources._letter_head
                .Image_Name = "---"
                .Index = 1
                .Language = Language
                .Position = 1
                .Z1L = _lang.GetLangVal("PR", "Firma1")
                .Z1R = _lang.GetLangVal("PR", "Firma2")
                .Z2 = _lang.GetLangVal("PR", "Firma3")
                .Z3 = _lang.GetLangVal(My.Resources.General, "Companyemail")
                .ImageSize = 100
                .ImagePosition = 3
                .Use_Logo = True
            End With

        Catch ex As Exception
            WriteError("Sub InitializeCustomer_1", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads _Customer from the selected row of the address table already held in ds_Adresse. An
    ''' empty table beeps and falls back to the defaults.
    ''' </summary>
    Private Sub InitializeCustomer_2()
        Try
            If ds_Adresse.Tables(0).Rows.Count = 0 Then
                Beep()
                InitializeCustomer_1()
                Exit Sub
            End If

            Dim _dtRow As DataRow = Nothing
            Dim _Counter As Integer = -99

            ' If the table has no Use_Logo column, the column is appended with True in each row,
            ' so the later read of column 11 finds a Boolean. This relies on the other eleven
            ' columns already being present, so that the new column lands at index 11.
            If Not ds_Adresse.Tables(0).Columns.Contains("Use_Logo") Then
                Dim dtTemp As New DataColumn("Use_Logo", Type.GetType(My.Resources.SysBool))

                ds_Adresse.Tables(0).Columns.Add(dtTemp)

                For _Counter = 0 To ds_Adresse.Tables(0).Rows.Count - 1
                    _dtRow = ds_Adresse.Tables(0).Rows(_Counter)
                    _dtRow.Item("Use_Logo") = True
                Next
            End If

            ' Picks the first row whose Selected column, index 8, is True.
            For _Counter = 0 To ds_Adresse.Tables(0).Rows.Count - 1
                _dtRow = ds_Adresse.Tables(0).Rows(_Counter)
                ' If no row is marked Selected, the loop ends with _Counter equal to Rows.Count
                ' and _dtRow on the last row. _Counter is then set back to that row's index.
                If CBool(_dtRow.Item(8)) Then Exit For
            Next
            If _Counter = ds_Adresse.Tables(0).Rows.Count Then _Counter -= 1

            Dim _ImagePath As String = _dtRow.Item(5).ToString.Trim

            ' A selected row after the first must name an existing image file; otherwise the
            ' defaults are loaded instead. Index is stored one-based, so a selected third row
            ' (_Counter 2) gives Index 3.
            If _Counter > 0 Then   'Falls eine Image gewählt wurde und die Datei nicht vorhanden ist
                If IO.File.Exists(_ImagePath) Then
                    With _Customer
                        .Image = Image.FromFile(_ImagePath)
                        .Image_Name = _ImagePath
                        .Index = _Counter + 1
                        .Position = CInt(_dtRow.Item(7))
                        .Z1L = _dtRow.Item(1).ToString
                        .Z1R = _dtRow.Item(2).ToString
                        .Z2 = _dtRow.Item(3).ToString
                        .Z3 = _dtRow.Item(4).ToString
                        .ImageSize = CInt(_dtRow.Item(9))
                        .ImagePosition = CInt(_dtRow.Item(10))
                        .Use_Logo = CBool(_dtRow.Item(11))
                    End With
                Else
                    InitializeCustomer_1()
                    Exit Sub
                End If
            Else
                ' The first row stands for the built-in letterhead. Its image path is ignored and
                ' Use_Logo is forced to True, while the texts and layout come from the row.
                If _Counter = 0 Then

                    'Eigene Dateneinfügen
                    With _Customer
                        .Image = My.Resources._letter_head
                        .Image_Name = "---"
                        .Index = _Counter + 1
                        .Position = CInt(_dtRow.Item(7))
                        .Z1L = _dtRow.Item(1).ToString
                        .Z1R = _dtRow.Item(2).ToString
                        .Z2 = _dtRow.Item(3).ToString
                        .Z3 = _dtRow.Item(4).ToString
                        .ImageSize = CInt(_dtRow.Item(9))
                        .ImagePosition = CInt(_dtRow.Item(10))
                        .Use_Logo = True
                    End With
                Else
                    Beep()
                    InitializeCustomer_1()
                    Exit Sub
                End If
            End If


        Catch ex As Exception
            WriteError("Sub InitializeCustomer_2", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies localized texts to the title bar, status bar, toolbar buttons and menus. It then
    ''' calls _SetText on each child window that exists, so a language change reaches all of them.
    ''' </summary>
    Friend Sub _SetText()
        Try
            Me.Text = _lang.GetLangVal(My.Resources.frmDataexport, "Text") & "  " & _Version.ProductVersion

            ' The status-bar texts sit in their own Try whose errors are ignored, so a failure
            ' there does not stop the button and menu texts below from being set.
            Try
                Time_Format = _lang.GetLangVal(My.Resources.General, "TimeFormat")
                ToolStripStatusLabel2.Text = Get_Time_String
                Date_Format = _lang.GetLangVal(My.Resources.General, "DateFormat")
                ToolStripStatusLabel3.Text = Get_Date_String
                ToolStripStatusLabel4.Text = "0 " & _lang.GetLangVal(My.Resources.frmDataexport, "StatusLabel4")
                ToolStripStatusLabel10.Text = "OK"
                ToolStripStatusLabel2.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipLabel2")
                ToolStripStatusLabel3.ToolTipText = _lang.GetLangVal(My.Resources.General, "Datum")
                ToolStripStatusLabel4.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipLabel4")
                ToolStripStatusLabel10.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipLabel12")
                ToolStripStatusLabel14.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "StatusLabel14")
                ToolStripStatusLabel15.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "StatusLabel15")
                ToolStripStatusLabel16.ToolTipText = _lang.GetLangVal(My.Resources.General, "SendToLIS")
                ToolStripStatusLabel16.Text = "L"

                ToolStripLabel1.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuText1")
                ToolStripLabel3.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuSystem") & " : "
                ToolStripProgressBar1.Visible = False
                ToolStripStatusLabel7.Text = "ENERGY!"
                ToolStripStatusLabel7.Visible = False
                ToolStripStatusLabel6.Text = String.Empty
                ToolStripStatusLabel6.Visible = False

                ToolStripStatusLabel1.ToolTipText = "Daten lesen von Photometer..."
                ToolStripStatusLabel5.ToolTipText = "Schnittstelle"

            Catch ex As Exception

            End Try

            btnEnde.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Close")
            btnInfo.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Info")
            btnSettings.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Settings")
            btnLesen.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Offline")
            btnMessen.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Online")
            btnStatistik.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Statistic")
            btnInternet.ToolTipText = _lang.GetLangVal(My.Resources.frmDataexport, "ToolTipIcon Internet")

            mnMessen.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuMessen")
            mnOffline.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuMessenOffline")
            mnOnline.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuMessenOnline")
            mnEinstellungen.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuSettings")
            mnInfo.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuInfo")
            mnInfo2.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuInfo")
            mnMethode.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuMethode")
            mnBeenden.Text = _lang.GetLangVal(My.Resources.General, "Ende")
            mnSystem.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuSystem")
            mnOpenOriginal.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuOpenOriginal")
            mnAusOriginal.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuAusOriginal")
            mnCopyGraphic.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuCopyClipboard")
            mnSaveGraphic.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnSaveAsImage")
            mnCopyWindow.Text = _lang.GetLangVal(My.Resources.frmDataexport, "MenuCopyWindowClipboard")
            mnSaveWindow.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnSaveWindowAsImage")
            mnGrafik.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnGrafik")
            mnLOGFiles.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnLOGFile")
            mnGUID.Text = _lang.GetLangVal(My.Resources.frmDataexport, "ManageGUID")
            mnLIMS.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnLIMS")
            mnAdressen.Text = _lang.GetLangVal(My.Resources.frmAdresse, "GroupBox3")
            mnProbeorte.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnProbeorte")
            mnInfoUpdate.Text = _lang.GetLangVal("frmUVIS", "mnInfoUpdate")
            mnMethodCenter.Text = _lang.GetLangVal(My.Resources.frmMethodCenter, "MenueItem")
            mnRechte.Text = _lang.GetLangVal(My.Resources.frmDataexport, "mnRechte")
            mnCompanyName2.Text = _lang.GetLangVal(My.Resources.General, "CompanyName")

            ' Only child windows that exist are updated; any that are Nothing are skipped.
            If OnlineFenster IsNot Nothing Then OnlineFenster._SetText()
            If StatistikFenster IsNot Nothing Then StatistikFenster._SetText()
            If Anzeigefenster IsNot Nothing Then Anzeigefenster._SetText()
            If LIMSFenster IsNot Nothing Then LIMSFenster._SetText()
            If FirmenFenster IsNot Nothing Then FirmenFenster._SetText()
            If LOGFenster IsNot Nothing Then LOGFenster._SetText()
            If AdressFenster IsNot Nothing Then AdressFenster._SetText()
            If GUIDFenster IsNot Nothing Then GUIDFenster._SetText()

            If DatabaseSettingsFenster IsNot Nothing Then DatabaseSettingsFenster._SetText()

        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub

    ''' <summary>
    ''' On each tick, the log window's progress display is updated through
    ''' LOGFenster.SetProgressbar, and any exception is logged.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Try
            LOGFenster.SetProgressbar()

        Catch ex As Exception
            WriteError("Sub Timer3_Tick", ex)
        End Try
    End Sub
#End Region
End Class
