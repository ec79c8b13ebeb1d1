Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Management
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Reversible byte-wise scrambler for strings. A caller fills Set_Data, runs Encrypt or Decrypt,
''' and reads Get_Data. The key is the standard key built from K1 and K2, unless Set_Key supplies
''' another one.
''' </summary>
Friend Class clsEncryptor
    Implements IMN_Class

#Region "private Declarations"
    ''' <summary>
    ''' Receives error messages and key-change notices. Set_Key and WriteError both need it
    ''' assigned.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Filled in the constructor. GetStandardKey puts it in front of the fixed middle part.
    ''' </summary>
    Private K1 As String = String.Empty
    ''' <summary>
    ''' Input of the next Encrypt or Decrypt call. Decrypt may shorten it in place, so it does not
    ''' survive a Decrypt call unchanged.
    ''' </summary>
    Private Eingang As String = String.Empty
    ''' <summary>
    ''' Result of the last successful Encrypt or Decrypt. It is left unchanged when the input is
    ''' empty.
    ''' </summary>
    Private Ausgang As String = String.Empty
    ''' <summary>
    ''' Working key. It is read as UTF-16 bytes and applied cyclically. If it is empty when a
    ''' transform starts, it is replaced by the standard key.
    ''' </summary>
    Private Key As String = String.Empty
    ''' <summary>
    ''' Filled by Set_K2. GetStandardKey appends it after the fixed middle part.
    ''' </summary>
    Private K2 As String = String.Empty
#End Region

#Region "public Properties"
    ''' <summary>
    ''' Assigning the parent also rebuilds the standard key, so any key set earlier through Set_Key
    ''' is overwritten. Set the parent first and the custom key afterwards.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            Set_K2()
            GetStandardKey()
        End Set
    End Property

    Friend Property Is_Disposed() As Boolean

    ''' <summary>
    ''' Each read produces a fresh random GUID string. If creation fails, the result is empty.
    ''' </summary>
    Friend ReadOnly Property New_GUID() As String
        Get
            Return GetGUID()
        End Get
    End Property

    ''' <summary>
    ''' Empty values and the current key are ignored. A real change is logged through the parent, so
    ''' the parent must already be set or the assignment throws.
    ''' </summary>
    Friend WriteOnly Property Set_Key() As String
        Set(ByVal value As String)
            If value <> String.Empty Then
                If value <> Key Then
                    Key = value
                    MyParent._Writer.Save_Message = "   --- encryption key changed!"
                End If
            End If
        End Set
    End Property

    Friend WriteOnly Property Set_Data() As String
        Set(ByVal value As String)
            Eingang = value
        End Set
    End Property

    Friend ReadOnly Property Get_Data() As String
        Get
            Return Ausgang
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Cleanup runs only for an explicit dispose, and only once.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Blanks all strings and drops the parent. After this, WriteError returns silently and
    ''' transforms run on the standard key only if K1 and K2 are set again.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True
        K1 = String.Empty
        Eingang = String.Empty
        Ausgang = String.Empty
        K2 = String.Empty
        Key = String.Empty
        K1 = Nothing
        Eingang = Nothing
        Ausgang = Nothing
        K2 = Nothing
        Key = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Does nothing without a parent. A missing exception marks a non-fatal notice, tagged so the
    ''' run continues. Failures while reporting are swallowed.
    ''' </summary>
    Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim msg As String = String.Empty
            If MyParent Is Nothing Then Exit Sub
            If e Is Nothing Then
                msg = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine
            Else
                msg = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            End If
            If e Is Nothing Then
                msg &= ", continue running"
                MyParent.WriteErrorM(msg, Nothing)
            Else
                msg &= vbNewLine & e.ToString
                MyParent.WriteErrorM(msg, e)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub New()
        Is_Disposed = False
        Try
            K1 = "<KEY_PART_1>"
        Catch ex As Exception
            WriteError("Sub New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' K2 must already be filled. Set_My_Parent calls Set_K2 just before this for that reason.
    ''' </summary>
    Private Sub GetStandardKey()
        Key = K1 & "<KEY_PART_2>" & K2
    End Sub

    ''' <summary>
    ''' Adds the key bytes to the UTF-16 bytes of the input, cycling through the key, and stores the
    ''' result as Base64 in Ausgang.
    ''' </summary>
    Friend Sub Encrypt()
        Dim i As Int32 = 0
        Dim j As Int32 = 0
        Dim z As Int32 = 0
        Dim arrKey As Byte() = Nothing
        Dim arrEingang As Byte() = Nothing
        Try
            ' An empty key, also after CleanUp, silently falls back to the standard key. The
            ' fallback is logged as a notice.
            If Key = String.Empty Then
                GetStandardKey()
                WriteError("Sub Encrypt, Key is empty, set to standard", Nothing)
            End If
            ' Leaves Ausgang holding the previous result, so callers cannot detect this case from
            ' Get_Data alone.
            If Eingang = String.Empty Then
                System.Media.SystemSounds.Hand.Play()
                WriteError("Sub Encrypt, Input is empty", Nothing)
                Exit Sub
            End If
            ' Unicode here means UTF-16, two bytes per character. For example, a 3-character key
            ' gives 6 key bytes, and input byte 6 reuses key byte 0.
            arrKey = System.Text.Encoding.Unicode.GetBytes(Key)
            arrEingang = System.Text.Encoding.Unicode.GetBytes(Eingang)
            Ausgang = String.Empty
            j = 0
            For i = 0 To arrEingang.Length - 1
                If j > (arrKey.Length - 1) Then j = 0
                z = arrEingang(i)
                z += arrKey(j)
                ' Wraps by 255, not 256. Example: input byte 200 plus key byte 100 gives 300,
                ' which is stored as 45. Decrypt reverses this by subtracting and adding 255.
                If z > 255 Then z -= 255
                arrEingang(i) = CType(z, Byte)
                j += 1
            Next
            ' Base64 keeps the scrambled bytes printable, so the result can be stored as plain
            ' text.
            Ausgang = Convert.ToBase64String(arrEingang)
        Catch ex As Exception
            WriteError("Sub Encrypt", ex)
        Finally
            arrKey = Nothing
            arrEingang = Nothing
            arrKey = Nothing
            arrEingang = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Encrypt. It decodes Base64, subtracts the same cycling key bytes and reads the
    ''' result as UTF-16, so the same key must be in effect as for encryption.
    ''' </summary>
    Friend Sub Decrypt()
        Dim i As Int32 = 0
        Dim j As Int32 = 0
        Dim z As Int32 = 0
        Dim arrKey As Byte() = Nothing
        Dim arrEingang As Byte() = Nothing
        Try
            If Key = String.Empty Then
                GetStandardKey()
                WriteError("Sub Decrypt, Key is empty, set to standard", Nothing)
            End If
            If Eingang = String.Empty Then
                System.Media.SystemSounds.Hand.Play()
                WriteError("Sub Decrypt, Input is empty", Nothing)
                Exit Sub
            End If
            ' Anything from the first pair of U+0001 characters onward is cut off before decoding.
            ' This lets padded or suffixed stored text still decode.
            Dim suchstring As String = ChrW(1) & ChrW(1)
            Dim gesuchtesZeichen As Int32 = Eingang.IndexOf(suchstring, StringComparison.CurrentCulture)
            If gesuchtesZeichen > -1 Then
                Eingang = Eingang.Substring(0, gesuchtesZeichen)
            End If
            arrKey = System.Text.Encoding.Unicode.GetBytes(Key)
            ' Cleared before decoding. If the Base64 is malformed, FromBase64String throws, the
            ' error is logged, and Get_Data returns an empty string.
            Ausgang = String.Empty
            arrEingang = System.Convert.FromBase64String(Eingang)
            j = 0
            For i = 0 To arrEingang.Length - 1
                If j > (arrKey.Length - 1) Then j = 0
                z = arrEingang(i)
                z -= arrKey(j)
                ' Inverse of the encrypt wrap. Example: stored 45 minus key byte 100 gives -55,
                ' plus 255 gives the original 200.
                If z < 0 Then z += 255
                arrEingang(i) = CType(z, Byte)
                j += 1
            Next
            ' An odd byte count or a wrong key yields garbled characters rather than an exception.
            Ausgang = Text.Encoding.Unicode.GetString(arrEingang)
        Catch ex As Exception
            WriteError("Sub Decrypt", ex)
        Finally
            arrKey = Nothing
            arrEingang = Nothing
            arrKey = Nothing
            arrEingang = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Backs New_GUID. It returns an empty string if GUID creation throws.
    ''' </summary>
    Private Function GetGUID() As String
        Dim GUID As String = String.Empty
        Try
            GUID = System.Guid.NewGuid.ToString
        Catch ex As Exception
            WriteError("Function dung)", ex)
        End Try
        Return GUID
    End Function

    ''' <summary>
    ''' Must run before GetStandardKey. Otherwise the standard key would lack its last part.
    ''' </summary>
    Private Sub Set_K2()
        K2 = "<KEY_PART_3>"
    End Sub

#End Region

End Class

''' <summary>
''' Draws the fixed page frame of a printed report: footer with company lines, machine/user/time,
''' page counter, document ID, banner image, title, date and heading line. It takes layout data from
''' the parent's customer settings. When DoPrint is false, the same positions are computed with
''' almost nothing drawn. Afterwards, Last_X_Position and Last_Y_Position report where the frame
''' ended.
''' </summary>
Friend Class clsDruckdokument
    Implements IMN_Class

#Region "Private Declarations"

    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Invariant culture so page numbers format the same in every language.
    ''' </summary>
    Private CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    Private Banner As Image = Nothing

    ''' <summary>
    ''' Fonts and the brush are created once per instance and released in CleanUp, so one instance
    ''' can serve many pages.
    ''' </summary>
    Private ReadOnly Font16 As Font = New Font(My.Resources.Arial, 16, FontStyle.Bold)
    Private ReadOnly Font16IT As Font = New Font(My.Resources.Arial, 16, FontStyle.Bold Or FontStyle.Italic)
    Private ReadOnly Font12IT As Font = New Font(My.Resources.Arial, 12, FontStyle.Bold Or FontStyle.Italic)
    Private ReadOnly Font10 As Font = New Font(My.Resources.Arial, 10, FontStyle.Regular)
    Private ReadOnly Font9 As Font = New Font(My.Resources.Arial, 9, FontStyle.Regular)
    Private ReadOnly Font9Bold As Font = New Font(My.Resources.Arial, 9, FontStyle.Bold)
    Private ReadOnly Font9BoldItalic As Font = New Font(My.Resources.Arial, 9, FontStyle.Bold Or FontStyle.Italic)
    Private ReadOnly Font12Normal As Font = New Font(My.Resources.Arial, 12, FontStyle.Regular)
    Private ReadOnly Font8 As Font = New Font(My.Resources.Arial, 8)
    Private ReadOnly Font7 As Font = New Font(My.Resources.Arial, 7)
    Private ReadOnly Pinsel As SolidBrush = New SolidBrush(Color.Black)
    ''' <summary>
    ''' Scratch width, reused for each alignment calculation in PrintPage.
    ''' </summary>
    Private Testbreite As Double = 0
    Private Rechteck As Rectangle
    ''' <summary>
    ''' Current drawing position. It is shared across PrintPage steps and left below the heading
    ''' when the method ends.
    ''' </summary>
    Private X As Double = 0
    Private Y As Double = 0

#End Region

#Region "Friend Properties"

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Property Is_Disposed() As Boolean

    ''' <summary>
    ''' Page and Pages feed the footer counter. The caller must update them per page, because
    ''' PrintPage only reads them.
    ''' </summary>
    Friend Property Page() As Int32

    Friend Property Pages() As Int32

    Friend ReadOnly Property Last_Y_Position() As Double
        Get
            Return Y
        End Get
    End Property

    Friend ReadOnly Property Last_X_Position() As Double
        Get
            Return X
        End Get
    End Property

    ''' <summary>
    ''' When false, PrintPage only measures and positions, so X and Y can be learned without output.
    ''' </summary>
    Friend Property DoPrint() As Boolean

    ''' <summary>
    ''' Chooses which of two heading texts is printed under the title.
    ''' </summary>
    Friend Property Is_Lumi() As Boolean

#End Region

#Region "Public Methods"

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs once, guarded by Is_Disposed, and releases fonts and the brush. Resetting the counters
    ''' and the flag leaves the instance unusable for printing, because MyParent is also cleared.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True
        CI = Nothing
        Banner = Nothing
        Font16.Dispose()
        frmDataexport.DisposeObject(Font16)
        frmDataexport.DisposeObject(Font16IT)
        frmDataexport.DisposeObject(Font12IT)
        frmDataexport.DisposeObject(Font10)
        frmDataexport.DisposeObject(Font9)
        frmDataexport.DisposeObject(Font9Bold)
        frmDataexport.DisposeObject(Font9BoldItalic)
        frmDataexport.DisposeObject(Font12Normal)
        frmDataexport.DisposeObject(Font8)
        frmDataexport.DisposeObject(Font7)
        frmDataexport.DisposeObject(Pinsel)
        DoPrint = False
        Testbreite = 0
        Rechteck = Nothing
        Page = 0
        Pages = 0
        Is_Lumi = False
        X = 0
        Y = 0
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Requires an exception. With a null exception or no parent, the resulting error is swallowed
    ''' by the Catch.
    ''' </summary>
    Private Overloads Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim msg As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(msg, e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts at page 1 of 1 with drawing switched off. The caller must set DoPrint to get output.
    ''' </summary>
    Friend Sub New()
        Is_Disposed = False
        Page = 1
        Pages = 1
        DoPrint = False
        Is_Lumi = False
        Testbreite = 0
    End Sub

    ''' <summary>
    ''' Public entry point for the PrintPage event. It only forwards to PrintPage.
    ''' </summary>
    Friend Sub PreparePage(ByRef Doc As System.Drawing.Printing.PrintDocument, ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal GUID As String, ByVal Titel As String)
        PrintPage(Doc, e, GUID, Titel)
    End Sub

    Private Sub PrintPage(ByRef Doc As System.Drawing.Printing.PrintDocument, ByRef e As System.Drawing.Printing.PrintPageEventArgs, ByVal GUID As String, ByVal Titel As String)
        ' Switches to the protocol language for the printed text. The form language is restored
        ' after the Try, so it returns even when drawing fails and the error is caught.
        MyParent.SetProtocolLanguage()
        Try
            ' Page size comes from the printable area in the page settings' units. Every position
            ' below is derived from these two values or from fixed offsets.
            Dim area As RectangleF = Doc.DefaultPageSettings.PrintableArea
            Dim Pheight As Int32 = CInt(area.Height)
            Dim Pwidth As Int32 = CInt(area.Width)
            ' Width and height are swapped only when both the document and the printer defaults
            ' say landscape and the area still reports portrait proportions.
            If Doc.DefaultPageSettings.Landscape AndAlso Doc.PrinterSettings.DefaultPageSettings.Landscape Then
                If Pheight > Pwidth Then
                    Pheight = CInt(area.Width)
                    Pwidth = CInt(area.Height)
                End If
            End If
            ' Heights of one text line in each font, used as line spacing for the footer, title
            ' and heading.
            Dim S16ADH As Double = e.Graphics.MeasureString("TEST", Font16).Height
            Dim S12NITH As Double = e.Graphics.MeasureString("TEST", Font12IT).Height
            Dim S9AH As Double = e.Graphics.MeasureString("TEST", Font9).Height
            Dim S10AH As Double = e.Graphics.MeasureString("TEST", Font10).Height

            Dim FirmenZeilen(3) As String
            Dim strimg_X_Position As Int32 = 0
            Dim strimg_Y_Position As Int32 = 0
            Dim DTS As String = ""

            ' A customer image replaces the built-in letterhead.
            If MyParent._Customer.Image IsNot Nothing Then
                Banner = MyParent._Customer.Image
            Else
                Banner = My.Resources._letter_head
            End If

            ' ImageSize acts as a percentage of page width. Example: width 800 at 25 gives 200.
            Dim bannerwidth As Int32 = CInt(Pwidth * MyParent._Customer.ImageSize / 100)
            ' Keeps the image's aspect ratio. Example: a 400×100 image, width 800 at 25 gives
            ' 100/400×800×25/100 = 50.
            Dim bannerheigth As Int32 = CInt(CDbl(Banner.Height) / CDbl(Banner.Width) * Pwidth * MyParent._Customer.ImageSize / 100)

            ' Customer lines are used only when the first one is filled. Otherwise, all four come
            ' from the language file.
            If MyParent._Customer.Z1L <> "" Then
                FirmenZeilen(0) = MyParent._Customer.Z1L
                FirmenZeilen(1) = MyParent._Customer.Z1R
                FirmenZeilen(2) = MyParent._Customer.Z2
                FirmenZeilen(3) = MyParent._Customer.Z3
            Else
                FirmenZeilen(0) = MyParent._lang.GetLangVal("PR", "Firma1")
                FirmenZeilen(1) = MyParent._lang.GetLangVal("PR", "Firma2")
                FirmenZeilen(2) = MyParent._lang.GetLangVal("PR", "Firma3")
                FirmenZeilen(3) = MyParent._lang.GetLangVal(My.Resources.General, "Companyemail")
            End If

            ' The three company lines start six small-font lines above the bottom and are spaced
            ' 1.2 lines apart.
            Y = Pheight - 6 * S9AH

            If MyParent._Customer.Position = 0 Then
                X = 60
            End If
            ' Position 0 is left-aligned at 60, 1 is centered, and 2 is right-aligned with a 60
            ' margin. Any other value keeps the previous X.
            If MyParent._Customer.Position = 1 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(0) & "  ", Font9Bold).Width
                Testbreite += e.Graphics.MeasureString(FirmenZeilen(1), Font9).Width
                ' Centering example: page width 800 and text width 200 give X = 300. Right
                ' alignment with the same numbers gives 800 − 60 − 200 = 540.
                Testbreite = (Pwidth - Testbreite) / 2
                X = Testbreite
            End If
            If MyParent._Customer.Position = 2 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(0) & "  ", Font9Bold).Width
                Testbreite += e.Graphics.MeasureString(FirmenZeilen(1), Font9).Width
                Testbreite = Pwidth - 60 - Testbreite
                X = Testbreite
            End If
            If DoPrint Then e.Graphics.DrawString(FirmenZeilen(0), Font9Bold, Pinsel, X, Y)
            ' The second text of the first line follows the bold first text plus two spaces. This
            ' is the same width measured for alignment.
            X += e.Graphics.MeasureString(FirmenZeilen(0) & "  ", Font9Bold).Width
            If DoPrint Then e.Graphics.DrawString(FirmenZeilen(1), Font9, Pinsel, X, Y)

            Y += 1.2 * S9AH
            If MyParent._Customer.Position = 0 Then
                X = 60
            End If
            If MyParent._Customer.Position = 1 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(2), Font9).Width
                Testbreite = (Pwidth - Testbreite) / 2
                X = Testbreite
            End If
            If MyParent._Customer.Position = 2 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(2), Font9).Width
                Testbreite = Pwidth - 60 - Testbreite
                X = Testbreite
            End If
            If DoPrint Then e.Graphics.DrawString(FirmenZeilen(2), Font9, Pinsel, X, Y)

            Y += 1.2 * S9AH
            If MyParent._Customer.Position = 0 Then
                X = 60
            End If
            If MyParent._Customer.Position = 1 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(3), Font9BoldItalic).Width
                Testbreite = (Pwidth - Testbreite) / 2
                X = Testbreite
            End If
            If MyParent._Customer.Position = 2 Then
                Testbreite = e.Graphics.MeasureString(FirmenZeilen(3), Font9BoldItalic).Width
                Testbreite = Pwidth - 60 - Testbreite
                X = Testbreite
            End If
            If DoPrint Then e.Graphics.DrawString(FirmenZeilen(3), Font9BoldItalic, Pinsel, X, Y)

            ' Bottom line: machine, user and time on the left, page counter on the right.
            X = 60
            Y = Pheight - S10AH
            DTS = System.Environment.MachineName & "\" & System.Environment.UserName & "\" & MyParent.Get_Time_String
            If DoPrint Then e.Graphics.DrawString(DTS, Font8, Pinsel, X, Y)

            ' Measures a fixed sample instead of the actual counter text, so the counter starts at
            ' the same X on every page.
            Testbreite = e.Graphics.MeasureString(" Seite  10/10 ", Font8).Width
            X = Pwidth * 0.923761 - Testbreite
            DTS = MyParent._lang.GetLangVal("Print", "Seite") & " " & Page.ToString(CI) & " / " & Pages.ToString(CI)
            If DoPrint Then e.Graphics.DrawString(DTS, Font8, Pinsel, X, Y)

            X = 60
            Y = Pheight - (2 * S10AH)
            ' The document ID line is printed only when the parent enables GUIDs. The software
            ' version is always printed there.
            If MyParent.Use_GUID Then
                If DoPrint Then e.Graphics.DrawString("Document ID : " & GUID & "    Software " & MyParent._Version.ProductVersion, Font7, Pinsel, X, Y)
            Else
                If DoPrint Then e.Graphics.DrawString("Software " & MyParent._Version.ProductVersion, Font7, Pinsel, X, Y)
            End If

            ' Image positions 0 and 3 both place the banner at top left, 1 centers it and 2 aligns
            ' it right. Other values stay at 0,0.
            If MyParent._Customer.ImagePosition = 0 Then
                strimg_X_Position = 0
                strimg_Y_Position = 0
            End If

            If MyParent._Customer.ImagePosition = 1 Then
                strimg_X_Position = CInt((Pwidth - bannerwidth) / 2)
                strimg_Y_Position = 0
            End If

            If MyParent._Customer.ImagePosition = 2 Then
                strimg_X_Position = CInt(Pwidth - bannerwidth)
                strimg_Y_Position = 0
            End If

            If MyParent._Customer.ImagePosition = 3 Then
                strimg_X_Position = 0
                strimg_Y_Position = 0
            End If

            ' Rechteck holds the banner box. The parent's ScaleImage draws the banner into it.
            Rechteck = New Rectangle(strimg_X_Position, strimg_Y_Position, bannerwidth, bannerheigth)
            If DoPrint Then MyParent.ScaleImage(e.Graphics, Banner, Rechteck)
            ' The title block starts 50 units below the banner, so a taller banner pushes all
            ' heading text down.
            Y = bannerheigth + 50
            X = 60
            ' An empty title prints the localized default title. The marker "@@@@@" suppresses
            ' title, date and heading line entirely.
            If Titel = "" Then
                If DoPrint Then e.Graphics.DrawString(MyParent._lang.GetLangVal("PR", "Bericht"), Font16, Pinsel, X, Y)
            Else
                If Titel <> "@@@@@" Then
                    If DoPrint Then e.Graphics.DrawString(Titel, Font16, Pinsel, X, Y)
                End If
            End If

            ' The date sits at a fixed X, independent of page width.
            X = 610
            If Titel <> "@@@@@" Then
                If DoPrint Then e.Graphics.DrawString(MyParent.Get_Date_String, Font12Normal, Pinsel, X, Y)
            End If
            ' Two heading-line heights below the title.
            Y += 2 * S12NITH

            ' Whether the heading is printed depends on the title marker. Its wording depends on
            ' Is_Lumi and is followed by the parent's photometer name.
            If Titel <> "@@@@@" Then
                X = 60
                If Is_Lumi = False Then
                    If DoPrint Then e.Graphics.DrawString("QUARIRIA", Font16IT, Pinsel, X, Y)
                    X = 60 + e.Graphics.MeasureString("QUARIRIA", Font16IT).Width - 11
                    e.Graphics.DrawString("®", Font12IT, Pinsel, X, Y - 5)
                    X += (e.Graphics.MeasureString("®", Font12IT).Width - 7)
                    If DoPrint Then e.Graphics.DrawString(" " & MyParent._Photometer.Photometer, Font16IT, Pinsel, X, Y)
                Else
                    If DoPrint Then e.Graphics.DrawString("BioFix ", Font16IT, Pinsel, X, Y)
                    X = 60 + e.Graphics.MeasureString("BioFix ", Font16IT).Width - 5
                    If DoPrint Then e.Graphics.DrawString(MyParent._Photometer.Photometer, Font16IT, Pinsel, X, Y)
                End If
            End If

            ' X and Y now mark the spot below the heading that Last_X_Position and Last_Y_Position
            ' report.
            X = 60
            Y += S16ADH

        Catch ex As Exception
            WriteError("Sub PrintPage, Title = " & Titel & ", Doc.DocumentName = " & Doc.DocumentName, ex)
        End Try
        ' Restores the form language whether or not the Try failed.
        MyParent.SetFormLanguage()
    End Sub
#End Region

End Class
