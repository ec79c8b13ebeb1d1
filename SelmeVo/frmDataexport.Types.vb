Partial Class frmDataexport
    Inherits System.Windows.Forms.Form
    Implements IMN_ParentForm

    ''' <summary>
    ''' Members have no explicit values, so they are numbered 0 to 4 in declaration order; inserting
    ''' one shifts every later number.
    ''' </summary>
    Friend Enum LogEntryType
        ErrorCode
        FailureAudit
        Information
        SuccessAudit
        Warning
    End Enum
    ''' <summary>
    ''' The values are not listed in numeric order, and VB silently accepts duplicate enum values,
    ''' so a new ID must be checked against all the others.
    ''' </summary>
    Friend Enum LogMessageID
        ApplicationStart = 1000
        ApplicationClose = 1005
        FileNotFound = 1065
        FileFound = 1060
        DeviceTestOK = 1030
        DeviceTestFailed = 1010
        InternetAccessOk = 1050
        InternetAccessFailed = 1055
        PhotometerDataReadOK = 1040
        PhotometerDataReadFailed = 1045
        PhotometerDeletedOK = 1020
        PhotometerDeletedFailed = 1025
        UnhandledException = 1070
        WriterException = 1075
        PhotometerException = 1080
        GeneralOK = 2000
        GeneralFail = 2005
        UserChangedSettings = 1085
        UserChangedData = 1090
        UserDeletedData = 1095
    End Enum

    Friend Enum enumPhotometer
        ''' <summary>
        ''' An unassigned field of this type reads 0, which is D500, so NotInitialized must be set
        ''' explicitly.
        ''' </summary>
        NotInitialized = -99
        D500 = 0
        D400 = 1
        D350 = 2
        D300 = 3
        D250 = 4
        Lumi = 5
        Linus = 6
        PF12 = 7
        PF3 = 8
        PF12P = 9
    End Enum

    'All valid Entries are not negative, so all negative values can be used as errorconstants

    'user initiated Save or Print function
    Friend Enum enumOnline
        OffLine = 0
        Online = 1
    End Enum

    'this is the Original type which was Saved
    Friend Enum enumOriginalType
        ''' <summary>
        ''' OffLine and Online use the same numbers as in enumOnline.
        ''' </summary>
        OffLine = 0          'Offline-Results--> only files downloaded to PC
        Online = 1           'Online-Results--> files in onlineCenter
        Method = 2           'Method-results --> files in online Method center  
        Lumi = 3             'you now view these files inside lumi (c#) or labview(laborreports). These datasets must be converted to 2,3,4,...
    End Enum

    ''' <summary>
    ''' A default instance holds Result None and Path Nothing.
    ''' </summary>
    Friend Structure OpenPathResult
        Friend Result As System.Windows.Forms.DialogResult
        Friend Path As String
    End Structure
End Class
