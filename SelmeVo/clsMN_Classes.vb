' Holds three plain data records built on auto-implemented properties. One holds connection and
' identity settings for a photometer device, one holds logo, image and text-line settings, and one
' holds user, machine and environment details. All three implement IMN_DataClass with the same
' pattern: the constructor writes defaults, and the public Dispose calls Dispose(True), which runs
' CleanUp once. CleanUp resets every listed value and then sets the strings to Nothing.
' Is_Disposed is the guard in each class, so repeated Dispose or CleanUp calls do nothing after
' the first.
Imports System.DirectoryServices
Imports System.Net.Sockets
Imports System.Management
Imports Microsoft.Win32
Imports SelmeVo.frmDataexport
Imports System.Data.SqlClient


''' <summary>
''' Device record; in this class only the constructor and CleanUp write values, so callers set
''' everything else through the Friend properties.
''' </summary>
Friend Class clsGerät
    Implements IMN_DataClass

#Region "Constructors - Destructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="clsGerät" /> class.
    ''' </summary>
    Friend Sub New()
        ' The defaults give a usable start state: IsConnected is False and PhotometerType is
        ' NotInitialized until a caller fills in the device details, and the text fields start
        ' empty rather than Nothing, so they can be compared or concatenated at once.
        Is_Disposed = False
        Baudrate = 19200
        Separator = ";"
        Startzeichen = "X"
        Text = String.Empty
        Photometer = String.Empty
        Wartezeit = 0.03
        IstUSB = True
        Seriennummer = String.Empty
        PhotometerType = enumPhotometer.NotInitialized
        AllowMethodCreation = True
        AllowOnlineMeasurement = True
        SoftwareVersion = String.Empty
        Version = String.Empty
        IsConnected = False

        Is_Disposed = False
    End Sub
#End Region

#Region "MN Methods"
    ''' <summary>
    ''' disposing is True when called from the parameterless Dispose; a call with False does
    ''' nothing, so no cleanup runs on that path. CleanUp already sets Is_Disposed, so the
    ''' assignment here only keeps it True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Second and later calls are harmless, because Dispose(True) skips CleanUp once Is_Disposed is
    ''' True.
    ''' </summary>
    Friend Overloads Sub Dispose() Implements IMN_DataClass.Dispose
        ' Dispose of this class
        Dispose(True)
        ' Suppress finalization
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' CleanUp is Private but can still be called through the IMN_DataClass interface; if it runs
    ''' that way first, it sets Is_Disposed, and a later Dispose skips all work.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Exit Sub 'Already disposed
        'Destroy all references
        Is_Disposed = True

        ' Numbers drop to 0 and flags to False rather than back to the constructor defaults;
        ' PhotometerType is not touched and keeps its last value.
        Me.AllowOnlineMeasurement = False
        Me.AllowMethodCreation = False
        Me.IstUSB = False
        Me.Baudrate = 0
        Me.Wartezeit = 0.0
        Me.IsConnected = False
        Me.Text = String.Empty
        Me.Photometer = String.Empty
        Me.Startzeichen = String.Empty
        Me.Separator = String.Empty
        Me.Version = String.Empty
        Me.Seriennummer = String.Empty
        Me.SoftwareVersion = String.Empty
        ' These writes replace the String.Empty values just set, so the strings end as Nothing,
        ' and any code reading them after disposal must handle Nothing, not only an empty string.
        Me.Text = Nothing
        Me.Photometer = Nothing
        Me.Startzeichen = Nothing
        Me.Separator = Nothing
        Me.Version = Nothing
        Me.Seriennummer = Nothing
        Me.SoftwareVersion = Nothing


    End Sub

#End Region

#Region "Properties"
    Friend Property Is_Disposed() As Boolean
    Friend Property Baudrate() As Integer
    Friend Property Separator() As String
    Friend Property Startzeichen() As String
    Friend Property Text() As String
    Friend Property Photometer() As String
    Friend Property Wartezeit() As Double
    Friend Property IstUSB() As Boolean
    Friend Property Seriennummer() As String
    Friend Property PhotometerType() As enumPhotometer
    Friend Property AllowMethodCreation() As Boolean
    Friend Property AllowOnlineMeasurement() As Boolean

    Friend Property SoftwareVersion() As String
    Friend Property Version() As String
    Friend Property IsConnected() As Boolean
#End Region

End Class

''' <summary>
''' Record of logo and text-line settings; it owns the Image it holds, since CleanUp disposes that
''' image.
''' </summary>
Friend Class clsKunde
    Implements IMN_DataClass

#Region "Constructors - Destructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="clsKunde" /> class.
    ''' </summary>
    Friend Sub New()
        Is_Disposed = False
        Use_Logo = False
        ' The value -99 marks these integers as not yet assigned; a fresh instance reads -99,
        ' while a cleaned-up one reads 0.
        Index = -99
        Position = -99
        ImageSize = -99
        ImagePosition = -99
        Image = Nothing
        Language = String.Empty
        Image_Name = String.Empty
        Z3 = String.Empty
        Z2 = String.Empty
        Z1R = String.Empty
        Z1L = String.Empty
        Is_Disposed = False
    End Sub
#End Region

#Region "MN Methods"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IMN_DataClass.Dispose
        ' Dispose of this class
        Dispose(True)
        ' Suppress finalization
        GC.SuppressFinalize(Me)
    End Sub
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Exit Sub 'Already disposed
        'Destroy all references
        Is_Disposed = True

        Me.Use_Logo = False
        Me.Index = 0
        Me.Position = 0
        Me.ImageSize = 0
        Me.ImagePosition = 0
        ' The image is disposed here, so an image assigned to this property must not still be in
        ' use elsewhere once this instance is disposed; the Nothing check covers the constructor
        ' default, where no image is set.
        If Me.Image IsNot Nothing Then
            Me.Image.Dispose()
            Me.Image = Nothing
        End If

        Me.Z1L = String.Empty
        Me.Z1R = String.Empty
        Me.Z2 = String.Empty
        Me.Z3 = String.Empty
        Me.Image_Name = String.Empty
        Me.Language = String.Empty

        ' As in the other records, every string property is Nothing after cleanup.
        Me.Z1L = Nothing
        Me.Z1R = Nothing
        Me.Z2 = Nothing
        Me.Z3 = Nothing
        Me.Image_Name = Nothing
        Me.Language = Nothing
    End Sub

#End Region

#Region "Properties"
    Friend Property Is_Disposed() As Boolean
    Friend Property Use_Logo() As Boolean
    Friend Property Index() As Integer
    Friend Property Position() As Integer
    Friend Property ImageSize() As Integer
    Friend Property ImagePosition() As Integer
    Friend Property Image() As System.Drawing.Image

    Friend Property Language() As String
    Friend Property Image_Name() As String
    Friend Property Z3() As String
    Friend Property Z2() As String
    Friend Property Z1R() As String
    Friend Property Z1L() As String
#End Region
End Class

''' <summary>
''' Record of the current user and machine; like the other two records, it only holds values, and
''' callers fill them in.
''' </summary>
Friend Class clsAnwender
    Implements IMN_DataClass

#Region "Constructors - Destructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="clsAnwender" /> class.
    ''' </summary>
    Friend Sub New()
        Is_Disposed = False
        UserInteractive = False
        IsStaff = False
        Is_Authenticated = False
        Is_Administrator = False
        ' Processor_Count and Working_Set start at -99 as a not-yet-read marker, and CleanUp later
        ' sets them to 0, so the two states can be told apart.
        Processor_Count = -99
        Working_Set = -99
        Role = String.Empty
        Photometer_User = String.Empty
        User_Name = String.Empty
        Company_Name = String.Empty
        Domain_Name = String.Empty
        Computer_Name = String.Empty
        HashCode = String.Empty
        RegisteredOwner = String.Empty
        RegisteredOrganization = String.Empty
        Current_Directory = String.Empty
        Os = String.Empty
        System_Directory = String.Empty
        Is_Disposed = False
    End Sub
#End Region

#Region "MN Methods"
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Overloads Sub Dispose() Implements IMN_DataClass.Dispose
        ' Dispose of this class
        Dispose(True)
        ' Suppress finalization
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' This is the same single-run guard as in the other records, and the flag is set before any
    ''' field is reset.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_DataClass.CleanUp
        If Is_Disposed Then Exit Sub 'Already disposed
        'Destroy all references
        Is_Disposed = True
        Working_Set = 0
        Processor_Count = 0
        Is_Administrator = False
        Is_Authenticated = False
        UserInteractive = False
        IsStaff = False

        Me.Computer_Name = String.Empty
        Me.Domain_Name = String.Empty
        Me.Company_Name = String.Empty
        Me.User_Name = String.Empty
        Me.Photometer_User = String.Empty
        Me.Role = String.Empty
        Me.Os = String.Empty
        Me.System_Directory = String.Empty
        Me.Current_Directory = String.Empty
        Me.RegisteredOrganization = String.Empty
        Me.RegisteredOwner = String.Empty
        Me.HashCode = String.Empty

        ' Nothing is the final state of every string property here, so code reading these after
        ' Dispose gets Nothing rather than an empty string.
        Me.Computer_Name = Nothing
        Me.Domain_Name = Nothing
        Me.Company_Name = Nothing
        Me.User_Name = Nothing
        Me.Photometer_User = Nothing
        Me.Role = Nothing
        Me.Os = Nothing
        Me.System_Directory = Nothing
        Me.Current_Directory = Nothing
        Me.RegisteredOrganization = Nothing
        Me.RegisteredOwner = Nothing
        Me.HashCode = Nothing

    End Sub

#End Region

#Region "Properties"
    Friend Property Is_Disposed() As Boolean

    Friend Property UserInteractive() As Boolean
    Friend Property IsStaff() As Boolean

    Friend Property Is_Authenticated() As Boolean
    Friend Property Is_Administrator() As Boolean

    Friend Property Processor_Count() As Integer
    Friend Property Working_Set() As Long

    Friend Property Role() As String
    Friend Property Photometer_User() As String
    Friend Property User_Name() As String
    Friend Property Company_Name() As String
    Friend Property Domain_Name() As String
    Friend Property Computer_Name() As String
    Friend Property HashCode() As String

    Friend Property RegisteredOwner() As String
    Friend Property RegisteredOrganization() As String
    Friend Property Current_Directory() As String
    Friend Property Os() As String
    Friend Property System_Directory() As String
#End Region

End Class
