' Connects the statistics form to its export parent form and tears it down again. Setting the
' parent creates a fresh regression calculator bound to the same parent. Method results gather in
' Daten, and during cleanup they are passed to the parent as original data. Cleanup then releases
' the calculation fields, the disposable drawing members and the parent reference.
Imports PF3TesteFramework2DLL.clsTestableChannels
Imports PF3TesteFramework2DLL.clsRegressionCurve
Imports System.Drawing.Font
Imports PF3TesteFramework2DLL.clsPF3device
Imports PF3TesteFramework2DLL.clsGUIClasses

Partial Friend Class frmStatistik
    Inherits System.Windows.Forms.Form
    Implements IMN_Form

    Public WithEvents cmdSpeichern As System.Windows.Forms.Button
    Public WithEvents chkSimulation As System.Windows.Forms.CheckBox

    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            ' Each assignment creates a new calculator that shares this parent, so RegRechner
            ' exists only once the parent has been set.
            RegRechner = New clsRegression
            RegRechner.Set_My_Parent = MyParent
        End Set
    End Property

    Friend WriteOnly Property Save_Method_Result() As String
        Set(ByVal value As String)
            ' Empty results are skipped, and non-empty ones are wrapped in line breaks so that
            ' successive results stay apart in Daten.
            If value.Length > 0 Then
                Daten.Append(vbCrLf & value & vbCrLf)
            End If
        End Set
    End Property

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Not IsDisposed Then
            If Not MyParent Is Nothing Then
                With MyParent
                    .ToolStripStatusLabel4.Text = "0 Byte"
                    If Not Daten Is Nothing Then
                        If Daten.Length > 0 Then
                            ' The save runs before Daten is cleared, and only when text was
                            ' collected.
                            MyParent.SaveOriginal(Daten.ToString, frmDataexport.enumOriginalType.Method)
                        End If
                        Daten = Nothing
                    End If
                End With
            End If
            Y = Nothing
            A = Nothing
            B = Nothing
            C = Nothing
            D = Nothing
            E = Nothing
            F = Nothing
            K = Nothing
            Sx = Nothing
            Sy = Nothing
            Sxy = Nothing
            V = Nothing
            FFaktor = Nothing
            frmDataexport.DisposeObject(RegRechner)
            frmDataexport.DisposeObject(bmp)
            frmDataexport.DisposeObject(btgr)
            frmDataexport.DisposeObject(BStift)
            frmDataexport.DisposeObject(GStift)
            frmDataexport.DisposeObject(SStift)
            frmDataexport.DisposeObject(R1Stift)
            frmDataexport.DisposeObject(R2Stift)
            frmDataexport.DisposeObject(GreyStift)
            ' This is cleared last, so a repeated CleanUp call skips the status reset and the
            ' save.
            MyParent = Nothing
        End If
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        ' Any failure while reporting, such as MyParent being Nothing after CleanUp, is swallowed
        ' so that error handling cannot throw.
        Try
            MyParent.WriteErrorM(My.Resources.Form & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString, e)
        Catch ex As Exception
        End Try
    End Sub

End Class
