' Loads a language table from an XML file and looks up UI text by form name and control name, with
' one column per language. The constructor only stores the file path. Assigning Set_My_Parent
' loads the table, and Sprache and error logging also use the parent's writer, so the parent must
' be set before a language is chosen or any text is looked up. Lookups return the marker "NV" when
' the table, row or language column is missing, and repeated misses show a notice to the user.
' CorrectChars separately turns any text into underscores and plain Latin letters.
Imports System.Globalization


Friend Class clsSprachverwaltung
    Implements IMN_Class

    Private MyParent As frmDataexport = Nothing

    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
            ' Loading happens here, not in New, because initLangTbl reads the file through
            ' MyParent._Writer, which is Nothing until this assignment.
            initLangTbl()
        End Set
    End Property

    Private ReadOnly CI As CultureInfo = CultureInfo.InvariantCulture

    Private langDS As DataSet = Nothing
    Private lng As String = String.Empty

    Private ReadOnly path As String = String.Empty
    Private langTbl As DataTable = Nothing
    Private SprachIndex As Integer = -99
    ''' <summary>
    ''' Counts lookups that returned "NV"; it is never reset.
    ''' </summary>
    Private ErrorCounter As Integer = 0

    ''' <summary>
    ''' Ruft die eingestellte Sprache ab oder legt diese fest.
    ''' </summary>
    ''' <value>Die Sprache als String</value>
    ''' <returns>Die eingestellte Sprache als String</returns>
    Friend Property Sprache As String
        Get
            Return lng
        End Get
        Set(value As String)
            lng = value
            If lng.Trim = String.Empty Then
                lng = "English"
                MyParent._Writer.Save_Error(" --- clsSprachverwaltung, Property Sprache, lng is empty, set to 'English")
            End If
            ' Columns 0 and 1 are the keys, so a valid language gives 0 or more. Example: with
            ' columns FormName, ControlName, English, Deutsch, "Deutsch" gives 3 - 2 = 1, while an
            ' unknown name gives -1 - 2 = -3, the same value as when no table is loaded. The
            ' search uses value rather than the fallback, so an empty value also lands in the else
            ' branch and is logged twice.
            SprachIndex = If(langTbl Is Nothing, -3, langTbl.Columns.IndexOf(value) - 2)
            If SprachIndex > -1 Then
                lng = value
            Else
                lng = "English"
                MyParent._Writer.Save_Error(" --- clsSprachverwaltung, Property Sprache, " & value & "  not found, set to 'English")
            End If
        End Set
    End Property

    Friend Property Is_Disposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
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

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True

        frmDataexport.DisposeObject(langTbl)
        frmDataexport.DisposeObject(langDS)
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' e may be Nothing, as for a missing row in GetLangVal2; nothing is written while no parent is
    ''' set.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        If MyParent Is Nothing Then Exit Sub
        Dim MyErr As String
        If e Is Nothing Then
            MyErr = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller
        Else
            MyErr = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
        End If
        MyParent.WriteErrorM(MyErr, e)
    End Sub

    Friend Sub New(lngFile As String)
        Try
            Is_Disposed = False
            lng = "English" ' Default, Else lng string = String.Empty
            path = lngFile
        Catch ex As Exception
            WriteError("Sub New, lngFile = " & lngFile, ex)
        End Try
    End Sub

    Private Sub initLangTbl()
        Dim TblKey(1) As DataColumn
        Try
            langDS = New DataSet With {
                .Locale = CI
            }
            MyParent._Writer.Reset_XML_Counter()
            MyParent._Writer.DS_Read_XML(path, langDS, System.Text.Encoding.GetEncoding("utf-8"))
            ' Without a table named Sprache, langTbl stays Nothing and the next line throws. The
            ' error is logged, and every later lookup returns "NV".
            langTbl = langDS.Tables("Sprache")
            TblKey(0) = langTbl.Columns.Item(0) ' formName
            TblKey(1) = langTbl.Columns.Item(1) ' ControlName
            ' Rows.Find in GetLangVal2 searches this composite key, so each form and control pair
            ' must be unique in the file, or this assignment throws.
            langTbl.PrimaryKey = TblKey
        Catch ex As Exception
            WriteError("Sub initLangTbl", ex)
        Finally
            TblKey = Nothing
            TblKey = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each miss raises ErrorCounter. From the fourth miss on, the parent also shows the text
    ''' stored under clsSprachverwaltung/Update, if that entry exists. Example: misses one to three
    ''' leave the counter at 1, 2 and 3 with no notice; on the fourth, 3 &gt; 2 shows it.
    ''' </summary>
    Friend Function GetLangVal(ByVal frm As String, ByVal cont As String) As String

        Try
            Dim str As String = GetLangVal2(frm, cont)
            If str = "NV" Then
                If ErrorCounter > 2 Then
                    ' GetLangVal2 is called directly, so a missing Update entry does not count as
                    ' a miss.
                    Dim str1 As String = GetLangVal2("clsSprachverwaltung", "Update")
                    If str1 <> "NV" Then
                        MyParent.My_Information(str1)
                    End If
                End If
                ErrorCounter += 1
            End If

            Return str
        Catch ex As Exception
            WriteError("Function GetLangVal, frm = " & frm & ", cont = " & cont, ex)
            Return "NV"
        End Try

    End Function

    ''' <summary>
    ''' Both keys are trimmed, so " frmMain " matches "frmMain". The value comes from the column
    ''' named by lng, and if that column is absent, Item throws and the catch returns "NV".
    ''' </summary>
    Private Function GetLangVal2(ByVal frm As String, ByVal cont As String) As String
        Dim keys(1) As String
        Dim r As DataRow
        Dim RetVal As String = "NV"
        Try
            frm = frm.Trim()
            cont = cont.Trim()
            keys(0) = frm
            keys(1) = cont
            r = langTbl.Rows.Find(keys)

            If r IsNot Nothing Then
                RetVal = r.Item(lng).ToString
            Else
                RetVal = "NV"
                Dim s As String = " -- Content not found : '" & frm & "', '" & cont & "'"
                WriteError(s, Nothing)
            End If
            Return RetVal

        Catch ex As Exception
            WriteError("Function GetLangVal2, frm = " & frm & ", cont = " & cont, ex)
            Return "NV"
        Finally
            keys = Nothing
            keys = Nothing
            r = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Swaps lng directly and skips the Sprache check, so an unknown language returns "NV". Misses
    ''' here still count in ErrorCounter. The saved language is restored again after the Try block,
    ''' so it comes back even if the inner call throws.
    ''' </summary>
    Friend Function GetLangVal(ByVal frm As String, ByVal cont As String, ByVal Language As String) As String
        Dim RetVal As String = "NV"
        Dim sprachMem As String = lng
        Try
            Dim tmpSpr As String = lng
            lng = Language
            RetVal = GetLangVal(frm, cont)
            lng = tmpSpr
        Catch ex As Exception
            WriteError("Function GetLangVal, frm = " & frm & ", cont = " & cont, ex)
        End Try
        lng = sprachMem
        Return RetVal
    End Function

    ''' <summary>
    ''' The array always keeps one spare slot at its end, and the trim after the loop removes it.
    ''' Example: FormName, ControlName, English, Deutsch grows it from 1 to 3 slots and leaves
    ''' {"English", "Deutsch"}. On error, a one-element array holding Nothing is returned.
    ''' </summary>
    Friend Function LangList() As String()
        Dim ResArr() As String
        Try
            Dim RetVal(0) As String
            For Each col As DataColumn In langTbl.Columns
                If col.ColumnName <> "FormName" AndAlso col.ColumnName <> "ControlName" Then
                    RetVal(RetVal.GetUpperBound(0)) = col.ColumnName
                    ReDim Preserve RetVal(RetVal.GetUpperBound(0) + 1)
                End If
            Next
            ReDim Preserve RetVal(RetVal.GetUpperBound(0) - 1)
            ResArr = RetVal
        Catch ex As Exception
            WriteError("Function LangList", ex)
            Dim RetV(0) As String
            RetV.Initialize()
            Return RetV
        End Try
        Return ResArr
    End Function

    ''' <summary>
    ''' Each character is kept when GetCorrectChar returns an empty string, and replaced otherwise.
    ''' The result can be longer than the input, because ß becomes "ss". Example under the
    ''' Windows-1252 code page: "a b?ß" becomes "a_b_ss".
    ''' </summary>
    Friend Function CorrectChars(Inhalt As String) As String
        Dim RetVal As String = String.Empty
        Try
            For ZZ As Integer = 0 To Inhalt.Length - 1
                Dim tstStr As String = GetCorrectChar(Inhalt.Substring(ZZ, 1))
                If tstStr = String.Empty Then
                    RetVal &= Inhalt.Substring(ZZ, 1)
                Else
                    RetVal &= tstStr
                End If
            Next
            Return RetVal
        Catch ex As Exception
            WriteError("Function CorrectChars, Inhalt = " & Inhalt, ex)
            Return "___"
        End Try
    End Function

    ''' <summary>
    ''' Asc returns the code in the current ANSI code page, so the numeric ranges below depend on
    ''' that code page.
    ''' </summary>
    Private Function GetCorrectChar(Character As String) As String
        Dim RetVal As String = String.Empty
        Try
            If Asc(Character) < 33 Then
                RetVal = "_"
                Return RetVal
            End If
            Select Case Character
                ' This set includes every character Windows forbids in file names.
                Case "!", "?", "*", ":", "\", "/", ">", "<", "|", ChrW(34), "^"
                    RetVal = "_"
                Case Else : ' Does Nothing
            End Select

            ' ä,ö,ü,ß,Ä,Ö,Ü,´,`,'
            If RetVal <> String.Empty Then Return RetVal

            Dim CA As Integer = Asc(Character)
            ' The ranges do not overlap, so their order does not change the result. Codes not
            ' listed, such as plain letters and digits, leave RetVal empty, which tells
            ' CorrectChars to keep the character. Example: 228 falls in 224 to 230 and becomes
            ' "a".
            If CA >= 242 AndAlso CA <= 246 Then
                RetVal = "o"
            ElseIf CA >= 249 AndAlso CA <= 252 Then
                RetVal = "u"
            ElseIf CA >= 253 AndAlso CA <= 255 Then
                RetVal = "y"
            ElseIf CA >= 236 AndAlso CA <= 239 Then
                RetVal = "i"
            ElseIf CA >= 232 AndAlso CA <= 235 Then
                RetVal = "e"
            ElseIf CA >= 224 AndAlso CA <= 230 Then
                RetVal = "a"
            ElseIf CA >= 221 AndAlso CA <= 222 Then
                RetVal = "Y"
            ElseIf CA >= 217 AndAlso CA <= 220 Then
                RetVal = "U"
            ElseIf CA >= 210 AndAlso CA <= 216 Then
                RetVal = "O"
            ElseIf CA >= 204 AndAlso CA <= 207 Then
                RetVal = "I"
            ElseIf CA >= 200 AndAlso CA <= 203 Then
                RetVal = "E"
            ElseIf CA >= 192 AndAlso CA <= 198 Then
                RetVal = "A"
            ElseIf CA >= 240 AndAlso CA <= 241 Then
                RetVal = "_"
            ElseIf CA >= 247 AndAlso CA <= 248 Then
                RetVal = "_"
            ElseIf CA = 96 OrElse CA = 127 OrElse CA = 129 OrElse CA = 130 Then
                RetVal = "_"
            ElseIf CA = 223 Then
                RetVal = "ss"
            ElseIf CA = 231 Then
                RetVal = "c"
            ElseIf CA = 199 Then
                RetVal = "C"
            End If
            Return RetVal

        Catch ex As Exception
            WriteError("Function GetCorrectChar, Character = " & Character, ex)
            Return "_"
        End Try
    End Function

End Class
