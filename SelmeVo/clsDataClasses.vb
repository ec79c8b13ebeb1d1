#Region "Messung, Test, Validation, ConsolFile"


''' <summary>
''' use in PF3 Classes
''' </summary>
''' <remarks></remarks>
Friend Class clsPF3Method
    Implements IMN_DataClass
    ''' <summary>
    ''' CleanUp sets this before it resets any field. Dispose and CleanUp both return early once it
    ''' is True, so the reset runs at most once per instance.
    ''' </summary>
    Friend Property Is_Disposed As Boolean
    Friend Property ChangeInDevice As Pf3Objects.eTestChangeTypes
    ''' <summary>
    ''' The constructor always leaves this as an empty dictionary. CleanUp clears it and then sets
    ''' it to Nothing, so code that reads it after disposal must check for Nothing.
    ''' </summary>
    Friend Property TestName As SerializableDictionary(Of Integer, String)
    Friend Property ID As Integer
    Friend Property BlockType As Integer
    Friend Property FollowingTestNumber As Integer
    Friend Property UnitIndex As Integer
    Friend Property Stellen As Integer
    Friend Property Revision As Integer
    Friend Property OffsetIndex As Integer
    Friend Property Reaktionszeit As Integer
    Friend Property LED As Integer
    Friend Property Major As Integer
    Friend Property Number As Integer
    Friend Property IsActive As Boolean
    Friend Property ShowInMenu As Boolean
    Friend Property Use2080 As Boolean
    Friend Property NoOneTimeZero As Boolean
    Friend Property NoCalcSwitch As Boolean
    Friend Property NeedZero As Boolean
    Friend Property IsLocale As Boolean
    Friend Property IsInDevice As Boolean
    Friend Property Xln As Single
    Friend Property X4 As Single
    Friend Property X3 As Single
    Friend Property X2 As Single
    Friend Property X1 As Single
    Friend Property X0 As Single
    Friend Property MaxVal As Single
    Friend Property MinVal As Single
    Friend Property E0 As Single
    Friend Property WL As String
    Friend Property Created As String
    Friend Property CreatedBy As String


    ''' <summary>
    ''' With disposing False nothing happens. With True, both colon-joined statements fall under the
    ''' If, so CleanUp runs and the flag is set again, although CleanUp has already set it.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then CleanUp() : Is_Disposed = True
    End Sub 'Dispose
    ''' <summary>
    ''' Runs the managed cleanup path and tells the runtime not to run a finalizer for this
    ''' instance.
    ''' </summary>
    Friend Overloads Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose

    ''' <summary>
    ''' Private, so callers reach disposal through the Friend Dispose or through an IDisposable
    ''' reference; both routes end in the same path.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Also callable directly through an IMN_DataClass reference. Called that way, it marks the
    ''' object disposed, so a later Dispose does nothing more.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Me.Is_Disposed = True
        ' Integers go back to 0, not to the -99 the constructor uses. After cleanup, a check for
        ' -99 no longer identifies a field that was never set.
        Me.ID = 0
        Me.BlockType = 0
        Me.FollowingTestNumber = 0
        Me.LED = 0
        Me.Major = 0
        Me.Number = 0
        Me.OffsetIndex = 0
        Me.Reaktionszeit = 0
        Me.Revision = 0
        Me.Stellen = 0
        Me.UnitIndex = 0

        Me.E0 = 0
        Me.MaxVal = 0
        Me.MinVal = 0
        Me.X0 = 0
        Me.X1 = 0
        Me.X2 = 0
        Me.X3 = 0
        Me.X4 = 0
        Me.Xln = 0
        Me.ChangeInDevice = 0
        ' Clear empties the dictionary instance itself, so any other holder of the same instance
        ' also sees it empty.
        If Me.TestName IsNot Nothing Then
            Me.TestName.Clear()
            Me.TestName = Nothing
        End If
        Me.IsActive = False
        Me.IsInDevice = False
        Me.IsLocale = False
        Me.NeedZero = False
        Me.NoCalcSwitch = False
        Me.NoOneTimeZero = False
        Me.ShowInMenu = False
        Me.Use2080 = False
        ' Strings pass through String.Empty and end as Nothing, which is the state callers find
        ' after cleanup.
        Me.WL = String.Empty
        Me.Created = String.Empty
        Me.CreatedBy = String.Empty

        Me.WL = Nothing
        Me.Created = Nothing
        Me.CreatedBy = Nothing
    End Sub

    ''' <summary>
    ''' Integers start at -99 as an unset marker, the Single values at 0, the flags at False and the
    ''' strings empty.
    ''' </summary>
    Friend Sub New()
        With Me
            .Is_Disposed = False
            .ChangeInDevice = Pf3Objects.eTestChangeTypes.none
            .TestName = Nothing
            .ID = -99
            .BlockType = -99
            .FollowingTestNumber = -99
            .UnitIndex = -99
            .Stellen = -99
            .Revision = -99
            .OffsetIndex = -99
            .Reaktionszeit = -99
            .LED = -99
            .Major = -99
            .Number = -99
            .IsActive = False
            .ShowInMenu = False
            .Use2080 = False
            .NoOneTimeZero = False
            .NoCalcSwitch = False
            .NeedZero = False
            .IsLocale = False
            .IsInDevice = False
            .Xln = 0
            .X4 = 0
            .X3 = 0
            .X2 = 0
            .X1 = 0
            .X0 = 0
            .MaxVal = 0
            .MinVal = 0
            .E0 = 0
            .WL = String.Empty
            .Created = String.Empty
            .CreatedBy = String.Empty

            ' These later assignments replace the earlier ones in the same block: ChangeInDevice
            ' is set numerically to 0, and TestName ends as a new empty dictionary instead of
            ' Nothing.
            .Is_Disposed = False
            .ChangeInDevice = 0
            .TestName = New SerializableDictionary(Of Integer, String)
        End With
    End Sub
End Class

#End Region


#Region "Office, Excel, Openoffice, MultiTrade"

''' <summary>
''' Holds flags for which office applications are present, whether to start or use them, and whether
''' saved files keep the original format, plus the version strings. It follows the same dispose-once
''' pattern as clsPF3Method.
''' </summary>
Friend Class clsOfficeAppliactions
    Implements IMN_DataClass

    Friend Property Is_Disposed As Boolean
    Friend Property SaveOriginalOOFormat As Boolean
    Friend Property SaveOriginalExcelFormat As Boolean
    Friend Property StartOOApplication As Boolean
    Friend Property StartExcelApplication As Boolean
    Friend Property Has_ExcelOffice As Boolean
    Friend Property UseOpenOffice As Boolean
    Friend Property HasLibreOffice As Boolean
    Friend Property HasOpenOffice As Boolean
    Friend Property OpenOfficeVersion As String
    Friend Property ExcelOfficeVersionName As String
    Friend Property LibreOfficeVersion As String
    Friend Property ExcelOfficeVersion As String

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Is_Disposed Then Return
        If disposing Then CleanUp() : Is_Disposed = True
    End Sub 'Dispose

    Friend Overloads Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose

    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same order as clsPF3Method: the flag is set first, then the Booleans are set to
    ''' False, then the version strings go to Empty and finally to Nothing.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Return
        Is_Disposed = True
        HasOpenOffice = False
        HasLibreOffice = False
        UseOpenOffice = False

        Has_ExcelOffice = False
        StartExcelApplication = False
        StartOOApplication = False
        SaveOriginalExcelFormat = False
        SaveOriginalOOFormat = False

        ExcelOfficeVersion = String.Empty
        LibreOfficeVersion = String.Empty
        ExcelOfficeVersionName = String.Empty
        OpenOfficeVersion = String.Empty

        ExcelOfficeVersion = Nothing
        LibreOfficeVersion = Nothing
        ExcelOfficeVersionName = Nothing
        OpenOfficeVersion = Nothing

    End Sub

    ''' <summary>
    ''' Every flag starts False and every version string empty, so a new instance reports no office
    ''' application until a caller fills it in.
    ''' </summary>
    Friend Sub New()
        With Me
            .Is_Disposed = False
            .SaveOriginalOOFormat = False
            .SaveOriginalExcelFormat = False
            .StartOOApplication = False
            .StartExcelApplication = False
            .Has_ExcelOffice = False
            .UseOpenOffice = False
            .HasLibreOffice = False
            .HasOpenOffice = False
            .OpenOfficeVersion = String.Empty
            .ExcelOfficeVersionName = String.Empty
            .LibreOfficeVersion = String.Empty
            .ExcelOfficeVersion = String.Empty
            .Is_Disposed = False
        End With
    End Sub
End Class

#End Region
