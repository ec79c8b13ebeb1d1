' Saves and loads the statistics form's calibration methods as encrypted XML files carrying an
' integrity hash. On save, header settings and measured points go into a DataSet, are written to a
' temporary XML file with schema, read back as text, encrypted, hashed and written out as
' ciphertext plus Terminator plus hash in Windows-1252. On load, the hash is checked on the
' ciphertext before decrypting, and the XML is written to a temporary file and parsed by
' OpenXMLText to refill the grid and the list boxes. If parsing fails, a retry runs after masking
' µ and ß. Unit text is masked with ??token?? placeholders on save and restored on load.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Microsoft.Office.Interop
Imports SelmeVo.My.Resources

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

#Region "frmStatistik"





#End Region

#Region "XML-Methods"

    ''' <summary>
    ''' Lets the user pick a method file, clears the current data and loads the file through
    ''' OpenXMLMethod. Only Abort and Cancel stop the load; any other dialog result goes on with the
    ''' chosen name.
    ''' </summary>
    Private Sub cmdLoadFromFile_Click(sender As Object, e As EventArgs) Handles cmdLoadFromFile.Click
        Try
            Dim FN As String = String.Empty
            Using fn1 As New OpenFileDialog
                fn1.FileName = String.Empty
                fn1.CheckPathExists = True
                fn1.InitialDirectory = MyParent.Statistik_Open_Path
                fn1.Title = MyParent._lang.GetLangVal(My.Resources.frmStatistik, "SaveFileDialog Load Method")
                fn1.Filter = DialogFilterXML
                fn1.FilterIndex = 0
                Dim Res As DialogResult = fn1.ShowDialog
                If Res = DialogResult.Abort OrElse Res = DialogResult.Cancel Then
                    Beep()
                    Exit Sub
                Else
                    FN = fn1.FileName
                End If
            End Using
            ' The confirmation is only asked when the grid has more than two rows and the second
            ' row's second cell holds text, so an empty table is replaced without a prompt.
            Call ClearVariables()
            'Daten löschen?
            If Grid1.Rows.Count > 2 AndAlso Convert.ToString(Grid1.Rows(1).Cells(1).Value, CI).Trim <> String.Empty Then
                Dim Res As Integer = MyParent.My_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "Daten Loeschen"))
                If Res = MsgBoxResult.No Then Exit Sub
            End If
            ' DeleteFromFileLoad is False only while Löschen and the load run. It is set back
            ' after the Try, so an exception still resets it; the early exits above return before
            ' it was changed.
            DeleteFromFileLoad = False
            Call Löschen(False)
            'Control's disablen
            lstAnzahl.Enabled = False
            lstKüvette.Enabled = False
            lstWellenlänge.Enabled = False
            'Set Regression to none
            lstReg.SelectedIndex = 0
            ' OpenXMLMethod runs only if the file exists.
            If IO.File.Exists(FN) Then Call OpenXMLMethod(FN)
            ' Keeps everything before the last slash or backslash as the folder for the next
            ' dialog, e.g. "C:\M\a.xml" gives "C:\M".
            Dim Index As Integer = FN.LastIndexOfAny({"\"c, "/"c})
            MyParent.Statistik_Open_Path = FN.Substring(0, Index)
            cmdMessen.Enabled = False
        Catch ex As Exception
            WriteError("Sub cmdLoadFromFile", ex)
        End Try
        DeleteFromFileLoad = True
    End Sub

    ''' <summary>
    ''' Save the XML method and append a hash to it.
    ''' </summary>
    ''' <param name="pfad">Path to the file. We will add the Terminator and the hash at the end of pfad file.</param>
    Private Sub SaveXMLMethod(pfad As String)
        ' The path must be non-empty, must not end in a backslash and must contain ".xml"
        ' somewhere (ordinal, so case-sensitive), or the save is dropped with a beep.
        Try
            'Method-Path und File-Name muss vorhanden sein!
            If (pfad = String.Empty) _
                OrElse (pfad.Substring(pfad.Length - 1) = "\") _
                OrElse (pfad.IndexOf(".xml", 0, StringComparison.Ordinal) = -1) Then
                Beep()
                Exit Sub
            End If
            ' Existing files are never overwritten; the user gets an error and nothing is written.
            If IO.File.Exists(pfad) Then
                Beep()
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmOnline, "MessageBox XMLFileExists"))
                Exit Sub
            End If
            'Make the tmp-file inclusive data.
            'Crypt data
            'Retrieve the hash.
            'make crypted data += Terminator & Hash.
            'write data to target location

            Dim writefile As String = Application.StartupPath & "\tmpds.xml"
            Dim FILEDATA As String 'complete XML and XSD in One string
            Dim h As String 'unencrypted hash
            Dim Enc As Encoding 'Used encoding, derived from the resource.


            'Add METHOD to DataSet
            Using dsMETHOD As New DataSet("METHOD")
                ' Locale CI is applied to the DataSet and both tables so that values are written
                ' the same way whatever the user's culture is.
                dsMETHOD.Locale = CI
                'create and add HEADER dt:
                Using dtHeader As New DataTable("_HEADER")
                    With dtHeader
                        .Locale = CI
                        ' Apart from the integer IDs, every column is a string, so numbers and
                        ' indices are stored as text and parsed with Val when loaded.
                        .Columns.Add("HEADER_ID", Type.GetType(SysInt32))
                        .Columns.Add("POINT_COUNT", Type.GetType(SysStr))
                        .Columns.Add("WAVE_LENGTH", Type.GetType(SysStr))
                        .Columns.Add("UNIT", Type.GetType(SysStr))
                        .Columns.Add("REGRESSION", Type.GetType(SysStr))
                        .Columns.Add("CUVETTE", Type.GetType(SysStr))
                        .Columns.Add("BLIND_VALUE", Type.GetType(SysStr))
                        .Columns.Add("TITLE", Type.GetType(SysStr))
                        .Columns.Add("PHOTOMETER", Type.GetType(SysStr))
                        .Columns.Add("SERIAL_NUMBER", Type.GetType(SysStr))
                        Dim myDRh As DataRow = dtHeader.NewRow
                        myDRh("HEADER_ID") = 1
                        myDRh("POINT_COUNT") = Messpunkte.ToString(CI).Trim
                        myDRh("WAVE_LENGTH") = lstWellenlänge.Text.Trim
                        myDRh("UNIT") = Get_XML_Unit()
                        ' Regression and cuvette are saved as list indices, and OpenXMLText
                        ' assigns them straight back to SelectedIndex, so the order of the list
                        ' items must stay stable.
                        myDRh("REGRESSION") = lstReg.SelectedIndex.ToString(CI).Trim
                        myDRh("CUVETTE") = lstKüvette.SelectedIndex.ToString(CI).Trim
                        If MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                            myDRh("PHOTOMETER") = "PF12+"
                            myDRh("SERIAL_NUMBER") = MyParent._Com1.MyPF12P.SerialNumber
                        ElseIf MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                            ' The PF3 photometer name gets the fifth character of the serial
                            ' number appended; CheckDevice compares this character to decide
                            ' whether a file fits the connected PF3. A serial shorter than five
                            ' characters throws here, and the catch logs it with nothing saved.
                            myDRh("PHOTOMETER") = "PF3" & MyParent._Com1.MyPF3.SerialNumber.Substring(4, 1)
                            myDRh("SERIAL_NUMBER") = MyParent._Com1.MyPF3.SerialNumber
                        Else
                            myDRh("PHOTOMETER") = "ELSE"
                            myDRh("SERIAL_NUMBER") = "NN"
                        End If
                        ' BLIND_VALUE is "TRUE" unless the water option is checked; on load only
                        ' the exact text "TRUE" selects the blind option.
                        If optWater.Checked Then myDRh("BLIND_VALUE") = "FALSE" Else myDRh("BLIND_VALUE") = "TRUE"
                        myDRh("TITLE") = txtMethodenname.Text.Trim
                        .Rows.Add(myDRh)
                    End With

                    'create and add Values dt:
                    Using dtValues As New DataTable("_VALUES")
                        With dtValues
                            .Locale = CI
                            .Columns.Add("VALUE_ID", Type.GetType(SysInt32))
                            .Columns.Add("X_VALUE", Type.GetType(SysStr))
                            .Columns.Add("Y_VALUE", Type.GetType(SysStr))
                            .Columns.Add("USED", Type.GetType(SysInt32))
                            ' Takes the first Messpunkte rows of dt, whose columns 1, 2 and 3 hold
                            ' X, Y and the used flag.
                            For myi As Integer = 0 To Messpunkte - 1
                                Dim myDRv As DataRow = dtValues.NewRow
                                myDRv("VALUE_ID") = myi
                                ' Commas become dots because OpenXMLText parses with Val, which
                                ' only reads a dot as decimal separator, e.g. "0,25" would
                                ' otherwise be read as 0.
                                myDRv("X_VALUE") = dt.Rows(myi).Item(1).ToString.Trim.Replace(",", ".")
                                myDRv("Y_VALUE") = dt.Rows(myi).Item(2).ToString.Trim.Replace(",", ".")
                                ' Used points are stored as 1 and unused ones as -1; the loader
                                ' treats anything above 0 as used.
                                If CBool(dt.Rows(myi).Item(3)) Then
                                    myDRv("USED") = 1
                                Else
                                    myDRv("USED") = -1
                                End If
                                dtValues.Rows.Add(myDRv)
                            Next
                        End With
                        dsMETHOD.Tables.Add(dtHeader)
                        dsMETHOD.Tables.Add(dtValues)
                        ' WriteSchema puts the XSD in front of the data so that ReadXml rebuilds
                        ' the same column types when the file is loaded.
                        dsMETHOD.WriteXml(writefile, XmlWriteMode.WriteSchema)
                    End Using
                End Using
            End Using

            ' Build whole set using schema and data.
            FILEDATA = MyParent._Writer.ReadText(writefile, FileMode.Open, Nothing)
            'Kryptieren und schreiben
            'in encoded kodieren und mit hash Signatur versehen.
            'In file speichern.


            MyParent._Encryptor.Set_Data = FILEDATA
            ' The encryptor works through shared state: Set_Data, then Encrypt, then Get_Data, so
            ' these three calls must stay together and in this order.
            MyParent._Encryptor.Encrypt()
            FILEDATA = MyParent._Encryptor.Get_Data
            ' The hash is taken over the encrypted text, so OpenXMLMethod can check it before
            ' decrypting anything.
            h = MyParent.CreateHash(FILEDATA)
            FILEDATA &= Terminator & h

            ' Windows-1252 must match the encoding OpenXMLMethod reads with, or the hash
            ' comparison fails.
            Enc = Encoding.GetEncoding(EncWindows1252)
            MyParent._Writer.SaveText(FILEDATA, pfad, FileMode.Create, Enc)


        Catch ex As Exception
            WriteError("Sub SaveXMLMethod", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Convert string to XML parsable string.
    ''' </summary>
    Private Function Get_XML_Unit() As String
        ' Masks umlauts, µ, ß and the characters ~ # > < & in the unit with ??token??
        ' placeholders, e.g. "µg/l" becomes "??mu??g/l"; Get_Text_Unit reverses this on load.
        Dim MyVal As String = lstEinheit.Text.Trim
        'wir wollen Umlaute maskieren:
        MyVal = MyVal.Replace("µ", "??mu??")
        MyVal = MyVal.Replace("ß", "??ss??")
        MyVal = MyVal.Replace("ä", "??ae??")
        MyVal = MyVal.Replace("ö", "??oe??")
        MyVal = MyVal.Replace("ü", "??ue??")
        MyVal = MyVal.Replace("Ü", "??UE??")
        MyVal = MyVal.Replace("Ö", "??OE??")
        MyVal = MyVal.Replace("Ä", "??AE??")
        MyVal = MyVal.Replace("~", "??tilde??")
        MyVal = MyVal.Replace("#", "??hash??")
        MyVal = MyVal.Replace(">", "??gr??")
        MyVal = MyVal.Replace("<", "??kl??")
        MyVal = MyVal.Replace("&", "??amp??")
        Return MyVal
    End Function

    ''' <summary>
    ''' Convert string to XML parsable string.
    ''' </summary>
    Private Shared Function Get_XML_Unit(MyEingang As String) As String
        ' Masks only µ and ß because OpenXMLMethod applies it to the whole XML document, where
        ' masking <, > or & would destroy the markup.
        Dim MyVal As String = MyEingang
        'wir wollen Umlaute maskieren:
        MyVal = MyVal.Replace("µ", "??mu??")
        MyVal = MyVal.Replace("ß", "??ss??")
        Return MyVal
    End Function

    ''' <summary>
    ''' Convert XML string to standard string
    ''' </summary>
    Private Shared Function Get_Text_Unit(MyEinheit As String) As String
        ' Turns every placeholder from both Get_XML_Unit overloads back into its character, e.g.
        ' "??mu??g/l" gives "µg/l". Text without placeholders comes back unchanged.
        Dim Myval As String = MyEinheit
        Myval = Myval.Replace("??mu??", "µ")
        Myval = Myval.Replace("??ss??", "ß")
        Myval = Myval.Replace("??ae??", "ä")
        Myval = Myval.Replace("??oe??", "ö")
        Myval = Myval.Replace("??ue??", "ü")
        Myval = Myval.Replace("??UE??", "Ü")
        Myval = Myval.Replace("??OE??", "Ö")
        Myval = Myval.Replace("??AE??", "Ä")
        Myval = Myval.Replace("??tilde??", "~")
        Myval = Myval.Replace("??gr??", ">")
        Myval = Myval.Replace("??kl??", "<")
        Myval = Myval.Replace("??amp??", "&")
        Myval = Myval.Replace("??hash??", "#")
        Return Myval

    End Function

    ''' <summary>
    ''' Load File. Load1: only with Umlauts. Load2: Umlauts converted so XML.
    ''' </summary>
    ''' <param name="Pfad">filename</param>
    Private Sub OpenXMLMethod(Pfad As String)
        Try
            If Not IO.File.Exists(Pfad) Then Beep() : Exit Sub
            Dim Enc As Encoding = Encoding.GetEncoding(EncWindows1252)
            Dim FILEDATA As String = MyParent._Writer.ReadText(Pfad, FileMode.Open, Enc)
            'Zuerst abschneiden des Original-Anhangs (ehem:Terminator).
            Dim myPos As Integer = FILEDATA.IndexOf(Terminator, StringComparison.CurrentCulture)
            If myPos = -1 Then Beep() : MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "WrongFile")) : Exit Sub
            ' The stored hash is read from three characters after the start of Terminator;
            ' everything before Terminator is the ciphertext that gets hashed again.
            Dim read_h As String = FILEDATA.Substring(myPos + 3)
            FILEDATA = FILEDATA.Substring(0, myPos)
            Dim Calc_h As String = MyParent.CreateHash(FILEDATA)
            If read_h <> Calc_h Then
                ' On a hash mismatch with Is_Save set, the file is copied to a ".cor" name and
                ' deleted without asking. Otherwise the user decides, and only No moves it away.
                ' File.Copy does not overwrite, so an existing ".cor" copy makes it throw; the
                ' catch logs this and the original file stays.
                If MyParent.Is_Save Then
                    MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "CorruptDataFile2"))
                    File.Copy(Pfad, Pfad & ".cor")
                    File.Delete(Pfad)
                    Exit Sub
                Else
                    Dim myRes As Integer = MyParent.My_Warn_Question_YesNo(MyParent._lang.GetLangVal(My.Resources.frmMethodCenter, "CorruptDataFile"))
                    If myRes = MsgBoxResult.No Then
                        File.Copy(Pfad, Pfad & ".cor")
                        File.Delete(Pfad)
                        Exit Sub
                    End If
                End If
            End If
            'entschlüsseln 
            MyParent._Encryptor.Set_Data = FILEDATA
            MyParent._Encryptor.Decrypt()
            FILEDATA = MyParent._Encryptor.Get_Data

            ' A rough content check after decrypting: the XML must mention both table names and
            ' the REGRESSION column before any parsing is tried.
            If FILEDATA.IndexOf("_HEADER", StringComparison.CurrentCulture) = -1 _
                OrElse FILEDATA.IndexOf("_VALUES", StringComparison.CurrentCulture) = -1 _
                OrElse FILEDATA.IndexOf("REGRESSION", StringComparison.CurrentCulture) = -1 Then
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "WrongFile")) : Exit Sub
            End If
            Dim tmpPath As String = MyParent.Get_Method_Path & "\tmp.xml"
            ' First pass parses the decrypted text unchanged. If that fails, µ and ß are masked
            ' and the file is parsed a second time. Only when both passes fail is the load error
            ' shown.
            MyParent._Writer.SaveText(FILEDATA, tmpPath, FileMode.Create, Enc)
            'Laden als ganz normales Text-XML.
            If Not OpenXMLText(tmpPath) Then
                FILEDATA = Get_XML_Unit(FILEDATA)
                MyParent._Writer.SaveText(FILEDATA, tmpPath, FileMode.Create, Enc)
                If Not OpenXMLText(tmpPath) Then MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "ImpossibleToLoad"))
            End If

        Catch ex As Exception
            WriteError("Sub OpenXMLMethod", ex)
            ' The exception's full text is searched for "XmlException", so the user sees the load
            ' error only for XML parse failures; all other errors are only logged.
            If ex.ToString.IndexOf("XmlException", StringComparison.CurrentCulture) > -1 Then
                MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.General, "ImpossibleToLoad"))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Open an LoadXML from file.
    ''' </summary>
    ''' <param name="tmpPfad">Path of the temporary XML file</param>
    ''' <returns>True if the method was loaded</returns>
    Private Function OpenXMLText(tmpPfad As String) As Boolean
        ' Fills the form from the temporary XML, deleting the file right after ReadXml. Returns
        ' True once the values are loaded and False on an old-format file or any exception. TITLE,
        ' PHOTOMETER and USED are optional columns, so files lacking them still load.
        Try
            Dim myDR As DataRow = Nothing
            Dim PunkteAnzahl As Integer = 0
            Dim Regression As Integer = 0
            Dim Küvette As Integer = 0 ' 0 = ohne
            Dim Blind As String = String.Empty
            Dim WL As String = String.Empty
            Dim Unit As String = String.Empty
            Using dsMethod As New DataSet
                dsMethod.Locale = CI
                dsMethod.ReadXml(tmpPfad)
                File.Delete(tmpPfad)
                Using dtHeader As DataTable = dsMethod.Tables("_HEADER")
                    dtHeader.Locale = CI
                    myDR = dtHeader.Rows(0)
                    If dtHeader.Columns.Contains("TITLE") Then
                        txtMethodenname.Text = myDR("TITLE").ToString.Trim
                    Else
                        txtMethodenname.Text = String.Empty
                    End If
                    Unit = myDR("UNIT").ToString.Trim
                    Unit = Get_Text_Unit(Unit)
                    WL = myDR("WAVE_LENGTH").ToString.Trim
                    If dtHeader.Columns.Contains("PHOTOMETER") Then
                        Dim Gerät As String = myDR("PHOTOMETER").ToString.Trim
                        Call CheckDevice(myDR, Gerät, WL, Unit)
                    End If

                    ' Val returns 0 on text it cannot parse, so a bad POINT_COUNT gives a list
                    ' index of -5 and a later exception, which the catch turns into False.
                    PunkteAnzahl = CInt(Val(myDR("POINT_COUNT").ToString.Trim))
                    Regression = CInt(Val(myDR("REGRESSION").ToString.Trim))
                    Küvette = CInt(Val(myDR("CUVETTE").ToString.Trim))
                    Blind = myDR("BLIND_VALUE").ToString.Trim
                    ' The point count maps to a list index by subtracting five, e.g. 7 points
                    ' select index 2. Setting SelectedIndex to the value it already holds raises
                    ' no SelectedIndexChanged event, so FillTable is called directly in that case.
                    If lstAnzahl.SelectedIndex = PunkteAnzahl - 5 Then
                        Call FillTable(True)
                        'Hier nur erste Spalte löschen, weil sonst löschen aller Tabellen-Rows!
                        Grid1.Rows(0).Cells(2).Value = String.Empty
                    Else
                        lstAnzahl.SelectedIndex = PunkteAnzahl - 5
                    End If
                    If Blind = "TRUE" Then
                        optBlind.Checked = True
                    Else
                        optWater.Checked = True
                    End If
                    ' A cuvette value of -9999 marks a method without cuvette test; the list falls
                    ' back to index 0 and NoCuvTest is set.
                    If Küvette = -9999 Then
                        lstKüvette.SelectedIndex = 0
                        NoCuvTest = True
                    Else
                        lstKüvette.SelectedIndex = Küvette
                        NoCuvTest = False
                    End If
                    'Check, that method is not saved by version 0.1000!
                    If NoCuvTest AndAlso Not IstZweiNull Then
                        MyParent.My_Error(MyParent._lang.GetLangVal(My.Resources.frmStatistik, "WrongVersion"))
                        Return False
                    End If
                End Using
                'Werte 
                Using dtValues As DataTable = dsMethod.Tables("_VALUES")
                    ' The arrays are sized from POINT_COUNT, so _VALUES must have at least that
                    ' many rows or indexing throws and the load returns False.
                    Dim X(0 To PunkteAnzahl - 1) As Double
                    Dim Y(0 To PunkteAnzahl - 1) As Double
                    Dim UsedValue(0 To PunkteAnzahl - 1) As Boolean
                    dt.Rows.Clear()
                    Dim z As Integer
                    For z = 0 To PunkteAnzahl - 1
                        myDR = dtValues.Rows(z)
                        X(z) = Val(myDR("X_VALUE").ToString.Trim)
                        Y(z) = Val(myDR("Y_VALUE").ToString.Trim)
                        If dtValues.Columns.Contains("USED") Then
                            ' Missing USED column means every point counts as used.
                            UsedValue(z) = (Val(myDR("USED")) > 0)
                        Else
                            UsedValue(z) = True
                        End If
                        dr = dt.NewRow
                        dr(0) = z + 1
                        ' X is shown with three decimals, e.g. 1.5 becomes "1.500"; Y keeps its
                        ' full value.
                        dr(1) = X(z).ToString("#0.000", CI)
                        dr(2) = Y(z).ToString(CI)
                        dr(3) = UsedValue(z)
                        dt.Rows.Add(dr)
                    Next z
                    TableIsFilled = True
                    TableIsFixed = True
                    ' The regression index is set only after dt is refilled, and NeuBerechnen then
                    ' recalculates from the new points.
                    lstReg.SelectedIndex = Regression
                    Call NeuBerechnen()
                    ' Saving stays off unless the last photometer is PF3 or PF12P, reports a
                    ' software version and CanMeasure is true; this also unlocks the wavelength
                    ' list.
                    cmdSpeichern.Enabled = False
                    If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3 _
                        AndAlso MyParent._Com1.MyPF3.SoftwarVersion IsNot Nothing Then
                        If MyParent._Com1.MyPF3.CanMeasure Then
                            cmdSpeichern.Enabled = True
                            lstWellenlänge.Enabled = True
                        End If
                    End If
                    If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P _
                        AndAlso MyParent._Com1.MyPF12P.SoftwarVersion IsNot Nothing Then
                        If MyParent._Com1.MyPF12P.CanMeasure Then
                            cmdSpeichern.Enabled = True
                            lstWellenlänge.Enabled = True
                        End If
                    End If
                    Return True
                End Using
            End Using
        Catch ex As Exception
            WriteError("Function OpenXMLText", ex)
            Return False
        End Try
    End Function

    Private Structure Erstellt
        Public Name As String
        Public Photometer As String
        Public CreationDate As String
        Public CreationTime As String
    End Structure

    ''' <summary>
    ''' Restores wavelength and unit depending on the device named in the file. If the file's device
    ''' matches the connected one, the matching list entries are selected and the file's serial
    ''' number is shown. Otherwise the text is put into the lists as stored. Names shorter than four
    ''' characters change nothing.
    ''' </summary>
    Private Sub CheckDevice(ByRef myDR As DataRow, Gerät As String, WL As String, Unit As String)
        Try
            If Gerät.Length < 4 Then Exit Sub
            If Gerät = "ELSE" Then
                lstWellenlänge.Text = WL
                lstEinheit.Text = Unit
            ElseIf Gerät = "PF12+" AndAlso MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P Then
                'check Wellenlänge and Unit
                Call SetListIndex(lstWellenlänge, WL)
                Call SetListIndex(lstEinheit, Unit)
                lblGerät.Text = myDR("SERIAL_NUMBER").ToString.Trim
            ElseIf Gerät.Substring(0, 3) = "PF3" AndAlso MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3 Then
                'check Wellenlänge and Unit
                Dim Method_PF31 As Integer = Asc(Gerät.Substring(3, 1))
                ' The file's PF3 letter and the connected device's fifth serial character both get
                ' 64 subtracted, so the comparison is the same as comparing the two characters
                ' directly.
                Method_PF31 = Method_PF31 - 64
                Dim Device_PF31 As String = MyParent._Com1.MyPF3.SerialNumber.Substring(4, 1)
                Dim Device_PF32 As Integer = AscW(Device_PF31)
                Device_PF32 = Device_PF32 - 64
                If Method_PF31 = Device_PF32 Then
                    Call SetListIndex(lstWellenlänge, WL)
                    Call SetListIndex(lstEinheit, Unit)
                    lblGerät.Text = myDR("SERIAL_NUMBER").ToString.Trim
                Else
                    lstWellenlänge.Text = WL
                    lstEinheit.Text = Unit
                End If
            Else
                lstWellenlänge.Text = WL
                lstEinheit.Text = Unit
            End If
        Catch ex As Exception
            WriteError("Sub CheckDevice, Gerät = " & Gerät, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first item whose trimmed text equals Value exactly, case included. If no item
    ''' matches, the current selection is left unchanged.
    ''' </summary>
    Private Sub SetListIndex(ByRef Liste As ComboBox, Value As String)
        Try
            For myi As Integer = 0 To Liste.Items.Count - 1
                If Value = Liste.Items(myi).ToString.Trim Then Liste.SelectedIndex = myi : Exit Sub
            Next
        Catch ex As Exception
            WriteError("Sub SetListIndex, Liste.Name = " & Liste.Name, ex)
        End Try
    End Sub
#End Region


End Class
