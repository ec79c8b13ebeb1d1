' Stand-in for WMI (the System.Management assembly): Mono's ManagementObjectSearcher.Get throws
' NotImplementedException. It holds only what clsRemoteControl.GetFriendlyNames calls. It answers the
' one query the program makes, the Plug-and-Play devices of the ports class
' (Win32_PnPEntity WHERE ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'), from the serial ports of
' this machine (SerialPort.GetPortNames): one device per port, whose "Name" is a description and the
' port name in brackets, as WMI names them, e.g. "USB Serial Port (/dev/ttyUSB0)". The description
' comes from the system: "Pseudo Terminal" when the port is (a link to) a pty, "USB Serial Port"
' when its sysfs device sits on a USB bus, else "Communications Port". Other queries find no devices.
Imports System.Collections
Imports System.IO

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly Abfrage As String

        Public Sub New(ByVal queryString As String)
            Abfrage = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim Geraete As New List(Of ManagementObject)
            Dim q As String = Abfrage.ToUpperInvariant()
            If q.Contains("WIN32_PNPENTITY") AndAlso q.Contains("{4D36E978-E325-11CE-BFC1-08002BE10318}") Then
                For Each Port As String In IO.Ports.SerialPort.GetPortNames()
                    Geraete.Add(New ManagementObject(Beschreibung(Port) & " (" & Port & ")"))
                Next
            End If
            Return New ManagementObjectCollection(Geraete)
        End Function

        Private Shared Function Beschreibung(ByVal Port As String) As String
            ' A link (socat's pty link, udev's by-id links) is followed to the device it points to.
            Dim Ziel As String = Echt(Port)
            If Ziel.StartsWith("/dev/pts/", StringComparison.Ordinal) Then Return "Pseudo Terminal"
            If Echt("/sys/class/tty/" & Path.GetFileName(Ziel) & "/device").Contains("/usb") Then Return "USB Serial Port"
            Return "Communications Port"
        End Function

        ''' <summary>The path with every link resolved (C library realpath); the path itself if that fails.</summary>
        Private Shared Function Echt(ByVal Pfad As String) As String
            Dim Puffer(4095) As Byte
            If realpath(Pfad, Puffer) = IntPtr.Zero Then Return Pfad
            Return Text.Encoding.UTF8.GetString(Puffer, 0, Array.IndexOf(Puffer, CByte(0)))
        End Function

        <Runtime.InteropServices.DllImport("libc")>
        Private Shared Function realpath(ByVal path As String, ByVal resolved As Byte()) As IntPtr
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly Geraete As List(Of ManagementObject)

        Friend Sub New(ByVal Liste As List(Of ManagementObject))
            Geraete = Liste
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Geraete.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Geraete.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly Name As String

        Friend Sub New(ByVal GeraeteName As String)
            Name = GeraeteName
        End Sub

        ''' <summary>The device's property of that name; only "Name" is kept.</summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If String.Equals(propertyName, "Name", StringComparison.OrdinalIgnoreCase) Then Return Name
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
