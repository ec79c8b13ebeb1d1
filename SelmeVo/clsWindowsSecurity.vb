Imports System.Security.Principal

''' <summary>
''' Tells about the rights of the user and the process that runs the program: membership of the
''' administrators, whether the process runs with administrator rights, and its integrity level.
''' </summary>
Friend Class clsWindowsSecurity
    Implements IMN_Class

    Private MyParent As frmDataexport = Nothing
    Private ReadOnly Identity As WindowsIdentity = WindowsIdentity.GetCurrent()

    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value
        End Set
    End Property

    ''' <summary>The user belongs to the built-in administrators.</summary>
    Friend ReadOnly Property Is_User_In_Admin_Group As Boolean
        Get
            Try
                If Identity.Groups IsNot Nothing Then
                    For Each Gruppe As IdentityReference In Identity.Groups
                        If Gruppe.Value = New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing).Value Then Return True
                    Next
                End If
            Catch ex As NotImplementedException
                ' Mono has no groups of the token; there the role below tells membership of the group root.
            Catch ex As Exception
                WriteError("Property Is_User_In_Admin_Group", ex)
            End Try
            Return Is_Run_As_Admin()
        End Get
    End Property

    ''' <summary>The process holds the administrator role now.</summary>
    Friend Function Is_Run_As_Admin() As Boolean
        Try
            Return New WindowsPrincipal(Identity).IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            WriteError("Function Is_Run_As_Admin", ex)
        End Try
        Return False
    End Function

    Friend ReadOnly Property Is_Process_Elevated As Boolean
        Get
            Return Is_Run_As_Admin()
        End Get
    End Property

    ''' <summary>"High" for a process with administrator rights, otherwise "Medium".</summary>
    Friend ReadOnly Property Get_Process_Integrity_Level As String
        Get
            If Is_Process_Elevated Then Return "High"
            Return "Medium"
        End Get
    End Property

    Friend Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        Identity.Dispose()
        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            MyParent.WriteErrorM(My.Resources.Klasse & Me.GetType().Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub
End Class
