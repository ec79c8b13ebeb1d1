' Wraps calls into the native netCDF library for creating, opening, defining and closing a data
' file, and for reading and writing text attributes, dimension ids and dimension lengths. The
' parent form given through Set_My_Parent provides both error outlets, so nothing is reported
' until it is set. CDF_Create or CDF_Open stores the file handle in CDF_ID and the path in
' PresentPath, and every later call uses that handle together with the shared VAR_ID and DIM_ID.
' Each wrapper keeps the native status in error_status and, when it is non-zero, writes a
' description to the netCDF log for PresentPath. Exceptions go to the parent's error handler and
' are never rethrown.
Imports System.Runtime.InteropServices
Imports System.Text


Friend Class clsNetCDF
    Implements IMN_Class
    ''' <summary>
    ''' Setting the parent must come before the version query, because CDF_Get_Version reports its
    ''' failures through WriteError, which reaches the parent.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            _MyParent = value
            DLL_Version = CDF_Get_Version()
        End Set
    End Property

    ''' <summary>
    ''' Formats the numbers in log messages, so the text does not depend on the machine's locale.
    ''' </summary>
    Private CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Rebuilt by each failing call before it is written to the log, so it only holds the latest
    ''' message.
    ''' </summary>
    Private ErrorText As String = String.Empty
    ''' <summary>
    ''' Log target for every later failure, set by CDF_Create and CDF_Open.
    ''' </summary>
    Private PresentPath As String = String.Empty
    Friend Property Is_Disposed As Boolean
    'DLL
    Friend Property DLL_Version As String
    Friend Property Dimensions As Integer

    Friend Property X_Type As Integer
    ''' <summary>
    ''' Overwritten by CDF_DefDim with the id of the dimension it has just defined.
    ''' </summary>
    Friend Property DIM_ID As Integer

    ''' <summary>
    ''' Handle of the open file, passed to every native call; the constructor's -1 means no file has
    ''' been created or opened yet.
    ''' </summary>
    Friend Property CDF_ID As Integer
    ''' <summary>
    ''' Variable id used by CDF_PutTextATT; no shown method sets it except the constructor and
    ''' CleanUp.
    ''' </summary>
    Friend Property VAR_ID As Integer

    ''' <summary>
    ''' Cleanup runs only when disposing is True; with False, nothing is released and Is_Disposed
    ''' stays unchanged.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then
            ' Dispose managed resources
            CleanUp()
            Is_Disposed = True
        End If
    End Sub
    Friend Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' CleanUp sets Is_Disposed itself, so a second call, whether direct or through Dispose,
        ' returns at once.
        If Is_Disposed Then Return
        Is_Disposed = True
        CI = Nothing
        ErrorText = String.Empty
        PresentPath = String.Empty
        DLL_Version = String.Empty

        ErrorText = Nothing
        PresentPath = Nothing
        DLL_Version = Nothing


        error_status = 0
        CDF_ID = 0
        VAR_ID = 0
        X_Type = 0
        Dimensions = 0
        DIM_ID = 0

        ' With the parent cleared, later errors cannot be logged: the log write throws, and
        ' WriteError drops its own failure.
        _MyParent = Nothing

    End Sub
    ''' <summary>
    ''' Builds the message from two resource strings, the class name, the caller text and the full
    ''' exception text, then hands it to the parent; if that fails, for example with no parent set,
    ''' the failure is silently dropped.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim TmpStr As String = My.Resources.Klasse _
        & Me.GetType.Name _
        & My.Resources.Komma _
        & Caller & ControlChars.NewLine _
        & e.ToString
            _MyParent.WriteErrorM(TmpStr, e)
        Catch ex As Exception
            'throw out
        End Try
    End Sub


    Private _MyParent As frmDataexport = Nothing

    ''' <summary>
    ''' Status of the most recent native call; catch blocks turn it into text, so they may show a
    ''' status left by an earlier call.
    ''' </summary>
    Private error_status As Integer
    Friend Sub New()
        Is_Disposed = False
        DLL_Version = String.Empty
        Dimensions = 0
        X_Type = 0
        DIM_ID = 0
        CDF_ID = -1
        VAR_ID = 0
        Is_Disposed = False
    End Sub




    Friend Sub CDF_PutTextATT(Value As String, Att_Name As String)
        Try
            ' A missing or blank value is stored as "not_set", e.g. "   " becomes "not_set" with
            ' length 7; a non-blank value keeps its surrounding blanks, because Trim is only used
            ' in the test.
            If Value Is Nothing Then
                Value = "not_set"
            End If
            If Value.Trim = String.Empty Then Value = "not_set"
            Dim laenge As Integer = Len(Value)
            error_status = NativeMethods.nc_Put_Att_Text(CDF_ID, VAR_ID, Att_Name, laenge, Value)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_PutTextATT" & ControlChars.NewLine
                ErrorText &= "ATT_NAME = " & Att_Name & ", VALUE = " & Value.ToString(CI) & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & CDF_ID.ToString(CI) & ", VATR_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
            End If
        Catch ex As Exception
            WriteError("Sub CDF_PutTextATT, Value = " & Value & ", Att_Name = " & Att_Name & ", Error = " & CDF_Get_Error_Text(error_status), ex)
        End Try
    End Sub
    Friend Function CDF_GetDimID(DimName As String) As Single
        Try
            Dim DimID As Integer = 0
            error_status = NativeMethods.nc_Inq_DimId(CDF_ID, DimName, DimID)

            If error_status <> 0 Then
                ' Failed lookups for names containing any of these three parts are not logged, but
                ' they still get the sentinel below.
                If DimName.IndexOf("zero_point_", StringComparison.Ordinal) = -1 AndAlso
                DimName.IndexOf("label_number_", StringComparison.Ordinal) = -1 AndAlso
                DimName.IndexOf("integral_number_", StringComparison.Ordinal) = -1 Then
                    ErrorText = "Function CDF_GetDimID" & ControlChars.NewLine
                    ErrorText &= "DIM_NAME = " & DimName & ", VALUE = " & DimID.ToString(CI) & ControlChars.NewLine
                    ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                    ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                    _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
                End If
                ' Because the function returns a Single, the sentinel -999999999 comes back as
                ' -1.0E+9, the nearest Single value.
                DimID = -999999999
            End If

            Return DimID
        Catch ex As Exception
            WriteError("Sub Sub CDF_GetDimID, DimName = " & DimName & ", Error = " & CDF_Get_Error_Text(error_status), ex)
            Return -999999999
        End Try
    End Function

    Friend Function CDF_GetDimLen(DimId As Integer) As Single
        Try
            Dim ActualValue As Integer = 0
            error_status = NativeMethods.nc_Inq_DimLen(CDF_ID, DimId, ActualValue)

            If error_status <> 0 Then
                ErrorText = "Function CDF_GetDimLen" & ControlChars.NewLine
                ErrorText &= "DIM_ID = " & DimId.ToString(CI) & ", VALUE = " & ActualValue.ToString(CI) & ControlChars.NewLine
                ErrorText &= "VAR_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
                ' A failed status gives the sentinel, while an exception gives 0 instead.
                ActualValue = -999999999
            End If

            Return ActualValue
        Catch ex As Exception
            WriteError("Sub Sub CDF_GetDimLen, DimId = " & DimId.ToString(CI) & ", Error = " & CDF_Get_Error_Text(error_status), ex)
            Return 0.0F
        End Try
    End Function


    Friend Function CDF_GetAttText(VID As Integer, AttName As String) As String
        Dim helptext As New StringBuilder(1024)
        Try
            Dim max As Integer = 1024
            ' Attribute text is read into a buffer of 1024 bytes, or of its length plus one when it
            ' is longer. A new array is all zeros, so the text keeps a zero byte after it.
            Dim attlen As IntPtr
            ' If the length query fails, the buffer stays at 1024 bytes; e.g. an attribute of 2000
            ' bytes gets a buffer of 2001 bytes.
            If NativeMethods.nc_Inq_AttLen(CDF_ID, VID, AttName, attlen) = 0 Then max = Math.Max(max, attlen.ToInt32 + 1)
            Dim ausgabe As Byte() = New Byte(max - 1) {}
            ausgabe.Initialize()
            ' The first array element is handed over, and the loop below reads the bytes from the
            ' start of the array.
            error_status = NativeMethods.nc_Get_Att_Text(CDF_ID, VID, AttName, ausgabe(0))

            If error_status <> 0 Then
                ErrorText = "Function CDF_GetAttText" & ControlChars.NewLine
                ErrorText &= "VAR_ID = " & VID.ToString(CI) & ", ATT_NAME = " & AttName & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
            End If
            ' Each byte becomes one character by its code value, so the text is read as
            ' single-byte characters. The loop stops at the first zero byte or at the end of the
            ' buffer, and it runs even after a failed read.
            For i As Integer = 0 To max - 1
                If ausgabe(i) = 0 Then Exit For
                helptext.Append(ChrW(ausgabe(i)))
            Next
        Catch ex As Exception
            WriteError("Function CDF_GetAttText, VID = " & VID.ToString(CI) & ", AttName = " & AttName & ", Error = " & CDF_Get_Error_Text(error_status), ex)
        End Try
        ' Exceptions above go to the parent's error handler and are not rethrown. The caller gets
        ' whatever text was collected, with surrounding blanks trimmed.
        Return helptext.ToString.Trim
    End Function


    Friend Sub CDF_DefDim(dimname As String, length As Integer)
        Try
            ' On success the new dimension's id replaces DIM_ID, so callers must read it before
            ' defining the next dimension.
            error_status = NativeMethods.nc_Def_Dim(CDF_ID, dimname, length, DIM_ID)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_DefDim" & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ", DIM_NAME = " & dimname & ControlChars.NewLine
                ErrorText &= "DIM_ID = " & DIM_ID.ToString(CI) & ", LENGTH = " & length.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
            End If
        Catch ex As Exception
            WriteError("Sub CDF_DefDim, dimname = " & dimname & ", length = " & length.ToString(CI) & ", Error = " & CDF_Get_Error_Text(error_status), ex)

        End Try
    End Sub

    Friend Sub CDF_Close()
        Try
            ' CDF_ID keeps its value after closing; only CDF_Create, CDF_Open and CleanUp change
            ' it.
            error_status = NativeMethods.nc_Close(CDF_ID)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_Close" & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
            End If
        Catch ex As Exception
            WriteError("Sub CDF_Close, Error = " & CDF_Get_Error_Text(error_status), ex)

        End Try
    End Sub

    Friend Sub CDF_EndDef()
        Try
            ' In netCDF, dimensions and attributes are defined before this call, and data is
            ' written after it.
            error_status = NativeMethods.nc_EndDef(CDF_ID)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_EndDef" & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(PresentPath, ErrorText)
            End If
        Catch ex As Exception
            WriteError("Sub CDF_EndDef, Error = " & CDF_Get_Error_Text(error_status), ex)

        End Try
    End Sub


    Friend Sub CDF_Create(Path As String, Modus As Integer)
        Try
            ' The path is stored before the native call, so this file's log receives the errors of
            ' all later calls.
            PresentPath = Path
            ' Modus is passed unchanged as the library's creation mode flags.
            error_status = NativeMethods.nc_Create(Path, Modus, CDF_ID)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_Create" & ControlChars.NewLine
                ErrorText &= "PATH = " & Path & ", Mode = " & Modus & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(Path, ErrorText)
            End If
        Catch ex As Exception

            WriteError("Sub CDF_Create, Path = " & Path & ", Modus = " & Modus.ToString(CI) & ", Error = " & CDF_Get_Error_Text(error_status), ex)

        End Try
    End Sub

    Friend Sub CDF_Open(Path As String, Modus As Integer)
        Try
            PresentPath = Path
            ' Opening replaces CDF_ID and PresentPath just as creating does, so any earlier handle
            ' is no longer used by this instance.
            error_status = NativeMethods.nc_Open(Path, Modus, CDF_ID)

            If error_status <> 0 Then
                ErrorText = "Sub CDF_Open" & ControlChars.NewLine
                ErrorText &= "PATH = " & Path & ", Mode = " & Modus & ControlChars.NewLine
                ErrorText &= "CDF_ID = " & VAR_ID.ToString(CI) & ControlChars.NewLine
                ErrorText &= CDF_Get_Error_Text(error_status) & ControlChars.NewLine
                _MyParent._Writer.SaveNetCDFLog(Path, ErrorText)
            End If
        Catch ex As Exception

            WriteError("Sub CDF_Open, Path = " & Path & ", Modus = " & Modus.ToString(CI) & ", Error = " & CDF_Get_Error_Text(error_status), ex)

        End Try
    End Sub

    Private Function CDF_Get_Version() As String
        Try
            Dim ptr As IntPtr

            ptr = NativeMethods.nc_Inq_LibVers()
            ' The library returns a pointer to a native string, which is read into a managed
            ' string as ANSI text.
            Return Marshal.PtrToStringAnsi(ptr)
        Catch ex As Exception
            WriteError("Function CDF_Get_Version", ex)
            ' A failed query yields two blanks, and that becomes DLL_Version.
            Return "  "
        End Try
    End Function


    ''' <summary>
    ''' Every error message in this class calls this, including those built in catch blocks; a
    ''' failure here is reported through WriteError and returns a fixed text.
    ''' </summary>
    Friend Function CDF_Get_Error_Text(ErrNo As Integer) As String
        Try
            Dim ptr As IntPtr

            ptr = NativeMethods.nc_StrError(ErrNo)
            Return Marshal.PtrToStringAnsi(ptr)
        Catch ex As Exception
            WriteError("Sub CDF_Get_Error_Text, ErrNo = " & ErrNo.ToString(CI), ex)
            Return " - error in CDF_Get_Error_Text"
        End Try
    End Function


End Class
