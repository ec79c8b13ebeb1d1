' Draws two charts into off-screen bitmaps shown in Picture1 and Picture2, and prints the result
' page by page. Box 1 is log-log: concentration 0.1 to 100 maps to 0..100 chart units and the left
' axis 0.01 to 10 maps to 0..10. Box 2 is linear: concentration 0..50 against percent effect
' 0..100. Xstr and Ystr turn chart units into pixels using per-box factors and heights, which
' SetImageScale must set before anything is drawn. All drawing goes through the btgr_1 and btgr_2
' graphics that ClearImage replaces, and the Seite page counter is shared by PrintPage and
' EndPrint.
Imports System.Drawing.Printing
Partial Class cmdNeu
    Inherits System.Windows.Forms.Form

    Implements IMN_Form

    'Stifte

    'Fonts

    'für die Legende
    'Detailliert

    Private Function Ystr(ByVal Y As Double, ByVal PicBox As Integer) As Single

        ' Converts a chart value to a pixel row for box 1 or 2. For example, with Ymin_1 = 0,
        ' FaktorY_1 = 20 and Höhe_1 = 200, Y = 10 gives Y2 = 200 and a row of 10, while Y = 0
        ' gives 210. Any PicBox value other than 1 uses box 2.
        Dim Y2, Y3 As Double

        Try
            If PicBox = 1 Then
                Y2 = (Y - Ymin_1) * FaktorY_1
                ' Pixel Y grows downward, so the scaled value is subtracted from the height. Each
                ' box measures from its own height plus a 10 pixel offset.
                Y3 = Höhe_1 - Y2 + 10
            Else
                Y2 = (Y - Ymin_2) * FaktorY_2
                Y3 = Höhe_2 - Y2 + 10
            End If
            Ystr = CSng(Y3)
        Catch ex As Exception
            WriteError("Function Ystr, Y = " & Y.ToString(CI) & " , F = " & FaktorY_2.ToString(CI) & ", PicBox = " & PicBox.ToString(CI), ex)
        End Try
    End Function

    Private Sub Draw_Scale_1()

        Try
            ' The scale for box 1 must be set first, because every Xstr and Ystr call below
            ' depends on it.
            SetImageScale(1)
            With btgr_1
                'Achsen zeichnen
                .DrawLine(SStift, Xstr(0, 1), Ystr(0, 1), Xstr(0, 1), Ystr(10, 1)) 'vertikale Achse bzw. y-Achse
                ' The left axis spans three decades in 10 units, so each decade takes 3.333 units.
                ' This matches GetLogScale with IsY, where log10(1)*3.333+6.667 = 6.667, which is
                ' the row of the dotted red line.
                .DrawLine(SStift, Xstr(0, 1), Ystr(0, 1), Xstr(100, 1), Ystr(0, 1)) 'horizontale Achse bzw. x-Achse
                'Skalierung
                .DrawLine(SStift, Xstr(0, 1), Ystr(0, 1), Xstr(-3, 1), Ystr(0, 1)) '0,01 x-Achse 
                .DrawLine(SStift, Xstr(0, 1), Ystr(3.333, 1), Xstr(-3, 1), Ystr(3.333, 1)) '0,1 x-Achse 
                .DrawLine(SStift, Xstr(0, 1), Ystr(6.667, 1), Xstr(-3, 1), Ystr(6.667, 1)) '1 x-Achse 
                .DrawLine(SStift, Xstr(0, 1), Ystr(10, 1), Xstr(-3, 1), Ystr(10, 1)) '10 x-Achse 
                'horizontales ‘rot’-Raster durchziehen
                .DrawLine(dottedRStift, Xstr(0, 1), Ystr(6.667, 1), Xstr(100, 1), Ystr(6.667, 1))
                ' Labels sit slightly left of and above their tick, since DrawString places text
                ' by its top-left corner.
                .DrawString("10", Font9, Pinsel, Xstr(-10, 1), Ystr(10.4, 1))
                .DrawString("1", Font9, Pinsel, Xstr(-10, 1), Ystr(7, 1))
                .DrawString("0.1", Font9, Pinsel, Xstr(-10, 1), Ystr(3.9, 1))
                .DrawString("0.01", Font9, Pinsel, Xstr(-10, 1), Ystr(0.9, 1))
                .DrawString("G", FontSymbol9Bold, Pinsel, Xstr(-12, 1), Ystr(11.5, 1))
                'Legende
                .DrawRectangle(GStift, Xstr(5, 1), Ystr(-2.4, 1), 8, 8)
                .DrawString("5 Min.", Font9, Pinsel, Xstr(10, 1), Ystr(-2.2, 1))
                Draw_Triangle(45, -2.6, 1)
                .DrawString("15 Min.", Font9, Pinsel, Xstr(50, 1), Ystr(-2.2, 1))
                .DrawEllipse(CStift, Xstr(82, 1), Ystr(-2.2, 1), 14, 14)
                .DrawString("30 Min.", Font9, Pinsel, Xstr(90, 1), Ystr(-2.2, 1))
                'Logarithmischer Masstab
                .DrawLine(SStift, Xstr(0, 1), Ystr(0, 1), Xstr(0, 1), Ystr(-0.3, 1)) '0
                ' X ticks every 33.333 units are decades, and the labels run from 0.1 at 0 to 100
                ' at 100. This matches GetLogScale without IsY, where log10(0.1)*33.333+33.333 =
                ' 0.
                .DrawLine(SStift, Xstr(33.333, 1), Ystr(0, 1), Xstr(33.333, 1), Ystr(-0.3, 1)) '0,1
                .DrawLine(SStift, Xstr(66.667, 1), Ystr(0, 1), Xstr(66.667, 1), Ystr(-0.3, 1)) '1
                .DrawLine(SStift, Xstr(100, 1), Ystr(0, 1), Xstr(100, 1), Ystr(-0.3, 1)) '10
                .DrawString("100", Font9, Pinsel, Xstr(98, 1), Ystr(-0.5, 1))
                .DrawString("10", Font9, Pinsel, Xstr(65, 1), Ystr(-0.5, 1))
                .DrawString("1", Font9, Pinsel, Xstr(31, 1), Ystr(-0.5, 1))
                .DrawString("0.1", Font9, Pinsel, Xstr(0, 1), Ystr(-0.5, 1))
                .DrawString(MyParent._lang.GetLangVal(My.Resources.frmLumi, "Konzentration"), Font9, Pinsel, Xstr(30, 1), Ystr(-1.5, 1))
            End With
        Catch ex As Exception
            WriteError("Sub Draw_Scale_1", ex)
        End Try

    End Sub

    Private Sub Draw_Scale_2()

        Try
            ' The box 2 scale must be set before drawing. The local black Pinsel hides the field
            ' of the same name within this block and is disposed at its end.
            SetImageScale(2)
            Using Pinsel As New SolidBrush(Color.Black)
                With btgr_2
                    'Achsen zeichnen
                    .DrawLine(SStift, Xstr(0, 2), Ystr(0, 2), Xstr(0, 2), Ystr(100, 2)) 'vertikale Achse bzw. y-Achse
                    .DrawLine(SStift, Xstr(0, 2), Ystr(0, 2), Xstr(50, 2), Ystr(0, 2)) 'horizontale Achse bzw. x-Achse
                    'Skalierung
                    .DrawLine(SStift, Xstr(0, 2), Ystr(0, 2), Xstr(-1.5, 2), Ystr(0, 2)) '0%
                    ' Linear ticks every 25 percent, with the dotted red line at 66.667 percent.
                    .DrawLine(SStift, Xstr(0, 2), Ystr(25, 2), Xstr(-1.5, 2), Ystr(25, 2)) '25%
                    .DrawLine(SStift, Xstr(0, 2), Ystr(50, 2), Xstr(-1.5, 2), Ystr(50, 2)) '50%
                    .DrawLine(SStift, Xstr(0, 2), Ystr(75, 2), Xstr(-1.5, 2), Ystr(75, 2)) '75%
                    .DrawLine(SStift, Xstr(0, 2), Ystr(100, 2), Xstr(-1.5, 2), Ystr(100, 2)) '100%
                    'horizontales ‘rot’-Raster durchziehen
                    .DrawLine(dottedRStift, Xstr(0, 2), Ystr(66.667, 2), Xstr(50, 2), Ystr(66.667, 2))
                    .DrawString("100", Font9, Pinsel, Xstr(-6, 2), Ystr(104, 2))
                    .DrawString("75", Font9, Pinsel, Xstr(-6, 2), Ystr(79, 2))
                    .DrawString("50", Font9, Pinsel, Xstr(-6, 2), Ystr(54, 2))
                    .DrawString("25", Font9, Pinsel, Xstr(-6, 2), Ystr(29, 2))
                    .DrawString("0", Font9, Pinsel, Xstr(-6, 2), Ystr(5, 2))
                    .DrawString("%effect", Font9, Pinsel, Xstr(-6, 2), Ystr(115, 2))
                    'Legende
                    .DrawRectangle(GStift, Xstr(2.5, 2), Ystr(-24, 2), 8, 8)
                    .DrawString("5 Min.", Font9, Pinsel, Xstr(5, 2), Ystr(-22, 2))
                    ' Box 2 uses the wider-shaped triangle from Draw_Triangle, because its axes
                    ' span 50 and 100 units rather than 100 and 10.
                    Draw_Triangle(22.5, -26, 2)
                    .DrawString("15 Min.", Font9, Pinsel, Xstr(25, 2), Ystr(-22, 2))
                    .DrawEllipse(CStift, Xstr(41, 2), Ystr(-22, 2), 14, 14)
                    .DrawString("30 Min.", Font9, Pinsel, Xstr(45, 2), Ystr(-22, 2))
                    'Skalierung
                    .DrawLine(SStift, Xstr(0, 2), Ystr(0, 2), Xstr(0, 2), Ystr(-4, 2)) '0
                    .DrawLine(SStift, Xstr(10, 2), Ystr(0, 2), Xstr(10, 2), Ystr(-4, 2)) '10
                    .DrawLine(SStift, Xstr(20, 2), Ystr(0, 2), Xstr(20, 2), Ystr(-4, 2)) '20
                    .DrawLine(SStift, Xstr(30, 2), Ystr(0, 2), Xstr(30, 2), Ystr(-4, 2)) '30
                    .DrawLine(SStift, Xstr(40, 2), Ystr(0, 2), Xstr(40, 2), Ystr(-4, 2)) '40
                    .DrawLine(SStift, Xstr(50, 2), Ystr(0, 2), Xstr(50, 2), Ystr(-4, 2)) '50
                    .DrawString("50", Font9, Pinsel, Xstr(49, 2), Ystr(-6, 2)) '50
                    .DrawString("40", Font9, Pinsel, Xstr(39, 2), Ystr(-6, 2)) '40
                    .DrawString("30", Font9, Pinsel, Xstr(29, 2), Ystr(-6, 2)) '30
                    .DrawString("20", Font9, Pinsel, Xstr(19, 2), Ystr(-6, 2)) '20
                    .DrawString("10", Font9, Pinsel, Xstr(9, 2), Ystr(-6, 2)) '10
                    .DrawString("0", Font9, Pinsel, Xstr(0, 2), Ystr(-6, 2)) '0
                    .DrawString(MyParent._lang.GetLangVal(My.Resources.frmLumi, "Konzentration"), Font9, Pinsel, Xstr(15, 2), Ystr(-15, 2))
                End With
            End Using
        Catch ex As Exception
            WriteError("Sub Draw_Scale_2", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws an 8-pixel square centred on a chart point, offset by -4 pixels on each axis. An Index
    ''' of -1 or less suppresses the "#n" label.
    ''' </summary>
    Private Sub Draw_Square(ByVal X As Double, ByVal Y As Double, ByVal PicBox As Integer, ByVal Index As Integer)

        Try
            If PicBox = 1 Then
                btgr_1.DrawRectangle(GStift, Xstr(X, 1) - 4, Ystr(Y, 1) - 4, 8, 8)
                If Index > -1 Then
                    btgr_1.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 1) + 10, Ystr(Y, 1) - 2)
                End If
            Else
                btgr_2.DrawRectangle(GStift, Xstr(X, 2) - 4, Ystr(Y, 2) - 4, 8, 8)
                If Index > -1 Then
                    btgr_2.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 2) + 10, Ystr(Y, 2) - 2)
                End If
            End If
        Catch ex As Exception
            ' The error is recorded twice, once through the parent's writer with full exception
            ' text and once through WriteError.
            Dim ErrDetail As String = "frmLumi, Sub Draw_Square, X = " & X.ToString(CI) & ", Y = " & Y.ToString(CI) & ", PicBox = " & PicBox.ToString(CI) & vbCrLf
            ErrDetail &= ex.ToString
            MyParent._Writer.Save_Error(ErrDetail)
            WriteError("Sub Draw_Square, X = " & X.ToString(CI) & ", Y = " & Y.ToString(CI) & ", PicBox = " & PicBox.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a 12-pixel circle centred on the point. The label sits 8 pixels to the right.
    ''' </summary>
    Private Sub Draw_Circle(ByVal X As Double, ByVal Y As Double, ByVal PicBox As Integer, ByVal Index As Integer)

        Try
            If PicBox = 1 Then
                btgr_1.DrawEllipse(CStift, Xstr(X, PicBox) - 6, Ystr(Y, 1) - 6, 12, 12)
                If Index > -1 Then
                    btgr_1.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 1) + 8, Ystr(Y, 1) - 2)
                End If
            Else
                btgr_2.DrawEllipse(CStift, Xstr(X, 2) - 6, Ystr(Y, 2) - 6, 12, 12)
                If Index > -1 Then
                    btgr_2.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 2) + 8, Ystr(Y, 2) - 2)
                End If
            End If
        Catch ex As Exception
            WriteError("Sub Draw_Circle, X = " & X.ToString(CI) & ", Y = " & Y.ToString(CI) & ", PicBox = " & PicBox.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' The triangle is sized in chart units rather than pixels, so its size follows each box's
    ''' scale. The base lies at Y-0.2 and the apex at Y+0.2, so it points upward. The default Index
    ''' of -99 draws no label.
    ''' </summary>
    Private Sub Draw_Triangle(ByVal X As Double, ByVal Y As Double, ByVal PicBox As Integer, Optional ByVal Index As Integer = -99)

        Try
            If PicBox = 1 Then
                btgr_1.DrawLine(RStift, Xstr(X - 2, PicBox), Ystr(Y - 0.2, PicBox), Xstr(X + 2, PicBox), Ystr(Y - 0.2, PicBox))
                btgr_1.DrawLine(RStift, Xstr(X + 2, PicBox), Ystr(Y - 0.2, PicBox), Xstr(X, PicBox), Ystr(Y + 0.2, PicBox))
                btgr_1.DrawLine(RStift, Xstr(X, PicBox), Ystr(Y + 0.2, PicBox), Xstr(X - 2, PicBox), Ystr(Y - 0.2, PicBox))
                If Index > -1 Then
                    btgr_1.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 1) + 8, Ystr(Y, 1) - 2)
                End If
            Else
                ' In box 2 the triangle spans ±1 x unit and ±2 y units, giving a similar shape on
                ' that box's different ranges.
                btgr_2.DrawLine(RStift, Xstr(X - 1, 2), Ystr(Y - 2, 2), Xstr(X + 1, 2), Ystr(Y - 2, 2))
                btgr_2.DrawLine(RStift, Xstr(X + 1, 2), Ystr(Y - 2, 2), Xstr(X, 2), Ystr(Y + 2, 2))
                btgr_2.DrawLine(RStift, Xstr(X, 2), Ystr(Y + 2, 2), Xstr(X - 1, 2), Ystr(Y - 2, 2))
                If Index > -1 Then
                    btgr_2.DrawString("#" & Index.ToString(CI), Font7, Pinsel, Xstr(X, 2) + 8, Ystr(Y, 2) - 2)
                End If
            End If
        Catch ex As Exception
            WriteError("Sub Draw_Triangle, X = " & X.ToString(CI) & ", Y = " & Y.ToString(CI) & ", PicBox = " & PicBox.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a straight line on box 1 for a relation of the form x = 10^B * y^A. A power law is a
    ''' straight line on log-log axes, so two end points are enough. Either parameter being NaN
    ''' draws nothing.
    ''' </summary>
    Private Sub DrawCurve(ByVal A As Double, ByVal B As Double)

        Try
            If Double.IsNaN(A) Then Exit Sub
            If Double.IsNaN(B) Then Exit Sub
            ' Here Y holds an x-axis concentration, 100, which is the right end of the axis. It is
            ' not a y value.
            Dim X As Double = 0.1
            Dim Y As Double = 100
            '0.01 nur linke Grenze
            X = Math.Exp(A * Math.Log(0.01) + B * Math.Log(10)) '10 logarithm e-Funktion
            If X < 0.1 Then X = 0.1
            'aktuelle Konz.
            Dim ExpY As Double = 1 / A * Math.Log(Y) - B / A * Math.Log(10)
            Dim ExpX As Double = 1 / A * Math.Log(X) - B / A * Math.Log(10)
            ExpY = Math.Exp(ExpY)
            ExpX = Math.Exp(ExpX)

            ' Both ends are moved to log chart units before the pixel conversion. With the example
            ' above, the line runs from (0, 3.333) to (100, 13.333), which is above the top tick
            ' at 10.
            Dim P1 As New Point(CInt(Xstr(GetLogScale(X, False), 1)), CInt(Ystr(GetLogScale(ExpX, True), 1)))
            Dim P2 As New Point(CInt(Xstr(GetLogScale(Y, False), 1)), CInt(Ystr(GetLogScale(ExpY, True), 1)))
            btgr_1.DrawLine(BStift, P1, P2)
        Catch ex As Exception
            WriteError("Sub Draw_Triangle, A = " & A.ToString(CI) & ", B = " & B.ToString(CI), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Turns a positive value into log chart units: log10 scaled by 3.333 plus 6.667 for the y
    ''' axis, or by 33.333 plus 33.333 for the x axis. For example, Value 10 on x gives 66.667. Zero
    ''' or negative input gives -Infinity or NaN from Math.Log rather than an exception.
    ''' </summary>
    Private Function GetLogScale(ByVal Value As Double, ByVal IsY As Boolean) As Double

        Dim R As Double = 0

        Try
            'Transformation in Logarithmen zur Basis 10
            R = Math.Log(Value) / Math.Log(10)
            If IsY Then
                R *= 3.3333333333
                R += 6.6666666667
            Else
                R *= 33.3333333333
                R += 33.3333333333
            End If
            Return R
        Catch ex As Exception
            WriteError("Sub Draw_Triangle, Value = " & Value.ToString(CI) & ", IsY = " & IsY.ToString, ex)
            Return R
        End Try

    End Function

    ''' <summary>
    ''' Replaces the box's bitmap with a blank white one sized to the picture box's current size.
    ''' Drawing must follow this call, because the btgr fields then point at the new bitmap.
    ''' </summary>
    Private Sub ClearImage(ByVal PicBox As Integer)

        Try
            If PicBox = 1 Then
                Dim oldImg As Image = bmp_1
                Dim oldGr As Graphics = btgr_1
                bmp_1 = New Bitmap(Picture1.Width, Picture1.Height)
                btgr_1 = Graphics.FromImage(bmp_1)
                Call btgr_1.Clear(Color.White)
                ' The new image is assigned before the old graphics and bitmap are disposed, so
                ' the picture box never shows a disposed image.
                Picture1.Image = bmp_1
                If oldGr IsNot Nothing Then oldGr.Dispose()
                If oldImg IsNot Nothing Then oldImg.Dispose()
            Else
                Dim oldImg As Image = bmp_2
                Dim oldGr As Graphics = btgr_2
                bmp_2 = New Bitmap(Picture2.Width, Picture2.Height)
                btgr_2 = Graphics.FromImage(bmp_2)
                Call btgr_2.Clear(Color.White)
                Picture2.Image = bmp_2
                If oldGr IsNot Nothing Then oldGr.Dispose()
                If oldImg IsNot Nothing Then oldImg.Dispose()
            End If
        Catch ex As Exception
            WriteError("Sub ClearImage", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the page counter so the next print job starts again at page 1.
    ''' </summary>
    Private Sub PrintDocument1_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles PrintDocument1.EndPrint
        Seite = 0
    End Sub

    ''' <summary>
    ''' Runs once per printed page. Seite selects which page routine draws, and only pages 1 and 2
    ''' produce content here.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDocument1.PrintPage

        PrintDocument1.DocumentName = MyParent._lang.GetLangVal(My.Resources.PrintSM, "Title")
        PrintDocument1.DefaultPageSettings.Margins.Top = 0
        PrintDocument1.DefaultPageSettings.Margins.Left = 0
        PrintDocument1.DefaultPageSettings.Margins.Right = 725
        PrintDocument1.DefaultPageSettings.Landscape = False 'Hochformat
        PrintDocument1.PrinterSettings.DefaultPageSettings.Landscape = False 'Hochformat
        ' The protocol language is switched on for the printed text. The form language is restored
        ' at the end of the method, which still runs after a caught error.
        MyParent.SetProtocolLanguage()

        Dim YP_1, XP_2 As Single

        Dim PrintMode As Integer = 1
        ' The values checkbox selects print mode 2, otherwise mode 1. The mode is passed to
        ' PreparePrintA.
        If chkPrintValues.Checked Then PrintMode = 2

        Seite += 1

        Try

            ' The heights of a sample string at 12 pt and 10 pt are measured with the printer
            ' graphics. The page routines use them for line spacing.
            Dim HeightEM_T24, HeightEM_T20 As Single
            Dim DA As Double()
            Using Fnt As New Font(My.Resources.Arial, 12, FontStyle.Regular)
                HeightEM_T24 = e.Graphics.MeasureString(My.Resources.TEST, Fnt).Height
            End Using
            Using Fnt As New Font(My.Resources.Arial, 10, FontStyle.Regular)
                HeightEM_T20 = e.Graphics.MeasureString(My.Resources.TEST, Fnt).Height
            End Using

            ' Use_GUID only decides whether the Biotox resource string or an empty string is
            ' passed as the third argument.
            If MyParent.Use_GUID Then
                DA = MyParent.PreparePrintA(PrintDocument1, e, My.Resources.Biotox, Seite, PrintMode, MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.Biotox), DoPrint, True)
            Else
                DA = MyParent.PreparePrintA(PrintDocument1, e, String.Empty, Seite, PrintMode, MyParent._lang.GetLangVal(My.Resources.frmLumi, My.Resources.Biotox), DoPrint, True)
            End If
            ' The first two returned values become the starting positions YP_1 and XP_2 for the
            ' page body.
            YP_1 = CSng(DA(0))
            XP_2 = CSng(DA(1))

            If Seite = 1 Then 'ein Seite alt
                Using Pinsel As New SolidBrush(Color.Black)
                    PrintPage1(YP_1, XP_2, e, HeightEM_T20, HeightEM_T24, Pinsel)
                End Using
            End If

            If Seite = 2 Then 'zwei Sieten alt
                Using Pinsel As New SolidBrush(Color.Black)
                    PrintPage2(YP_1, XP_2, e, HeightEM_T20, HeightEM_T24, Pinsel)
                End Using
            End If

        Catch ex As Exception
            WriteError("Sub PrintDocument1_PrintPage", ex)
            ' After an error, no further pages are requested, so printing ends with the current
            ' page.
            e.HasMorePages = False
        End Try

        MyParent.SetFormLanguage()

    End Sub

End Class
