' Stand-in for the dongle, its sensors and a LAN dongle, for a machine that has none of them. It
' listens on 127.0.0.1 only: modMireza's protocol over TCP on port 5011 (the COM route reaches it
' through socat), and SSDP M-SEARCH on UDP port 1900, answered as a LAN dongle. Its sensors and
' their records come from the text file named at its start (see sensors.txt).
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading

Public Module modDongle
    Private Class Sensor
        Public Addr As String
        Public Name As String
        Public Manuf As UInt16
        Public NonConn As Boolean
        Public Pswd As String
        Public Rssi As String
        Public Power As String
        Public Data As Byte()
        Public Records As New List(Of String)
    End Class

    Private sensors As New List(Of Sensor)
    Private lanName As String
    Private lanKey As String
    Private started As Boolean

    Sub Main(ByVal args() As String)
        Start(args(0))
        If args.Length > 1 Then RegisterPort(args(1))
        Console.WriteLine("dongle stand-in ready")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Loads the sensors file and starts serving; a second call in the same process does nothing.
    Public Sub Start(ByVal file As String)
        If started Then Exit Sub
        started = True
        For Each line As String In IO.File.ReadAllLines(file)
            Dim f() As String = line.Split(";"c)
            Select Case f(0)
                Case "lan"
                    lanName = f(1)
                    lanKey = f(2)
                Case "dev"
                    Dim s As New Sensor With {.Addr = f(1), .Name = f(2), .Manuf = Convert.ToUInt16(f(3), 16),
                        .NonConn = (f(4) = "1"), .Pswd = f(5), .Rssi = f(6), .Power = f(7), .Data = HexBytes(f(8))}
                    ' Readings in the encoding of modMain.GetTemperature and GetHumidity.
                    If f(9) <> "" Then Array.Copy(BitConverter.GetBytes(CShort(Num(f(9)) * 100)), 0, s.Data, 6, 2)
                    If f(10) <> "" Then Array.Copy(BitConverter.GetBytes(CUShort(Num(f(10)) * 100)), 0, s.Data, 8, 2)
                    sensors.Add(s)
                Case "rec"
                    AddRecords(Find(f(1)), f)
            End Select
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 5011)
        listener.Start()
        Background(Sub()
                       Do
                           Dim client As TcpClient = listener.AcceptTcpClient()
                           Background(Sub() Serve(client))
                       Loop
                   End Sub)
        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1900))
        Background(Sub() AnswerSsdp(udp))
    End Sub

    ' Makes the port known as a USB dongle's, where USBPortEnumerator looks for it.
    ' Flushed at once, since Mono writes its registry to disk only a few seconds after a change.
    Public Sub RegisterPort(ByVal port As String)
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Enum\FTDIBUS\VID_0403+PID_6015+STUB\0000\Device Parameters")
        key.SetValue("PortName", port)
        key.Flush()
    End Sub

    ' rec;addr;first minute;last minute;temperature from;to;humidity from;to[;pressure from;to]:
    ' one record a minute, the readings going straight from the first values to the last.
    Private Sub AddRecords(ByVal s As Sensor, ByVal f() As String)
        Dim first As Date = Date.ParseExact(f(2), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        Dim minutes As Integer = (Date.ParseExact(f(3), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) - first).TotalMinutes
        For m As Integer = 0 To minutes
            Dim line As String = "R " & first.AddMinutes(m).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            For i As Integer = 4 To f.Length - 1 Step 2
                line &= " " & (Num(f(i)) + (Num(f(i + 1)) - Num(f(i))) * m / Math.Max(1, minutes)).ToString("0.00", CultureInfo.InvariantCulture)
            Next
            s.Records.Add(line)
        Next
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim reader As New StreamReader(client.GetStream(), Text.Encoding.ASCII)
        Dim writer As New StreamWriter(client.GetStream(), Text.Encoding.ASCII) With {.NewLine = vbLf, .AutoFlush = True}
        Dim wake As String = ""
        Dim scanning As Boolean
        Dim pending As Sensor = Nothing
        Dim current As Sensor = Nothing
        Dim challenge(15) As Byte
        Try
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim f() As String = line.Split(New Char() {" "c}, 3)
                Dim s As Sensor = If(f.Length > 1, Find(f(1)), Nothing)
                Dim answer As String = "OK"
                Select Case f(0)
                    Case "ADV"
                        wake = If(f.Length > 2, f(2), "")
                    Case "SCAN"
                        scanning = True
                        Background(Sub()
                                       While scanning
                                           For Each d As Sensor In sensors
                                               Dim woken As Boolean = d.Pswd <> "" AndAlso d.Pswd = wake
                                               SyncLock writer
                                                   writer.WriteLine(String.Join(" ", "DEV", d.Addr, d.Manuf.ToString("X4"), If(d.NonConn, "1", "0"),
                                                       If(woken, "1", "0"), d.Rssi, d.Power, If(d.Data.Length = 0, "-", HexText(d.Data)), d.Name))
                                               End SyncLock
                                           Next
                                           Thread.Sleep(300)
                                       End While
                                   End Sub)
                    Case "SCANSTOP"
                        scanning = False
                    Case "LOGIN"
                        If s Is Nothing OrElse NewKind(s) OrElse (s.NonConn AndAlso s.Pswd <> wake) Then
                            answer = "ERR NODEV"
                        ElseIf s.Pswd <> If(f.Length > 2, f(2), "") Then
                            answer = "ERR PSWD"
                        Else
                            current = s
                        End If
                    Case "AUTH"
                        If s Is Nothing OrElse Not NewKind(s) OrElse (s.NonConn AndAlso s.Pswd <> wake) Then
                            answer = "ERR NODEV"
                        Else
                            RandomNumberGenerator.Create().GetBytes(challenge)
                            pending = s
                            answer = "CHAL " & HexText(challenge)
                        End If
                    Case "RESP"
                        If pending IsNot Nothing AndAlso f(1) = HexText(Aes(challenge, pending.Pswd)) Then
                            current = pending
                        Else
                            answer = "ERR PSWD"
                        End If
                    Case "READ"
                        answer = "REC " & If(current Is Nothing, 0, current.Records.Count)
                        If current IsNot Nothing Then answer &= vbLf & String.Join(vbLf, current.Records)
                    Case "DISC"
                        current = Nothing
                End Select
                SyncLock writer
                    writer.WriteLine(answer)
                End SyncLock
            Loop
        Catch ex As Exception
        End Try
        scanning = False
        client.Close()
    End Sub

    ' Answers an M-SEARCH that carries a challenge as a LAN dongle does, after a short wait.
    Private Sub AnswerSsdp(ByVal udp As UdpClient)
        Do
            Dim sender As New IPEndPoint(IPAddress.Any, 0)
            Dim msg As String = Text.Encoding.ASCII.GetString(udp.Receive(sender))
            Dim index As Integer = msg.IndexOf("CH.mireZa.pl: ")
            If lanName Is Nothing OrElse Not msg.StartsWith("M-SEARCH") OrElse index < 0 Then Continue Do
            Dim chal As String = msg.Substring(index + 14, 32)
            Dim data(15) As Byte
            For i As Integer = 0 To 15
                data(i) = Convert.ToByte(chal.Substring(2 * (15 - i), 2), 16)
            Next
            data = Aes(data, lanKey)
            Dim answer As String = ""
            For i As Integer = 7 To 0 Step -1
                answer &= data(2 * i).ToString("X2") & data(2 * i + 1).ToString("X2")
            Next
            Thread.Sleep(500)
            Dim reply() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "SERVER: mireZa-LAN" & vbCrLf &
                "MYNAME:" & lanName & vbCrLf & "RE.mireZa.pl: " & answer & vbCrLf & vbCrLf)
            udp.Send(reply, reply.Length, sender)
        Loop
    End Sub

    Private Function NewKind(ByVal s As Sensor) As Boolean
        Return Array.IndexOf(New Integer() {&HB2, &HA2, &HB6, &HB3}, CInt(s.Manuf >> 8)) >= 0
    End Function

    Private Function Aes(ByVal data() As Byte, ByVal key As String) As Byte()
        Dim keyBytes(15) As Byte
        Dim keyText() As Byte = Text.Encoding.UTF8.GetBytes(key)
        Array.Copy(keyText, keyBytes, Math.Min(16, keyText.Length))
        Using cipher As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
            cipher.Mode = CipherMode.ECB
            cipher.Padding = PaddingMode.None
            cipher.Key = keyBytes
            Return cipher.CreateEncryptor().TransformFinalBlock(data, 0, 16)
        End Using
    End Function

    Private Function Find(ByVal addr As String) As Sensor
        Return sensors.Find(Function(s) s.Addr = addr)
    End Function

    Private Function Num(ByVal text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Function HexBytes(ByVal hex As String) As Byte()
        Dim data(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = Convert.ToByte(hex.Substring(2 * i, 2), 16)
        Next
        Return data
    End Function

    Private Function HexText(ByVal data() As Byte) As String
        Return BitConverter.ToString(data).Replace("-", "")
    End Function

    Private Sub Background(ByVal work As ThreadStart)
        Dim t As New Thread(work)
        t.IsBackground = True
        t.Start()
    End Sub
End Module
