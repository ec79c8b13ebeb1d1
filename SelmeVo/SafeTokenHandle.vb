' Wraps a native token handle so CloseHandle runs once on release; zero and minus one count as
' invalid handles.
Imports Microsoft.Win32.SafeHandles

Friend Class SafeTokenHandle
        Inherits SafeHandleZeroOrMinusOneIsInvalid

        ''' <summary>
        ''' Interop marshaling needs this parameterless constructor to create the wrapper before
        ''' filling in its handle.
        ''' </summary>
        Private Sub New()
            MyBase.New(True)
        End Sub

        Friend Sub New(ByVal handle As IntPtr)
            MyBase.New(True)
            MyBase.SetHandle(handle)
        End Sub

        Protected Overrides Function ReleaseHandle() As Boolean
            Return NativeMethods.CloseHandle(MyBase.handle)
        End Function
    End Class
