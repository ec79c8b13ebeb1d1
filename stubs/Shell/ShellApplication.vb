' Stand-in for the Windows shell's COM object "Shell.Application" (Shell32), which these machines
' don't have. It is compiled into the program (SelmeVo.vbproj links this file), because it has to
' implement the program's own interfaces Shell32ZipOnly.IShellDispatch / IShellFolder
' (clsUpdate.vb), and Mono's CreateObject("Shell.Application") finds it there by its ProgId.
' It does only what clsUpdate.ShellCopy does with the shell, unzipping the update:
'   Shell.NameSpace(folder).CopyHere(Shell.NameSpace(zip file).Items())
' NameSpace gives a folder object for a path; Items of a zip file stands for the zip's entries;
' CopyHere unzips them into the folder with System.IO.Compression (the folder must not hold files
' of the same names yet). The other members of the interfaces are not called and throw
' NotSupportedException. The objects are .NET objects, not COM objects.
Imports System.IO.Compression
Imports System.Runtime.InteropServices

<ProgId("Shell.Application")>
Friend Class ShellApplication
    Implements Shell32ZipOnly.IShellDispatch

    Public Function [NameSpace](ByVal vDir As Object) As Shell32ZipOnly.IShellFolder Implements Shell32ZipOnly.IShellDispatch.NameSpace
        Return New ShellFolder(CStr(vDir))
    End Function

    Public ReadOnly Property Application As Object Implements Shell32ZipOnly.IShellDispatch.Application
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public ReadOnly Property Parent As Object Implements Shell32ZipOnly.IShellDispatch.Parent
        Get
            Throw New NotSupportedException()
        End Get
    End Property
End Class

''' <summary>A folder or a zip file of the shell stand-in; its Items are the folder object itself.</summary>
Friend Class ShellFolder
    Implements Shell32ZipOnly.IShellFolder

    Private ReadOnly Pfad As String

    Friend Sub New(ByVal Pfad As String)
        Me.Pfad = Pfad
    End Sub

    Public Function Items() As Object Implements Shell32ZipOnly.IShellFolder.Items
        Return Me
    End Function

    ''' <summary>Unzips the zip file whose Items are given into this folder.</summary>
    Public Sub CopyHere(<[In]()> ByVal vItem As Object, <[In]()> Optional ByVal vOptions As Object = Nothing) Implements Shell32ZipOnly.IShellFolder.CopyHere
        ZipFile.ExtractToDirectory(DirectCast(vItem, ShellFolder).Pfad, Pfad)
    End Sub

    Public ReadOnly Property Application As Object Implements Shell32ZipOnly.IShellFolder.Application
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public ReadOnly Property Parent As Object Implements Shell32ZipOnly.IShellFolder.Parent
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public ReadOnly Property ParentFolder As Shell32ZipOnly.IShellFolder Implements Shell32ZipOnly.IShellFolder.ParentFolder
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public ReadOnly Property Title As String Implements Shell32ZipOnly.IShellFolder.Title
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Function GetDetailsOf(ByVal vItem As Object, ByVal iColumn As Integer) As String Implements Shell32ZipOnly.IShellFolder.GetDetailsOf
        Throw New NotSupportedException()
    End Function

    Public Sub MoveHere(ByVal vItem As Object, ByVal vOptions As Object) Implements Shell32ZipOnly.IShellFolder.MoveHere
        Throw New NotSupportedException()
    End Sub

    Public Sub NewFolder(ByVal bName As String, ByVal vOptions As Object) Implements Shell32ZipOnly.IShellFolder.NewFolder
        Throw New NotSupportedException()
    End Sub
End Class
