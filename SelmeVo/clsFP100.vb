' Finds and drives a pump controller on a serial port. It scans the available ports, skipping the
' spectrometer's, sends a handshake frame and, on success, reads the pump's timing values and info
' block into properties. Every command goes out through Clear, which collects the reply into
' ComEingang by polling GetComInBuffer/ReadCom until the completion check chosen by ReadMode
' succeeds or MaxZeit passes. Two protocols share the port: STX/ETX framed, semicolon-separated
' commands (mode 0) and carriage-return-terminated text commands (modes 1 and 2). Assigning a
' parameter property sends it at once, and SaveStatus counts the writes. Set_My_Parent must be
' assigned first, because it starts FindPump and every log and error path goes through MyParent.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Threading
Imports System.Globalization

Friend Class clsFP100
    Implements IMN_Class

    ' ReSharper disable once InconsistentNaming
    Private MyParent As frmDataexport = Nothing

    ' used to format numbers to string
    Private ReadOnly CI As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' STX and ETX bracket every mode-0 command and reply; SEP separates the fields inside such a
    ''' frame.
    ''' </summary>
    Private ReadOnly STX As Char = ChrW(2)
    Private ReadOnly ETX As Char = ChrW(3)
    Private ReadOnly SEP As Char = ";"c

    ''' <summary>
    ''' CreateNewSerialPort replaces Com1 with a new port on each FindPump run; Com1Stream only
    ''' holds the port's BaseStream so it can be closed before the port itself.
    ''' </summary>
    Friend WithEvents Com1 As SerialPort = Nothing
    Friend Com1Stream As IO.Stream = Nothing
    ''' <summary>
    ''' Set only in the constructor; FindPump skips this name so the pump search never opens the
    ''' spectrometer's port.
    ''' </summary>
    Private ReadOnly SpectrometerPort As String = String.Empty
    Private Command As String = String.Empty
    ''' <summary>
    ''' Selects the completion check GetComInBuffer loops on: 0 = STX…ETX frame, 1 = a CR after the
    ''' first character, 2 = more than 15 CRs. Each command sets it before calling Clear.
    ''' </summary>
    Private ReadMode As Integer = 0
    ''' <summary>
    ''' Holds the reply to the last Command. Clear empties it, and several failure paths set it to
    ''' "ERROR", so parsers test for both.
    ''' </summary>
    Private ComEingang As String = String.Empty
    Private PumpSpeed As Integer = 0
    Private RinseTime As Integer = 0
    Private RequestInterval As Integer = 0
    Private RequestLimit As Integer = 0
    ''' <summary>
    ''' Environment.TickCount taken when reading starts; IsTimeout compares the current count
    ''' against StartZeit + MaxZeit (milliseconds).
    ''' </summary>
    Private StartZeit As Integer = 0
    Private Const MaxZeit As Integer = 8000
    ''' <summary>
    ''' Counts parameter writes. GetPumpInfo resets it, and so does any assignment to Save_Status.
    ''' </summary>
    Private SaveStatus As Integer = 0
    ''' <summary>
    ''' True while SeperatePumpInfo copies values read from the device, so that the Request_Interval
    ''' setter used there sends nothing back.
    ''' </summary>
    Private IsSytem As Boolean = False


#Region " IMN_Class "

    ' ReSharper disable once InconsistentNaming
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set
            ' Assigning the parent starts the port search right away, and FindPump reads the port
            ' list from MyParent, so the parent must already be usable here.
            MyParent = Value
            FindPump()
        End Set
    End Property

    Friend Property Save_Status() As Boolean
        Get
            ' Exactly four counted writes give True, for example one each of pump time, pump
            ' speed, request interval and request limit; a fifth write makes it False again.
            If SaveStatus = 4 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Both branches reset the counter to zero; the assigned value makes no difference.
            If value Then
                SaveStatus = 0
            Else
                SaveStatus = 0
            End If
        End Set
    End Property

    Friend ReadOnly Property Port_Name() As String
        Get
            ' "---" stands for no pump having answered the handshake.
            If Is_Connected Then
                Return Me.Com1.PortName
            Else
                Return "---"
            End If
        End Get
    End Property

    Friend Property Board_SN() As String = String.Empty

    Friend Property Board_APP() As String = String.Empty

    Friend Property Board_REV() As String = String.Empty

    Friend Property Software_Version() As String = String.Empty

    Friend Property Is_Connected() As Boolean = False

    Friend Property Pump_Run_Time() As String = String.Empty

    Friend Property Device_Run_Time() As String = String.Empty

    Friend Property Pump_Voltage() As Integer = 0

    Friend Property PS_Extern() As Integer = 0

    Friend Property PS_Intern() As Integer = 0

    Friend Property Pump_Time() As Integer = 0

    Friend Property Rinse_Time() As Integer
        Get
            Return RinseTime
        End Get
        Set(ByVal Value As Integer)
            ' Each of these setters stores the value and sends it to the device immediately;
            ' Rinse_Time is sent together with the current Pump_Time.
            RinseTime = Value
            SetPumpTime()
        End Set
    End Property

    Friend Property Pump_Speed() As Integer
        Get
            Return PumpSpeed
        End Get
        Set(ByVal Value As Integer)
            PumpSpeed = Value
            SetPumpSpeed()
        End Set
    End Property

    Friend Property Request_Interval() As Integer
        Get
            Return RequestInterval
        End Get
        Set(ByVal Value As Integer)
            RequestInterval = Value
            SetRequestInterval()
        End Set
    End Property

    Friend Property Request_Limit() As Integer
        Get
            Return RequestLimit
        End Get
        Set(ByVal Value As Integer)
            RequestLimit = Value
            SetRequestLimit()
        End Set
    End Property

    Friend Property Is_Disposed() As Boolean

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                Me.CleanUp()
                Me.Is_Disposed = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Freigabe aller belegten Ressourcen
    ''' </summary>
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Private Sub CleanUp() Implements IMN_ALL.CleanUp
        ' Is_Disposed is set before the port is released so that Clear, GetComInBuffer and
        ' ReadCom, which all check it, stop any read loop re-entered through DoEvents.
        If Me.Is_Disposed Then Exit Sub
        Me.Is_Disposed = True

        If Me.Com1Stream IsNot Nothing Then
            Me.Com1Stream.Close()
            Me.Com1Stream.Dispose()
            Me.Com1Stream = Nothing
        End If
        If Not Me.Com1 Is Nothing Then
            If Me.Com1.IsOpen Then
                Me.Com1.Close()
            End If
            Me.Com1.Dispose()
            Me.Com1 = Nothing
        End If

        MyParent = Nothing
    End Sub

    Private Sub WriteError(ByVal Caller As String, ByRef e As Exception) Implements IMN_ALL.WriteError
        Try
            ' Any failure while reporting, such as MyParent being Nothing before Set_My_Parent or
            ' after CleanUp, is swallowed so that error logging never throws.
            Dim strTxt As String = My.Resources.Klasse & Me.GetType.Name & My.Resources.Komma & Caller & vbNewLine & e.ToString
            MyParent.WriteErrorM(strTxt, e)
        Catch ex As Exception
        End Try
    End Sub

#End Region 'IMN_Class

#Region " New "

    Friend Sub New(ByVal Spectrometer_Port As String)
        MyBase.New()

        ' FindPump() wird -nach dem MyParent gesetzt wurde- "von aussen" aufgerufen

        Try
            ' Only stores the port name; no I/O happens until Set_My_Parent triggers FindPump.
            SpectrometerPort = Spectrometer_Port
        Catch ex As Exception
            WriteError("Sub New", ex)
        End Try
    End Sub

#End Region 'New

#Region " Open Verbindung "

    ''' <summary>
    ''' Erzeugen eines neuen SerialPorts für die Verbindung.
    ''' </summary>
    Private Sub CreateNewSerialPort()
        Try
            Com1 = New SerialPort
            If Com1.IsOpen Then
                Me.Com1Stream = Me.Com1.BaseStream
                Try
                    Me.Com1Stream.Close()
                Catch ex As Exception
                End Try
                Me.Com1.Close()
            End If

            ' Fixed line settings: 19200 baud, 8 data bits, no parity, one stop bit, no handshake.
            ' The port name is left for FindPump to set for each candidate.
            Com1.ReadBufferSize = 2400
            Com1.WriteBufferSize = 512

            Com1.BaudRate = 19200
            ' Code page 1252 maps each byte to one character, so the STX, ETX and CR bytes pass
            ' through Write and ReadExisting unchanged.
            Com1.Encoding = System.Text.Encoding.GetEncoding(1252) ' ASCII 1252 uebergeben =
            ' Codepage 1252 = „Übergeordnete“ ASCII-Erweiterung = IANA ("ISO-8859-1")
            ' mit Unicode codierter Zeichensatz = Standardcodierung = ASCII = Default    
            Com1.Parity = IO.Ports.Parity.None
            Com1.DataBits = 8
            Com1.StopBits = StopBits.One
            Com1.Handshake = Handshake.None

            Me.Is_Connected = False
        Catch ex As Exception
            WriteError("Sub CreateNewSerialPort", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Suchen und Findung der seriellen Verbindung zur Pumpe
    ''' </summary>
    Friend Sub FindPump()
        Try
            ' A port left from an earlier search is closed and disposed before a new one is
            ' created.
            If Com1 IsNot Nothing Then
                ' Freigabe aller Ressourcen.                
                Me.ClearCom(False)
            End If

            Me.CreateNewSerialPort() 'Create new SerialPort for SpectroPhotometer

            ' Ports are tried in list order, and each entry is used directly as PortName. The
            ' first one whose handshake reply matches stays open.
            Dim strArray() As String = MyParent._Com1.GetFriendlyNames()

            Me.Is_Connected = False
            For i As Integer = 0 To strArray.GetUpperBound(0)
                If strArray(i) <> Me.SpectrometerPort Then
                    If Com1.IsOpen Then Com1.Close()
                    Com1.PortName = strArray(i)
                    Me.Is_Connected = Me.ConnectPump()
                    If Me.Is_Connected Then Exit For
                End If
            Next

            ' On success the port stays open and the device values are read; otherwise a port left
            ' open by the last try is closed.
            If Me.Is_Connected Then
                Me.ReadPumpValues()
            ElseIf Com1 IsNot Nothing AndAlso Com1.IsOpen Then
                Com1.Close()
            End If

        Catch ex As Exception
            WriteError("Sub FindPump", ex)
        End Try
    End Sub

#End Region 'Open Verbindung 

#Region " Comport, close "

    ''' <summary>
    ''' Freigabe aller Ressourcen.
    ''' </summary>
    ''' <param name="WriteInfo"></param>
    Private Sub ClearCom(ByVal WriteInfo As Boolean)
        Try
            ' The name is captured before disposal so the log lines can still show it.
            Dim temp_port_name As String = Me.Com1.PortName

            If WriteInfo Then MyParent._Writer.Save_Message = "   --- clsRemoteControl ResetCom old name : " & temp_port_name

            Try
                If Me.Com1.IsOpen Then
                    Me.Com1Stream = Me.Com1.BaseStream
                    Try
                        Me.Com1Stream.Close()
                    Catch ex As Exception
                    End Try
                    Me.Com1.Close()
                End If
                ' DoEvents between the steps lets pending UI messages and port events run while
                ' the port shuts down.
                Application.DoEvents()
                If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & temp_port_name & " closed"
            Catch ex As Exception
            End Try

            Try
                Me.Com1.Dispose()
                Application.DoEvents()
                If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & temp_port_name & " disposed"
            Catch ex As Exception
            End Try
            ' From here Com1 is Nothing, so a new port must be created before any command;
            ' FindPump does this right after calling ClearCom.
            Me.Com1 = Nothing
            Application.DoEvents()
            If WriteInfo Then MyParent._Writer.Save_Message = "   --- serial port " & temp_port_name & " set to nothing"

            If Me.Com1Stream IsNot Nothing Then
                Me.Com1Stream.Dispose()
                Me.Com1Stream = Nothing
            End If
        Catch ex As Exception
            WriteError("Sub ClearCom, WriteInfo = " & WriteInfo.ToString, ex)
        End Try
    End Sub

#End Region ' Comport, close 

#Region " Request to Pump "

    Private Function ConnectPump() As Boolean
        Try
            Me.ReadMode = 0
            ' The handshake sends STX "Y;a" ETX. The device counts as found if the reply contains
            ' STX "y;a" ETX anywhere, which is the command echoed with a lowercase letter.
            Me.Command = Me.STX & "Y" & Me.SEP & "a" & Me.ETX
            Me.Clear()
        Catch ex As Exception
            WriteError("Function ConnectPump", ex)
            Me.ComEingang = "ERROR"
        End Try
        ' An empty reply, meaning nothing arrived before the timeout, becomes "ERROR" so that the
        ' match below fails and the port is rejected.
        If Me.ComEingang = String.Empty Then Me.ComEingang = "ERROR"

        Dim Antwort As String = Me.STX & "y" & ";" & "a" & Me.ETX
        If Me.ComEingang.IndexOf(Antwort, StringComparison.CurrentCulture) > -1 Then Return True
        Return False
    End Function

    Private Sub SetPumpTime()
        Try
            If Me.IsSytem Then Exit Sub
            Me.ReadMode = 0
            ' Values go out padded to three digits, so pump time 5 and rinse time 30 are sent as
            ' STX "H;005;030" ETX. Only an exact echo starting with lowercase "h" counts as
            ' success and increments SaveStatus.
            Me.Command = Me.STX & "H" & Me.SEP & Me.IntToString(Me.Pump_Time) & Me.SEP & Me.IntToString(Me.RinseTime) & Me.ETX
            Me.Clear()
            If Me.ComEingang = Me.STX & "h" & Me.SEP & Me.IntToString(Me.Pump_Time) & Me.SEP & Me.IntToString(Me.RinseTime) & Me.ETX Then
                MyParent._Writer.Save_Message = " --- set FP 100 pump time to " & Me.Pump_Time.ToString(Me.CI) & ", rinse time to " & Me.RinseTime.ToString(Me.CI) & " by user " & MyParent._MNUser.User_Name
                Me.SaveStatus += 1
            Else
                MyParent._Writer.Save_Message = " --- save FP 100 pump time to failed"
            End If
        Catch ex As Exception
            WriteError("Function SetPumpTime", ex)
            Me.ComEingang = "ERROR"
        End Try
        If Me.ComEingang = String.Empty Then Me.ComEingang = "ERROR"
    End Sub

    Private Sub GetPumpTime()
        Try
            Me.ReadMode = 0
            ' Queries with STX "H;a" ETX. IsMode0Complete has already trimmed the reply to one
            ' frame, for example STX "h;010;020" ETX. Substring(3) drops STX, "h" and ";", and the
            ' last character (ETX) is cut, which leaves "010;020", so Pump_Time becomes 10 and
            ' RinseTime 20.
            Me.Command = Me.STX & "H" & Me.SEP & "a" & Me.ETX
            Me.Clear()
            ' Parsing starts only for a non-empty, non-"ERROR" reply that contains STX, ETX and
            ' "h;".
            If Me.ComEingang.Length > 0 AndAlso Me.ComEingang <> "ERROR" Then
                If Me.ComEingang.IndexOf(Me.STX) > -1 Then
                    If Me.ComEingang.IndexOf(Me.ETX) > -1 Then
                        If Me.ComEingang.IndexOf("h" & Me.SEP, StringComparison.CurrentCulture) > -1 Then
                            Me.ComEingang = Me.ComEingang.Substring(3)
                            Me.ComEingang = Me.ComEingang.Substring(0, Me.ComEingang.Length - 1)
                            Dim T() As String = Me.ComEingang.Split(Me.SEP)
                            Me.Pump_Time = CInt(T(0))
                            ' The backing field is written rather than Rinse_Time, so reading the
                            ' value does not send a set command back.
                            Me.RinseTime = CInt(T(1))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteError("Function GetPumpTime", ex)
        End Try
    End Sub

    Private Sub GetPumpInfo()
        Try
            ' "binfo" is a CR-terminated text command, and mode 2 waits for the multi-line info
            ' block. SaveStatus is reset here so that counting starts from zero after each
            ' connect.
            Me.ReadMode = 2
            Me.Command = "binfo" & ControlChars.Cr
            Me.Clear()
            Me.SaveStatus = 0
        Catch ex As Exception
            WriteError("Function GetPumpInfo", ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

    Friend Sub SetRequestInterval()
        Try
            If Me.IsSytem Then Exit Sub
            Me.ReadMode = 1
            ' The reply content is not checked: mode 1 only waits for a CR, and SaveStatus
            ' increments whenever no exception occurs.
            Me.Command = "sri " & Me.RequestInterval.ToString(Me.CI).Trim & ControlChars.Cr
            Me.Clear()
            MyParent._Writer.Save_Message = " --- set FP 100 request interval to " & Me.RequestInterval.ToString(Me.CI) & " by user " & MyParent._MNUser.User_Name
            Me.SaveStatus += 1
        Catch ex As Exception
            WriteError("Sub SetRequestInterval", ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

    Friend Sub SetRequestLimit()
        Try
            If Me.IsSytem Then Exit Sub
            Me.ReadMode = 1
            Me.Command = "srl " & Me.RequestLimit.ToString(Me.CI).Trim & ControlChars.Cr
            Me.Clear()
            MyParent._Writer.Save_Message = " --- set FP 100 request limit to " & Me.RequestLimit.ToString(Me.CI) & " by user " & MyParent._MNUser.User_Name
            Me.SaveStatus += 1
        Catch ex As Exception
            WriteError("Sub SetRequestLimit", ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

    Friend Sub SetPumpSpeed()
        Try
            If Me.IsSytem Then Exit Sub
            Me.ReadMode = 1
            Me.Command = "pwm " & Me.Pump_Speed.ToString(Me.CI).Trim & ControlChars.Cr
            Me.Clear()
            MyParent._Writer.Save_Message = " --- set FP 100 pump speed to " & Me.Pump_Speed.ToString(Me.CI) & " by user " & MyParent._MNUser.User_Name
            Me.SaveStatus += 1
        Catch ex As Exception
            WriteError("SetPumpSpeed", ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

    Private Sub ReadPumpValues()
        Try
            ' GetPumpTime must run first, because GetPumpInfo overwrites ComEingang, whose
            ' CR-separated lines are then parsed.
            Me.GetPumpTime()
            Me.GetPumpInfo()
            Me.SeperatePumpInfo(Me.ComEingang.Split(ControlChars.Cr))
        Catch ex As Exception
            WriteError("Sub ReadPumpValues", ex)
        End Try
    End Sub

    Private Sub SeperatePumpInfo(ByVal T() As String)
        Try
            ' Stays true through the whole parse so the Request_Interval setter below returns
            ' without sending. It is reset after the Try, whether or not parsing failed.
            Me.IsSytem = True

            Me.Software_Version = T(1).Substring(3).Trim
            Me.Board_SN = T(2).Trim
            Me.Board_APP = T(3).Trim
            Me.Board_REV = T(4).Trim
            T(5) = T(5).Substring(19, T(5).Length - 21)
            Me.Request_Interval = CInt(T(5).Trim)
            T(6) = T(6).Substring(16, T(6).Length - 16)
            ' Backing fields are written from here on, so these values are stored without any
            ' command going to the device.
            Me.RequestLimit = CInt(T(6).Trim)

            T(7) = T(7).Substring(15, 5).Trim
            Me.PS_Extern = CInt(T(7).Trim)

            T(8) = T(8).Substring(15, 5).Trim
            Me.PS_Intern = CInt(T(8).Trim)

            T(9) = T(9).Substring(14, 5).Trim
            Me.Pump_Voltage = CInt(T(9).Trim)

            Me.Device_Run_Time = T(11).Substring(10).Trim
            Me.Pump_Run_Time = T(12).Substring(14).Trim
            ' Removes a leading colon that the fixed offset can leave in front of the value.
            If Me.Pump_Run_Time.Substring(0, 1) = ":" Then Me.Pump_Run_Time = Me.Pump_Run_Time.Substring(1).Trim

            T(13) = T(13).Substring(10).Trim
            Me.PumpSpeed = CInt(T(13))

            MyParent._Writer.Save_Message = " --- connected to FP 100 " & Me.Board_SN

        Catch ex As Exception
            WriteError("Sub SeperatePumpInfo, T = " & T.ToString, ex)
        End Try
        Me.IsSytem = False
    End Sub

#End Region 'Request to Pump    

#Region "  Sub's and Function´s  "

    ''' <summary>
    ''' The one send path: it empties ComEingang, opens the port if needed, drops stale bytes in
    ''' both buffers, writes Command, pauses, and then collects the reply.
    ''' </summary>
    Private Sub Clear()
        Try
            If Me.Is_Disposed Then Exit Sub
            Me.ComEingang = String.Empty
            If Not Me.Com1.IsOpen Then
                Me.Com1.Open()
                Me.Com1Stream = Me.Com1.BaseStream
            End If
            Me.Com1.DiscardInBuffer()
            Me.Com1.DiscardOutBuffer()
            Me.Com1.Write(Me.Command)
            clsRemoteControl.Sleep(0.05)
            If Not Me.Is_Disposed Then
                Application.DoEvents()
                ' Passing 2 makes each of ReadCom's two pauses Sleep(CInt(2 / 2)) = Sleep(1); the
                ' overall wait is still limited by MaxZeit.
                Me.GetComInBuffer(2)
            End If
        Catch ex As System.Exception
            WriteError("Sub Clear", ex)
        End Try
    End Sub

    Private Sub GetComInBuffer(ByVal Sekunden As Double)
        Try
            If Me.Is_Disposed Then Exit Sub
            Try
                If Not Me.Com1.IsOpen Then Me.Com1.Open()
            Catch ex As Exception
            End Try
            If Me.Com1.IsOpen Then
                ' The timeout clock starts once per reply. Each iteration calls ReadCom and then
                ' the check for the current ReadMode, and the loop ends on completion, after
                ' MaxZeit, or on disposal. A ReadMode other than 0, 1 or 2 reads nothing.
                StartZeit = Environment.TickCount 'Wert als Startwert für Timeout festhalten
                If Me.ReadMode = 0 Then
                    Do
                        ReadCom(Sekunden)
                    Loop Until Me.IsMode0Complete = True OrElse Me.IsTimeout OrElse Me.Is_Disposed
                End If
                If Me.ReadMode = 1 Then
                    Do
                        ReadCom(Sekunden)
                    Loop Until Me.IsMode1Complete = True OrElse Me.IsTimeout OrElse Me.Is_Disposed
                End If
                If Me.ReadMode = 2 Then
                    Do
                        ReadCom(Sekunden)
                    Loop Until Me.IsMode2Complete = True OrElse Me.IsTimeout OrElse Me.Is_Disposed
                End If
            End If
        Catch ex As Exception
            WriteError("Sub GetComInBuffer, Sekunden = " & Sekunden.ToString(Me.CI), ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

    ''' <summary>
    ''' Reads three times with a pause between each. Any chunk that contains the sent Command text
    ''' is dropped as an echo instead of being appended to ComEingang.
    ''' </summary>
    Private Sub ReadCom(ByVal Sekunden As Double)
        Try
            If Me.Is_Disposed Then Exit Sub
            Application.DoEvents()
            ' Only what is already there is read: under Mono ReadExisting without data waits for the next character.
            Dim Input As String = If(Me.Com1.BytesToRead > 0, Me.Com1.ReadExisting, String.Empty)
            If Input.IndexOf(Me.Command, StringComparison.CurrentCulture) = -1 AndAlso Input <> String.Empty Then
                Me.ComEingang &= Input
                Input = String.Empty
            End If

            clsRemoteControl.Sleep(CInt(Sekunden / 2))
            Application.DoEvents()

            Input = If(Me.Com1.BytesToRead > 0, Me.Com1.ReadExisting, String.Empty)
            If Input.IndexOf(Me.Command, StringComparison.CurrentCulture) = -1 AndAlso Input <> String.Empty Then
                Me.ComEingang &= Input
                Input = String.Empty
            End If

            clsRemoteControl.Sleep(CInt(Sekunden / 2))
            Application.DoEvents()
            Input = If(Me.Com1.BytesToRead > 0, Me.Com1.ReadExisting, String.Empty)
            If Input.IndexOf(Me.Command, StringComparison.CurrentCulture) = -1 AndAlso Input <> String.Empty Then
                Me.ComEingang &= Input
            End If
        Catch ex As Exception
            WriteError("Sub ReadCom", ex)
            Me.ComEingang = "ERROR"
        End Try
    End Sub

#Region " Checks "

    ''' <summary>
    ''' Finds the first STX and the next ETX after it, then trims ComEingang to exactly that frame.
    ''' For example, "xx" STX "y;a" ETX "zz" becomes STX "y;a" ETX, which GetPumpTime's fixed
    ''' offsets rely on.
    ''' </summary>
    Private Function IsMode0Complete() As Boolean
        If Me.ComEingang.Length > 0 Then
            Dim StartPos As Integer = Me.ComEingang.IndexOf(Me.STX, 0)
            If StartPos > -1 Then
                Dim EndPos As Integer = Me.ComEingang.IndexOf(Me.ETX, StartPos + 1)
                If EndPos > StartPos Then
                    Me.ComEingang = Me.ComEingang.Substring(StartPos, EndPos - StartPos + 1)
                    Return True
                Else
                    'Timeout
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function IsMode1Complete() As Boolean
        If Me.ComEingang.Length > 0 Then
            Dim StartPos As Integer = Me.ComEingang.IndexOf(vbCr, 0, StringComparison.CurrentCulture)
            ' Only the position of the first CR matters: a CR at index 0 returns False even if
            ' more CRs follow, so such a reply keeps polling until the timeout.
            If StartPos > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function IsMode2Complete() As Boolean
        If Me.ComEingang.Length > 0 Then
            ' Counts CR bytes (value 13) and treats the block as complete at 16 or more;
            ' SeperatePumpInfo reads lines up to index 13.
            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(Me.ComEingang)
            Dim Counter As Integer = 0
            For i As Integer = 0 To bytes.GetUpperBound(0)
                If bytes(i) = 13 Then Counter += 1
            Next
            If Counter > 15 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function IsTimeout() As Boolean
        ' TickCount is in milliseconds: with StartZeit = 1000, reading times out once the count
        ' reaches 9000.
        If Environment.TickCount < StartZeit + MaxZeit Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region 'Checks

#Region " Konverting "

    ''' <summary>
    ''' Pads to at least three digits to match the fixed-width fields the device echoes: 7 becomes
    ''' "007", 42 becomes "042", and 123 or longer is unchanged.
    ''' </summary>
    Private Function IntToString(ByVal I As Integer) As String
        Try
            Dim s As String = I.ToString(Me.CI).Trim
            Select Case s.Length
                Case 1
                    Return ("00" & s).Trim
                Case 2
                    Return ("0" & s).Trim
                Case 3
                    Return s.Trim
                Case Else
                    Return I.ToString(Me.CI).Trim
            End Select
        Catch ex As Exception
            WriteError("Function IntToString, I = " & I.ToString(Me.CI), ex)
            Return I.ToString(Me.CI).Trim
        End Try
    End Function

#End Region

#End Region ' Sub's and Function´s 

End Class
