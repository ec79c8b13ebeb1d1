Imports System.Text

''' <summary>
''' Dialog of frmStatistik: writes the calibrated method with its factors F0-F4 into the connected
''' PF3 (Set_PF3, SetLED, SetBlock) or PF12+ (Set_PF12P) and reports the written method back through
''' frmStatistik.Save_Method_Result. All Set_ properties must be set before ShowDialog.
''' </summary>
Friend Class frmSaveMethod
    Implements IMN_Form

#Region "Deklarationen"
    ''' <summary>
    ''' MyParent supplies the language texts, the serial link _Com1, the user data and error
    ''' logging. Nearly every method dereferences it, so Set_My_Parent must be assigned before the
    ''' dialog loads.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' frmStatistik gets the protocol through Save_Method_Result after a successful write.
    ''' PF12PSenden and GetProtokoll also read its lstWellenlänge selection as the PF12+ filter
    ''' index.
    ''' </summary>
    Private MyParentForm As frmStatistik = Nothing
    ''' <summary>
    ''' MyPF3 and MyPF12P are read only for their SerialNumber in GetProtokoll; IstPF12P decides
    ''' which of the two is used.
    ''' </summary>
    Private MyPF3 As clsDataPF3 = Nothing
    Private MyPF12P As clsDataPF12P = Nothing
    ''' <summary>
    ''' Whichever of Set_PF12P or Set_PF3 was assigned last decides the target. With neither
    ''' assigned, the default False sends the method down the PF3 path.
    ''' </summary>
    Private IstPF12P As Boolean = False
    ''' <summary>
    ''' If SetLED or SetBlock is never called, -99 stays in LED and Block. PF3Senden and the
    ''' protocol then use that value unchanged.
    ''' </summary>
    Private LED As Integer = -99
    Private Block As Integer = -99
    ''' <summary>
    ''' Slots 0 to 4 hold F0 to F4. PF3Senden, PF12PSenden and GetProtokoll all index 0 to 4, so
    ''' SetFactors must supply at least five values or those methods fail into their Catch.
    ''' </summary>
    Private Faktoren As Single() = New Single(4) {}
    ''' <summary>
    ''' The invariant culture formats the numbers in the save messages and the protocol with a
    ''' point, whatever the user's regional settings are.
    ''' </summary>
    Private CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
#End Region

#Region "Properties"
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
        End Set
    End Property

    Friend WriteOnly Property Set_My_Parent_Form() As frmStatistik
        Set(ByVal value As frmStatistik)
            MyParentForm = value
        End Set
    End Property

    ''' <summary>
    ''' The method goes to a PF12+; without this property it goes to a PF3.
    ''' </summary>
    Friend WriteOnly Property Set_PF12P() As clsDataPF12P
        Set(ByVal value As clsDataPF12P)
            ' Selecting the PF12+ also fixes the number range 0-49 and the PF12+ calls in Load,
            ' NummerFrei and the sending step.
            MyPF12P = value
            IstPF12P = True
        End Set
    End Property

    Friend WriteOnly Property Set_PF3() As clsDataPF3
        Set(ByVal value As clsDataPF3)
            MyPF3 = value
            ' Resets the flag, so assigning Set_PF3 after Set_PF12P switches back to the PF3 path.
            IstPF12P = False
        End Set
    End Property

    ''' <summary>
    ''' LED of the PF3 block: 1, 2 or 4.
    ''' </summary>
    Friend WriteOnly Property SetLED() As Integer
        Set(ByVal value As Integer)
            LED = value
        End Set
    End Property

    ''' <summary>
    ''' Block type of the PF3: 1 for block A, 2 for B and so on.
    ''' </summary>
    Friend WriteOnly Property SetBlock() As Integer
        Set(ByVal value As Integer)
            Block = value
        End Set
    End Property

    ''' <summary>
    ''' F0 to F4, the factors of c = F0 + F1·E + F2·E² + F3·E³ + F4·E⁴.
    ''' </summary>
    Friend WriteOnly Property SetFactors() As Single()
        Set(ByVal value As Single())
            Faktoren = value
        End Set
    End Property
#End Region

#Region "Implemented"
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' A disposed form is left untouched. Otherwise all references are dropped, and later calls
        ' that reach MyParent fail into their Catch blocks.
        If Me.IsDisposed Then Exit Sub
        MyPF3 = Nothing
        MyPF12P = Nothing
        Faktoren = Nothing
        MyParentForm = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' An exception thrown while logging, for example after CleanUp has set MyParent to Nothing, is
    ''' swallowed here so error handling never throws.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Konstruktor, Load"
    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Offers the first method number that is not yet used in the photometer: 2000-2999 on the
    ''' PF3, 0-49 on the PF12+.
    ''' </summary>
    Private Sub frmSaveMethod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _SetText()
            ' The used method numbers are read from the connected photometer, so Load talks to the
            ' device before the dialog appears.
            Dim Nummern() As Integer
            If IstPF12P Then
                numNummer.Minimum = 0
                numNummer.Maximum = 49
                Nummern = MyParent._Com1.GetPF12PMethods()
            Else
                numNummer.Minimum = 2000
                numNummer.Maximum = 2999
                Nummern = MyParent._Com1.GetPF3Methods()
            End If
            Dim Nummer As Integer = CInt(numNummer.Minimum)
            ' Counts up from Minimum while the number is taken, but never past Maximum. If PF3
            ' numbers 2000, 2001 and 2003 are in use, 2002 is offered. If all of 0-49 are used on
            ' a PF12+, 49 is offered although it is taken.
            Do While Nummer < numNummer.Maximum AndAlso Array.IndexOf(Nummern, Nummer) > -1
                Nummer += 1
            Loop
            numNummer.Value = Nummer
            txtTitel.Focus()
        Catch ex As Exception
            WriteError("Sub frmSaveMethod_Load", ex)
        End Try
    End Sub

    Friend Sub _SetText()
        Try
            Me.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "Me.Text")
            lblTitel.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblTitel")
            lblNummer.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblNummer")
            lblWellenlänge.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblWellenlaenge")
            lblEinheitText.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblEinheitText")
            lblKüvette.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblKuevette")
            lblVon.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblVon")
            lblBis.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblBis")
            lblDezimalen.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "lblDezimalen")
            GroupBox1.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "GroupBox1")
            cmdSpeichern.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "cmdSpeichern")
            cmdAbbrechen.Text = MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "cmdAbbrechen")
        Catch ex As Exception
            WriteError("Sub _SetText()", ex)
        End Try
    End Sub
#End Region

#Region "Speichern"

    Private Sub cmdSpeichern_Click(sender As Object, e As EventArgs) Handles cmdSpeichern.Click
        Try
            ' A blank title stops the save and marks the field red; nothing is sent.
            If txtTitel.Text.Trim = String.Empty Then
                MyParent.SetControlRed(txtTitel, String.Empty, True)
                Exit Sub
            End If
            ' Without a chosen number of decimals there is nothing to send, so the dialog beeps
            ' and focuses the list.
            If lstDezimalen.SelectedIndex < 0 Then
                System.Media.SystemSounds.Hand.Play()
                lstDezimalen.Focus()
                Exit Sub
            End If
            Dim Nummer As Integer = CInt(numNummer.Value)
            ' Val liest nur den Punkt als Dezimalzeichen.
            Dim Von As Single = CSng(Val(txtVon.Text.Trim.Replace(",", ".")))
            ' Val stops at the first character it cannot read, so "12 mg" gives 12 and a
            ' non-numeric entry gives 0; neither limit is checked against the other.
            Dim Bis As Single = CSng(Val(txtBis.Text.Trim.Replace(",", ".")))
            ' The list text is a plain number, for example "2" gives 2 decimals.
            Dim Stellen As Integer = CInt(Val(lstDezimalen.Text))
            Dim UnitIndex As Integer = GetUnitIndex()

            ' DoEvents lets the wait cursor appear before the serial calls below block the UI
            ' thread.
            Application.UseWaitCursor = True
            Application.DoEvents()
            Dim Erfolg As Boolean = False
            ' NummerFrei may delete an existing method once an administrator confirms. If it
            ' returns False, nothing is sent, no save message is written and Erfolg stays False.
            If NummerFrei(Nummer) Then
                If IstPF12P Then
                    Erfolg = PF12PSenden(Nummer, Von, Bis, Stellen, UnitIndex)
                Else
                    Erfolg = PF3Senden(Nummer, Von, Bis, Stellen, UnitIndex)
                End If
                If Erfolg Then
                    MyParent._Writer.Save_Message = "   --- method " & Nummer.ToString(CI) & " copied to photometer"
                Else
                    MyParent._Writer.Save_Message = "   --- method " & Nummer.ToString(CI) & " not copied to photometer"
                End If
            End If
            ' The cursor is reset before the message boxes that follow.
            Application.UseWaitCursor = False

            ' Only a successful write hands the protocol to frmStatistik and closes with OK. A
            ' failure leaves the dialog open so another number or setting can be tried.
            If Erfolg Then
                MyParentForm.Save_Method_Result = GetProtokoll(Nummer, Von, Bis, Stellen, UnitIndex)
                MyParent.My_Information(MyParent._lang.GetLangVal(My.Resources.frmSaveMethod, "Saved") & " " & Nummer.ToString(CI))
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ' The wait cursor set above would otherwise stay on after an exception.
            Application.UseWaitCursor = False
            WriteError("Sub cmdSpeichern_Click", ex)
        End Try
    End Sub

    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' True when the number can be written: it is free, or an authenticated administrator agreed to
    ''' replace the method stored under it, which is then deleted (as in frmMethodCenter).
    ''' </summary>
    Private Function NummerFrei(Nummer As Integer) As Boolean
        Try
            Dim Frei As Boolean
            If IstPF12P Then
                ' Die Liste im Photometer wird neu gelesen; gegen sie prüft IsPF12PMethodNumberFree.
                MyParent._Com1.GetPF12PMethods()
                Frei = MyParent._Com1.IsPF12PMethodNumberFree(Nummer)
            Else
                Frei = MyParent._Com1.IsPF3MethodNumberFree(Nummer)
            End If
            ' A free number needs no rights check and no deletion.
            If Frei Then Return True

            ' Only a user who is both authenticated and an administrator may overwrite a stored
            ' method. Others get an error, and the focus goes to the number field so they can pick
            ' another one.
            If MyParent._MNUser.Is_Authenticated = False OrElse MyParent._MNUser.Is_Administrator = False Then
                ' The wait cursor is cleared before each message box so the pointer is usable
                ' there.
                Application.UseWaitCursor = False
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "NoRights1") & " " & Nummer.ToString(CI) & vbNewLine &
                                  MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "AndereNummer"))
                numNummer.Focus()
                Return False
            End If
            Application.UseWaitCursor = False
            ' Any answer but Yes returns False, so nothing is deleted or written.
            If MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "Rights")) <> DialogResult.Yes Then Return False
            Application.UseWaitCursor = True
            If IstPF12P Then
                ' A failed PF12+ delete returns False. A successful one is also removed from the
                ' method list in _Com1 that GetPF12PMethods filled. The PF3 path returns only the
                ' result of DeletePF3Method.
                If Not MyParent._Com1.DeletePF12PMethod(Nummer) Then Return False
                MyParent._Com1.RemovePF12PMethodFromList(Nummer)
                Return True
            End If
            Return MyParent._Com1.DeletePF3Method(Nummer)
        Catch ex As Exception
            WriteError("Function NummerFrei, Nummer = " & Nummer.ToString(CI), ex)
        End Try
        ' Reached only after an exception, which counts as "not free".
        Return False
    End Function

    Private Function PF3Senden(Nummer As Integer, Von As Single, Bis As Single, Stellen As Integer, UnitIndex As Integer) As Boolean
        Try
            Using Methode As New clsPF3Method
                ' InitializePF3Method runs before the With block, so every field assigned below
                ' overrides whatever it set for that field.
                MyParent._Com1.InitializePF3Method(Methode, UnitIndex)
                With Methode
                    .Number = Nummer
                    ' The title goes into the name dictionary under key 0 only.
                    .TestName = New SerializableDictionary(Of Integer, String) From {{0, txtTitel.Text.Trim}}
                    .LED = LED
                    .WL = lblWL.Text.Trim
                    .BlockType = Block
                    .Stellen = Stellen
                    .Reaktionszeit = 0
                    .MinVal = Von
                    .MaxVal = Bis
                    .X0 = Faktoren(0)
                    .X1 = Faktoren(1)
                    .X2 = Faktoren(2)
                    .X3 = Faktoren(3)
                    .X4 = Faktoren(4)
                End With
                ' Returning inside Using still disposes Methode. A False from SetPF3Met falls
                ' through to the photometer error message and returns False.
                If MyParent._Com1.SetPF3Met(Methode) Then Return True
            End Using
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError"))
        Catch ex As Exception
            WriteError("Function PF3Senden, Nummer = " & Nummer.ToString(CI), ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The filter is the one the standards were measured with: the wavelength index of frmStatistik,
    ''' as handed to MeasurePF12P.
    ''' </summary>
    Private Function PF12PSenden(Nummer As Integer, Von As Single, Bis As Single, Stellen As Integer, UnitIndex As Integer) As Boolean
        Try
            Using Methode As New clsPF12PMethod
                ' As with the PF3, initialisation comes first, so the assignments below take
                ' precedence.
                MyParent._Com1.Initializepf12pMethod(Methode, UnitIndex)
                With Methode
                    .Nummer = Nummer
                    .Name = txtTitel.Text.Trim
                    ' This is the index of the wavelength selected in frmStatistik. With nothing
                    ' selected it would be -1.
                    .Filter = MyParentForm.lstWellenlänge.SelectedIndex
                    .WL = lblWL.Text.Trim
                    .Min = Von
                    .Max = Bis
                    .Stellen = Stellen
                    .X0 = Faktoren(0)
                    .X1 = Faktoren(1)
                    .X2 = Faktoren(2)
                    .X3 = Faktoren(3)
                    .X4 = Faktoren(4)
                End With
                ' Same pattern as PF3Senden: True disposes and returns; False shows the photometer
                ' error.
                If MyParent._Com1.SetPF12PMet(Methode) Then Return True
            End Using
            MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "PhotometerError"))
        Catch ex As Exception
            WriteError("Function PF12PSenden, Nummer = " & Nummer.ToString(CI), ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Position of the unit in the photometer's unit table, which clsUnits lists for PF3 and PF12+;
    ''' 0 ("none") when the unit is not in it.
    ''' </summary>
    Private Function GetUnitIndex() As Integer
        ' The ComboBox is never shown. It only receives the unit list from clsUnits so the unit's
        ' position can be looked up, and it is disposed in Finally even after an error.
        Dim Liste As New ComboBox
        Try
            Using Einheiten As New clsUnits
                Einheiten.Set_My_Parent = MyParent
                Einheiten.FillList(Liste)
            End Using
            ' FindStringExact ignores case and returns -1 when the label text is not in the list.
            ' Both -1 and an exception end in the return of 0.
            Dim Index As Integer = Liste.FindStringExact(lblEinheit.Text.Trim)
            If Index > -1 Then Return Index
        Catch ex As Exception
            WriteError("Function GetUnitIndex", ex)
        Finally
            frmDataexport.DisposeObject(Liste)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The record of the written method that frmStatistik keeps with its results.
    ''' </summary>
    Private Function GetProtokoll(Nummer As Integer, Von As Single, Bis As Single, Stellen As Integer, UnitIndex As Integer) As String
        ' The lines are built in a fixed order. If an exception occurs partway through, the text
        ' built so far is still returned and stored by frmStatistik.
        Dim sb As New StringBuilder(500)
        Try
            sb.Append(MyParent.Get_Date_String & " " & MyParent.Get_Time_String & vbNewLine)
            If IstPF12P Then
                sb.Append("Photometer : " & MyPF12P.SerialNumber & vbNewLine)
            Else
                sb.Append("Photometer : " & MyPF3.SerialNumber & vbNewLine)
            End If
            sb.Append(MyParent._lang.GetLangVal(My.Resources.Photometer, "Nummer") & " : " & Nummer.ToString(CI) & vbNewLine)
            sb.Append(MyParent._lang.GetLangVal(My.Resources.Photometer, "Name") & " : " & txtTitel.Text.Trim & vbNewLine)
            ' The caption comes from the "frmCreateMethod" language section, which is named
            ' directly by that string.
            sb.Append(MyParent._lang.GetLangVal("frmCreateMethod", "WL") & " : " & lblWL.Text.Trim & " nm" & vbNewLine)
            sb.Append("Unit : " & lblEinheit.Text.Trim & " (" & UnitIndex.ToString(CI) & ")" & vbNewLine)
            sb.Append("Cuvette : " & lblKV.Text.Trim & vbNewLine)
            sb.Append("Min Value : " & Von.ToString(CI) & vbNewLine)
            sb.Append("Max. Value : " & Bis.ToString(CI) & vbNewLine)
            sb.Append(MyParent._lang.GetLangVal(My.Resources.General, "Decimals") & " : " & Stellen.ToString(CI) & vbNewLine)
            ' Each factor is written with the invariant culture, for example "F2 : 0.0015".
            For i As Integer = 0 To 4
                sb.Append("F" & i.ToString(CI) & " : " & Faktoren(i).ToString(CI) & vbNewLine)
            Next
            ' A PF12+ protocol records the filter index, while a PF3 protocol records block and
            ' LED, matching what each device received.
            If IstPF12P Then
                sb.Append("Filter : " & MyParentForm.lstWellenlänge.SelectedIndex.ToString(CI) & vbNewLine)
            Else
                sb.Append("Block : " & Block.ToString(CI) & vbNewLine)
                sb.Append("LED : " & LED.ToString(CI) & vbNewLine)
            End If
            sb.Append(MyParent._lang.GetLangVal(My.Resources.General, "Operator") & " : " & MyParent._MNUser.User_Name)
        Catch ex As Exception
            WriteError("Function GetProtokoll", ex)
        End Try
        Return sb.ToString
    End Function

#End Region

End Class
