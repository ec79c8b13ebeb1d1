Imports System.Text


Friend Class clsUnits
    Implements IMN_Class

    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend Property Is_Disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        Try
            If Not Is_Disposed Then
                If disposing Then
                    CleanUp()
                    Is_Disposed = True
                End If
            End If
        Finally
        End Try
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Finally
        End Try
    End Sub

    Private Sub CleanUp() Implements IMN_Class.CleanUp
        MyParent = Nothing
    End Sub

    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_Class.WriteError
        Try
            Dim MyErr As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString()
            MyParent.WriteErrorM(MyErr, e)
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    ' diese Parameterlose Version legt Standard-Eigenschaften fest.
    Friend Sub New()
        Is_Disposed = False
    End Sub


    Friend Sub FillList(ByRef Liste As ComboBox)

        ' The path is relative to the executable's folder, not to the working directory.
        Dim EinheitDatei As String = Application.StartupPath & "\ini\units.ini"

        Try

            ' The file is decoded with the encoding named in resources, not UTF-8.
            Dim Enc As Encoding = Encoding.GetEncoding(My.Resources.EncWindows1252)
            Dim Inhalt As String
            Liste.Items.Clear()

            If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 OrElse MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                Liste.Items.Add("none")
                Liste.Items.Add("mg/L")
                Liste.Items.Add("g/L")
                Liste.Items.Add("mol/L")
                Liste.Items.Add("mmol/L")
                Liste.Items.Add("mg/Kg")
                Liste.Items.Add("mmol/m3")
                Liste.Items.Add("Kg/ha")
                Liste.Items.Add("ppb")
                Liste.Items.Add("ppm")
                Liste.Items.Add("%")
                Liste.Items.Add("V%")
                Liste.Items.Add("O")
                Liste.Items.Add("FAU")
                Liste.Items.Add("mg/100g")
                ' PF12P gets one extra unit on top of the PF3 list.
                If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then Liste.Items.Add("1/m")
                ' DropDownList allows picking only these entries, while the other branch's
                ' DropDown style also accepts typed text.
                Liste.DropDownStyle = ComboBoxStyle.DropDownList
            Else

                If System.IO.File.Exists(EinheitDatei) Then
                    Inhalt = MyParent._Writer.ReadText(EinheitDatei, IO.FileMode.Open, Enc)
                    If Inhalt <> String.Empty Then
                        ' Lines are split on CR, and LF is stripped from every piece after the
                        ' first. Example: "mg/l" CR LF "ppm" CR LF gives "mg/l", LF "ppm", and LF,
                        ' which become "mg/l", "ppm" and an empty entry. Entries from the file are
                        ' not checked against the built-in list, so the same unit can appear
                        ' twice.
                        Dim tmpArr() As String = Inhalt.Split(ChrW(13))
                        For ZZ As Integer = 1 To tmpArr.GetUpperBound(0)
                            tmpArr(ZZ) = tmpArr(ZZ).Replace(ChrW(10), String.Empty)
                        Next
                        For ZZ As Integer = 0 To tmpArr.GetUpperBound(0)
                            Liste.Items.Add(tmpArr(ZZ).Trim)
                        Next
                    End If
                End If

                Liste.Items.Add("mol/l")
                Liste.Items.Add("mmol/l")
                Liste.Items.Add("µmol/ml")
                Liste.Items.Add("mmol/ml")
                Liste.Items.Add("mg/l")
                Liste.Items.Add("mg/dl")
                Liste.Items.Add("µg/l")
                Liste.Items.Add("ng/l")
                Liste.Items.Add("mg/ml")
                Liste.Items.Add("µg/ml")
                Liste.Items.Add("ng/ml")
                Liste.Items.Add("µg/µl")
                Liste.Items.Add("ng/µl")
                Liste.Items.Add("g/l")
                Liste.Items.Add("Kg/ha")
                Liste.Items.Add("mg/100g")
                Liste.Items.Add("mg/kg")
                Liste.Items.Add("%")
                Liste.Items.Add("E")
                Liste.Items.Add("FAU")
                Liste.Items.Add("1/m")

                Liste.Items.Add("pH")
                Liste.Items.Add("ppm")
                Liste.Items.Add("ppb")
                Liste.Items.Add("°d")
                Liste.Items.Add("°e")
                Liste.Items.Add("°f")
                ' The last built-in entry is a single space.
                Liste.Items.Add(" ")
                Liste.DropDownStyle = ComboBoxStyle.DropDown

            End If

            ' Index 0 is "none" for PF3 and PF12P. Otherwise it is the first line of units.ini, or
            ' "mol/l" when the file is missing or empty. Both branches add items, so the list is
            ' never empty here.
            Liste.SelectedIndex = 0

        Catch ex As Exception
            ' On error the list keeps whatever was added before the failure.
            WriteError("Sub FillList", ex)

        End Try
    End Sub

End Class
