' Writes a block of semicolon-separated text lines to a file through clsNetCDF, stores each line
' and a set of user, software and hash attributes, then encrypts the whole file and marks it
' read-only; it also reads such a file back, checks its hashes and builds a readable header and
' body. Writing starts at SetOriginalString, which cleans the input into Inhalt and calls
' SaveFile. Reading starts at SetFilePath, which stores OFile and calls OpenFile on a decrypted
' temporary copy. Both paths use MyParent for paths, encryption, hashing, messages and error
' logging, so Set_My_Parent must be assigned before either. Callers check Fehler afterwards; after
' a read they take the results from Get_CDF_Header, Get_CDF_Text and GetOriginalString.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Text

''' <summary>
''' One instance can both write and read, but the two paths share only MyParent and Fehler. Inhalt
''' feeds SaveFile, and OInhalt plus the metadata fields are filled by OpenFile.
''' </summary>
Friend Class clsOriginal
    Implements IMN_Class

    ''' <summary>
    ''' Supplies the save and quarantine paths, the writer, the encryptor, hashing, language texts
    ''' and error output; every path except the constructor dereferences it.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Number-to-text conversions for attribute names such as _line_0 and for the stored path
    ''' length use the invariant culture, so files read the same on any machine.
    ''' </summary>
    Private CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Inhalt is the cleaned text that SaveFile writes, OInhalt the text rebuilt from a file by
    ''' OpenFile, and PfadLänge the saved path's length as text.
    ''' </summary>
    Private Inhalt, OInhalt, PfadLänge As String
    Private CreationDate, CreationTime, SerialNumber, UserName, UserDomainName, UserRole, ComputerName As String
    Private FileLength As Integer
    Private DataOrigin, FilePath, netCDFVersion, SoftwareVersion, PhotometerSoftwareVersion, OFile As String
    ''' <summary>
    ''' Output buffers that a successful OpenFile fills; the constructor allocates them and CleanUp
    ''' releases them.
    ''' </summary>
    Private CDFText, CDFKopf As StringBuilder
    ''' <summary>
    ''' Hashes read from a file: HashC of the data lines, HashU of the user name. OpenFile
    ''' recomputes both and compares them.
    ''' </summary>
    Private HashC, HashU As String
    ''' <summary>
    ''' Full target path used in place of a generated name when Original_Type is Lumi; set only by
    ''' the SetOriginalString overload that takes a file name.
    ''' </summary>
    Private LumiFileName As String
    ''' <summary>
    ''' Must be assigned before SetOriginalString or SetFilePath, because SaveFile, OpenFile and
    ''' WriteError all go through MyParent.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property


    ''' <summary>
    ''' Set by CleanUp, which lets CleanUp and Dispose run their release work only once.
    ''' </summary>
    Friend Property Is_Disposed As Boolean

    ''' <summary>
    ''' Only the disposing path does any work; CleanUp sets the flag itself, so a second call finds
    ''' Is_Disposed already True and returns at once.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Not Is_Disposed) Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispose(True) runs CleanUp once. A later Dispose, or a direct CleanUp through IMN_ALL, then
    ''' does nothing.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region " Standard Dispose Routine "

    ''' <summary>
    ''' Also reachable through IMN_ALL.CleanUp. The guard plus setting the flag first makes repeated
    ''' calls harmless. Afterwards MyParent is Nothing, so any later save or open fails inside its
    ''' Try.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub
        Is_Disposed = True
        CI = Nothing
        Inhalt = String.Empty
        OInhalt = String.Empty
        PfadLänge = String.Empty
        CreationDate = String.Empty
        CreationTime = String.Empty
        SerialNumber = String.Empty
        UserName = String.Empty
        UserDomainName = String.Empty
        UserRole = String.Empty
        ComputerName = String.Empty
        Photometer_User = String.Empty
        DataOrigin = String.Empty
        FilePath = String.Empty
        netCDFVersion = String.Empty
        SoftwareVersion = String.Empty
        PhotometerSoftwareVersion = String.Empty
        OFile = String.Empty
        HashC = String.Empty
        HashU = String.Empty
        LumiFileName = String.Empty
        LumiFileName = Nothing
        Inhalt = Nothing
        OInhalt = Nothing
        PfadLänge = Nothing
        CreationDate = Nothing
        CreationTime = Nothing
        SerialNumber = Nothing
        UserName = Nothing
        UserDomainName = Nothing
        UserRole = Nothing
        ComputerName = Nothing
        Photometer_User = Nothing
        DataOrigin = Nothing
        FilePath = Nothing
        netCDFVersion = Nothing
        SoftwareVersion = Nothing
        PhotometerSoftwareVersion = Nothing
        OFile = Nothing
        HashC = Nothing
        HashU = Nothing
        FileLength = 0
        Fehler = False
        ' Returns the type to its constructor default, so a reused instance names files with the
        ' offline_ prefix unless the caller sets it again.
        Original_Type = frmDataexport.enumOriginalType.OffLine
        ' The buffers are handed to the parent's DisposeObject before the references are dropped.
        frmDataexport.DisposeObject(CDFText)
        frmDataexport.DisposeObject(CDFKopf)
        CDFKopf = Nothing
        CDFText = Nothing
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Builds a message from resource texts, the class name and the caller's label, appends the
    ''' full exception text, and passes both to the parent's WriteErrorM. Its own Catch means
    ''' reporting can never throw, including when MyParent is Nothing.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim strErr As String = My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller
            strErr &= ControlChars.CrLf & e.ToString()
            MyParent.WriteErrorM(strErr, e)
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Starts every string field empty, so the Trim and Substring calls elsewhere never meet
    ''' Nothing on a fresh instance. Original_Type starts as OffLine.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Inhalt = String.Empty
        OInhalt = String.Empty
        PfadLänge = String.Empty
        CreationDate = String.Empty
        CreationTime = String.Empty
        SerialNumber = String.Empty
        UserName = String.Empty
        UserDomainName = String.Empty
        UserRole = String.Empty
        ComputerName = String.Empty
        FileLength = 0
        DataOrigin = String.Empty
        FilePath = String.Empty
        netCDFVersion = String.Empty
        SoftwareVersion = String.Empty
        PhotometerSoftwareVersion = String.Empty
        OFile = String.Empty
        CDFText = Nothing
        CDFKopf = Nothing
        HashC = String.Empty
        HashU = String.Empty
        LumiFileName = String.Empty
        Is_Disposed = False
        Fehler = False
        Photometer_User = String.Empty
        Original_Type = frmDataexport.enumOriginalType.OffLine
        ' The capacities only presize the buffers; they still grow past 10000 and 5000 characters
        ' when needed.
        Try
            CDFText = New StringBuilder(10000)
            CDFKopf = New StringBuilder(5000)
            Is_Disposed = False
        Catch ex As Exception
            WriteError("Sub New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes Inhalt to a new file, re-reads that file as text, encrypts it, and rewrites it
    ''' read-only at the same path. Fehler is cleared at entry and set only by the Catch, so callers
    ''' can test it after SetOriginalString.
    ''' </summary>
    Private Sub SaveFile()
        Fehler = False
        Dim Pfad As String = String.Empty
        Dim FName As String = String.Empty
        Try
            Dim Org As String = String.Empty
            Dim PFad2 As String = MyParent.Original_Save_Path
            If Not IO.Directory.Exists(PFad2) Then
                ' CreateDirectory builds any missing parent folders as well, so a nested save path
                ' needs no prior setup.
                IO.Directory.CreateDirectory(PFad2)
            End If
            ' Org becomes both the GUID prefix and the start of the generated file name. For Lumi
            ' the path comes from LumiFileName instead, and Org stays empty.
            Select Case Original_Type
                Case frmDataexport.enumOriginalType.OffLine
                    Org = "offline_"
                Case frmDataexport.enumOriginalType.Online
                    Org = "online_"
                Case frmDataexport.enumOriginalType.Method
                    Org = "method_"
                Case frmDataexport.enumOriginalType.Lumi
                    Pfad = LumiFileName
            End Select

            Dim CDFGuid As String = MyParent.WriteGUID(Org, "original_file")
            Dim Daten As String = String.Empty

            ' Only generated names get the date-time stem and the unique letter suffix. A Lumi
            ' path is used as given, and Daten gets no banner prefix.
            If Original_Type <> frmDataexport.enumOriginalType.Lumi Then
                Org &= Format(Now, "yyyy_MM_dd")
                Org &= "_" & Format(Now, "HH_mm") & "_"
                ' Tries suffixes until a free name is found: offline_yyyy_MM_dd_HH_mm_A.nc, then
                ' _B, up to _Z while i stays below 91.
                Dim i As Integer = 65
                Do
                    If i < 91 Then
                        FName = Org & Chr(i) & ".nc"
                    Else
                        ' From 91 the letter doubles: i = 91 gives Chr(65) twice, "AA"; i = 92
                        ' gives "BB".
                        FName = Org & Chr(i - 26) & Chr(i - 26) & ".nc"
                    End If
                    Pfad = PFad2 & "\" & FName
                    i += 1
                Loop While System.IO.File.Exists(Pfad)
                Daten = "QUARIRIA" & ChrW(174) & " "
            End If
            ' Stored as the original_file_length attribute, which OpenFile converts back with
            ' CInt. For example, a path of 40 characters is stored as "40".
            Me.PfadLänge = Pfad.Length.ToString(CI)
            Daten &= MyParent.ToolStripStatusLabel1.Text
            Using CDF As New clsNetCDF
                CDF.Set_My_Parent = MyParent
                Dim netCDFVersion As String = CDF.DLL_Version
                ' The file is created at its final path before encryption; the steps after the
                ' Using replace its content in place.
                CDF.CDF_Create(Pfad, 0)
                Inhalt = Inhalt.Trim()
                ' Guarantees a trailing CrLf. Inhalt shorter than two characters makes Substring
                ' throw, which lands in the Catch and sets Fehler.
                If Inhalt.Substring(Inhalt.Length - 2, 2) <> ControlChars.CrLf Then Inhalt &= ControlChars.CrLf
                Dim Hash As String = String.Empty
                ' Splitting on Cr leaves a leading Lf on each later piece, which the loop removes.
                ' For example, "a;b"+CrLf+"c;d"+CrLf splits into "a;b", Lf+"c;d" and Lf, which
                ' clean to "a;b", "c;d" and "".
                Dim Inhalt2() As String = Inhalt.Split(ControlChars.Cr)
                For i As Integer = 0 To Inhalt2.GetUpperBound(0)
                    Inhalt2(i) = Inhalt2(i).Replace(ControlChars.Lf, String.Empty)
                    Inhalt2(i) = Inhalt2(i).Replace(ControlChars.Cr, String.Empty)
                    Inhalt2(i) = Inhalt2(i).Trim()
                    If Inhalt2(i).Length > 0 Then
                        ' Drops one trailing tab left by tab-terminated rows. Trim has already
                        ' removed any trailing tabs, so this is a second guard on the same case.
                        If Inhalt2(i).Substring(Inhalt2(i).Length - 1, 1) = ControlChars.Tab Then
                            Inhalt2(i) = Inhalt2(i).Substring(0, Inhalt2(i).Length - 1)
                        End If
                    End If
                Next
                Dim Inhalt3 As New StringBuilder(1000)
                ' All lines but the last are rejoined with CrLf, and the last one only if it is
                ' not blank. The example above gives "a;b"+CrLf+"c;d"+CrLf, the exact string that
                ' is hashed.
                For i As Integer = 0 To Inhalt2.GetUpperBound(0) - 1
                    Inhalt3.Append(Inhalt2(i) & ControlChars.CrLf)
                Next
                If Inhalt2(Inhalt2.GetUpperBound(0)).Trim() <> String.Empty Then
                    Inhalt3.Append(Inhalt2(Inhalt2.GetUpperBound(0)) & ControlChars.CrLf)
                End If
                Inhalt = Inhalt3.ToString
                ' The hash covers the normalised text. OpenFile rebuilds the same string from the
                ' line attributes and compares against this value.
                Hash = MyParent.CreateHash(Inhalt)
                Dim DimId(1) As Integer
                ' The line dimension counts every split piece, including an empty last one. The
                ' example stores 3 although only two line attributes are written.
                CDF.CDF_DefDim("_line_count", Inhalt2.Length)
                DimId(0) = CDF.DIM_ID
                ' The field count comes from the first line only; "a;b" gives 2. Later lines are
                ' not checked against it.
                Dim Felder() As String = Inhalt2(0).Split(";"c)
                CDF.CDF_DefDim("_field_count", Felder.Length)
                DimId(1) = CDF.DIM_ID
                ' VAR_ID -1 writes the following attributes at file level, matching the -1 that
                ' OpenFile passes when reading them back.
                CDF.VAR_ID = -1
                CDF.CDF_PutTextATT(Daten, "data_origin")
                CDF.CDF_PutTextATT(Pfad, "original_file_path")
                CDF.CDF_PutTextATT(Me.PfadLänge, "original_file_length")
                CDF.CDF_PutTextATT("BRIBEREN GmbH & Co. KG", "copy_right")
                CDF.CDF_PutTextATT(MyParent._MNUser.Computer_Name, "computer_name")
                CDF.CDF_PutTextATT(MyParent._MNUser.Domain_Name, "user_domain_name")
                CDF.CDF_PutTextATT(MyParent._MNUser.User_Name, "user_name")
                CDF.CDF_PutTextATT(MyParent._MNUser.Role, "user_role")
                CDF.CDF_PutTextATT(netCDFVersion, "netcdf_version")
                CDF.CDF_PutTextATT(MyParent._Version.ProductVersion, "evaluation_software_version")
                CDF.CDF_PutTextATT(Me.Photometer_User, "photometer_user")
                CDF.CDF_PutTextATT(MyParent._MNUser.User_Name, "_user")
                ' Index 1 of the returned array is stored as culture_info and index 0 as
                ' creation_date.
                Dim CDaten() As String = MyParent.GetCreationDate(False, False)
                CDF.CDF_PutTextATT(CDaten(1), "culture_info")
                CDF.CDF_PutTextATT(CDaten(0), "creation_date")
                CDF.CDF_PutTextATT(TimeString(), "creation_time")
                CDF.CDF_PutTextATT(Hash, "data_hash_code")
                CDF.CDF_PutTextATT(CDFGuid, "file_guid")
                CDF.CDF_PutTextATT(MyParent._MNUser.HashCode, "user_hash_code")
                ' Each non-empty line becomes its own attribute, _line_0, _line_1 and so on. Empty
                ' lines are skipped but keep their index, so numbering matches positions in
                ' Inhalt2.
                For i As Integer = 0 To Inhalt2.GetUpperBound(0)
                    If Inhalt2(i).Length > 0 Then
                        Inhalt2(i) = Inhalt2(i).Replace(ControlChars.Lf, String.Empty)
                        Dim ATT As String = "_line_" & i.ToString(CI)
                        CDF.CDF_PutTextATT(Inhalt2(i), ATT)
                    End If
                Next
                CDF.CDF_EndDef()
                CDF.CDF_Close()
            End Using
            ' The file is read back as text in the encoding named by the EncWindows1252 resource,
            ' the same encoding OpenFile uses to read it before decrypting.
            daten = MyParent._Writer.ReadText(Pfad, IO.FileMode.Open, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
            MyParent._Encryptor.Set_Data = daten
            MyParent._Encryptor.Encrypt()
            daten = MyParent._Encryptor.Get_Data
            ' The file is deleted before rewriting because a file left read-only by an earlier
            ' save at the same Lumi path would otherwise refuse the write.
            If IO.File.Exists(Pfad) Then
                System.IO.File.Delete(Pfad)
            End If
            MyParent._Writer.SaveText(daten, Pfad, IO.FileMode.Create, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
            ' OpenFile clears this attribute before reading so that its quarantine branch can
            ' delete the file.
            IO.File.SetAttributes(Pfad, IO.FileAttributes.ReadOnly)
        Catch ex As Exception
            ' The log entry names the target path and generated file name, so a failed save can be
            ' traced.
            WriteError("Sub SaveFile, Pfad2 = " & Pfad & ", FName2 = " & FName, ex)
            Fehler = True
        End Try
    End Sub

    ''' <summary>
    ''' Written into the photometer_user attribute on save and refilled from the file on open.
    ''' </summary>
    Friend Property Photometer_User As String


    ''' <summary>
    ''' Empties the metadata read from a file after a failed or rejected open, so the header fields
    ''' do not keep stale values. It does not clear the output buffers.
    ''' </summary>
    Private Sub ClearValues()
        Try
            DataOrigin = String.Empty
            FilePath = String.Empty
            FileLength = 0
            ComputerName = String.Empty
            UserDomainName = String.Empty
            UserName = String.Empty
            UserRole = String.Empty
            netCDFVersion = String.Empty
            SoftwareVersion = String.Empty
            Photometer_User = String.Empty
            SerialNumber = String.Empty
            CreationDate = String.Empty
            CreationTime = String.Empty
            HashC = String.Empty
            HashU = String.Empty
        Catch ex As Exception
            WriteError("Sub ClearValues", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts OFile into a temporary copy, reads the lines and attributes from that copy, and
    ''' verifies the data and user hashes. On success it fills CDFKopf, CDFText and the parent's
    ''' Last_Guid.
    ''' </summary>
    Private Sub OpenFile()
        Fehler = False
        Dim Meldung As String
        ' The decrypted copy sits next to the original with .tmp appended. The Finally deletes it
        ' on every exit, including the early Exit Sub paths.
        Dim File_to_load As String = OFile & ".tmp"
        Try
            If CDFText.Length > 0 Then
                CDFText.Remove(0, CDFText.Length)
            End If
            ' Removes the read-only attribute that SaveFile set, so the quarantine branch can
            ' later delete the original.
            File.SetAttributes(OFile, FileAttributes.Normal)
            Dim Inhalt As String = MyParent._Writer.ReadText(OFile, IO.FileMode.Open, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))
            MyParent._Encryptor.Set_Data = Inhalt
            MyParent._Encryptor.Decrypt()
            Inhalt = MyParent._Encryptor.Get_Data
            If File.Exists(File_to_load) Then
                File.Delete(File_to_load)
            End If
            MyParent._Writer.SaveText(Inhalt, File_to_load, IO.FileMode.Create, System.Text.Encoding.GetEncoding(My.Resources.EncWindows1252))

            Dim CDFDimLen As Integer = 0
            Dim CDFFieldLen As Integer = 0
            Dim CDFGuid As String = String.Empty
            Using CDF As New clsNetCDF
                CDF.Set_My_Parent = MyParent
                CDF.CDF_Open(File_to_load, 0)
                Dim DimId(1) As Integer
                ' A negative id means the _line_count dimension is missing. The file is then
                ' treated as not created by SaveFile, and loading stops with Fehler set.
                DimId(0) = CInt(CDF.CDF_GetDimID("_line_count"))
                If DimId(0) < 0 Then
                    MyParent.My_Error(MyParent._lang.GetLangVal("clsOriginal", "WrongFile"))
                    MyParent._Writer.Save_Message = " --- tried to open file " & OFile & ", this is not an original file!"
                    Fehler = True
                    CDF.CDF_Close()
                    Exit Sub
                End If
                DimId(1) = CInt(CDF.CDF_GetDimID("_field_count"))
                ' Both lengths are reduced by one so they serve directly as loop bounds. The
                ' header therefore shows each count one lower than the stored dimension.
                CDFDimLen = CInt(CDF.CDF_GetDimLen(DimId(0))) - 1
                CDFFieldLen = CInt(CDF.CDF_GetDimLen(DimId(1))) - 1
                DataOrigin = CDF.CDF_GetAttText(-1, "data_origin").Trim
                FilePath = CDF.CDF_GetAttText(-1, "original_file_path").Trim

                ' A non-numeric value here throws into the outer Catch, which shows OpenErr,
                ' clears the values and sets Fehler.
                FileLength = CInt(CDF.CDF_GetAttText(-1, "original_file_length").Trim)
                ComputerName = CDF.CDF_GetAttText(-1, "computer_name").Trim

                UserDomainName = CDF.CDF_GetAttText(-1, "user_domain_name").Trim
                UserName = CDF.CDF_GetAttText(-1, "user_name").Trim

                UserRole = CDF.CDF_GetAttText(-1, "user_role").Trim
                netCDFVersion = CDF.CDF_GetAttText(-1, "netcdf_version").Trim
                SoftwareVersion = CDF.CDF_GetAttText(-1, "evaluation_software_version").Trim
                PhotometerSoftwareVersion = CDF.CDF_GetAttText(-1, "photometer_software_version").Trim
                If PhotometerSoftwareVersion = String.Empty Then PhotometerSoftwareVersion = "----"
                Photometer_User = CDF.CDF_GetAttText(-1, "photometer_user").Trim
                SerialNumber = CDF.CDF_GetAttText(-1, "serial_number").Trim

                CreationDate = CDF.CDF_GetAttText(-1, "creation_date").Trim
                CreationTime = CDF.CDF_GetAttText(-1, "creation_time").Trim
                HashC = CDF.CDF_GetAttText(-1, "data_hash_code").Trim
                HashU = CDF.CDF_GetAttText(-1, "user_hash_code").Trim
                ' Read in its own Try so files without a file_guid still load; the GUID then stays
                ' empty when it reaches Last_Guid.
                Try
                    CDFGuid = CDF.CDF_GetAttText(-1, "file_guid").Trim
                Catch ex As Exception
                End Try
                Me.OInhalt = String.Empty
                Dim i2 As Integer
                Dim OInhalt2 As String = String.Empty
                Try
                    ' Any exception while reading a line attribute ends the loop quietly and keeps
                    ' the lines gathered so far.
                    For i2 = 0 To CDFDimLen
                        OInhalt2 = CDF.CDF_GetAttText(-1, "_line_" & i2.ToString(CI))
                        Me.OInhalt &= OInhalt2 & ControlChars.CrLf
                    Next
                Catch ex As Exception
                End Try
                ' Rebuilds the same shape that SaveFile hashed. For example, "a;b", "c;d" and an
                ' empty end join to "a;b"+CrLf+"c;d"+CrLf, trim to "a;b"+CrLf+"c;d", and regain
                ' the final CrLf.
                Me.OInhalt = Me.OInhalt.Trim()
                If Me.OInhalt.Substring(Me.OInhalt.Length - 2, 2) <> ControlChars.CrLf Then Me.OInhalt &= ControlChars.CrLf
                Dim Hash As String
                Hash = MyParent.CreateHash(Me.OInhalt)
                If Hash <> HashC Then
                    ' As a second check, the last nine characters are left out of the hash. If
                    ' that matches, those characters are cut from OInhalt and loading goes on
                    ' normally.
                    Hash = MyParent.CreateHash(Me.OInhalt.Substring(0, Me.OInhalt.Length - 9))
                    If Hash <> HashC Then
                        MyParent._Writer.Save_Message = "   --- original data file " & OFile & " is corrupted"
                        Meldung = MyParent._lang.GetLangVal("clsOriginal", "CorruptData") & ControlChars.CrLf
                        ' When Is_Save is on, a corrupt file is copied to the quarantine folder,
                        ' and the original and temporary copy are deleted. Values are cleared,
                        ' Fehler is set, and loading stops. Otherwise the user is told and loading
                        ' continues.
                        If MyParent.Is_Save Then
                            Meldung &= MyParent._lang.GetLangVal("clsOriginal", "IsSave")
                            MyParent.My_Error(Meldung)
                            Dim Origin_Rev As String = MyParent.Quanrantine_Path
                            If Not IO.Directory.Exists(Origin_Rev) Then IO.Directory.CreateDirectory(Origin_Rev)
                            ' With no separator, LastIndexOfAny returns -1 and Substring(0) keeps
                            ' the whole name. "C:\d\x.nc" gives "x.nc".
                            Dim lastcharacter As Integer = OFile.LastIndexOfAny(New Char() {"\"c, "/"c})
                            Dim FileName As String = OFile.Substring(lastcharacter + 1)
                            System.IO.File.Copy(OFile, Origin_Rev & "\" & FileName)
                            MyParent._Writer.Save_Message = "   --- software security is set to 'high', move file " & OFile & " to quarantine folder " & Origin_Rev & "\" & FileName
                            CDF.CDF_Close()
                            Try
                                System.IO.File.Delete(OFile)
                                MyParent._Writer.Save_Message = "   --- " & OFile & " deleted"
                                If System.IO.File.Exists(File_to_load) Then
                                    System.IO.File.Delete(File_to_load)
                                    MyParent._Writer.Save_Message = "   --- " & File_to_load & " deleted"
                                End If
                            Catch ee As Exception
                            End Try
                            Me.OInhalt = String.Empty
                            ClearValues()
                            Fehler = True
                            Exit Sub
                        End If
                        Meldung &= MyParent._lang.GetLangVal(My.Resources.frmDataexport, "TryCorruptFile")
                        MyParent.My_Error(Meldung)
                        MyParent._Writer.Save_Message = "   --- try to load corrupt file"
                    Else
                        Me.OInhalt = Me.OInhalt.Substring(0, Me.OInhalt.Length - 9)
                    End If
                    MyParent._Writer.Save_Message = "   --- try to load corrupt file"
                End If
                ' A user hash mismatch only warns; the data is still loaded.
                Hash = MyParent.CreateHash(UserName)
                If Hash <> HashU Then
                    MyParent._Writer.Save_Message = "   --- original data file " & OFile & " : user name " & UserName & " is corrupted/changed"
                    Meldung = MyParent._lang.GetLangVal("clsOriginal", "CorruptUser")
                    MyParent.My_Warnung(Meldung)
                End If
                CDF.CDF_Close()
            End Using

            ' The header is rebuilt from scratch on each successful open, listing the lengths and
            ' every attribute read above in a fixed order.
            If CDFKopf.Length > 0 Then
                CDFKopf.Remove(0, CDFKopf.Length)
            End If
            CDFKopf.Append("QUARIRIA" & ChrW(174) & " " & MyParent.ToolStripStatusLabel1.Text & " Data Export (original data file)" & ControlChars.CrLf)
            CDFKopf.Append("_line_count : " & CDFDimLen.ToString(CI) & ControlChars.CrLf)
            CDFKopf.Append("_field_count : " & CDFFieldLen.ToString(CI) & ControlChars.CrLf)
            CDFKopf.Append("data_origin : " & Me.DataOrigin & ControlChars.CrLf)
            CDFKopf.Append("original_file_path : " & Me.FilePath & ControlChars.CrLf)
            CDFKopf.Append("original_file_length : " & Me.FileLength.ToString(CI) & ControlChars.CrLf)
            CDFKopf.Append("computer_name : " & Me.ComputerName & ControlChars.CrLf)
            CDFKopf.Append("user_domain_name : " & Me.UserDomainName & ControlChars.CrLf)
            CDFKopf.Append("user_name : " & Me.UserName & ControlChars.CrLf)
            CDFKopf.Append("user_role : " & Me.UserRole & ControlChars.CrLf)
            CDFKopf.Append("netcdf_version : " & Me.netCDFVersion & ControlChars.CrLf)
            CDFKopf.Append("evaluation_software_version : " & Me.SoftwareVersion & ControlChars.CrLf)
            CDFKopf.Append("photometer_user : " & Me.Photometer_User & ControlChars.CrLf)
            CDFKopf.Append("serial_number : " & Me.SerialNumber & ControlChars.CrLf)
            CDFKopf.Append("creation_date : " & Me.CreationDate & ControlChars.CrLf)
            CDFKopf.Append("creation_time : " & Me.CreationTime & ControlChars.CrLf)
            CDFKopf.Append("data_hash_code : " & Me.HashC & ControlChars.CrLf)
            CDFKopf.Append("user_hash_code : " & Me.HashU & ControlChars.CrLf)
            CDFKopf.Append(ControlChars.CrLf)
            CDFKopf.Append("photometer data : " & ControlChars.CrLf)
            ' CDFText was emptied at the start of OpenFile, so it now holds only this file's
            ' lines.
            CDFText.Append(Me.OInhalt)
            If File.Exists(File_to_load) Then
                File.Delete(File_to_load)
            End If
            ' Passes the file's GUID, or an empty string, to the parent once loading has finished.
            Me.MyParent.Last_Guid = CDFGuid
        Catch ex As Exception
            WriteError("Sub OpenFile", ex)
            MyParent.My_Error(MyParent._lang.GetLangVal("clsOriginal", "OpenErr"))
            Fehler = True
            ClearValues()
            Me.OInhalt = String.Empty
        Finally
            If File.Exists(File_to_load) Then
                File.Delete(File_to_load)
            End If
        End Try
    End Sub

#Region "GetOriginalString"

    ''' <summary>
    ''' Holds the data lines from the last successful OpenFile.
    ''' </summary>
    Friend ReadOnly Property Get_CDF_Text() As String
        Get
            Return Me.CDFText.ToString
        End Get
    End Property

    ''' <summary>
    ''' Holds the attribute summary from the last successful OpenFile.
    ''' </summary>
    Friend ReadOnly Property Get_CDF_Header() As String
        Get
            Return Me.CDFKopf.ToString
        End Get
    End Property

#End Region


#Region "Fehler"

    ''' <summary>
    ''' Cleared at the start of SaveFile and OpenFile and set on their failure paths. Callers read
    ''' it after setting SetOriginalString or SetFilePath.
    ''' </summary>
    Friend Property Fehler As Boolean

#End Region

#Region "GetOriginalString"

    ''' <summary>
    ''' Normalises OInhalt to one trailing CrLf before returning it. When OInhalt is shorter than
    ''' two characters, the Substring throws and the Catch logs it; the trimmed value is returned
    ''' without the CrLf.
    ''' </summary>
    Friend ReadOnly Property GetOriginalString() As String
        Get
            Try
                OInhalt = OInhalt.Trim()
                If OInhalt.Substring(OInhalt.Length - 2, 2) <> ControlChars.CrLf Then OInhalt &= ControlChars.CrLf
            Catch ex As Exception
                WriteError("Property GetOriginalString", ex)
            End Try
            Return OInhalt
        End Get
    End Property

#End Region

#Region "SetOriginalString"

    ''' <summary>
    ''' Input of 20 characters or fewer is ignored silently: no file is written, and Fehler keeps
    ''' its previous value.
    ''' </summary>
    Friend WriteOnly Property SetOriginalString() As String
        Set(value As String)
            Try
                Inhalt = value
                If Inhalt.Length > 20 Then
                    Dim Buchst As Integer
                    Do
                        ' Strips leading characters with codes below 30 one at a time. A value
                        ' starting with Chr(2) loses that character and stops at the next one,
                        ' such as "a" (97). Chr(30) and Chr(31) are kept.
                        Buchst = Asc(Inhalt.Substring(0, 1))
                        If Buchst < 30 Then Inhalt = Inhalt.Substring(1)
                        If Buchst >= 30 Then Exit Do
                    Loop
                    Inhalt = Inhalt.Trim()
                    If Inhalt.Substring(Inhalt.Length - 2, 2) <> ControlChars.CrLf Then Inhalt &= ControlChars.CrLf
                    SaveFile()
                End If
            Catch ex As Exception
                WriteError("Property SetOriginalString", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same cleaning as the other overload, and it also records the target path used when
    ''' Original_Type is Lumi. Unlike that overload it has no Try, so exceptions raised outside
    ''' SaveFile reach the caller.
    ''' </summary>
    Friend WriteOnly Property SetOriginalString(ByVal FileName As String) As String
        Set(value As String)
            Inhalt = value
            LumiFileName = FileName
            If Inhalt.Length > 20 Then
                Dim Buchst As Integer
                Do
                    Buchst = Asc(Inhalt.Substring(0, 1))
                    If Buchst < 30 Then Inhalt = Inhalt.Substring(1)
                    If Buchst >= 30 Then Exit Do
                Loop
                Inhalt = Inhalt.Trim()
                If Inhalt.Substring(Inhalt.Length - 2, 2) <> ControlChars.CrLf Then Inhalt &= ControlChars.CrLf
                SaveFile()
            End If

        End Set
    End Property

#End Region

#Region "Original_Type"

    ''' <summary>
    ''' Chooses the name prefix in SaveFile, or for Lumi the caller's own path; it should be set
    ''' before SetOriginalString.
    ''' </summary>
    Friend Property Original_Type As frmDataexport.enumOriginalType

#End Region

#Region "SetFilePath"

    ''' <summary>
    ''' Opens the file only if it exists. A missing file only shows the NoFile message and leaves
    ''' Fehler and the buffers as they were.
    ''' </summary>
    Friend WriteOnly Property SetFilePath As String
        Set(value As String)
            Try
                OFile = value
                If System.IO.File.Exists(OFile) Then
                    OpenFile()
                Else
                    MyParent.My_Error(MyParent._lang.GetLangVal("clsOriginal", "NoFile"))
                End If
            Catch ex As Exception
                WriteError("Property SetFilePath, value = " & value, ex)
            End Try
        End Set
    End Property

#End Region

End Class
