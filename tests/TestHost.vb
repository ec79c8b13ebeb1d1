''' <summary>
''' Runs the xunit console runner inside this program, so that the program's main window sees its
''' folder and version (Application.StartupPath, ProductVersion) as when SelmeVo.exe runs there.
''' Run: mono SelmeVo.Tests.exe SelmeVo.Tests.exe -noappdomain -noshadow
''' </summary>
Friend Module TestHost
    Friend Function Main(ByVal args As String()) As Integer
        Dim Runner As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.console.exe"))
        Return CInt(Runner.EntryPoint.Invoke(Nothing, New Object() {args}))
    End Function
End Module
