' Builds one delimited text record from a measurement data row and optional extra fields, shaped
' by the LIMS settings held by the parent form, and delivers it to a file, a serial port or a TCP
' socket. Assigning Set_My_Parent prepares the transport: Type 2 configures the serial port, and
' Type 3 connects the socket and starts a background thread that keeps the latest reply. Callers
' then assign the data row (and any additional fields) and call SendData, which builds and sends a
' record only for 13- or 17-element rows. CleanUp, reached through Dispose, stops the receive
' thread, releases socket and port and resets all state. Most methods catch their own exceptions
' and pass them to the parent through WriteError.
Option Explicit On
Option Infer On

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Imports SelmeVo.frmDataexport


Partial Friend Class clsSendToLIMS : Implements IMN_Class

#Region "Variables"

    ''' <summary>
    ''' Parent form supplying _LIMS settings, _Writer logging and WriteErrorM; nearly every method
    ''' reads it, so it must be set before SendData.
    ''' </summary>
    Private MyParent As frmDataexport = Nothing
    ''' <summary>
    ''' Invariant culture keeps counters, port numbers and checksums formatted the same on every
    ''' locale.
    ''' </summary>
    Private ReadOnly CI As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Written by the receive thread in GetServerData and cleared by SendToTCP on the caller's
    ''' thread before each send.
    ''' </summary>
    Private LastReceived As String = String.Empty
    ''' <summary>
    ''' Starts at 1 and is appended to the output file name when AddCounter is set; SendToFile
    ''' increments it once per written record.
    ''' </summary>
    Private FileCounter As Integer = 1
    ''' <summary>
    ''' Holds the caller's array itself, so the trimming and truncation done in CreateRecord change
    ''' the caller's elements too.
    ''' </summary>
    Private Datenzeile As String() = Nothing
    Private Addzeile As String() = Nothing
    Private Ausgabezeile As String = String.Empty


    ''' <summary>
    ''' Created only for Type 2; SendToCom opens it for each record and closes it again afterwards.
    ''' </summary>
    Private WithEvents LIMSCom As SerialPort = Nothing
    Private Server As Socket = Nothing
    Private TStart As ThreadStart = Nothing
    Private ReceiveThread As Thread = Nothing
    ''' <summary>
    ''' Lets CleanUp abort the receive thread only if InitializeTCPConnection got far enough to
    ''' start it.
    ''' </summary>
    Private ThreadGestartet As Boolean = False
    ''' <summary>
    ''' Stop flag for the receive loop; reset by SendToTCP and GetServerData, set when receiving
    ''' fails.
    ''' </summary>
    Private Ende As Boolean = False
#End Region


#Region "Init"
    ''' <summary>
    ''' Besides storing the parent, this prepares the transport chosen by _LIMS.Type; Types 0 and 1
    ''' need no setup, so nothing happens for them here.
    ''' </summary>
    Friend WriteOnly Property Set_My_Parent As frmDataexport
        Set(value As frmDataexport)
            MyParent = value

            Select Case MyParent._LIMS.Type
                Case 2
                    '   serial port enabled
                    InitializeSerialPort()

                Case 3
                    '   TCP port enabled
                    InitializeTCPConnection()
            End Select
        End Set
    End Property

    Friend WriteOnly Property Get_Data_Set As String()
        Set(value As String())
            Datenzeile = value
        End Set
    End Property

    Friend WriteOnly Property Get_Additional_Fields As String()
        Set(value As String())
            Addzeile = value
        End Set
    End Property
#End Region


#Region "IMN_Class :"

    Friend Property Is_Disposed() As Boolean = False


    ''' <summary>
    ''' Only the disposing path releases anything; CleanUp checks Is_Disposed itself, so repeated
    ''' Dispose calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Is_Disposed Then
            If disposing Then
                CleanUp()
                Is_Disposed = True
            End If
        End If
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(Boolean disposing) above.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Order matters: the receive thread is aborted before the socket is shut down, then the serial
    ''' port is disposed. Setting Is_Disposed first makes a second call return at once.
    ''' </summary>
    Private Sub CleanUp() Implements IMN_Class.CleanUp

        If Is_Disposed Then Return
        Is_Disposed = True

        '   thread must be stopped
        If ThreadGestartet Then ReceiveThread.Abort()
        '   close TCP connection
        TerminateTCPConnection()
        If LIMSCom IsNot Nothing Then
            LIMSCom.Dispose()
            LIMSCom = Nothing
        End If

        Server = Nothing
        TStart = Nothing
        ReceiveThread = Nothing
        LastReceived = String.Empty
        LastReceived = Nothing
        FileCounter = 0
        Datenzeile = Nothing
        Addzeile = Nothing

        Datenzeile = Nothing
        Addzeile = Nothing
        Ausgabezeile = String.Empty
        ThreadGestartet = False
        Ende = False
        MyParent = Nothing
    End Sub

    ''' <summary>
    ''' Prefixes the message with the class name and caller. Any failure while reporting, such as a
    ''' parent that is not yet set, is swallowed so reporting cannot raise a new exception.
    ''' </summary>
    Private Sub WriteError(Caller As String, ByRef e As Exception) Implements IMN_Class.WriteError
        Try
            Dim S As String = My.Resources.Klasse + Me.GetType.Name + My.Resources.Komma + Caller + vbNewLine + e.ToString
            MyParent.WriteErrorM(S, e)
        Catch ex As Exception
        End Try

    End Sub
#End Region


#Region "public methods :"

    Friend Sub New()
        Is_Disposed = False
    End Sub

    ''' <summary>
    ''' Any other size (upper bound other than 12 or 16) is ignored silently. Get_Data_Set must be
    ''' assigned first, because a Nothing array raises here outside any Try.
    ''' </summary>
    Friend Sub SendData()
        '   examine the number of element, if > 13, invoke complex building routine
        '       field numbering is :
        '           STID         0
        '           STName       1
        '           STSampleID   2
        '           STValue      3
        '           STQuality    4
        '           STUnit       5
        '           STLot        6
        '           STDate       7
        '           STTime       8
        '           STPOLot      9
        '           STPODate    10
        '           STPOID      11
        '           STReagentID 12

        If Datenzeile.GetUpperBound(0) = 12 OrElse _
           Datenzeile.GetUpperBound(0) = 16 Then CreateRecord()

    End Sub

#End Region

#Region "COM Port"

    ''' <summary>
    ''' Maps index settings to port parameters; an index outside the handled values leaves
    ''' SerialPort's default. Example: Baud 3 gives 9600. The port is not opened here.
    ''' </summary>
    Private Sub InitializeSerialPort()
        Try
            LIMSCom = New SerialPort()

            With LIMSCom
                '   baudrate and bits
                If MyParent._LIMS.Baud = 0 Then .BaudRate = 1200
                If MyParent._LIMS.Baud = 1 Then .BaudRate = 2400
                If MyParent._LIMS.Baud = 2 Then .BaudRate = 4800
                If MyParent._LIMS.Baud = 3 Then .BaudRate = 9600
                If MyParent._LIMS.Baud = 4 Then .BaudRate = 14400
                If MyParent._LIMS.Baud = 5 Then .BaudRate = 19200

                ' DBits 0 gives 7 data bits; any other value gives 8.
                If MyParent._LIMS.DBits = 0 Then .DataBits = 7 Else .DataBits = 8
                If MyParent._LIMS.SBits = 0 Then .StopBits = StopBits.One
                If MyParent._LIMS.SBits = 1 Then .StopBits = StopBits.One
                If MyParent._LIMS.SBits = 2 Then .StopBits = StopBits.OnePointFive
                If MyParent._LIMS.SBits = 3 Then .StopBits = StopBits.Two

                '   protocol params
                If MyParent._LIMS.HandShake = 0 Then .Handshake = Handshake.None
                If MyParent._LIMS.HandShake = 1 Then .Handshake = Handshake.RequestToSend
                If MyParent._LIMS.HandShake = 2 Then .Handshake = Handshake.RequestToSendXOnXOff
                If MyParent._LIMS.HandShake = 3 Then .Handshake = Handshake.XOnXOff

                ' The Parity indexes 0 to 4 follow the order Even, Mark, None, Odd, Space.
                If MyParent._LIMS.Parity = 0 Then .Parity = IO.Ports.Parity.Even
                If MyParent._LIMS.Parity = 1 Then .Parity = IO.Ports.Parity.Mark
                If MyParent._LIMS.Parity = 2 Then .Parity = IO.Ports.Parity.None
                If MyParent._LIMS.Parity = 3 Then .Parity = IO.Ports.Parity.Odd
                If MyParent._LIMS.Parity = 4 Then .Parity = IO.Ports.Parity.Space

                ' COMPort is zero-based: setting 2 yields "COM3".
                .PortName = "COM" & (MyParent._LIMS.COMPort + 1).ToString(CI).Trim
                If MyParent._LIMS.EnableDTR Then .DtrEnable = True Else .DtrEnable = False
                If MyParent._LIMS.EnableRTS Then .RtsEnable = True Else .RtsEnable = False

                .ReadBufferSize = 1024
                .WriteBufferSize = 4096
                ' Bytes received with a parity error are replaced by this byte.
                .ParityReplace = &H7E
            End With

        Catch ex As Exception
            WriteError("Sub InitializeSerialPort", ex)
        End Try
    End Sub

#End Region

#Region "TCP"
    ''' <summary>
    ''' Resolves the configured host name, picks an IPv4 address, connects synchronously and logs
    ''' the remote endpoint. If no address qualifies, it logs an error and returns with the socket
    ''' created but unconnected and no thread started, so later sends fail and are reported through
    ''' WriteError.
    ''' </summary>
    Private Sub InitializeTCPConnection()
        Try
            TStart = New ThreadStart(AddressOf GetServerData)

            '   build socket
            Server = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.IP)
            '   connect to TCP IP address
            Dim host As IPHostEntry = Dns.GetHostEntry(MyParent._LIMS.Server)
            Dim ip As IPAddress = GetCorrectIP(host)
            If ip Is Nothing Then
                Beep()
                Dim s As String = "clsSendToLIMS, Sub InitializeTCPConnection" & vbNewLine
                s &= "no valid IP addres detected, connection to LIS via TCP/IP is not  possible!"
                MyParent._Writer.Save_Error(s)
                Return
            End If

            Dim ipepServer As IPEndPoint = New IPEndPoint(ip, MyParent._LIMS.TCP_Port)

            Server.Connect(ipepServer)

            Dim Port As Integer = CType(Server.RemoteEndPoint, System.Net.IPEndPoint).Port
            Dim IP_Address As String = CType(Server.RemoteEndPoint, System.Net.IPEndPoint).Address.ToString

            '   output message
            MyParent._Writer.Save_Message = " connected to LIMS at " & MyParent._LIMS.Server & " , IP = " & IP_Address & _
                        ", port = " & Port.ToString(CI)

            ' ThreadGestartet is set only after a successful connect and start, so an earlier
            ' failure leaves CleanUp skipping the abort.
            ReceiveThread = New Thread(TStart)
            ReceiveThread.Start()
            ThreadGestartet = True

        Catch ex As Exception
            WriteError("Sub InitializeTCPConnection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shutdown and Close run only on a connected socket, but Server is cleared in both cases.
    ''' </summary>
    Private Sub TerminateTCPConnection()
        '   close TCP connection
        Try
            If Server IsNot Nothing Then
                If Server.Connected Then
                    Server.Shutdown(SocketShutdown.Both)
                    Server.Close()
                End If
                Server = Nothing
            End If

        Catch ex As Exception
            WriteError("Sub TerminateTCPConnection", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first address whose text has no colon, which excludes IPv6 forms. With two IPv6
    ''' entries followed by one IPv4 entry, the loop exits at x = 2. If none qualifies, the loop
    ''' finishes with x = Length, and an empty list leaves x = 0 = Length, so both return Nothing.
    ''' </summary>
    Private Function GetCorrectIP(ByVal Host As IPHostEntry) As IPAddress
        Dim x As Integer = 0
        Try
            Dim s As String

            For x = 0 To Host.AddressList.GetUpperBound(0)
                s = Host.AddressList(x).ToString.Trim
                If s.IndexOf(":", StringComparison.CurrentCulture) = -1 Then Exit For
            Next
        Catch ex As Exception
            WriteError("Function GetCorrectIP", ex)
        End Try
        If x < Host.AddressList.Length Then Return Host.AddressList(x) Else Return Nothing

    End Function
#End Region

#Region "File"
    ''' <summary>
    ''' Picks the separator, trims and truncates the fields, places the selected fields into Info by
    ''' their 1-based positions, and joins them. It then adds the start character, the optional
    ''' checksum, the end character and the line end, and dispatches by Type.
    ''' </summary>
    Private Sub CreateRecord()
        Try

            Ausgabezeile = String.Empty
            Dim Data As String = String.Empty

            Dim SepChar As String = String.Empty
            Dim EndChar As String

            '   check separation char
            Select Case MyParent._LIMS.SepChar
                ' Settings 19 to 23 select fixed characters; any other value uses character code
                ' setting + 1, so setting 43 yields Chr(44).
                Case 19 : SepChar = Chr(64)
                Case 20 : SepChar = Chr(126)
                Case 21 : SepChar = Chr(35)
                Case 22 : SepChar = Chr(44)
                Case 23 : SepChar = Chr(59)
                Case Else : SepChar = Chr(MyParent._LIMS.SepChar + 1)
            End Select

            '   adjust string length, based upon field length definitions
            For x As Integer = 0 To Datenzeile.GetUpperBound(0)
                Datenzeile(x) = Datenzeile(x).Trim
                ' A size of 0 means no limit; size 5 turns "ABCDEFG" into "ABCDE".
                ' StandardFieldSize needs an entry for every index of Datenzeile.
                If MyParent._LIMS.StandardFieldSize(x) > 0 Then
                    If Datenzeile(x).Length > MyParent._LIMS.StandardFieldSize(x) Then Datenzeile(x) = Datenzeile(x).Substring(0, MyParent._LIMS.StandardFieldSize(x))
                End If
            Next

            If MyParent._LIMS.AdditionalFields > 0 Then
                ' Additional fields are used only when their count matches AdditionalFields;
                ' otherwise they are dropped and their slots in Info stay Nothing.
                If MyParent._LIMS.AdditionalFields = Addzeile.GetUpperBound(0) + 1 Then
                    For x As Integer = 0 To Addzeile.GetUpperBound(0)
                        Addzeile(x) = Addzeile(x).Trim
                        '   check correct length
                        If MyParent._LIMS.AdditionalFieldSize(x) > 0 Then
                            If Addzeile(x).Length > MyParent._LIMS.AdditionalFieldSize(x) Then Addzeile(x) = Addzeile(x).Substring(0, MyParent._LIMS.AdditionalFieldSize(x))
                        End If
                    Next
                End If
            End If

            '   build new string array with length = MyParent._LIMS.FieldCount
            Dim Info() As String = New String(MyParent._LIMS.FieldCount - 1) {}
            ' Info has FieldCount slots. A position of 0 leaves a field out, and position n fills
            ' slot n-1 for indexes 0 to 11. Unfilled slots stay Nothing and come out empty: with
            ' FieldCount 3, STValue at 1, STName at 2 and separator ";", the joined text is
            ' "v;n;".
            Dim Position As Integer = 0
            Dim GefundeneElemente As Integer = 0
            '   according to field selection, transfer corresponding fields ONLY
            For x As Integer = 0 To 11
                '   get element position
                Position = MyParent._LIMS.StandardFieldPosition(x)
                If Position > 0 Then
                    Info(Position - 1) = Datenzeile(x)
                    GefundeneElemente += 1
                End If
            Next
            '   Add additional fields, if any
            If MyParent._LIMS.AdditionalFields > 0 Then
                '   first check correct array element number
                If MyParent._LIMS.AdditionalFields = Addzeile.GetUpperBound(0) + 1 Then
                    For x As Integer = 0 To Addzeile.GetUpperBound(0)
                        Position = MyParent._LIMS.AdditionalFieldPosition(x)
                        ' Additional positions share the same numbering and must lie in
                        ' 1..FieldCount; otherwise the index error is caught below and nothing is
                        ' sent.
                        Info(Position - 1) = Addzeile(x)
                    Next
                End If
            End If


            '   start construction of the data record, depending upon the data base structure, adjust the array fields
            For x As Integer = 0 To Info.GetUpperBound(0)
                Position = 99
                ' Every slot is followed by a separator, and the step after the loop removes the
                ' last one.
                Data &= Info(x) & SepChar
            Next

            '   remove the last separator
            Data = Data.Substring(0, Data.Length - 1)

            '   add start char (MyParent._LIMS.StartChar)
            If MyParent._LIMS.StartChar > 0 Then
                ' Start settings 20 to 22 select fixed characters; any other positive value is
                ' used as the character code directly, unlike the separator (+1) and end character
                ' (-1). A setting of 0 means no start character.
                Select Case MyParent._LIMS.StartChar
                    Case 20 : Ausgabezeile = Chr(64)
                    Case 21 : Ausgabezeile = Chr(126)
                    Case 22 : Ausgabezeile = Chr(35)
                    Case Else : Ausgabezeile = Chr(MyParent._LIMS.StartChar)
                End Select
            End If

            '   append data, then end char ?
            Ausgabezeile &= Data

            EndChar = String.Empty
            If MyParent._LIMS.EndChar > 0 Then
                ' Settings 21 to 23 select fixed characters; any other positive value yields code
                ' - 1, so setting 4 gives Chr(3).
                Select Case MyParent._LIMS.EndChar
                    Case 21 : EndChar = Chr(64)
                    Case 22 : EndChar = Chr(126)
                    Case 23 : EndChar = Chr(35)
                    Case Else : EndChar = Chr(MyParent._LIMS.EndChar - 1)
                End Select
            End If

            '   append checsum ? (MyParent._LIMS.CheckSumPos)
            If MyParent._LIMS.CheckSum Then
                ' The checksum covers Data only, without the start character. With data "v;n",
                ' separator ";", checksum 5 and end character E, CheckSumPos 0 appends ";5E"; any
                ' other value appends "E5".
                Dim Checksum As String = GetCheckSum(Data)
                If MyParent._LIMS.CheckSumPos = 0 Then
                    Ausgabezeile &= SepChar & Checksum & EndChar
                Else
                    Ausgabezeile &= EndChar & Checksum

                End If
            Else
                '   no checksum, only stop char is added
                Ausgabezeile &= EndChar
            End If

            '   add CRLF ?
            If MyParent._LIMS.LineEnd > 0 Then
                ' Setting 21 adds CR+LF; any other positive value adds Chr(value - 1), and 0 adds
                ' nothing.
                If MyParent._LIMS.LineEnd = 21 Then Ausgabezeile &= vbNewLine Else Ausgabezeile &= Chr(MyParent._LIMS.LineEnd - 1)
            End If

            '   which method of transfer is selected ?
            Select Case MyParent._LIMS.Type
                ' Type 0 and unknown types build the record but send nothing.
                Case 0 : Exit Sub

                Case 1 : SendToFile(Ausgabezeile, MyParent._LIMS.FilePath, MyParent._LIMS.FileName)

                Case 2 : SendToCom(Ausgabezeile)

                Case 3 : SendToTCP(Ausgabezeile)

                Case Else : Return
            End Select

        Catch ex As Exception
            WriteError("Sub CreateRecord", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums the character codes and returns the remainder modulo 7 as a single digit 0 to 6. For
    ''' "AB": 65 + 66 = 131, and 131 Mod 7 = 5, giving "5".
    ''' </summary>
    Private Function GetCheckSum(ByVal Z As String) As String
        Dim lsumme As Integer = 0
        Try
            For i As Integer = 0 To Z.Length - 1
                lsumme += Asc(Z.Substring(i, 1))
            Next
            lsumme = lsumme Mod 7

        Catch ex As Exception
            WriteError("Function GetCheckSum", ex)
        End Try
        Return lsumme.ToString(CI).Trim
    End Function

    ''' <summary>
    ''' With AddCounter set, "_n" goes before the first dot: "data.txt" with counter 3 becomes
    ''' "data_3.txt", and a name without a dot becomes "data_3". Each record then lands in a new
    ''' file; otherwise every record is appended to the same file, which Append creates if missing.
    ''' </summary>
    Private Sub SendToFile(Zeile As String, Pfad As String, Name As String)
        Try

            If MyParent._LIMS.AddCounter Then
                '   add counter to file name and increment counter
                Dim Position As Integer = Name.IndexOf(".", StringComparison.CurrentCulture)
                If Position < 0 Then
                    Name &= "_" & FileCounter.ToString(CI).Trim
                Else
                    Dim Dateiname As String = Name.Substring(0, Position)
                    Dateiname &= "_" & FileCounter.ToString(CI).Trim
                    Dateiname &= Name.Substring(Position)
                    Name = Dateiname
                End If

                FileCounter += 1
            End If

            Dim s As String = Pfad & "\" & Name

            Using Datei As FileStream = New FileStream(s, FileMode.Append)

                ' Flush must run before the Using block closes the FileStream, or the buffered
                ' text would not reach the file.
                Dim SW As StreamWriter = New StreamWriter(Datei)
                SW.Write(Zeile)
                SW.Flush()
            End Using
            '   one element successfully processed

        Catch ex As Exception
            WriteError("Sub SendToFile", ex)
        End Try
    End Sub


#End Region


#Region "Serial communication"
    ''' <summary>
    ''' Opens the port if needed, writes the record and, when bidirectional, waits up to 2500 ms for
    ''' a reply. Only the presence of a reply is checked, not its content, and the port is closed
    ''' after every record.
    ''' </summary>
    Private Sub SendToCom(Zeile As String)
        Try

            '   check whether port is open
            If Not LIMSCom.IsOpen Then LIMSCom.Open()

            LIMSCom.Write(Zeile)

            '   shal we check unidirectional or bidiredtional connemctions ?
            If MyParent._LIMS.IsBidirectional Then
                '   start manual timeout
                Dim LastTime As Integer = 2500
                ' TickCount is in milliseconds; the loop ends at the first received character or
                ' once 2500 ms have passed, and DoEvents keeps pending window messages processed
                ' during the wait.
                Dim StartTime As Integer = System.Environment.TickCount
                Dim Rec As String = String.Empty
                Do
                    Application.DoEvents()
                    '   read all incoming characters received since then
                    ' Only what is already there is read: under Mono ReadExisting without data waits for
                    ' the next character, and the timeout could never end the loop.
                    If LIMSCom.BytesToRead > 0 Then Rec &= LIMSCom.ReadExisting

                    '   LIS answers with a SP = 0x20 character only
                    If Rec.Length > 0 Then Exit Do

                    '   timeout exit
                Loop While (System.Environment.TickCount <= StartTime + LastTime)

                ' A final read catches characters that arrived just as the wait ended.
                Application.DoEvents()
                If LIMSCom.BytesToRead > 0 Then Rec &= LIMSCom.ReadExisting

                '   check whether we have received correct answer or
                If Rec.Length = 0 Then
                    '   no answer from LIS  wrtie in error log
                    Dim s As String = "clsSendToLIMS, Sub SendToCom" & vbNewLine
                    s &= "timeout error during bidirectional connection : no answer"
                    MyParent._Writer.Save_Error(s)
                End If

            End If

            '   close com port
            LIMSCom.Close()

        Catch ex As Exception
            WriteError("Sub SendToCom", ex)
        End Try
    End Sub


#End Region

#Region "TCP connection"
    ''' <summary>
    ''' Clears LastReceived so the receive thread's next chunk is the reply to this record. ASCII
    ''' encoding turns any non-ASCII character into "?". Without a connected socket, Send raises and
    ''' the error is reported.
    ''' </summary>
    Private Sub SendToTCP(Zeile As String)
        '   send data via TCP connection
        Try
            '   reset received data
            LastReceived = String.Empty
            '   time out counter reset
            Ende = False

            Dim Buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(Zeile)

            '  send bytes via pipe
            Server.Send(Buffer)

        Catch ex As Exception
            WriteError("Sub SendToHTTP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on ReceiveThread. The buffer holds 1025 bytes, since the bound 1024 is inclusive. The
    ''' loop ends when the LIS closes the connection (0 bytes) or Ende is set.
    ''' </summary>
    Friend Sub GetServerData()
        '   gather last incoming byte message from LIMS
        Ende = False

        '   receive buffer
        Dim ReceiveBuffer As Byte() = New Byte(1024) {}
        Dim Bytes As Int32

        Try
            Do
                Dim Inhalt As String = String.Empty
                ' Receive blocks this background thread; closing the socket or aborting the thread
                ' in CleanUp ends it, and so does the LIS closing the connection (0 bytes). Only
                ' the last chunk received is kept.
                Bytes = Server.Receive(ReceiveBuffer)

                If Bytes > 0 Then
                    Inhalt = Encoding.ASCII.GetString(ReceiveBuffer, 0, Bytes)
                    If Inhalt <> String.Empty Then LastReceived = Inhalt
                End If

            Loop While Not Ende AndAlso Bytes > 0

        Catch ex As Exception
            ' An abort or closed socket coming from CleanUp also arrives here; Ende marks the loop
            ' as finished.
            WriteError("Sub SendToHTTP", ex)
            Ende = True
        End Try
    End Sub
#End Region

End Class
