Imports System.Threading
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("SelmeVo.Tests.ClassOrder", "SelmeVo.Tests")>

''' <summary>The test classes run by name, so each run has the same order (xunit's own is random).</summary>
Public Class ClassOrder
    Implements ITestCollectionOrderer
    Public Function OrderTestCollections(ByVal Collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return Collections.OrderBy(Function(c) c.DisplayName, StringComparer.Ordinal)
    End Function
End Class

''' <summary>
''' Helpers of the tests: a fresh data folder for the program, the main window started as the
''' program starts it, and an answerer for the modal dialogs the program shows.
''' </summary>
Friend Module TestSupport
    ''' <summary>Texts of the modal dialogs shown since the last NewDataFolder.</summary>
    Friend ReadOnly Dialogs As New List(Of String)
    ''' <summary>Answers for the next message boxes (else OK) and texts for the next input boxes.</summary>
    Friend ReadOnly Answers As New Queue(Of DialogResult)
    Friend ReadOnly Inputs As New Queue(Of String)
    ''' <summary>Full paths to type into the next file dialogs (Cancel when empty).</summary>
    Friend ReadOnly Files As New Queue(Of String)
    ''' <summary>What to do, by form name, with such a dialog instead of answering it as below (e.g. click its own OK).</summary>
    Friend ReadOnly Handlers As New Dictionary(Of String, Action(Of Form))
    Private WithEvents Watcher As New System.Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly Beantwortet As New HashSet(Of Form)

    ''' <summary>A new, empty data folder: Data_Path follows XDG_DATA_HOME under Mono.</summary>
    Friend Function NewDataFolder() As String
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "selmevo_test_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Ordner)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Ordner)
        Dialogs.Clear()
        Answers.Clear()
        Inputs.Clear()
        Files.Clear()
        Handlers.Clear()
        Return Path.Combine(Ordner, "SelmeVo")
    End Function

    ''' <summary>Creates and shows the main window as My.Application does.</summary>
    Friend Function StartMain() As SelmeVo.frmDataexport
        Watcher.Start()
        Dim Haupt As SelmeVo.frmDataexport = SelmeVo.My.MyProject.Forms.frmDataexport
        Haupt.Show()
        ' Without a window manager under Xvfb the window is never activated: raise it as one would.
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Haupt, New Object() {EventArgs.Empty})
        Pump()
        Return Haupt
    End Function

    ''' <summary>Clicks the button once after the time given, while a click that waits for the user runs (a read, a measurement).</summary>
    Friend Sub SpäterKlicken(ByVal Knopf As Button, ByVal Millisekunden As Integer)
        Dim Uhr As New System.Windows.Forms.Timer With {.Interval = Millisekunden}
        AddHandler Uhr.Tick, Sub()
                                 Uhr.Dispose()
                                 Knopf.PerformClick()
                             End Sub
        Uhr.Start()
    End Sub

    ''' <summary>Lets the window messages run for a while.</summary>
    Friend Sub Pump(Optional ByVal Millisekunden As Integer = 300)
        Dim Ende As Date = Now.AddMilliseconds(Millisekunden)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While Now < Ende
    End Sub

    ''' <summary>Answers each modal dialog once: input boxes from Inputs, message boxes from Answers (else OK).</summary>
    Private Sub Watcher_Tick(sender As Object, e As EventArgs) Handles Watcher.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal OrElse f.IsDisposed OrElse Not f.Visible OrElse Beantwortet.Contains(f) Then Continue For
            Beantwortet.Add(f)
            If Handlers.ContainsKey(f.Name) Then
                Handlers(f.Name)(f)
                Continue For
            End If
            ' Mono's message box draws its text: it is in the field msgbox_text.
            Dim Meldung As Reflection.FieldInfo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dialogs.Add(f.Text & " | " & If(Meldung Is Nothing, String.Empty, CStr(Meldung.GetValue(f)) & " | ") & String.Join(" | ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
            Dim Dateiname As ComboBox = f.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            If f.GetType.Name = "DialogForm" AndAlso Dateiname IsNot Nothing Then
                ' A file dialog: the next path from Files, or Cancel when there is none.
                If Files.Count = 0 Then
                    f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                Else
                    Dateiname.Text = Files.Dequeue()
                    f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                End If
                Continue For
            End If
            Dim Eingabe() As Control = f.Controls.Find("TextBox1", True)
            If Eingabe.Length > 0 Then
                Eingabe(0).Text = If(Inputs.Count > 0, Inputs.Dequeue(), "Test")
                CType(f.Controls.Find("cmdAusführen", True)(0), Button).PerformClick()
                Continue For
            End If
            Dim Antwort As DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            Dim Knopf As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.DialogResult = Antwort)
            If Knopf IsNot Nothing Then Knopf.PerformClick() Else f.DialogResult = Antwort
        Next
    End Sub
End Module
