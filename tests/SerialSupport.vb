Imports System.Threading.Tasks

''' <summary>
''' Serial device stand-ins for the tests: starts stubs/serial/start.sh (a socat pseudo-terminal pair
''' and a device program on its far end) and stops it again. The test process itself runs with the
''' serial shim preloaded (tests/run.sh), so SerialPort can open the port.
''' </summary>
Friend Module SerialSupport
    ''' <summary>The repository folder (the tests run in tests/bin/Debug/net48).</summary>
    Friend ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    ''' <summary>
    ''' Starts Command (program and arguments) as the device on Port; a relative Port is made in the
    ''' working folder of the tests, where the program opens it. Returns once the device printed "ready".
    ''' </summary>
    Friend Function StartDevice(ByVal Port As String, ParamArray Command() As String) As Process
        Dim Teile As IEnumerable(Of String) = {Path.Combine(RepoRoot, "stubs", "serial", "start.sh"), Port}.Concat(Command)
        Dim Info As New ProcessStartInfo("bash", String.Join(" ", Teile.Select(Function(a) "'" & a.Replace("'", "'\''") & "'"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Environment.CurrentDirectory}
        Dim Geraet As Process = Process.Start(Info)
        Dim Zeile As String
        Do
            Zeile = Geraet.StandardOutput.ReadLine()
        Loop Until Zeile Is Nothing OrElse Zeile.StartsWith("ready", StringComparison.Ordinal)
        If Zeile Is Nothing Then Throw New InvalidOperationException("the device stand-in did not start on " & Port)
        Task.Run(Function() Geraet.StandardOutput.ReadToEnd())
        Return Geraet
    End Function

    ''' <summary>Stops a device started by StartDevice (SIGTERM: the script stops socat, which removes the links).</summary>
    Friend Sub StopDevice(ByVal Geraet As Process)
        Process.Start("kill", Geraet.Id.ToString(Globalization.CultureInfo.InvariantCulture)).WaitForExit()
        Geraet.WaitForExit()
    End Sub
End Module
