' Drives a photometer over a serial port: it finds the port the instrument answers on, reads its
' stored data, and exchanges measurement and method commands with it. FindPhotometer builds
' candidate port names from WMI and, failing that, from SerialPort.GetPortNames, probes them from
' the highest number down, and hands each reply to a per-type parser that fills the parent's
' photometer record and sets Is_Connected. The PF3 and PF12+ command functions send through
' WaitForData, which rebuilds Com1 via MakeNewCom before every command and collects the answer in
' the shared ComEingang buffer until an ETX-terminated reply or a timeout; GetMemAll and
' GetLinusMem run their own read loops. Set_My_Parent must be assigned before any port work, since
' port name, baud rate, wait times, the Break flag and all progress display come from the parent.
Option Explicit On
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading
Imports System.Management

''' <summary>
''' Nearly every member dereferences MyParent, so an instance is usable only after Set_My_Parent has
''' been assigned and until CleanUp clears it.
''' </summary>
Class clsRemoteControl
    Implements IMN_Class
    ''' <summary>
    ''' Parent form supplying Last_Com_Name, Last_Photometer, _Photometer (baud rate, Wartezeit,
    ''' Startzeichen), the Break flag, the log writer and the status strip controls; CleanUp sets it
    ''' to Nothing as its last step.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Consulted only by GetLinusMem to choose which progress bar to animate; Nothing means the
    ''' parent's status strip bar is used.
    ''' </summary>
    Private MyParentForm As cmdNeu = Nothing
    ''' <summary>
    ''' Invariant culture for number formatting and lowercasing, so values sent in commands such as
    ''' SUM always use '.' as decimal separator regardless of the user's locale.
    ''' </summary>
    Private CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Every command frame is STX &amp; body &amp; ETX, and CheckComEingang treats a trailing ETX
    ''' as the end of a device reply.
    ''' </summary>
    Private Const STX As String = Chr(2)
    Private Const ETX As String = Chr(3)
    ''' <summary>
    ''' Latest chunk read from the port; during discovery it accumulates the whole probe reply,
    ''' which the SetPF3, SetPF12P, SetPF12 and SetD500 parsers inspect.
    ''' </summary>
    Private Eingang As String = String.Empty
    ''' <summary>
    ''' Accumulated reply of the current command; the public command functions parse it after
    ''' WaitForData, and GetMemAll and GetLinusMem return it.
    ''' </summary>
    Private ComEingang As String = String.Empty
    ''' <summary>
    ''' Filled by GetFriendlyNames with one row per WMI device, {device name, matched port name or
    ''' "---"}; IsUSBPort searches it, so it reflects only the most recent GetFriendlyNames call.
    ''' </summary>
    Private FriendlyNames()() As String ' Liste der Com-Ports
    ''' <summary>
    ''' Substrings that disqualify a WMI device; GetFriendlyNames loops over this array, so
    ''' Set_Exclusions must have been called before discovery.
    ''' </summary>
    Private Exclusions$() ' Liste der Bezeichnungen, die gar kein Com-Port sind
    ''' <summary>
    ''' MyPF3 and MyPF12P are created by SetPF3 and SetPF12P when a probe identifies that device;
    ''' each setter disposes the other, so at most one of the two holds an object.
    ''' </summary>
    Friend MyPF3 As clsDataPF3 = Nothing
    Friend MyPF12P As clsDataPF12P = Nothing
    ''' <summary>
    ''' Scratch variable for building each entry while GetPF12PMethods fills lstPF12P_Methoden.
    ''' </summary>
    Private Pf12Method As clsPF12PMethod = Nothing
    ''' <summary>
    ''' Holds Com1.BaseStream only around close and reopen steps; ClearCom disposes it and sets it
    ''' to Nothing.
    ''' </summary>
    Friend Com1Stream As IO.Stream = Nothing
    ''' <summary>
    ''' Replaced often by CreateNewSerialPort and MakeNewCom, so no reference to a specific
    ''' SerialPort instance stays valid across calls; _Com1 is the backing field of this WithEvents
    ''' variable and names the same object.
    ''' </summary>
    Friend WithEvents Com1 As IO.Ports.SerialPort
    ''' <summary>
    ''' Cache of PF12+ methods; GetPF12PMethods rebuilds it, SetPF12PMet appends to it, and the
    ''' lookup and free-number checks read only this cache. SetPF12PMet needs it to exist, e.g. via
    ''' GetPF12PMethods or RemoveAllPF12PMethodFromList.
    ''' </summary>
    Private lstPF12P_Methoden As List(Of clsPF12PMethod) = Nothing

    ''' <summary>
    ''' Assigning the parent immediately builds a fresh, unopened SerialPort from the parent's baud
    ''' rate and remembered port name, so the parent must already carry _Photometer and
    ''' Last_Com_Name.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent() As frmDataexport
        Set(ByVal value As frmDataexport)
            MyParent = value
            CreateNewSerialPort()
        End Set
    End Property
    ''' <summary>
    ''' Only changes where GetLinusMem shows its progress; CleanUp resets it to Nothing.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent_Form As cmdNeu
        Set(ByVal value As cmdNeu)
            MyParentForm = value
        End Set
    End Property
    Friend Property Is_Disposed() As Boolean
    Friend Property Status() As Boolean = True
    ''' <summary>
    ''' Must be set before GetFriendlyNames runs, because that function indexes this array for every
    ''' matching device.
    ''' </summary>
    Friend WriteOnly Property Set_Exclusions() As String()
        Set(ByVal value As String())
            Exclusions = value
        End Set
    End Property
    ''' <summary>
    ''' Set True only by the four device parsers after a probe reply is accepted; FindPhotometer
    ''' resets it to False before each search.
    ''' </summary>
    Friend Property Is_Connected() As Boolean = False
    ''' <summary>
    ''' While connected the live port name is returned; otherwise the parent's remembered name,
    ''' which a successful discovery updates.
    ''' </summary>
    Friend ReadOnly Property Port_Name As String
        Get
            If Is_Connected Then
                Return Com1.PortName
            Else
                Return MyParent.Last_Com_Name
            End If
        End Get
    End Property


    ''' <summary>
    ''' Standard dispose pattern: CleanUp runs only when disposing is True, and a second call does
    ''' nothing because Is_Disposed is then set.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Is_Disposed Then
            If disposing Then
                ' not yet managed resources		
                Me.CleanUp()
                Me.Is_Disposed = True
            End If
            'if unmanaged housekeeping is needed, do it here, 
            ' because this part will always run 
        End If
    End Sub
    ''' <summary>
    ''' Entry point for IDisposable; routes to the overload above with disposing = True.
    ''' </summary>
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Releases the port, device objects and method cache and resets all state. Is_Disposed is set
    ''' first so a repeated call returns at once. If the parent's _MakeNewCom flag is set, the
    ''' parent is asked to create a replacement before MyParent is cleared, since after that the
    ''' link is gone.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        If Is_Disposed Then Exit Sub '2.53.39 13.02.15
        Me.Is_Disposed = True '2.53.39 13.02.15
        ' The port is closed and dropped here only when its name is still listed by
        ' GetFriendlyNames; otherwise the block further down closes and disposes it.
        If IsPortAvailable(_Com1.PortName) Then
            If Com1 IsNot Nothing Then
                If _Com1.IsOpen Then _Com1.Close()
                Me.Com1 = Nothing  '2.53.39 13.02.15
            End If
        End If
        ' Device and method objects are released through the parent's shared DisposeObject helper.
        frmDataexport.DisposeObject(Me.Pf12Method)
        frmDataexport.DisposeObject(MyPF12P)
        frmDataexport.DisposeObject(MyPF3)
        If Com1 IsNot Nothing Then
            If _Com1.IsOpen Then
                _Com1.Close()
                Application.DoEvents()
            End If
            _Com1.Dispose()
            Application.DoEvents()
            Me.Com1 = Nothing
        End If
        If lstPF12P_Methoden IsNot Nothing Then
            ' Disposes the cached methods from last to first before the list itself is cleared and
            ' dropped.
            For i As Integer = lstPF12P_Methoden.Count - 1 To 0 Step -1
                frmDataexport.DisposeObject(lstPF12P_Methoden(i))
            Next
            lstPF12P_Methoden.Clear()
            lstPF12P_Methoden = Nothing
        End If
        Me.CI = Nothing
        Me.Eingang = String.Empty
        Me.ComEingang = String.Empty
        Me.Eingang = Nothing
        Me.ComEingang = Nothing
        Me.Status = False
        Me.Is_Connected = False
        Me.Exclusions = Nothing
        Me.FriendlyNames = Nothing
        Me.Exclusions = Nothing
        Me.FriendlyNames = Nothing
        ' Must stay before the parent reference is cleared below, because CreateNewCom is called
        ' on MyParent.
        If MyParent._MakeNewCom Then
            MyParent.CreateNewCom()
        End If
        Application.DoEvents()
        Me.MyParentForm = Nothing   ' we wont create a new cmdNeu here
        Me.MyParent = Nothing
    End Sub
    ''' <summary>
    ''' Builds a message from resource text, the class name and the caller and hands it to the
    ''' parent's error log; any exception here is swallowed, so reporting an error never throws,
    ''' also after CleanUp has cleared MyParent.
    ''' </summary>
    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            Dim Message$ = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(Message, e)
        Catch
        End Try
    End Sub


    Friend Sub New()
        Try
            Me.Is_Disposed = False
        Catch ex As Exception
            Me.WriteError("Sub New", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Applies 8 data bits, no parity, one stop bit, no handshake, ASCII encoding and the parent's
    ''' baud rate. The port name is changed only when the parent remembers a non-empty name that
    ''' differs; a failure, such as renaming an open port, goes to WriteError.
    ''' </summary>
    Friend Sub SetPortSettings()
        Try
            Com1.ReadBufferSize = 8192
            Com1.WriteBufferSize = 512
            Com1.BaudRate = MyParent._Photometer.Baudrate
            Com1.Encoding = System.Text.Encoding.ASCII
            Com1.Parity = Parity.None
            Com1.DataBits = 8
            Com1.StopBits = StopBits.One
            Com1.Handshake = Handshake.None
            If MyParent.Last_Com_Name <> String.Empty AndAlso Com1.PortName <> MyParent.Last_Com_Name Then Com1.PortName = MyParent.Last_Com_Name
        Catch ex As Exception
            Me.WriteError("Sub SetPortSettings", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Tears down Com1 and builds a new one with the parent's settings and remembered name, leaving
    ''' it closed; callers open it themselves. WaitForData calls this before every command,
    ''' GetMemAll before each dump. When no name is known a message is shown and ResetCom runs,
    ''' after which the rebuild still continues.
    ''' </summary>
    Friend Sub MakeNewCom()
        Try
            If MyParent.Last_Com_Name = Nothing Then
                MessageBox.Show(MyParent._lang.GetLangVal(My.Resources.General, "NoPortName"),
                               "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ResetCom()
            End If
            If MyParent.Last_Com_Name = String.Empty Then
                MessageBox.Show(MyParent._lang.GetLangVal(My.Resources.General, "NoPortName"),
                               "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ResetCom()
            End If
            ' Close, dispose and release each sit in their own Try so that a failure in one step
            ' does not stop the old port from being replaced.
            If Com1 IsNot Nothing Then
                Try
                    If _Com1.IsOpen Then _Com1.Close()
                    Application.DoEvents()
                Catch Ex As Exception
                End Try
                Try
                    _Com1.BaseStream.Dispose()
                    _Com1.Dispose()
                    Application.DoEvents()
                Catch Ex As Exception
                End Try
                Try
                    Me.Com1 = Nothing
                    Application.DoEvents()
                Catch Ex As Exception
                End Try
            End If
            ' The new port comes from SetPortSettings, so the parent's current baud rate (e.g.
            ' 115200 set just before by the PF12+ functions) takes effect here.
            Me.Com1 = New IO.Ports.SerialPort()
            SetPortSettings()
            If _Com1.IsOpen Then
                _Com1.Close()
            End If
            _Com1.PortName = MyParent.Last_Com_Name
        Catch ex As Exception
            Me.WriteError("Sub MakeNewCom", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reopens the same port name on a fresh SerialPort object and logs it; does nothing when Com1
    ''' is Nothing.
    ''' </summary>
    Friend Sub ResetCom()
        '11.46.02 Application.DoEvents() sehr häufig im Code!!
        Try
            If Com1 IsNot Nothing Then
                ' The name is saved before ClearCom discards the object, because
                ' CreateNewSerialPort applies the parent's name, which may differ.
                Dim PortName As String = Com1.PortName
                ClearCom(True)
                CreateNewSerialPort()
                If Com1.IsOpen Then
                    Com1Stream = Com1.BaseStream
                    Try
                        Com1Stream.Close()
                    Catch ex As Exception
                    End Try
                    Com1.Close()
                End If
                ' Restores the saved name after CreateNewSerialPort, then opens the port and keeps
                ' its base stream.
                Com1.PortName = PortName
                If Not Com1.IsOpen Then
                    Com1.Open()
                    Com1Stream = Com1.BaseStream
                End If
                MyParent._Writer.Save_Message = "   --- new serial port created " & PortName
            End If
        Catch ex As Exception
            Me.WriteError("Sub ResetCom", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closes the base stream, then the port, disposes it and drops Com1, pausing 50 ms after each
    ''' step. Close and dispose are wrapped separately, so a failure there does not stop Com1 from
    ''' being set to Nothing. WriteInfo only controls the log messages.
    ''' </summary>
    Private Sub ClearCom(WriteInfo As Boolean)
        Try
            Dim PortName As String = Com1.PortName
            If WriteInfo Then MyParent._Writer.Save_Message = "   --- clsRemoteControl ResetCom old name : " & PortName
            Try
                If Com1.IsOpen Then
                    Com1Stream = Com1.BaseStream
                    Try
                        Com1Stream.Close()
                        Thread.Sleep(50)
                    Catch
                    End Try
                    If Com1.IsOpen Then Com1.Close()
                    Thread.Sleep(50)
                End If
                If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & PortName & " closed"
            Catch
            End Try
            Try
                Com1.Dispose()
                Thread.Sleep(50)
                If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & PortName & " disposed"
            Catch
            End Try
            Com1 = Nothing
            If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & PortName & " set to nothing"
            If Com1Stream IsNot Nothing Then
                Com1Stream.Dispose()
                Com1Stream = Nothing
            End If
        Catch ex As Exception
            Me.WriteError("Sub ClearCom, WriteInfo = " & WriteInfo.ToString, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces Com1 with an unopened port whose DTR and RTS start off, then applies
    ''' SetPortSettings; for the Lumi photometer type both lines are switched on.
    ''' </summary>
    Private Sub CreateNewSerialPort()
        Try
            If Com1 IsNot Nothing Then
                ClearCom(False)
            End If
            Com1 = New SerialPort With {.DtrEnable = False, .RtsEnable = False}
            If Com1.IsOpen Then
                Com1Stream = Com1.BaseStream
                Try
                    Com1Stream.Close()
                Catch ex As Exception
                End Try
                Com1.Close()
            End If
            If Com1.IsOpen Then
                Com1.Close()
            End If
            SetPortSettings()
            If MyParent.Last_Photometer = frmDataexport.enumPhotometer.Lumi Then
                Com1.DtrEnable = True
                Com1.RtsEnable = True
            End If
        Catch ex As Exception
            Me.WriteError("Sub CreateNewSerialPort", ex)
        End Try
    End Sub
    ''' <summary>
    ''' True only when Name is among the filtered WMI-derived names of GetFriendlyNames, not merely
    ''' among SerialPort.GetPortNames; an error, including a Nothing list, yields False.
    ''' </summary>
    Private Function IsPortAvailable(Name As String) As Boolean
        Try
            Dim AllPortsList$() = GetFriendlyNames()
            Dim APN$ = String.Empty
            For i As Integer = AllPortsList.GetUpperBound(0) To 0 Step -1
                APN = AllPortsList(i)
                If APN = Name Then Return True
            Next
        Catch ex As Exception
            WriteError("Function IsPortAvailable, Name = " & Name, ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Stores the wanted type in the parent first, because the probe string, the reply length limit
    ''' and the parser all depend on Last_Photometer; returns the matching list index or -1.
    ''' </summary>
    Friend Function FindPhotometer(PhotometerTyp As frmDataexport.enumPhotometer) As Integer ' 22.33.11 App.DoEvents()
        Try
            MyParent.Last_Photometer = PhotometerTyp
            Return FindPhotometer()
        Catch ex As Exception
            WriteError("Function FindPhotometer, PhotometerTyp = " & PhotometerTyp, ex)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Returns the index, within the sorted port-number list of the pass that succeeded, of the
    ''' port where the photometer answered, or -1. The first pass uses GetFriendlyNames; the second,
    ''' using SerialPort.GetPortNames, runs only if the first did not connect.
    ''' </summary>
    Friend Function FindPhotometer() As Integer ' 22.33.11 App.DoEvents()
        Dim Result As Integer = -1
        Try
            Is_Connected = False
            CreateNewSerialPort()
            Dim AllPortsList$() = GetFriendlyNames()
            Dim ComNumbers As New List(Of Integer)
            Dim Ports As New Dictionary(Of Integer, String)
            For j As Integer = 0 To AllPortsList.GetUpperBound(0)
                ' The port number is the number the name ends in: "COM12" gives 12, "/dev/ttyUSB0" 0.
                ' A name without one, or a number that appears twice (Ports.Add), throws. The
                ' Catch then ends the whole search with the current Result.
                Dim Nummer As Integer = CInt(Text.RegularExpressions.Regex.Match(AllPortsList(j), "\d+$").Value)
                ComNumbers.Add(Nummer)
                Ports.Add(Nummer, AllPortsList(j))
            Next
            ' Ascending sort, so probing from the end tests the highest numbers first: "COM3",
            ' "COM12", "COM4" becomes [3, 4, 12], tried as COM12, COM4, COM3.
            ComNumbers.Sort()

            Dim strCOM_List$ = String.Empty
            ' Joins all names with "; " for display; the last one is appended without a separator.
            For i As Integer = 0 To AllPortsList.Length - 2
                strCOM_List &= AllPortsList(i) & "; "
            Next
            If AllPortsList.Length > 0 Then strCOM_List &= AllPortsList(AllPortsList.Length - 1)
            MyParent.COM_List = strCOM_List
            ' Frage: Bei welchem Port meldet sich das Photometer?
            If AllPortsList.Length > 0 Then
                If MyParent._EinstellungenFenster IsNot Nothing Then
                    MyParent._EinstellungenFenster.lblCheck1.Text = "Ports aus 'SELECT * FROM Win32_PnPEntity'"
                    MyParent._EinstellungenFenster.lblCheck1.Refresh()
                End If
                Result = RunFindPhotometer(ComNumbers, Ports, "FriendlyNames List")
            End If
            ' Also covers the case of an empty first list, where no probe was made at all.
            If Not Is_Connected Then
                ' Lösung, falls das Photometer nicht in der Liste FriendlyNames versetzt wird,
                ' weil nicht erkannt - zb. wegen Treibersoftware Microsoft 
                Dim SerialPortsList$() = SerialPort.GetPortNames()
                ComNumbers = New List(Of Integer)
                Ports = New Dictionary(Of Integer, String)
                For j As Integer = 0 To SerialPortsList.GetUpperBound(0)
                    Dim Nummer As Integer = CInt(Text.RegularExpressions.Regex.Match(SerialPortsList(j), "\d+$").Value)
                    ComNumbers.Add(Nummer)
                    Ports.Add(Nummer, SerialPortsList(j))
                Next
                ComNumbers.Sort()
                If MyParent._EinstellungenFenster IsNot Nothing Then
                    MyParent._EinstellungenFenster.lblCheck1.Text = "Ports aus 'SerialPort.GetPortNames'"
                    MyParent._EinstellungenFenster.lblCheck1.Refresh()
                End If

                ' The second list is appended after "  /  ", so COM_List shows both sources, e.g.
                ' "COM3; COM5  /  COM3; COM5; COM7".
                strCOM_List &= "  /  "
                For i As Integer = 0 To SerialPortsList.Length - 2
                    strCOM_List &= SerialPortsList(i) & "; "
                Next
                ' When GetPortNames returns no names, this index is -1; the resulting exception
                ' ends the search through the Catch with Result still -1.
                strCOM_List &= SerialPortsList(SerialPortsList.Length - 1)
                MyParent.COM_List = strCOM_List

                Result = RunFindPhotometer(ComNumbers, Ports, "SerialPort.GetPortNames")
            End If
            If ComNumbers IsNot Nothing Then
                ComNumbers.Clear()
                ComNumbers = Nothing
            End If
            If Ports IsNot Nothing Then
                Ports.Clear()
                Ports = Nothing
            End If
        Catch ex As Exception
            WriteError("Function FindPhotometer", ex)
        End Try
        ' Runs after both success and exception, so the progress bar is hidden and the wait cursor
        ' cleared in every case.
        MyParent.ToolStripProgressBar1.Visible = False
        Application.UseWaitCursor = False
        Return Result
    End Function
    ''' <summary>
    ''' Accepts a name only if its last character has code 48 to 57, an ASCII digit: "COM7" passes,
    ''' "COM7:" does not. An empty name makes Substring throw, which is logged and gives False.
    ''' </summary>
    Private Function CheckPortName(Name As String) As Boolean
        Try
            Dim value As Integer = Asc(Name.Substring(Name.Length - 1, 1))
            If value > 57 OrElse value < 48 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            WriteError("Function CheckPortName, Name = " & Name, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Probes the ports from the end of lstComNummern: open, send the type's wake-up string,
    ''' collect up to 2 s of reply, let AnalyzeFindPhotometer judge it. The first port where
    ''' Is_Connected becomes True ends the loop, its name is remembered and the polling wait is
    ''' chosen by USB status. Returns that list index j, or -1.
    ''' </summary>
    Private Function RunFindPhotometer(ByRef lstComNummern As List(Of Integer), ByRef dicPorts As Dictionary(Of Integer, String), Info$) As Integer
        Dim Result As Integer = -1
        Try
            ' Receives the start tick of each port's read window.
            Dim timeout% = 0 ' 20.08.13
            Dim intcounter% = 1
            MyParent.ToolStripProgressBar1.Minimum = 0
            MyParent.ToolStripProgressBar1.Maximum = lstComNummern.Count
            MyParent.ToolStripProgressBar1.Visible = True
            MyParent.StatusStrip1.Refresh()
            MyParent._EinstellungenFenster.ProgressBar1.Minimum = 0
            MyParent._EinstellungenFenster.ProgressBar1.Value = 0
            MyParent._EinstellungenFenster.ProgressBar1.Maximum = lstComNummern.Count
            MyParent._EinstellungenFenster.ProgressBar1.Visible = True
            MyParent._EinstellungenFenster.ProgressBar1.Refresh()
            ' Half-second pause before probing starts.
            Sleep(0.5)
            Application.UseWaitCursor = True
            ' 1.00.46 01.07.11 - umgekehrte Suche wegen USB-Adapter
            For j As Integer = lstComNummern.Count - 1 To 0 Step -1
                MyParent._EinstellungenFenster.ProgressBar1.Value = intcounter
                MyParent._EinstellungenFenster.ProgressBar1.Refresh()

                '20.45.26
                MyParent.ToolStripProgressBar1.Value = intcounter

                MyParent._EinstellungenFenster.lblCheck2.Text = "prüfe " & dicPorts(lstComNummern(j))
                MyParent._EinstellungenFenster.lblCheck2.Refresh()
                ' Names without a trailing digit are skipped, but the progress counter still
                ' advances for them.
                If CheckPortName(dicPorts(lstComNummern(j))) Then
                    If _Com1.IsOpen Then _Com1.Close()
                    _Com1.PortName = dicPorts(lstComNummern(j))
                    MyParent.ToolStripStatusLabel5.Text = dicPorts(lstComNummern(j))
                    Try
                        ' The baud rate is re-read from the parent before each open, so every
                        ' probe uses the current setting.
                        If _Com1.BaudRate <> MyParent._Photometer.Baudrate Then _Com1.BaudRate = MyParent._Photometer.Baudrate
                        _Com1.Open()
                        ' Drops bytes left from earlier traffic so Eingang holds only this probe's
                        ' reply.
                        _Com1.DiscardInBuffer() ' 09.11.14
                        Eingang = String.Empty
                        ' Startzeichen schreiben, Befehl senden und die Eingangsdaten auf dem COM-Port abrufen...
                        ' Die Pferd- und Rinder-Photometer senden die Messdaten automatisch, man muss nicht erst abfragen
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3 Then _Com1.Write("" & _
                            Chr(7) & _
                            "") : Sleep(0.08)
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P Then _Com1.Write("" & _
                            Chr(7) & _
                            "") : Sleep(0.08)
                        ' PF3 and PF12+ are woken by a single control character with an 80 ms
                        ' pause; D500 and PF12 get "i", the PF12 with a 200 ms pause.
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.D500 Then _Com1.Write("i") : Sleep(0.08)
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12 Then _Com1.Write("i") : Sleep(0.2)

                        timeout = Environment.TickCount
                        ' The reply counts as complete once longer than 9 characters (PF12, D500)
                        ' or 69 (PF3, PF12+); otherwise the loop stops after 2000 ms. A
                        ' 12-character PF12 reply ends at once, a 50-character PF3 reply waits the
                        ' full 2 s.
                        Dim Ende% = 9
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3 Then Ende = 69
                        If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P Then Ende = 69
                        Dim Abbruch As Boolean
                        ' Polls without pausing until the length limit or the time limit is
                        ' reached.
                        Do
                            If _Com1.IsOpen Then
                                Eingang &= If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                            End If
                            Abbruch = Environment.TickCount > timeout + 2000 OrElse Eingang.Length > Ende
                        Loop Until Abbruch
                        ' A whitespace-only reply is not parsed and the port counts as not found.
                        If Eingang.Trim.Length > 0 Then
                            Result = AnalyzeFindPhotometer(j)
                        End If
                        ' USB ports get a polling wait of 0.03 s, others 1 s; GetMemAll and
                        ' WaitForData sleep this Wartezeit between reads.
                        If Is_Connected Then
                            If IsUSBPort(dicPorts(lstComNummern(j))) Then
                                MyParent._Photometer.Wartezeit = 0.03
                                MyParent._Photometer.IstUSB = True
                            Else
                                MyParent._Photometer.Wartezeit = 1
                                MyParent._Photometer.IstUSB = False
                            End If
                            MyParent.Last_Com_Name = dicPorts(lstComNummern(j))
                            Exit For
                        Else
                            ' Non-matching ports are closed so the next probe starts on a closed
                            ' port.
                            _Com1.Close()
                        End If
                    Catch ex As Exception '1.29.25
                        ' An error on one port is logged and the search moves on to the next one.
                        WriteError("Sub RunFindPhotometer (" & Info & ")", ex)
                    End Try
                End If
                intcounter += 1
            Next
        Catch e As Exception
            WriteError("Function RunFindPhotometer II, (" & Info & ")", e)
        End Try
        MyParent._EinstellungenFenster.ProgressBar1.Visible = False
        MyParent.ToolStripProgressBar1.Visible = False
        Return Result
    End Function
    ''' <summary>
    ''' Same effect as DisposePF12P plus DisposePF3; called after a PF12 or D500 match, which use
    ''' neither object.
    ''' </summary>
    Private Sub DelDevice()
        If MyPF12P IsNot Nothing Then
            If Not MyPF12P.Is_Disposed Then MyPF12P.Dispose()
            MyPF12P = Nothing
        End If
        If MyPF3 IsNot Nothing Then
            If Not MyPF3.Is_Disposed Then MyPF3.Dispose()
            MyPF3 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Dispatches by Last_Photometer. PF12 and D500 parse the raw Eingang. PF3 and PF12+ replies
    ''' are used only if a ';' appears after the first position: control characters 1 and 2 are
    ''' removed, character 23 becomes a separator, one trailing ';' is dropped and the rest is
    ''' split. Returns the list index on success, otherwise -1.
    ''' </summary>
    Private Function AnalyzeFindPhotometer(ListIndex As Integer) As Integer
        Try
            If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12 Then Return SetPF12(ListIndex)
            If MyParent.Last_Photometer = frmDataexport.enumPhotometer.D500 Then Return SetD500(ListIndex)
            Dim Felder$() = Nothing
            If (MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P OrElse _
                MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3) AndAlso Eingang.IndexOf(";", StringComparison.CurrentCulture) > 0 Then
                Eingang = Eingang.Replace(Chr(1), String.Empty)
                Eingang = Eingang.Replace(Chr(2), String.Empty)
                Eingang = Eingang.Replace(Chr(23), ";")
                If Eingang.Substring(Eingang.Length - 1, 1) = ";" Then Eingang = Eingang.Substring(0, Eingang.Length - 1)
                Felder = Eingang.Split(New Char() {";"c})
            End If
            ' No ';' in a PF3 or PF12+ reply, or an unhandled type, leaves Felder empty and yields
            ' -1.
            If Felder Is Nothing Then
                Return -1
            Else
                If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P Then Return SetPF12P(Felder, ListIndex)
                If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3 Then Return SetPF3(Felder, ListIndex)
            End If
            ' Wurde ein Photometer erkannt, Form übernimmt dann die Initialisierung
            If Is_Connected Then
                DisposePF12P()
                DisposePF3()
                MyParent.Last_Com_Name = _Com1.PortName
                MyParent.ToolStripStatusLabel1.Text = MyParent._Photometer.Text
                MyParent.ToolStripStatusLabel5.Text = _Com1.PortName '9.21.04
                MyParent._Writer.Save_Message = "   - connected to " & MyParent._Photometer.Seriennummer & " via " & _Com1.PortName
                System.Media.SystemSounds.Asterisk.Play()
                Return ListIndex
            End If
            System.Media.SystemSounds.Exclamation.Play()
        Catch ex As Exception
            Me.WriteError("Sub AnalyzeFindPhotometer", ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Accepts the reply when field 0 is "PF3" or contains the second marker checked here. Used
    ''' fields: 1 to 3 version, 6 serial digits, 10 block letter code, 11 block serial, 14 to 16
    ''' filter wavelengths. Returns ListIndex on acceptance, otherwise -1.
    ''' </summary>
    Private Function SetPF3(ByRef Felder$(), ListIndex As Integer) As Integer
        Dim value As Integer = -99
        Dim SW$ = String.Empty
        If Felder(0).Trim = "PF3" OrElse Felder(0).IndexOf("AMOLA", StringComparison.CurrentCulture) > -1 Then
            ' Any PF12+ object is disposed first, so only one device object exists.
            DisposePF12P()
            MyPF3 = New clsDataPF3
            ' DeviceIndex kommt von Form1 false für PF3; anhand der Blocknummer wird das 12+ erkannt
            With MyPF3
                .CanMeasure = False
                ' Block letter from field 10: value 2 gives Chr(66) = "B", so with field 6 = "57"
                ' the serial becomes "NPF3B0057". Without field 10 no letter is added.
                If Felder.GetUpperBound(0) > 9 Then
                    value = CInt(Val(Felder(10)))
                    .SerialNumber = "NPF3" + Chr(64 + value)
                End If
                If Felder.GetUpperBound(0) > 10 Then .BlockSN = CInt(Val(Felder(11)))
                If Felder.GetUpperBound(0) > 14 Then
                    .WL1 = CInt(Val(Felder(14))) 'Filter1
                    .WL2 = CInt(Val(Felder(15))) ' Filter2
                    .WL3 = CInt(Val(Felder(16))) ' Filter3
                End If
                .SoftwarVersion = "V " & Felder(1) & "." & Felder(2) & "." & Felder(3) 'SW Version
                MyParent._Photometer.SoftwareVersion = .SoftwarVersion
                .SerialNumber &= GetSN(Felder(6))
                MyParent._Photometer.Seriennummer = .SerialNumber
                MyParent.ToolStripStatusLabel8.Text = .SerialNumber
                MyParent.ToolStripStatusLabel8.Visible = True '21.00.17
                ' Version digits are concatenated and read as a number: "2", "0", "1" give "V
                ' 2.0.1" and 201, which reaches 200 and enables measuring and marks PF3 as
                ' present.
                SW = Felder(1) & Felder(2) & Felder(3)
                If CInt(Val(SW)) >= 200 Then
                    .CanMeasure = True
                    MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF3
                Else
                    .CanMeasure = False
                End If
                MyParent._Writer.Save_Message = "   - PF3 connected to " & _Com1.PortName
                Me.Is_Connected = True
            End With
            Return ListIndex
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Accepts the reply when field 0 is "PF12+". Serial is "NPF12P" plus field 9 padded by GetSN;
    ''' version from fields 1 to 3, where e.g. "0", "9", "8" give 98, the threshold that enables
    ''' measuring. Field 6 is the filter set: -1 means no special filter, any other value is kept as
    ''' its wavelength for Get_Wavelength.
    ''' </summary>
    Private Function SetPF12P(ByRef Felder$(), ListIndex As Integer) As Integer
        Dim value As Integer = -99
        Dim SW$ = String.Empty
        If Felder(0).Trim = "PF12+" Then
            DisposePF3()
            MyPF12P = New clsDataPF12P
            With MyPF12P
                ' DeviceIndex kommt von Form1; blockSN erst für Methoden abfragen
                .CanMeasure = False
                .SerialNumber = "NPF12P"
                .SoftwarVersion = "V " & Felder(1) & "." & Felder(2) & "." & Felder(3) 'SW Version
                MyParent._Photometer.SoftwareVersion = .SoftwarVersion
                .SerialNumber &= GetSN(Felder(9))
                MyParent._Photometer.Seriennummer = .SerialNumber
                MyParent.ToolStripStatusLabel8.Text = .SerialNumber
                MyParent.ToolStripStatusLabel8.Visible = True '21.00.18
                SW = Felder(1) & Felder(2) & Felder(3)
                If CInt(Val(SW)) >= 98 Then
                    .CanMeasure = True
                    MyParent.Present_Photometer = frmDataexport.enumPhotometer.PF12P
                Else
                    .CanMeasure = False
                End If
                value = CInt(Val(Felder(6))) ' filterset
                If value = -1 Then
                    .HasSpecialFilter = False
                    .SpecialFilterWL = -99
                Else
                    .HasSpecialFilter = True
                    .SpecialFilterWL = value
                End If
                ' After 60 ms pending output is discarded, break is cleared and the port closed;
                ' unlike the other parsers the port is left closed, and later commands reopen it
                ' through WaitForData.
                Sleep(0.06)
                _Com1.DiscardOutBuffer()
                _Com1.BreakState = False
                If _Com1.IsOpen Then
                    _Com1.Close()
                    Application.DoEvents()
                End If
                MyParent._Writer.Save_Message = "   - PF12+ connected to " & _Com1.PortName
                Me.Is_Connected = True
            End With
            Return ListIndex
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Rejects replies that contain, case-insensitively, the markers of the other device types. The
    ''' first five characters are the serial; one starting with "5" is left to SetD500 and rejected
    ''' here. The version is everything from character 6: "12345 V1.2" gives serial "12345" and
    ''' version "V1.2". A reply shorter than five characters throws, which AnalyzeFindPhotometer
    ''' turns into -1.
    ''' </summary>
    Private Function SetPF12(Listindex As Integer) As Integer
        If Eingang.ToLower(CI).IndexOf("npf12+", StringComparison.CurrentCulture) > -1 Then Return -1
        If Eingang.ToLower(CI).IndexOf("npf3", StringComparison.CurrentCulture) > -1 Then Return -1
        If Eingang.ToLower(CI).IndexOf("amola", StringComparison.CurrentCulture) > -1 Then Return -1
        MyParent._Photometer.Seriennummer = Eingang.Substring(0, 5)
        If MyParent._Photometer.Seriennummer.Substring(0, 1) = "5" Then Return -1
        DisposePF12P()
        DisposePF3()
        MyParent._Photometer.Version = Eingang.Substring(6)
        MyParent.Last_Com_Name = _Com1.PortName
        MyParent.ToolStripStatusLabel1.Text = MyParent._Photometer.Text
        MyParent.ToolStripStatusLabel5.Text = _Com1.PortName
        Me.Is_Connected = True
        MyParent._Writer.Save_Message = "   - PF12  connected to " & _Com1.PortName
        DelDevice()
        Return Listindex
    End Function
    ''' <summary>
    ''' Mirror of SetPF12 that requires the serial to start with "5". The "npf12" check also catches
    ''' "npf12+" replies. The placeholder serial "50xxx" is stored as "50000".
    ''' </summary>
    Private Function SetD500(ListIndex As Integer) As Integer
        If Eingang.ToLower(CI).IndexOf("npf12", StringComparison.CurrentCulture) > -1 Then Return -1
        If Eingang.ToLower(CI).IndexOf("npf3", StringComparison.CurrentCulture) > -1 Then Return -1
        If Eingang.ToLower(CI).IndexOf("amola", StringComparison.CurrentCulture) > -1 Then Return -1
        MyParent._Photometer.Seriennummer = Eingang.Substring(0, 5)
        If MyParent._Photometer.Seriennummer.Substring(0, 1) <> "5" Then Return -1
        DisposePF12P()
        DisposePF3()
        If MyParent._Photometer.Seriennummer = "50xxx" Then MyParent._Photometer.Seriennummer = "50000"
        MyParent._Photometer.Version = Eingang.Substring(6)
        MyParent.Last_Com_Name = _Com1.PortName
        MyParent.ToolStripStatusLabel1.Text = MyParent._Photometer.Text
        MyParent.ToolStripStatusLabel5.Text = _Com1.PortName
        Me.Is_Connected = True
        MyParent._Writer.Save_Message = "   - 500D connected to " & _Com1.PortName
        DelDevice()
        Return ListIndex
    End Function
    ''' <summary>
    ''' Left-pads to four characters by the trimmed length: "7" becomes "0007", "123" becomes
    ''' "0123". Empty values and those of four or more characters are returned unchanged.
    ''' </summary>
    Private Function GetSN(ByVal SN As String) As String
        Try
            Select Case SN.Trim.Length
                Case 1
                    Return "000" & SN
                Case 2
                    Return "00" & SN
                Case 3
                    Return "0" & SN
                Case Else
            End Select
        Catch ex As Exception
            WriteError("Function GetSN", ex)
        End Try
        Return SN
    End Function
    ''' <summary>
    ''' Disposes the PF3 object unless it already disposed itself, then drops the reference.
    ''' </summary>
    Private Sub DisposePF3()
        If MyPF3 IsNot Nothing Then
            If Not MyPF3.Is_Disposed Then MyPF3.Dispose()
            MyPF3 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Same as DisposePF3 for the PF12+ object.
    ''' </summary>
    Private Sub DisposePF12P()
        If MyPF12P IsNot Nothing Then
            If Not MyPF12P.Is_Disposed Then MyPF12P.Dispose()
            MyPF12P = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Reads the device's memory dump. PF12+ is forced to 115200 baud before the port is rebuilt,
    ''' opened and its buffers cleared; then the start string goes out and replies are polled in
    ''' Wartezeit steps, with longer waits whenever a read comes back empty. Returns the cleaned
    ''' text, or "ERROR" with Status False when nothing arrived or an exception occurred.
    ''' </summary>
    Friend Function GetMemAll() As String
        Try
            MyParent.Break = False
            '20.08.13
            MyParent.ToolStripProgressBar1.Minimum = 0
            MyParent.ToolStripProgressBar1.Maximum = 5000
            MyParent.ToolStripProgressBar1.Value = 0
            If MyParent.Show_Progressbar Then MyParent.ToolStripProgressBar1.Visible = True Else MyParent.ToolStripProgressBar1.Visible = False
            If MyParent._Photometer.PhotometerType = frmDataexport.enumPhotometer.PF12P Then MyParent._Photometer.Baudrate = 115200
            MakeNewCom()
            ComEingang = String.Empty
            _Com1.Encoding = System.Text.Encoding.ASCII
            ' NUL bytes are dropped from the text below: Mono's SerialPort does not implement DiscardNull.
            If Not _Com1.IsOpen Then
                _Com1.Open()
                _Com1.DiscardInBuffer()
                _Com1.DiscardOutBuffer()
            End If
            Application.DoEvents()
            Dim Startzeichen As String = MyParent._Photometer.Startzeichen
            _Com1.Write(Startzeichen)
            Sleep(0.3)
            ' A non-empty value so the loop body, which tests Eingang at its top, runs at least
            ' once.
            Eingang = "Q"
            Dim AppDevnt% = 0
            ' The loop stops when the last read of a pass returned nothing, when the user sets
            ' Break, or for PF3 and PF12+ once both STX and ETX have arrived.
            Do Until Eingang = String.Empty
                Eingang = String.Empty
                Sleep(MyParent._Photometer.Wartezeit)
                If _Com1.IsOpen Then
                    Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                ComEingang &= Eingang
                MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                MyParent.StatusStrip1.Refresh()
                Eingang = String.Empty
                Sleep(MyParent._Photometer.Wartezeit)
                If _Com1.IsOpen Then
                    Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                ComEingang &= Eingang
                MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                MyParent.StatusStrip1.Refresh()
                ' An empty read earns a longer wait of Wartezeit plus 2 s, e.g. 2.03 s on USB and
                ' 3 s otherwise, before reading again.
                If Eingang = String.Empty Then
                    Sleep(MyParent._Photometer.Wartezeit + 2)
                    If _Com1.IsOpen Then
                        Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                    End If
                    ComEingang &= Eingang
                    MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                    MyParent.StatusStrip1.Refresh()
                End If
                If MyParent.Break Then Exit Do
                AppDevnt += 1
                ' Lets the UI process events once every eleven passes.
                If AppDevnt > 10 Then
                    AppDevnt = 0
                    Application.DoEvents()
                End If
                ' If the data so far does not end with a line feed, one more immediate read is
                ' made before the longer waits.
                If Eingang = String.Empty Then
                    If ComEingang.Length > 0 Then
                        If ComEingang.Substring(ComEingang.Length - 1, 1) <> vbLf Then
                            If _Com1.IsOpen Then Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                            ComEingang &= Eingang
                        End If
                    Else
                        If _Com1.IsOpen Then Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                        ComEingang &= Eingang
                    End If
                End If
                If Eingang = String.Empty Then
                    Sleep(MyParent._Photometer.Wartezeit + 2)
                    If _Com1.IsOpen Then
                        Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                    End If
                    ComEingang &= Eingang
                    MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                    MyParent.StatusStrip1.Refresh()
                End If
                If (MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12P OrElse _
                    MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF3) AndAlso _
                    (ComEingang.IndexOf(Chr(2)) > -1 AndAlso ComEingang.IndexOf((Chr(3))) > -1) Then
                    Exit Do
                End If

                ' Last half-second chance; if this read is also empty, the loop condition ends the
                ' dump.
                If Eingang = String.Empty Then
                    Sleep(0.5)
                    If _Com1.IsOpen Then
                        Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                    End If
                    ComEingang &= Eingang
                End If
            Loop
            ' After a PF12 dump the character "F" is sent, followed by a 110 ms pause.
            If MyParent.Last_Photometer = frmDataexport.enumPhotometer.PF12 Then
                _Com1.Write("F")
                Sleep(0.11)
            End If
            ' "ERROR" is the failure text callers receive instead of data.
            If ComEingang = String.Empty Then
                ComEingang = "ERROR"
                Status = False
            Else
                ' NUL characters are removed before CorrectCharacters fixes the remaining
                ' characters.
                ComEingang = CorrectCharacters(ComEingang.Replace(Chr(0), String.Empty))
            End If
        Catch ex As Exception
            WriteError("Function GetMemAll", ex)
            Status = False
            ComEingang = "ERROR"
        End Try
        MyParent.ToolStripProgressBar1.Visible = False
        Return ComEingang
    End Function
    ''' <summary>
    ''' Collects whatever arrives on the already configured Com1, without rebuilding it, until the
    ''' user sets Break; each pass waits 0.5 s and advances a cycling progress bar. Returns the
    ''' collected text, or "ERROR" with Status False on an exception.
    ''' </summary>
    Friend Function GetLinusMem() As String
        Try
            ComEingang = String.Empty
            MyParent.Break = False
            If Not _Com1.IsOpen Then _Com1.Open()
            Dim d As Integer = 0
            Do
                ' Only what is already there is read: under Mono ReadExisting without data waits for
                ' the next character, and the loop could no longer see Break.
                If _Com1.IsOpen Then
                    ComEingang &= If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                MyParent.StatusStrip1.Refresh()
                Sleep(0.5)
                d += 1
                ' Progress wraps back to its minimum once the maximum is reached, so it cycles for
                ' as long as data is awaited.
                If MyParentForm Is Nothing Then
                    If MyParent.ToolStripProgressBar1.Value < MyParent.ToolStripProgressBar1.Maximum Then
                        MyParent.ToolStripProgressBar1.Value += 1
                    Else
                        MyParent.ToolStripProgressBar1.Value = MyParent.ToolStripProgressBar1.Minimum
                    End If
                    MyParent.ToolStrip1.Refresh()
                Else
                    If MyParentForm.Progress1.Value < MyParentForm.Progress1.Maximum Then
                        MyParentForm.Progress1.Value += 1
                    Else
                        MyParentForm.Progress1.Value = MyParentForm.Progress1.Minimum
                    End If
                    MyParentForm.Progress1.Refresh()
                End If
                ' Events are processed every fifth pass, about every 2.5 s, which is when a Break
                ' set through the UI becomes visible to the loop.
                If d = 5 Then
                    Application.DoEvents()
                    d = 0
                End If
                If MyParent.Break Then Exit Do
            Loop
        Catch ex As Exception
            WriteError("Function GetLinusMem", ex)
            Status = False
            ComEingang = "ERROR"
        End Try
        Return ComEingang
    End Function
    ''' <summary>
    ''' Fills a new PF3 method with defaults; -99 marks fields the device has not supplied yet
    ''' (block type, LED, number, reaction time, digits). GetPF3MethodByNumber calls this first and
    ''' then overwrites from the device reply.
    ''' </summary>
    Friend Sub InitializePF3Method(ByRef Methode As clsPF3Method, UnitIndex As Integer)
        Try
            With Methode
                .BlockType = -99
                .ChangeInDevice = Pf3Objects.eTestChangeTypes.Add
                .E0 = 0
                .FollowingTestNumber = 1 ' Separatlauf
                .IsActive = True
                .IsInDevice = False
                .IsLocale = False
                .LED = -99
                .WL = String.Empty
                .Major = 1
                .MaxVal = 100
                .MinVal = 0
                .NeedZero = True
                .NoCalcSwitch = True
                .NoOneTimeZero = True
                .Number = -99
                .OffsetIndex = 0
                .Reaktionszeit = -99
                .Revision = 1
                .ShowInMenu = True
                .Stellen = -99
                .TestName = New SerializableDictionary(Of Integer, String)
                .UnitIndex = UnitIndex
                .Use2080 = False
                .X0 = 0
                .X1 = 0
                .X2 = 0
                .X3 = 0
                .X4 = 0
                .Xln = 0
                .Created = Format(DateTime.Now, My.Resources.DF)
                .CreatedBy = MyParent._MNUser.User_Name
            End With
        Catch ex As Exception
            WriteError("Sub InitializeMethodParameter", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends MEX and reads three readings from one reply: WL_Index 0, 1, 2 take fields 2, 5, 8.
    ''' Replies under 40 characters or with fewer than nine fields, another index, or an error all
    ''' return 0, which cannot be told apart from a measured 0.
    ''' </summary>
    Friend Function MeasurePF3(WL_Index As Integer) As Integer
        Try
            Dim SendString$ = STX & "MEX" & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 40 Then Return 0
            Dim Zeilen$() = ComEingang.Split(New Char() {";"c})
            If Zeilen.GetUpperBound(0) < 8 Then Return 0
            Dim f As Integer = 0
            Select Case WL_Index
                Case 0
                    f = Val(Zeilen(2))
                Case 1
                    f = Val(Zeilen(5))
                Case 2
                    f = Val(Zeilen(8))
            End Select
            Return CInt(f)
        Catch ex As Exception
            WriteError("Function MeasurePF3", ex)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Sends GTN; fields from index 2 on are method entries, each cut at a '^', and only numbers
    ''' from 2000 to 2999 are kept. Fields "GTN", "x", "2001^A", "150", "2500" give {2001, 2500}. A
    ''' first pass counts, a second fills.
    ''' </summary>
    Friend Function GetPF3Methods() As Integer()
        Dim Result() As Integer
        Try
            Dim SendString$ = STX & "GTN" & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 10 Then Return New Integer() {-99}
            Dim Zeilen$() = ComEingang.Split(New Char() {";"c})
            If Zeilen.GetUpperBound(0) < 2 Then Return New Integer() {-99}
            For z As Integer = 2 To Zeilen.GetUpperBound(0)
                Dim i As Integer = Zeilen(z).IndexOf("^", StringComparison.CurrentCulture)
                If i > -1 Then Zeilen(z) = Zeilen(z).Substring(0, i)
            Next
            Dim v As Integer = -1
            For z As Integer = 2 To Zeilen.GetUpperBound(0)
                Dim Should As Integer = CInt(Val(Zeilen(z)))
                If Should > 1999 AndAlso Should < 3000 Then v += 1
            Next
            ' v counted up from -1, so it is the last index: two matches give v = 1 and an array
            ' of two. No match gives a zero-length array, replaced below.
            ReDim Result(v)
            v = 0
            For z As Integer = 2 To Zeilen.GetUpperBound(0)
                Dim Should As Integer = CInt(Val(Zeilen(z)))
                If Should > 1999 AndAlso Should < 3000 Then
                    Result(v) = Should
                    v += 1
                End If
            Next
        Catch ex As Exception
            WriteError("Function MeasurePF3", ex)
            ReDim Result(0)
            Result(0) = -99
        End Try
        ' {-99} is the result both when the device lists no method in range and after an error.
        If Result.Length < 1 Then
            ReDim Result(0)
            Result(0) = -99
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Sends GTD with the method number and parses three ETX-separated records: record 0 holds the
    ''' flags and reaction time, record 1 LED, limits, digits and coefficients, record 2 the test
    ''' name in field 3. Returns True only when a reply was parsed; otherwise myPF3 keeps the
    ''' defaults from InitializePF3Method.
    ''' </summary>
    Friend Function GetPF3MethodByNumber(ByRef myPF3 As clsPF3Method, Methodnumber As Integer) As Boolean
        Try
            InitializePF3Method(myPF3, 0)
            Dim SendString$ = STX & "GTD;" & Methodnumber.ToString(CI).Trim & ETX
            WaitForData(SendString, True)
            If ComEingang.Length > 0 Then
                ' Drops the first and last character of the reply before splitting it at ETX into
                ' records.
                ComEingang = ComEingang.Substring(1, ComEingang.Length - 2)
                Dim Zeilen$() = ComEingang.Split(New Char() {CChar(ETX)})
                Dim Felder$() = Zeilen(0).Split(New Char() {";"c}) ' noch die Überschrift abstrennen
                With myPF3
                    .Number = CInt(Val(Felder(1).Trim))
                    .UnitIndex = CInt(Val(Felder(2).Trim))
                    If CInt(Val(Felder(3).Trim)) = 1 Then .IsActive = True Else .IsActive = False
                    If CInt(Val(Felder(4).Trim)) = 1 Then .IsLocale = True Else .IsLocale = False
                    If CInt(Val(Felder(5).Trim)) = 1 Then .NeedZero = True Else .NeedZero = False
                    .Reaktionszeit = CInt(Val(Felder(6).Trim))
                    If CInt(Val(Felder(7).Trim)) = 1 Then .NoOneTimeZero = True Else .NoOneTimeZero = False
                    If CInt(Val(Felder(8).Trim)) = 1 Then .NoCalcSwitch = True Else .NoCalcSwitch = False
                    .FollowingTestNumber = CInt(Val(Felder(9).Trim))
                    If CInt(Val(Felder(10).Trim)) = 1 Then .ShowInMenu = True Else .ShowInMenu = False
                End With
                Felder = Nothing
                Felder = Zeilen(1).Split(New Char() {";"c})
                With myPF3
                    .LED = CInt(Val(Felder(2).Trim))
                    .MinVal = CSng(Val(Felder(3).Trim))
                    .MaxVal = CSng(Val(Felder(4).Trim))
                    If CInt(Val(Felder(5).Trim)) = 1 Then .Use2080 = True Else .Use2080 = False
                    .Stellen = CInt(Val(Felder(6).Trim))
                    .E0 = CSng(Val(Felder(7).Trim))
                    .X4 = CSng(Val(Felder(8).Trim))
                    .X3 = CSng(Val(Felder(9).Trim))
                    .X2 = CSng(Val(Felder(10).Trim))
                    .X1 = CSng(Val(Felder(11).Trim))
                    .X0 = CSng(Val(Felder(12).Trim))
                    .Xln = CSng(Val(Felder(13).Trim))
                End With
                Felder = Nothing
                Felder = Zeilen(2).Split(New Char() {";"c})
                With myPF3
                    .TestName = New SerializableDictionary(Of Integer, String) From {{0, Felder(3).Trim}}
                    ' The block type is recovered from the fifth character of the connected PF3's
                    ' serial: "NPF3B0057" gives "B", code 66, minus 64 = 2, reversing what SetPF3
                    ' built.
                    Dim BT$ = MyParent._Com1.MyPF3.SerialNumber.Substring(4, 1)
                    Dim bt1% = AscW(BT)
                    bt1 -= 64
                    .BlockType = bt1
                End With
                ComEingang = String.Empty
                Return True
            End If
        Catch ex As Exception
            WriteError("Function GetPF3MethodByNumber, Methodnumber = " & Methodnumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Sends DTN with the method number; success when the first character of field 2 reads as 0,
    ''' e.g. a reply "DTN;2001;0" gives True. Short or malformed replies give False.
    ''' </summary>
    Friend Function DeletePF3Method(MethodNumber As Integer) As Boolean
        Try
            Dim SendString$ = STX & "DTN;" & MethodNumber.ToString(CI).Trim & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 10 Then Return False
            Dim Felder$() = ComEingang.Split(New Char() {";"c})
            If Felder.GetUpperBound(0) < 2 Then Return False
            If Felder(2).Length > 1 Then Felder(2) = Felder(2).Substring(0, 1)
            If CInt(Val(Felder(2))) = 0 Then Return True
        Catch ex As Exception
            WriteError("Function DeletePF3Method, MethodNumber= " & MethodNumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Copies the method into a Pf3Objects.TestData, which produces the command strings; each is
    ''' sent in order through WaitForData. Returns True once all are sent, without checking the
    ''' replies.
    ''' </summary>
    Friend Function SetPF3Met(Method As clsPF3Method) As Boolean
        Try
            ComEingang = String.Empty
            Dim Idata As New Pf3Objects.TestData

            With Idata
                .BlockType = Method.BlockType
                .ChangeInDevice = Method.ChangeInDevice
                .E0 = Method.E0
                .FolowingTestNumber = Method.FollowingTestNumber
                .IsActive = Method.IsActive
                .IsInDevice = Method.IsInDevice
                .IsLocale = Method.IsLocale
                .Led = Method.LED
                .Major = Method.Major
                .MaxVal = Method.MaxVal
                .MinVal = Method.MinVal
                .NeedZero = Method.NeedZero
                .NoCalcSwitch = Method.NoCalcSwitch
                .NoOneTimeZero = Method.NoOneTimeZero
                .Number = Method.Number
                .OffsetIndx = Method.OffsetIndex
                .Reaktionszeit = Method.Reaktionszeit
                .Revision = Method.Revision
                .ShowInMenue = Method.ShowInMenu
                .Stellen = Method.Stellen
                .Testnames = Method.TestName

                .UnitIndx = Method.UnitIndex
                .Use2080 = Method.Use2080
                .X0 = Method.X0
                .X1 = Method.X1
                .X2 = Method.X2
                .X3 = Method.X3
                .X4 = Method.X4
                .Xln = Method.Xln

                Dim SendStrings As List(Of String) = .GetPF3Commands
                For i As Integer = 0 To SendStrings.Count - 1
                    Dim SendString As String = SendStrings(i)
                    ' Shortens number text before sending: "0.00000" becomes "0" and "12.00000"
                    ' becomes "12".
                    SendString = SendString.Replace("0.00000", "0")
                    SendString = SendString.Replace(".00000", String.Empty)
                    WaitForData(SendString, True)
                    Application.DoEvents()
                Next
            End With
            Return True
        Catch ex As Exception
            WriteError("Function SetPF3Met", ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Asks the device each time through GetPF3Methods. Since a failed read returns {-99}, any
    ''' other number then counts as free.
    ''' </summary>
    Friend Function IsPF3MethodNumberFree(MethodNumber As Integer) As Boolean
        Try
            Dim l As Integer() = GetPF3Methods()
            If l.Length > 0 Then
                For i As Integer = 0 To l.GetUpperBound(0)
                    If l(i) = MethodNumber Then Return False
                Next
            End If
            Return True
        Catch ex As Exception
            WriteError("Function IsPF3MethodNumberFree, MethodNumber = " & MethodNumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Defaults for a new PF12+ method: range 0 to 100, two digits, all coefficients zero.
    ''' </summary>
    Friend Sub Initializepf12pMethod(ByRef Methode As clsPF12PMethod, UnitIndex As Integer)
        Try
            With Methode
                .ID = 0
                .Name = String.Empty
                .Nummer = 0
                .Filter = 0
                .WL = String.Empty
                .Form = String.Empty
                .Min = 0
                .Max = 100
                .UnitIndex = UnitIndex
                .Stellen = 2
                .Created = Format(Now, My.Resources.DF)
                .CreatedBy = MyParent._MNUser.User_Name
                .X0 = 0 ' 16.17.50
                .X1 = 0 ' 16.18.05 '2.26.37 nicht auskommentieren, wird bei activDatacontainer nicht geschrieben
                .X2 = 0 ' 16.17.50
                .X3 = 0 ' 16.18.05
                .X4 = 0 ' 16.17.50
                .Xln = 0
            End With
        Catch ex As Exception
            WriteError("Sub InitializeMethodParameter", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The baud rate must be set before WaitForData, because its MakeNewCom applies the parent's
    ''' rate to the rebuilt port. Sends MESS with the filter index, strips the reply's first and
    ''' last character and returns field 2; short or malformed replies give 0.
    ''' </summary>
    Friend Function MeasurePF12P(FilterIndex As Integer) As Integer
        Try
            MyParent._Photometer.Baudrate = 115200
            Dim SendString$ = STX & "MESS;" & FilterIndex.ToString(CI).Trim & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 7 Then Return 0
            ComEingang = ComEingang.Substring(1, ComEingang.Length - 2)
            Dim Felder$() = ComEingang.Split(New Char() {";"c})
            If Felder.GetUpperBound(0) < 2 Then Return 0
            Dim Result As Integer = CInt(Val(Felder(2)))
            Return Result
        Catch ex As Exception
            WriteError("Function MeasurePF3", ex)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Builds one SUM frame: name, device code, filter, limits, coefficients X4 down to X0, Xln,
    ''' unit, form and digits, ending with a newline before ETX. The device code is Nummer * 10 + 1,
    ''' so method 3 is sent as "31". The method is appended to the cache so later checks see it
    ''' without re-reading.
    ''' </summary>
    Friend Function SetPF12PMet(Method As clsPF12PMethod) As Boolean
        Try
            ComEingang = String.Empty
            MyParent._Photometer.Baudrate = 115200
            Dim sb As New Text.StringBuilder(1000)
            With Method
                Dim code$ = (.Nummer * 10 + 1).ToString(CI).Trim ' 16.18.05
                sb.Append(STX)
                sb.Append("SUM;")
                sb.Append(.Name.Trim & ";")
                sb.Append(code.ToString(CI).Trim & ";")
                sb.Append(.Filter.ToString(CI).Trim & ";") ' 16.17.50
                sb.Append(.Min.ToString(CI).Trim & ";")
                sb.Append(.Max.ToString(CI).Trim & ";")
                sb.Append(.X4.ToString(CI).Trim & ";") ' 16.17.50
                sb.Append(.X3.ToString(CI).Trim & ";") ' 16.18.05
                sb.Append(.X2.ToString(CI).Trim & ";") ' 16.17.50
                sb.Append(.X1.ToString(CI).Trim & ";") ' 16.18.05
                sb.Append(.X0.ToString(CI).Trim & ";") ' 16.17.50
                sb.Append(.Xln.ToString(CI).Trim & ";")
                sb.Append(.UnitIndex.ToString(CI).Trim & ";")
                sb.Append(.Form & ";")
                sb.Append(.Stellen.ToString(CI).Trim & vbNewLine)
                sb.Append(ETX)
            End With
            ' True is returned once the frame has been sent; the device's reply is not evaluated.
            WaitForData(sb.ToString, True)
            Application.DoEvents()
            lstPF12P_Methoden.Add(Method)
            Return True
        Catch ex As Exception
            WriteError("Function SetPF3Met", ex)
        End Try
        Return False
    End Function
    Friend Function GetPF12PMethods() As Integer()
        Dim Result As Integer() = Nothing
        Try
            MyParent._Photometer.Baudrate = 115200
            Dim SendString$ = STX & "GUM" & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 10 Then Return New Integer() {-99}
            ' Drops the first character and the last three before splitting into lines.
            ComEingang = ComEingang.Substring(1, ComEingang.Length - 4)
            Dim Felder$() = ComEingang.Split(New Char() {CChar(vbCr)})
            If Felder.GetUpperBound(0) > 0 Then
                ReDim Result(Felder.GetUpperBound(0) - 1)
                Result.Initialize()
                lstPF12P_Methoden = New List(Of clsPF12PMethod)
                For i As Integer = 1 To Felder.GetUpperBound(0)
                    Dim Item$() = Felder(i).Split(New Char() {";"c}) ' noch die Überschrift abstrennen
                    Pf12Method = New clsPF12PMethod
                    With Pf12Method
                        .ID = i - 1
                        .Name = Item(0)
                        ' The device code is decoded as (code - 1) / 10, the inverse of
                        ' SetPF12PMet: "31" gives 30 / 10 = 3.
                        .Nummer = CInt(Val((Item(1))))
                        .Nummer -= 1 ' DB F4 Module contain "OffsetIndex + 1", starting with "1"
                        .Nummer = .Nummer / 10 ' 16.18.05 Teststelle mal 10
                        .Filter = CInt(Val(Item(2))) ' 16.18.05
                        .Form = Item(12)
                        .Min = CSng(Val(Item(3)))
                        .Max = CSng(Val(Item(4)))
                        .UnitIndex = CInt(Val(Item(11)))
                        ' Coefficients come in reverse order: field 5 is X4 down to field 9 as X0,
                        ' matching the order SetPF12PMet sends.
                        .X0 = CSng(Val(Item(9))) ' 16.17.50
                        .X1 = CSng(Val(Item(8))) ' 16.18.05
                        .X2 = CSng(Val(Item(7))) ' 16.17.50
                        .X3 = CSng(Val(Item(6))) ' 16.18.05
                        .X4 = CSng(Val(Item(5))) ' 16.17.50
                        .Xln = CSng(Val(Item(10)))
                        .Stellen = CInt(Val(Item(13)))
                        .Created = Format(DateTime.Now, My.Resources.DF)
                        .CreatedBy = MyParent._MNUser.User_Name
                        Result(i - 1) = .Nummer
                    End With
                    lstPF12P_Methoden.Add(Pf12Method)
                Next
            Else
                ReDim Result(0)
                Result(0) = -99
            End If
        Catch ex As Exception
            WriteError("Function GetPF12PMethods", ex)
            ReDim Result(0)
            Result(0) = -99
        End Try
        If Result.Length < 1 Then
            ReDim Result(0)
            Result(0) = -99
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Looks only in the cache filled by GetPF12PMethods, without device traffic; returns the first
    ''' entry with that number, or False when the cache is empty or has no match.
    ''' </summary>
    Friend Function GetPF12PMethodByNumber(ByRef myPF12P As clsPF12PMethod, Methodnumber As Integer) As Boolean
        Try
            If lstPF12P_Methoden Is Nothing Then Return False
            If lstPF12P_Methoden.Count = 0 Then Return False
            For i As Integer = 0 To lstPF12P_Methoden.Count - 1
                If lstPF12P_Methoden(i).Nummer = Methodnumber Then
                    myPF12P = lstPF12P_Methoden(i)
                    Return True
                End If
            Next
        Catch ex As Exception
            WriteError("Function GetPF12PMethodByNumber, Methodnumber = " & Methodnumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Uses the same code encoding as SUM, so method 3 is deleted as "DUM;31". Success when the
    ''' first character of field 2 reads as 0. The cache is not changed; RemovePF12PMethodFromList
    ''' does that separately.
    ''' </summary>
    Friend Function DeletePF12PMethod(MethodNumber As Integer) As Boolean
        Try
            MyParent._Photometer.Baudrate = 115200
            Dim Code% = MethodNumber * 10 + 1 ' 16.18.05
            Dim SendString$ = STX & "DUM;" & Code.ToString(CI).Trim & ETX
            WaitForData(SendString, True)
            If ComEingang.Trim.Length < 9 Then Return False 'ComEingang = "DUM;002;F1"
            Dim Felder$() = ComEingang.Split(New Char() {";"c})
            If Felder.GetUpperBound(0) < 2 Then Return False
            If Felder(2).Length > 1 Then Felder(2) = Felder(2).Substring(0, 1)
            If CInt(Val(Felder(2))) = 0 Then Return True
        Catch ex As Exception
            WriteError("Function DeletePF12PMethod, MethodNumber= " & MethodNumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Checks the cache only; with no cache or an empty one every number counts as free.
    ''' </summary>
    Friend Function IsPF12PMethodNumberFree(MethodNumber As Integer) As Boolean
        Try
            If lstPF12P_Methoden Is Nothing Then Return True
            If lstPF12P_Methoden.Count = 0 Then Return True
            For i As Integer = 0 To lstPF12P_Methoden.Count - 1
                If lstPF12P_Methoden(i).Nummer = MethodNumber Then Return False
            Next
            Return True
        Catch ex As Exception
            WriteError("Function IsPF12PMethodNumberFree, MethodNumber = " & MethodNumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Removes the first cache entry with that number; True also when no entry matches or no cache
    ''' exists.
    ''' </summary>
    Friend Function RemovePF12PMethodFromList(MethodNumber As Integer) As Boolean
        Try
            If lstPF12P_Methoden Is Nothing Then Return True
            If lstPF12P_Methoden.Count = 0 Then Return True
            For i As Integer = 0 To lstPF12P_Methoden.Count - 1
                If lstPF12P_Methoden(i).Nummer = MethodNumber Then
                    ' The method returns right after Remove, so the loop never continues over the
                    ' shortened list.
                    lstPF12P_Methoden.Remove(lstPF12P_Methoden(i))
                    Return True
                End If
            Next
            Return True
        Catch ex As Exception
            WriteError("Function RemovePF12PMethodFromList, MethodNumber = " & MethodNumber.ToString(CI), ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Creates the cache when missing, which also lets SetPF12PMet append afterwards.
    ''' </summary>
    Friend Function RemoveAllPF12PMethodFromList() As Boolean
        Try
            If lstPF12P_Methoden Is Nothing Then lstPF12P_Methoden = New List(Of clsPF12PMethod)
            lstPF12P_Methoden.Clear()
            Return True
        Catch ex As Exception
            WriteError("Function RemoveAllPF12PMethodFromList", ex)
        End Try
        Return False
    End Function
    
    ''' <summary>
    ''' Maps characters 200 to 203 to the digits "2" to "5" and restores a '?' in front of "l", "g"
    ''' or "mol" to "µ"; Encoding.ASCII decodes bytes above 127 as '?'.
    ''' </summary>
    Private Function CorrectCharacters(ByVal MyEingang As String) As String
        Dim Result$ = String.Empty
        Try
            Result = MyEingang.Replace(Chr(200), "2"c)
            Result = Result.Replace(Chr(201), "3"c)
            Result = Result.Replace(Chr(202), "4"c)
            Result = Result.Replace(Chr(203), "5"c)
            Result = Result.Replace("?l", "µl")
            Result = Result.Replace("?g", "µg")
            Result = Result.Replace("?mol", "µmol")
        Catch ex As Exception
            WriteError("Function CorrectCharacters", ex)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Rebuilds and opens the port with the parent's current settings, optionally clears
    ''' ComEingang, sends the command and then polls twice per pass with Wartezeit pauses until
    ''' CheckComEingang sees a finished reply, Break is set, or 5000 ms have passed. A timeout
    ''' returns silently; callers detect it by their length checks on ComEingang.
    ''' </summary>
    Private Sub WaitForData(PhotometerCommand As String, ResetComEingang As Boolean)
        Try
            If _Com1.IsOpen Then _Com1.Close()
            MakeNewCom()
            If Not _Com1.IsOpen Then _Com1.Open()
            MyParent.Break = False
            If ResetComEingang Then
                ComEingang = String.Empty
            End If
            ' An empty command sends nothing and only waits for data.
            If PhotometerCommand.Length > 0 Then
                Com1.DiscardInBuffer()
                Com1.Write(PhotometerCommand)
                Sleep(0.05)
                If _Com1.IsOpen Then
                    Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                ComEingang &= Eingang
            End If
            System.Windows.Forms.Application.DoEvents()
            Dim i As Integer = Environment.TickCount
            Do Until CheckComEingang() = True
                Sleep(MyParent._Photometer.Wartezeit)
                If _Com1.IsOpen Then
                    Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                ComEingang &= Eingang
                MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                MyParent.StatusStrip1.Refresh()
                System.Windows.Forms.Application.DoEvents()
                Sleep(MyParent._Photometer.Wartezeit)
                If _Com1.IsOpen Then
                    Eingang = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                End If
                ComEingang &= Eingang
                MyParent.ToolStripStatusLabel4.Text = ComEingang.Length.ToString(CI) & " Bytes"
                MyParent.StatusStrip1.Refresh()
                If MyParent.Break Then
                    Exit Do
                End If
                ' The 5000 ms limit counts from the end of sending, so a slow device can make the
                ' caller see a partial reply.
                If Environment.TickCount > i + 5000 Then
                    Return
                End If
            Loop
        Catch ex As Exception
            WriteError("Sub WaitForData", ex)
        End Try
    End Sub
    ''' <summary>
    ''' True when the buffer ends with ETX and either nothing more arrives within 150 ms, or the
    ''' data that does arrive, read again after another 150 ms, also ends with ETX. Multi-record
    ''' replies such as GTD's are thus collected; if the follow-up does not end with ETX,
    ''' WaitForData keeps polling.
    ''' </summary>
    Private Function CheckComEingang() As Boolean
        Try
            If ComEingang.Length = 0 Then Return False
            Dim s$ = ComEingang.Substring(ComEingang.Length - 1, 1)
            If s = ETX Then
                Sleep(0.15)
                Dim n$ = If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                If n.Length > 0 Then
                    Sleep(0.15)
                    n &= If(_Com1.BytesToRead > 0, _Com1.ReadExisting, String.Empty)
                    ComEingang &= n
                    s = n.Substring(n.Length - 1, 1)
                    If s = ETX Then Return True
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            WriteError("Function CheckComEingang", ex)
        End Try
        Return False
    End Function
    
    ''' <summary>
    ''' Clears Break and restores Status before a new transfer; GetMemAll and GetLinusMem set Status
    ''' False on failure.
    ''' </summary>
    Friend Sub Reset()
        MyParent.Break = False
        Me.Status = True
    End Sub
    ''' <summary>
    ''' Takes seconds and rounds to milliseconds, e.g. 0.08 gives 80 ms; it blocks the calling
    ''' thread, here the UI thread.
    ''' </summary>
    Friend Shared Sub Sleep(Sekunden As Double)
        Dim Millisekunden As Integer = CInt(Sekunden * 1000)
        Thread.Sleep(Millisekunden)
    End Sub
    ''' <summary>
    ''' Queries WMI for the PnP devices of the class in the query and matches each device name,
    ''' case-insensitively and by substring, against every name from GetPortNames: "USB Serial Port
    ''' (COM5)" matches "COM5". Matches not excluded by Exclusions become the result, each port
    ''' once. Returns Nothing on error.
    ''' </summary>
    Friend Function GetFriendlyNames() As String()
        Dim Result$() = Nothing
        Try
            Dim dicFriendlyNamesPort As New Dictionary(Of String, String)
            Dim collection As ManagementObjectCollection = Nothing
            Dim ActiveCom$()
            ActiveCom = SerialPort.GetPortNames()
            Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_PnPEntity WHERE ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
                collection = searcher.Get()
                ' One row per device with two columns, the name and the port found for it.
                ReDim FriendlyNames(collection.Count - 1)
                For i As Integer = 0 To collection.Count - 1
                    ReDim FriendlyNames(i)(1)
                Next
                Dim z As Integer = 0
                For Each device As ManagementObject In collection
                    Dim FriendlyName$ = device("Name").ToString
                    FriendlyNames(z)(0) = FriendlyName
                    For Each PortName As String In ActiveCom
                        If FriendlyName.ToLower(CI).IndexOf(PortName.ToLower(CI), StringComparison.CurrentCulture) > -1 Then
                            ' Hier muss jetzt noch abgeglichen werden, ob der gefundene port nicht vielleicht auf einen Eintrag
                            ' der Ausgrenzung passt.
                            Dim aufnehmen As Boolean = True
                            For i As Integer = 0 To Exclusions.GetUpperBound(0) ' 5, bzw. 6 in 650
                                If FriendlyName.IndexOf(Exclusions(i), StringComparison.CurrentCulture) > -1 Then aufnehmen = False
                            Next
                            If aufnehmen Then
                                If Not dicFriendlyNamesPort.ContainsKey(PortName) Then dicFriendlyNamesPort.Add(PortName, FriendlyName)
                            End If
                            ' A device keeps the last port name it matched; "---" is stored only
                            ' while no port has matched yet.
                            FriendlyNames(z)(1) = PortName
                        ElseIf FriendlyNames(z)(1) Is Nothing Then
                            FriendlyNames(z)(1) = "---"
                        End If
                    Next
                    z += 1
                Next
            End Using
            ' With no accepted ports this gives a zero-length array, not Nothing.
            ReDim Result(dicFriendlyNamesPort.Count - 1)
            dicFriendlyNamesPort.Keys.CopyTo(Result, 0)
        Catch ex As Exception
            WriteError("Function GetFriendlyNames", ex)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' True when the device recorded for this port name has "usb" anywhere in its name,
    ''' case-insensitively; relies on FriendlyNames from the latest GetFriendlyNames call, and
    ''' without it the error gives False.
    ''' </summary>
    Friend Function IsUSBPort(Portname As String) As Boolean
        Try
            For i As Integer = 0 To FriendlyNames.GetUpperBound(0)
                If FriendlyNames(i)(1) = Portname Then
                    If LCase(FriendlyNames(i)(0)).IndexOf("usb", StringComparison.CurrentCulture) > -1 Then Return True
                End If
            Next
        Catch ex As Exception
            WriteError("Function IsUSBPort, Portname = " & Portname, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wavelength in nm: for the PF3 that of the LED code 1, 2 or 4 of a method (WL1 to WL3 of the
    ''' block found), for the PF12+ that of its special filter. Without such data the number passed in
    ''' is returned.
    ''' </summary>
    Friend Function Get_Wavelength(Index As Integer, IsPF3 As Boolean) As Integer
        If IsPF3 AndAlso MyPF3 IsNot Nothing Then
            Select Case Index
                Case 1 : Return MyPF3.WL1
                Case 2 : Return MyPF3.WL2
                Case 4 : Return MyPF3.WL3
            End Select
        End If
        ' For the PF12+ the index is not used at all: whenever a special filter exists its
        ' wavelength is returned.
        If Not IsPF3 AndAlso MyPF12P IsNot Nothing AndAlso MyPF12P.HasSpecialFilter Then Return MyPF12P.SpecialFilterWL
        Return Index
    End Function

End Class
