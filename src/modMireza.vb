' The dongle driver. All three routes (USB dongle and COM port: a serial line; LAN dongle: TCP on
' TcpPort) speak one protocol of ASCII text lines ending in LF, fields split by one space, the
' free text field last:
'   host -> dongle             dongle -> host
'   HELLO                      OK
'   ADV <mode> <password>      OK          wake-up advertisement carrying the password
'   ADVSTOP                    OK
'   SCAN                       OK, then DEV lines while the scan runs:
'                              DEV <addr> <manuf> <nonconn> <dirconn> <rssi> <power> <data> <name>
'                                  addr 12 hex digits, manuf 4 hex digits, nonconn and dirconn
'                                  0 or 1, rssi and power in dBm, data the advertised bytes in
'                                  hex or "-"
'   SCANSTOP                   OK
'   LOGIN <addr> <password>    OK | ERR PSWD | ERR NODEV
'   AUTH <addr>                CHAL <16 bytes in hex>       login of the new kind of sensor,
'   RESP <16 bytes in hex>     OK | ERR PSWD                the answer AesPswd(challenge, password)
'   READ                       REC <count>, then count lines
'                              R <yyyy-MM-dd> <HH:mm:ss> <temperature> <humidity> [<pressure>]
'   DISC                       OK
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading

Namespace Global.mireZaLib

    Public Enum PortType
        PortUsb
        PortComm
        PortTcp
    End Enum

    ''' <summary>
    ''' One object per address during a scan; ShowAdvert overwrites every field on each DEV line
    ''' except Data, which a "-" leaves at its last value.
    ''' </summary>
    Public Class mireZa
        Public Addr As String
        Public Name As String
        Public Manuf As UInt16
        Public NonConn As Boolean
        Public DirConn As Boolean
        Public Rssi As Integer
        Public Power As Integer
        Public Data As Byte()
    End Class

    ''' <summary>
    ''' Filled by ReadRecords from R lines; Press stays 0 when the line has no pressure field.
    ''' </summary>
    Public Class mireZaRecord
        Public Time As Date
        Public Temp As Single
        Public Hum As Single
        Public Press As Single
    End Class

    Public Module modMireza
        Public Const TcpPort As Integer = 5011
        Public Lang As String = "EN"
        Public Event NewName(ByVal device As mireZa)
        Public Event EvnFirmwarePercent(ByVal percent As Byte)

        Private link As Stream
        Private serial As SerialPort
        Private tcp As TcpClient
        ''' <summary>
        ''' Lines from the dongle other than DEV, added by ReadLines and taken by Request and
        ''' ReadRecords.
        ''' </summary>
        Private answers As BlockingCollection(Of String)
        Private devices As New Dictionary(Of String, mireZa)
        Private scanning As Boolean
        ''' <summary>
        ''' Captured by ScanStart; when it is Nothing, ShowAdvert runs on the reader thread instead
        ''' of being posted.
        ''' </summary>
        Private context As SynchronizationContext

        ''' <summary>
        ''' port is the dongle index for PortUsb, the COM port name for PortComm and the host for
        ''' PortTcp. Returns True only when HELLO is answered OK within three seconds.
        ''' </summary>
        Public Function Init(ByVal type As PortType, ByVal port As String) As Boolean
            Try
                Select Case type
                    Case PortType.PortUsb
                        Dim ports As Collection = USBPortEnumerator.GetCOMPortNumberForUSBDevice("0403", "6015")
                        ' Collection is 1-based, so index 0 means ports(1); with two dongles "1"
                        ' picks ports(2) and "2" fails. A non-numeric port throws and ends in the
                        ' failure path below.
                        If ports.Count <= CInt(port) Then Return False
                        Return Init(PortType.PortComm, ports(CInt(port) + 1))
                    Case PortType.PortComm
                        ' 115200 baud; the other settings are SerialPort's defaults: 8 data bits,
                        ' no parity, one stop bit.
                        serial = New SerialPort(port, 115200)
                        serial.Open()
                        link = serial.BaseStream
                    Case PortType.PortTcp
                        tcp = New TcpClient()
                        tcp.Connect(port, TcpPort)
                        link = tcp.GetStream()
                End Select
                Dim queue As New BlockingCollection(Of String)
                Dim reader As New StreamReader(link, Text.Encoding.ASCII)
                ' Each link gets a fresh queue handed to its reader thread, so a thread left over
                ' from an earlier link keeps filling its old queue, not this one.
                answers = queue
                ' DataReceived never fires under Mono, so a thread of its own reads the lines.
                Dim thread As New Thread(Sub() ReadLines(reader, queue))
                thread.IsBackground = True
                thread.Start()
                If Request("HELLO") = "OK" Then Return True
            Catch ex As Exception
            End Try
            ' Reached on any exception or an answer other than OK; closing the stream also ends
            ' the reader thread.
            Deinit()
            ' Only the LAN route shows a message; the USB route returns the COM route's result
            ' directly from the recursive call above.
            If type = PortType.PortTcp Then MsgBox(GetMsg("tcp_no") & " " & port, MsgBoxStyle.Critical)
            Return False
        End Function

        Public Sub Deinit()
            Try
                If tcp IsNot Nothing Then tcp.Close()
                If serial IsNot Nothing Then serial.Close()
            Catch ex As Exception
            End Try
            tcp = Nothing
            serial = Nothing
            link = Nothing
        End Sub

        Public Sub AdvStart(ByVal mode As Integer, ByVal pswd As String)
            Request("ADV " & mode & " " & pswd)
        End Sub

        Public Sub AdvStop()
            Request("ADVSTOP")
        End Sub

        Public Sub ScanStart()
            ' Call from the UI thread so DEV lines are posted there. Clearing devices makes every
            ' sensor of this scan a new mireZa.
            context = SynchronizationContext.Current
            devices.Clear()
            scanning = True
            Request("SCAN")
        End Sub

        Public Sub ScanStop()
            Request("SCANSTOP")
            ' Cleared after the request, so DEV lines still queued for ShowAdvert are dropped once
            ' it runs.
            scanning = False
        End Sub

        Public Function GetDevice(ByVal addr As String) As mireZa
            Dim device As mireZa = Nothing
            devices.TryGetValue(addr, device)
            Return device
        End Function

        ''' <summary>
        ''' newAuth picks the AUTH/RESP challenge instead of LOGIN with the plain password. An AUTH
        ''' answer other than CHAL, such as ERR NODEV or Nothing on timeout, falls through to the
        ''' checks below and gives the no-answer message.
        ''' </summary>
        Public Function Login(ByVal addr As String, ByVal pswd As String, ByVal newAuth As Boolean) As Boolean
            Dim answer As String
            If newAuth Then
                answer = Request("AUTH " & addr)
                If answer IsNot Nothing AndAlso answer.StartsWith("CHAL ") Then
                    ' The challenge hex becomes 16 bytes, AesPswd encrypts them with the password,
                    ' and HexText sends the result as 32 uppercase hex digits.
                    answer = Request("RESP " & HexText(drareTia.modMain.AesPswd(HexBytes(answer.Substring(5)), pswd)))
                End If
            Else
                answer = Request("LOGIN " & addr & " " & pswd)
            End If
            If answer = "OK" Then Return True
            If answer = "ERR PSWD" Then
                MsgBox(GetMsg("pswd"), MsgBoxStyle.Exclamation)
            Else
                MsgBox(GetMsg("no_answer"), MsgBoxStyle.Exclamation)
            End If
            Return False
        End Function

        Public Sub Disconnect()
            Request("DISC")
        End Sub

        ' The records of the logged-in sensor; EvnFirmwarePercent tells the share received.
        Public Function ReadRecords() As List(Of mireZaRecord)
            Dim records As New List(Of mireZaRecord)
            Dim answer As String = Request("READ")
            Dim percent As Integer = 0
            ' Nothing on timeout, or any answer other than REC, gives an empty list.
            If answer Is Nothing OrElse Not answer.StartsWith("REC ") Then Return records
            Dim count As Integer = CInt(answer.Substring(4))
            ' The count lines are taken from the queue directly; if one takes over three seconds,
            ' the records so far are returned.
            Do While records.Count < count AndAlso answers.TryTake(answer, 3000)
                Dim f() As String = answer.Split(" "c)
                Dim rec As New mireZaRecord
                ' f(0) is "R"; the date and time fields join into one timestamp parsed with the
                ' invariant culture.
                rec.Time = Date.ParseExact(f(1) & " " & f(2), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                rec.Temp = Single.Parse(f(3), CultureInfo.InvariantCulture)
                rec.Hum = Single.Parse(f(4), CultureInfo.InvariantCulture)
                If f.Length > 5 Then rec.Press = Single.Parse(f(5), CultureInfo.InvariantCulture)
                records.Add(rec)
                ' Raised only when the whole percent changes: with 1440 records the 15th gives 1
                ' (1500 \ 1440) and the last gives 100. A count of 0 never enters the loop, so
                ' there is no division by zero.
                If records.Count * 100 \ count <> percent Then
                    percent = records.Count * 100 \ count
                    RaiseEvent EvnFirmwarePercent(percent)
                    ' Pumps pending window messages so the progress can be drawn while this loop
                    ' blocks.
                    Application.DoEvents()
                End If
            Loop
            Return records
        End Function

        Private Function Request(ByVal cmd As String) As String
            Dim answer As String = Nothing
            If link Is Nothing Then Return Nothing
            ' Left-over lines, such as a late answer to an earlier command, are dropped so that
            ' the next line taken is this command's answer.
            While answers.TryTake(answer)
            End While
            Try
                Dim data() As Byte = Text.Encoding.ASCII.GetBytes(cmd & vbLf)
                link.Write(data, 0, data.Length)
                link.Flush()
                ' Nothing on timeout or a failed write; DEV lines never arrive here, since
                ' ReadLines routes them away.
                If answers.TryTake(answer, 3000) Then Return answer
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Private Sub ReadLines(ByVal reader As StreamReader, ByVal queue As BlockingCollection(Of String))
            Try
                Do
                    Dim line As String = reader.ReadLine()
                    ' Nothing at the end of the stream; a closed link throws instead, caught
                    ' below; either way the thread ends.
                    If line Is Nothing Then Exit Do
                    If line.StartsWith("DEV ") Then
                        If context Is Nothing Then
                            ShowAdvert(line)
                        Else
                            context.Post(AddressOf ShowAdvert, line)
                        End If
                    Else
                        queue.Add(line)
                    End If
                Loop
            Catch ex As Exception
            End Try
        End Sub

        ' One sensor is one mireZa for the whole scan, updated by each of its advertisements.
        Private Sub ShowAdvert(ByVal line As Object)
            ' At most nine fields, so the name may hold spaces: in "DEV <addr> ... - Living room",
            ' f(8) is "Living room".
            Dim f() As String = CStr(line).Split(New Char() {" "c}, 9)
            Dim device As mireZa = Nothing
            ' Lines posted before ScanStop but run after it are ignored.
            If Not scanning Then Exit Sub
            If Not devices.TryGetValue(f(1), device) Then
                device = New mireZa
                devices(f(1)) = device
            End If
            device.Addr = f(1)
            device.Manuf = Convert.ToUInt16(f(2), 16)
            device.NonConn = (f(3) = "1")
            device.DirConn = (f(4) = "1")
            device.Rssi = CInt(f(5))
            device.Power = CInt(f(6))
            ' A "-" keeps the previous data, which stays Nothing until an advertisement carries
            ' some.
            If f(7) <> "-" Then device.Data = HexBytes(f(7))
            device.Name = f(8)
            ' Raised for each advertisement, always with the same object for one address within a
            ' scan.
            RaiseEvent NewName(device)
        End Sub

        Private Function HexBytes(ByVal hex As String) As Byte()
            ' An odd-length string drops its last digit; an empty one gives an empty array, since
            ' data(-1) has no elements. "0A1B" gives &H0A, &H1B.
            Dim data(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To data.Length - 1
                data(i) = Convert.ToByte(hex.Substring(2 * i, 2), 16)
            Next
            Return data
        End Function

        Private Function HexText(ByVal data() As Byte) As String
            ' Uppercase with the dashes removed: &H0A, &H1B gives "0A1B".
            Return BitConverter.ToString(data).Replace("-", "")
        End Function

        Private Function GetMsg(ByVal key As String) As String
            ' Key and language form one case label; any pair not listed, including no_answerEN and
            ' every key when Lang is neither PL nor EN, gives the English no-answer text.
            Select Case key & Lang
                Case "tcp_noPL"
                    Return "Dongiel LAN nie odpowiada:"
                Case "tcp_noEN"
                    Return "No answer from the LAN dongle at"
                Case "pswdPL"
                    Return "Złe hasło czujnika !"
                Case "pswdEN"
                    Return "Wrong password of the sensor!"
                Case "no_answerPL"
                    Return "Czujnik nie odpowiada !"
                Case Else
                    Return "The sensor does not answer!"
            End Select
        End Function
    End Module
End Namespace
