''' <summary>
''' Settings for the LIMS interface, covering serial port, network or file output, and field layout.
''' Dispose only drops references and resets values.
''' </summary>
Friend Class clsLIMS_Set
    Implements IMN_DataClass
#Region "Felder"
    ''' <summary>
    ''' Parallel arrays, indexed by field number. The standard arrays each hold FieldCount + 1
    ''' entries, and the additional arrays start with one entry.
    ''' </summary>
    Friend StandardFieldSize() As Integer = Nothing
    Friend StandardFieldPosition() As Integer = Nothing
    Friend AdditionalFieldPosition() As Integer = Nothing
    Friend AdditionalFieldSize() As Integer = Nothing

    Friend StandardFields() As Boolean = Nothing
    Friend AdditionalFieldNames() As String = Nothing
#End Region

#Region "Dispose Handler für Speicherverwaltung"

    Friend Property Is_Disposed As Boolean = False '//Wird benötigt, wenn überwacht werden soll, ob das Objekt bereits freigegeben wurde.

    ''' <summary>
    '''   Diese Sub wird aufgerufen, wenn der Objektspeicher freigegeben wird.
    ''' </summary>
    ''' <param name="disposing">
    '''   Gibt an, ob es sich um einen disposable Aufruf des Objektes handelt.
    ''' </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        '//Wurde das Objekt schon disposed?
        If Not Is_Disposed Then
            '//Ist es ein disposable Aufruf?
            If disposing Then
                ' CleanUp checks Is_Disposed itself, so it must run before the flag is set here.
                ' Setting the flag first would make CleanUp return at once without clearing
                ' anything.
                CleanUp()
                '//dispose objects.
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' dispose Routine. Wird aufgerufen, wenn Speicher des Objektes freigegeben werden soll.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Alle enthaltenen Ressources freigeben
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        '//Wurde das Objekt schon disposed?
        If Is_Disposed Then Exit Sub
        ' The flag is set before clearing, so a repeated or re-entrant call leaves at the check
        ' above.
        Is_Disposed = True

        '//dispose objects.
        StandardFieldSize = Nothing
        StandardFieldPosition = Nothing
        AdditionalFieldPosition = Nothing
        AdditionalFieldSize = Nothing
        StandardFields = Nothing
        AdditionalFieldNames = Nothing

        StandardFieldSize = Nothing
        StandardFieldPosition = Nothing
        AdditionalFieldPosition = Nothing
        AdditionalFieldSize = Nothing
        StandardFields = Nothing
        AdditionalFieldNames = Nothing



        '//set value types to 0
        Type = 0
        ' After CleanUp, every number is 0 and every array is Nothing. These values differ from
        ' the constructor defaults, for example FieldCount drops from 16 to 0.
        StartChar = 0
        SepChar = 0
        EndChar = 0

        LineEnd = 0
        CheckSumPos = 0
        COMPort = 0
        Baud = 0
        DBits = 0
        SBits = 0
        Parity = 0
        HandShake = 0
        AdditionalFields = 0
        TCP_Port = 0

        FieldCount = 0

        CheckSum = False
        EnableDTR = False
        EnableRTS = False
        IsBidirectional = False
        AllowZeroFields = False

        Server = String.Empty
        FilePath = String.Empty
        FileName = String.Empty

        '//set Reference types to nothing.
        Server = Nothing
        FilePath = Nothing
        FileName = Nothing
    End Sub
#End Region

    Friend Property CheckSum As Boolean
    Friend Property EnableDTR As Boolean
    Friend Property EnableRTS As Boolean
    Friend Property IsBidirectional As Boolean

    Friend Property AddCounter As Boolean

    Friend Property AllowZeroFields As Boolean

    Friend Property Parity As Integer
    Friend Property SBits As Integer
    Friend Property DBits As Integer
    Friend Property Baud As Integer
    Friend Property COMPort As Integer
    Friend Property CheckSumPos As Integer

    Friend Property LineEnd As Integer
    Friend Property EndChar As Integer
    Friend Property SepChar As Integer
    Friend Property StartChar As Integer

    Friend Property Type As Integer
    Friend Property FieldCount As Integer
    Friend Property TCP_Port As Integer
    Friend Property HandShake As Integer
    Friend Property AdditionalFields As Integer

    Friend Property FileName As String
    Friend Property FilePath As String
    Friend Property Server As String

    Friend Sub New()
        CheckSum = False
        EnableDTR = False
        EnableRTS = False
        IsBidirectional = False

        AddCounter = False

        AllowZeroFields = False

        Parity = 0
        SBits = 0
        DBits = 1
        Baud = 5
        COMPort = 0
        CheckSumPos = 1

        LineEnd = 21
        EndChar = 4
        SepChar = 3
        StartChar = 2

        Type = 0
        FieldCount = 16
        TCP_Port = 80
        HandShake = 0
        AdditionalFields = 0

        FileName = String.Empty
        FilePath = String.Empty
        Server = String.Empty

        Is_Disposed = False

        ' ReDim takes the upper bound, so FieldCount 16 gives 17 elements, indexes 0 to 16. The
        ' arrays are sized only here, so a later change to FieldCount does not resize them.
        ReDim StandardFields(FieldCount)
        ReDim StandardFieldSize(FieldCount)
        ReDim StandardFieldPosition(FieldCount)
        ReDim AdditionalFieldNames(0)
        ReDim AdditionalFieldSize(0)
        ReDim AdditionalFieldPosition(0)

        '//Alle standartfelder auf standartposition setzten um 2 elemente pro zugriff zu haben.
        For i As Integer = 0 To FieldCount
            StandardFields(i) = True
            StandardFieldSize(i) = 0
            ' Positions are one-based, so index i sits at position i + 1. Example: field 0 is at
            ' position 1 and field 16 at position 17.
            StandardFieldPosition(i) = i + 1
        Next


        AdditionalFieldNames(0) = String.Empty
        AdditionalFieldSize(0) = 0
        AdditionalFieldPosition(0) = 1
    End Sub
End Class

''' <summary>
''' Holds one write permission entry. Index and RightValue are -99 until they are assigned.
''' </summary>
Friend Class clsSchreibrechte
    Implements IMN_DataClass

#Region "Dispose Handler für Speicherverwaltung"

    Friend Property Is_Disposed As Boolean = False '//Wird benötigt, wenn überwacht werden soll, ob das Objekt bereits freigegeben wurde.

    ''' <summary>
    '''   Diese Sub wird aufgerufen, wenn der Objektspeicher freigegeben wird.
    ''' </summary>
    ''' <param name="disposing">
    '''   Gibt an, ob es sich um einen disposable Aufruf des Objektes handelt.
    ''' </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        '//Wurde das Objekt schon disposed?
        If Not Is_Disposed Then
            '//Ist es ein disposable Aufruf?
            If disposing Then
                CleanUp()
                '//dispose objects.
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' dispose Routine. Wird aufgerufen, wenn Speicher des Objektes freigegeben werden soll.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Alle enthaltenen Ressources freigeben
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        '//Wurde das Objekt schon disposed?
        If Is_Disposed Then Exit Sub
        Is_Disposed = True

        '//dispose objects.
        '//set value types to 0
        Index = 0
        RightValue = 0

        '//set Reference types to nothing.
        Result = String.Empty
        Right = String.Empty

        Result = Nothing
        Right = Nothing
    End Sub
#End Region

    Friend Property Index As Integer
    Friend Property RightValue As Integer
    Friend Property Result As String
    Friend Property Right As String



    Friend Sub New()
        MyBase.New
        Is_Disposed = False

        ' -99 marks a value that was never assigned. CleanUp resets it to 0 instead, so -99 only
        ' tells apart objects fresh from the constructor.
        Index = -99
        RightValue = -99
        Result = String.Empty
        Right = String.Empty

        Is_Disposed = False

    End Sub


End Class

''' <summary>
''' Holds the program's formatted product and file versions and its build date. The values are read
''' once in the constructor.
''' </summary>
Friend Class clsDataProductVersion
    Implements IMN_DataClass

#Region "Dispose Handler für Speicherverwaltung"

    Friend Property Is_Disposed As Boolean = False '//Wird benötigt, wenn überwacht werden soll, ob das Objekt bereits freigegeben wurde.

    ''' <summary>
    '''   Diese Sub wird aufgerufen, wenn der Objektspeicher freigegeben wird.
    ''' </summary>
    ''' <param name="disposing">
    '''   Gibt an, ob es sich um einen disposable Aufruf des Objektes handelt.
    ''' </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        '//Wurde das Objekt schon disposed?
        If Not Is_Disposed Then
            '//Ist es ein disposable Aufruf?
            If disposing Then
                CleanUp()
                '//dispose objects.
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' dispose Routine. Wird aufgerufen, wenn Speicher des Objektes freigegeben werden soll.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Alle enthaltenen Ressources freigeben
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        '//Wurde das Objekt schon disposed?
        If Me.Is_Disposed Then Exit Sub
        Me.Is_Disposed = True

        '//dispose objects.

        '/set Reference type to nothing.
        BuildDate = String.Empty

        '//dispose objects
        BuildDate = Nothing
        ' Reset here because GetVersion may have set it to True.
        IsTestVersion = False
    End Sub
#End Region

    ''' <summary>
    ''' Read-only, so these are set only in the constructor through their backing fields.
    ''' </summary>
    Friend ReadOnly Property ProductVersion As String
    Friend ReadOnly Property FileVersion As String
    Friend Property IsTestVersion As Boolean
    Friend Property BuildDate() As String


    Friend Sub New()
        MyBase.New
        '//Set Property defaultValues
        Me.Is_Disposed = False
        Me._ProductVersion = String.Empty
        Me._FileVersion = String.Empty
        Me.IsTestVersion = False
        Me.BuildDate = String.Empty
        Me.Is_Disposed = False

        '//Giving Values to the object
        Me._ProductVersion = Application.ProductVersion
        Me._FileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion
        ' GetVersion overwrites IsTestVersion on every call, so after these two lines the flag
        ' follows the fourth part of FileVersion, not of ProductVersion. Swapping the two lines
        ' changes which version decides it.
        Me._ProductVersion = Me.GetVersion(Me.ProductVersion)
        Me._FileVersion = Me.GetVersion(Me.FileVersion)

        Me.BuildDate = GetFileDate()

    End Sub

    Private Function GetVersion(ByVal Version As String) As String
        Dim kResult As String
        Dim kSplit() As String

        kSplit = Version.Split("."c)
        kResult = String.Empty

        If kSplit(3) <> "0" Then
            Me.IsTestVersion = True
            kResult = "V " & kSplit(0) & "." & kSplit(1) & "." & kSplit(2) & "-rc" & kSplit(3)
        Else
            Me.IsTestVersion = False
            kResult = "V " & kSplit(0) & "." & kSplit(1) & "." & kSplit(2)
        End If
        Return kResult
    End Function

    Private Shared Function GetFileDate() As String
        Dim kPath As String
        Dim kLastWriteTime As DateTime
        Dim kResult As String

        Try
            kPath = Application.ExecutablePath
            kLastWriteTime = System.IO.File.GetLastWriteTime(kPath) 'Get the Last Write Time of the File.
            ' The executable's last write time stands in for the build date. It is formatted with
            ' the date and time format strings DF and TF from the resources.
            Return Format(kLastWriteTime, My.Resources.DF) & " " & Format(kLastWriteTime, My.Resources.TF)
        Catch ex As Exception
            '//No handling of exception necessary.
        End Try


        ' This is reached only when the file time could not be read. The current time is used
        ' instead, so BuildDate is never empty after construction.
        kResult = Format(System.DateTime.Now, My.Resources.DF) & " " & Format(System.DateTime.Now, My.Resources.TF)
        Return kResult

    End Function

End Class

''' <summary>
''' Holds details of a connected clsDataPF12P instrument.
''' </summary>
Friend Class clsDataPF12P
    Implements IMN_DataClass

#Region "Dispose Handler für Speicherverwaltung"

    Friend Property Is_Disposed As Boolean = False '//Wird benötigt, wenn überwacht werden soll, ob das Objekt bereits freigegeben wurde.

    ''' <summary>
    '''   Diese Sub wird aufgerufen, wenn der Objektspeicher freigegeben wird.
    ''' </summary>
    ''' <param name="disposing">
    '''   Gibt an, ob es sich um einen disposable Aufruf des Objektes handelt.
    ''' </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        '//Wurde das Objekt schon disposed?
        If Not Is_Disposed Then
            '//Ist es ein disposable Aufruf?
            If disposing Then
                CleanUp()
                '//dispose objects.
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' dispose Routine. Wird aufgerufen, wenn Speicher des Objektes freigegeben werden soll.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Alle enthaltenen Ressources freigeben
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        '//Wurde das Objekt schon disposed?
        If Is_Disposed Then Exit Sub
        Is_Disposed = True

        '//set Reference type to nothing.
        SoftwarVersion = String.Empty
        SerialNumber = String.Empty

        '//dispose objects 
        SoftwarVersion = Nothing
        SerialNumber = Nothing
        HasSpecialFilter = False
        SpecialFilterWL = 0
        CanMeasure = False
    End Sub
#End Region



    Friend Property SoftwarVersion As String
    Friend Property SerialNumber As String
    Friend Property HasSpecialFilter As Boolean
    Friend Property SpecialFilterWL As Integer
    Friend Property CanMeasure As Boolean


    Friend Sub New()
        MyBase.New
        Is_Disposed = False
        SoftwarVersion = String.Empty
        SerialNumber = String.Empty
        HasSpecialFilter = False
        ' -99 marks an unset wavelength. CleanUp sets 0 instead.
        SpecialFilterWL = -99
        CanMeasure = False

        Is_Disposed = False
    End Sub

End Class

''' <summary>
''' Holds details of a connected clsDataPF3 instrument, including block serial number and three
''' wavelengths.
''' </summary>
Friend Class clsDataPF3
    Implements IMN_DataClass

#Region "Dispose Handler für Speicherverwaltung"

    Friend Property Is_Disposed As Boolean = False '//Wird benötigt, wenn überwacht werden soll, ob das Objekt bereits freigegeben wurde.

    ''' <summary>
    '''   Diese Sub wird aufgerufen, wenn der Objektspeicher freigegeben wird.
    ''' </summary>
    ''' <param name="disposing">
    '''   Gibt an, ob es sich um einen disposable Aufruf des Objektes handelt.
    ''' </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        '//Wurde das Objekt schon disposed?
        If Not Is_Disposed Then
            '//Ist es ein disposable Aufruf?
            If disposing Then
                CleanUp()
                '//dispose objects.
                Is_Disposed = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' dispose Routine. Wird aufgerufen, wenn Speicher des Objektes freigegeben werden soll.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Alle enthaltenen Ressources freigeben
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        '//Wurde das Objekt schon disposed?
        If Is_Disposed Then Exit Sub
        Is_Disposed = True

        '//set Reference type to nothing.
        SoftwarVersion = String.Empty
        SerialNumber = String.Empty

        '//dispose objects 
        SoftwarVersion = Nothing
        SerialNumber = Nothing
        HasSpecialFilter = False
        SpecialFilterWL = 0
        CanMeasure = False
        BlockSN = 0
        WL1 = 0
        WL2 = 0
        WL3 = 0
    End Sub
#End Region


    Friend Property SoftwarVersion As String
    Friend Property SerialNumber As String
    Friend Property HasSpecialFilter As Boolean
    Friend Property SpecialFilterWL As Integer
    Friend Property CanMeasure As Boolean
    Friend Property BlockSN As Integer
    Friend Property WL1 As Integer
    Friend Property WL2 As Integer
    Friend Property WL3 As Integer


    Friend Sub New()
        MyBase.New
        Is_Disposed = False
        SoftwarVersion = String.Empty
        SerialNumber = String.Empty
        HasSpecialFilter = False
        SpecialFilterWL = -99
        CanMeasure = False
        ' -99 marks unset values until the instrument data is filled in. CleanUp sets them to 0.
        BlockSN = -99
        WL1 = -99
        WL2 = -99
        WL3 = -99

        Is_Disposed = False
    End Sub

End Class
