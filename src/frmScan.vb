' Drives a device scanner window: it picks a radio dongle (USB, serial or network), scans for
' nearby devices, lists them with decoded sensor tooltips, and lists saved data folders below
' them. At load, collPort is filled from USB enumeration, interfaces.txt and, through a background
' thread, UDP discovery replies. Each reply must carry an encrypted echo of a random challenge,
' and each accepted dongle is stored by name in collIpAddr. picScan_Click initialises the chosen
' dongle and starts timScan, which runs the scan; NewDevice fills rows from the NewName event.
' ShowFiles then adds folder rows after the device rows, and devicesCount is the boundary that
' click handlers use to tell the two kinds apart.
Imports System.Threading
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Globalization

Public Class frmScan
    ''' <summary>
    ''' True once a dongle has been initialised for the port at collPortOld; it gates Deinit and the
    ''' re-initialisation in picScan_Click.
    ''' </summary>
    Dim dongleFind As Boolean
    ''' <summary>
    ''' Number of device rows at the top of lsvDevices; rows at this index or later are data
    ''' folders.
    ''' </summary>
    Dim devicesCount As Integer
    Dim devicesIndex(999) As Integer
    ''' <summary>
    ''' One-based list of selectable interface names; item 1 is always "CSR 0", which picScan_Click
    ''' treats as the USB dongle.
    ''' </summary>
    Dim collPort As New Collection
    ''' <summary>
    ''' Maps a network dongle name (the key) to its IP address string, for the TCP branch of
    ''' picScan_Click.
    ''' </summary>
    Dim collIpAddr As New Collection
    ''' <summary>
    ''' Index into collPort of the port shown in lblPort; collPortOld is the index that was last
    ''' initialised.
    ''' </summary>
    Dim collPortIndex As Integer
    Dim collPortOld As Integer

    Dim UDP As New UdpClient
    Dim ThreadReceiveUdp As Thread
    Dim UDP_In As New UdpClient
    Dim RndStr As String
    Dim DeviceMenu As Boolean

    Private Sub frmScan_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the listener makes a blocked Receive in ReceiveUDP throw, which ends that
        ' thread's loop.
        UDP_In.Close()
        If dongleFind Then
            Deinit()
        End If
    End Sub


    Private Sub frmScan_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim pfad As String = New System.IO.FileInfo(Application.ExecutablePath).DirectoryName

        ' Only the two-letter culture prefix is kept, and anything but PL falls back to EN, so
        ' SetMenuLang only ever sees those two values.
        modMain.Lang = CultureInfo.CurrentCulture.ToString.ToUpper.Substring(0, 2)
        If modMain.Lang <> "PL" Then
            modMain.Lang = "EN"
        End If

        Me.Text = AppName & " " & modMain.Lang
        modMireza.Lang = modMain.Lang
        modMain.Init()
        SetMenuLang()

        CheckForIllegalCrossThreadCalls = False
        pnlTitle.BackColor = Color.FromArgb(51, 56, 60)
        picScan.BackColor = FindColor
        txtAdvPswd.BackColor = Color.FromArgb(51, 56, 60)
        txtAdvPswd.MaxLength = 16
        lsvDevices.ShowItemToolTips = True

        AddHandler modMireza.EvnFirmwarePercent, AddressOf ShowPercent

        If System.IO.File.Exists(pfad & "/logo.png") = True Then
            picLogo.Image = New System.Drawing.Bitmap(pfad & "/logo.png")
            ' A logo no taller than the title panel is centred vertically, e.g. a 30 px logo in a
            ' 50 px panel gets Top 10.
            If picLogo.Height <= pnlTitle.Height Then
                picLogo.Top = (pnlTitle.Height - picLogo.Height) / 2
            Else
                picLogo.Height = picLogo.Height
                picLogo.Top = 0
            End If
            picLogo.Left = Me.Width - picLogo.Width - 10
        Else
            picLogo.Visible = False
        End If

        ' The flags sit 42 and 74 px left of the logo, or of the form edge when there is no logo;
        ' frmScan_Resize repeats this layout.
        If picLogo.Visible = True Then
            picLogo.Left = Me.Width - picLogo.Width - 10
            picFlagPl.Left = picLogo.Left - 42
            picFlagEn.Left = picLogo.Left - 74
        Else
            picFlagPl.Left = Me.Width - 42
            picFlagEn.Left = Me.Width - 74
        End If

        AddHandler modMireza.NewName, AddressOf NewDevice
        ' Serial ports of matching USB devices are added after "CSR 0", so their collPort indices
        ' start at 2.
        Dim com_list As Collection = USBPortEnumerator.GetCOMPortNumberForUSBDevice("0403", "6015")
        collPort.Add("CSR 0")
        For Each f As Object In com_list
            collPort.Add(f)
        Next f
        ' Szukaj startowego portu
        collPortIndex = collPort.Count
        ' Searches from the last item down for the saved port name; if nothing matches, the loop
        ' leaves collPortIndex at 0.
        While collPortIndex >= 1
            If collPort(collPortIndex) = My.Settings.port Then
                Exit While
            End If
            collPortIndex = collPortIndex - 1
        End While
        ' Rozgloszenie
        SsdpSend()
        ' Interfejsy z pliku
        AddInterfacesFromFile()
        'Aktualizuj port
        If collPortIndex = 0 Then
            collPortIndex = 1
        End If
        collPortOld = collPortIndex
        lblPort.Text = collPort(collPortIndex)
        ' Drzewo
        ShowFiles()
    End Sub

    Private Sub SetMenuLang()
        Select Case modMireza.Lang
            Case "PL"
                cmsFile.Items(0).Text = "Otwórz"
                cmsFile.Items(1).Text = "Zmień nazwę"
                cmsFile.Items(2).Text = "Usuń"
                cmsFile.Items(3).Text = "Eksport danych ..."
                ' Menu texts are set by position, so the menu item order in the designer must
                ' match these indices.
                If cmsDevice.Items.Count >= 2 Then
                    cmsDevice.Items(0).Text = "Odczytaj dane i skasuj pamięć"
                    cmsDevice.Items(1).Text = "Tylko odczytaj dane"
                    cmsDevice.Items(2).Text = "Skasuj pamięć"
                End If
            Case "EN"
                cmsFile.Items(0).Text = "Open"
                cmsFile.Items(1).Text = "Rename"
                cmsFile.Items(2).Text = "Delete"
                cmsFile.Items(3).Text = "Data export ..."
                If cmsDevice.Items.Count >= 2 Then
                    cmsDevice.Items(0).Text = "Read data & clear memory"
                    cmsDevice.Items(1).Text = "Read data from memory"
                    cmsDevice.Items(2).Text = "Clear memory"
                End If
        End Select
    End Sub

    Private Sub AddInterfacesFromFile()
        Dim pfad As String = New System.IO.FileInfo(Application.ExecutablePath).DirectoryName
        Dim port As String
        Dim stream As StreamReader = Nothing
        Dim data() As String

        If File.Exists(pfad & "/interfaces.txt") Then
            Try
                stream = File.OpenText(pfad & "/interfaces.txt")
                While (Not stream.EndOfStream)
                    port = stream.ReadLine()
                    If port.StartsWith("COM") Then
                        collPort.Add(port)
                    ElseIf InStr(port, ",") > 0 Then
                        data = port.Split(","c)
                        collPort.Add(data(0))
                        ' A Collection key that is already present makes Add throw, and the
                        ' exception leaves the loop through the Finally block.
                        collIpAddr.Add(data(1), data(0))
                        port = data(0)
                    End If
                    If port = My.Settings.port Then
                        collPortIndex = collPort.Count
                        collPortOld = collPortIndex
                        lblPort.Text = collPort(collPortIndex)
                    End If
                End While

            Finally
                stream.Close()
            End Try
        End If

    End Sub
    
    ''' <summary>
    ''' Keeps the list filling the form below its top edge and re-anchors the logo and flags to the
    ''' right edge.
    ''' </summary>
    Private Sub frmScan_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        pnlTitle.Width = Me.Width
        lsvDevices.Width = Me.Width - 8
        lsvDevices.Height = Me.Height - lsvDevices.Top - 34
        If picLogo.Visible Then
            picLogo.Left = Me.Width - picLogo.Width - 10
            picFlagPl.Left = picLogo.Left - 42
            picFlagEn.Left = picLogo.Left - 74
        Else
            picFlagPl.Left = Me.Width - 42
            picFlagEn.Left = Me.Width - 74
        End If
    End Sub

    ''' <summary>
    ''' Starts a scan on the selected interface. A dongle is only initialised when none is active or
    ''' the user switched ports since the last one; switching first calls Deinit on the old dongle.
    ''' The saved port setting is updated only after a successful initialisation. The list is
    ''' cleared and advertising starts with the password text before timScan takes over.
    ''' </summary>
    Private Sub picScan_Click(sender As Object, e As EventArgs) Handles picScan.Click
        Dim retVal As Boolean

        ShowAction(True)
        lblWait.Text = GetStringMsg("dongle_find")
        If collPortIndex <> collPortOld Then
            If dongleFind Then
                Deinit()
            End If
            collPortOld = collPortIndex
            dongleFind = False
        End If
        If dongleFind = False Then
            ' Index 1 is the USB entry; labels starting with COM go to the serial path, and any
            ' other label is looked up in collIpAddr as a network dongle.
            If collPortIndex = 1 Then
                retVal = modMireza.Init(PortType.PortUsb, "0")
                If retVal = False Then
                    ShowAction(False)
                    MsgBox(GetStringMsg("dongle_no"), MsgBoxStyle.Critical)
                    Exit Sub
                End If
            ElseIf lblPort.Text.Substring(0, 3) = "COM" Then
                retVal = modMireza.Init(PortType.PortComm, lblPort.Text)
                If retVal = False Then
                    ShowAction(False)
                    MsgBox(GetStringMsg("dongle_no"), MsgBoxStyle.Critical)
                    Exit Sub
                End If
            Else
                retVal = modMireza.Init(PortType.PortTcp, collIpAddr(lblPort.Text))
                If retVal = False Then
                    ShowAction(False)
                    Exit Sub
                End If
            End If
        End If
        If dongleFind = False Then
            My.Settings.port = lblPort.Text
            My.Settings.Save()
            dongleFind = True
        End If
        lsvDevices.Items.Clear()
        AdvStart(0, txtAdvPswd.Text)
        timScan.Enabled = True
        devicesCount = 0

    End Sub

    ''' <summary>
    ''' Handles a NewName event. Only devices whose Manuf has bit 15 set and that pass DeviceShow
    ''' are listed. The icon key comes from the high byte of Manuf in hex; when bit 2 is set, a
    ''' "deve_" icon is tried first. Example: Manuf &amp;H9304 tries "deve_93", then "dev_93", then
    ''' "dev_0".
    ''' </summary>
    Private Sub NewDevice(ByVal device As mireZa)
        Dim image As String
        Dim item As ListViewItem = Nothing

        Debug.Print("N:" & device.Addr)
        Dim manuf As UInt16 = device.Manuf
        If device.Manuf And &H8000 Then
            If DeviceShow(device) Then
                If device.Manuf And &H4 Then
                    ' With bit 15 set, Hex always yields four digits, so the first two are the
                    ' high byte.
                    image = "deve_" & Hex(manuf).Substring(0, 2).ToLower
                    If imlIcons.Images.ContainsKey(image) = False Then
                        image = "dev_" & Hex(manuf).Substring(0, 2).ToLower
                    End If
                Else
                    image = "dev_" & Hex(manuf).Substring(0, 2).ToLower
                End If
                If imlIcons.Images.ContainsKey(image) = False Then
                    image = "dev_0"
                End If

                If device.Name <> "" Then
                    Debug.Print(device.Name & "   " & device.Manuf.ToString("X4"))
                    ' Devices flagged non-connectable without direct connection are shown in angle
                    ' brackets; Device_DoubleClick refuses to connect to these.
                    If device.NonConn And (device.DirConn = False) Then
                        item = lsvDevices.Items.Add("<" & device.Name & ">", image)
                    Else
                        item = lsvDevices.Items.Add(device.Name, image)
                    End If

                    ' The first 12 characters of Tag are the device address, which
                    ' Device_DoubleClick passes to GetDevice and Login; the RSSI is appended after
                    ' them.
                    item.Tag = device.Addr & device.Rssi.ToString
                    item.ToolTipText = MakeToolTip(device)
                    ' Only named devices are counted, matching the rows actually added, so
                    ' devicesCount stays the index of the first folder row.
                    devicesCount += 1
                End If
            End If
        End If
    End Sub

    Private scanStep As Integer
    ''' <summary>
    ''' Runs the scan as a sequence of timer ticks. Tick 0 stops advertising and starts the scan,
    ''' and ticks 0 to 9 show 0% to 90%. The eleventh tick stops the scan, sorts the device rows,
    ''' and adds the folder rows.
    ''' </summary>
    Private Sub timScan_Tick(sender As System.Object, e As System.EventArgs) Handles timScan.Tick
        If scanStep < 10 Then
            lblWait.Text = scanStep * 10 & "%"
            If scanStep = 0 Then
                AdvStop()
                ScanStart()
            End If
            scanStep += 1
        Else
            scanStep = 0
            ScanStop()
            timScan.Enabled = False
            ShowAction(False)
            lsvDevices.ListViewItemSorter = New ListViewItemComparer
            lsvDevices.Sort()
            ' Clearing the sorter after sorting stops ListView from sorting the folder rows that
            ' ShowFiles adds in among the devices, which would break the devicesCount boundary.
            lsvDevices.ListViewItemSorter = Nothing
            ShowFiles()
        End If
    End Sub

    ''' <summary>
    ''' Builds the multi-line tooltip: the address as six colon-separated hex pairs, an optional
    ''' low-battery block (Manuf bit 2), then the power and RSSI lines. After those come readings
    ''' decoded from the Data payload according to the high byte of Manuf.
    ''' </summary>
    Private Function MakeToolTip(ByVal device As mireZa) As String
        Dim data As String = device.Addr.Substring(0, 2) & ":" & device.Addr.Substring(2, 2) & ":" & device.Addr.Substring(4, 2) &
                             ":" & device.Addr.Substring(6, 2) & ":" & device.Addr.Substring(8, 2) & ":" & device.Addr.Substring(10, 2)
        data = data.ToUpper
        data += vbNewLine & "-----------------------------"

        If device.Manuf And &H4 Then
            data += vbNewLine & vbNewLine
            data += vbNewLine & "BATT: LOW !"
            data += vbNewLine & vbNewLine
            data += vbNewLine & "-----------------------------"
        End If

        data += vbNewLine & "Tx Power: " & device.Power.ToString & " dBm"
        data += vbNewLine & "Rx Rssi: " & device.Rssi.ToString & " dBm"

        If IsNothing(device.Data) Then
            Return data
        End If

        ' Only the high byte selects the decoder; low bits such as the battery flag and the output
        ' bit are read from device.Manuf itself.
        Dim manuf As UInt16 = device.Manuf And &HFF00

        If manuf = &H9300 Then ' Wilgotnosc
            Dim wsp As Single
            Dim pkt As UInt16

            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
            data += vbNewLine & "Humidity: " & GetHumidity(device.Data, 8).ToString("#0.00") & "%"
            ' The 16-bit word at offset 4 packs three 5-bit axis fields in bits 14-10, 9-5 and
            ' 4-0; if bit 15 is set, the axes are shown as unknown.
            pkt = BitConverter.ToUInt16(device.Data, 4)
            If (pkt And &H8000) Then
                data += vbNewLine & "XYZ: [?,?,?]"
            Else
                ' A field with bit 4 set is reduced by 31, e.g. 0x1E gives -1 and 0x11 gives -14,
                ' while 0x0F stays 15.
                wsp = (pkt >> 10) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += vbNewLine & "XYZ: [" & wsp.ToString
                wsp = (pkt >> 5) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString
                wsp = (pkt) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString & "]"
            End If
        ElseIf manuf = &H9200 Then ' Temperatura
            Dim pkt As UInt16
            Dim wsp As Single

            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
            pkt = BitConverter.ToUInt16(device.Data, 4)
            If (pkt And &H8000) Then
                data += vbNewLine & "XYZ: [?,?,?]"
            Else
                wsp = (pkt >> 10) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += vbNewLine & "XYZ: [" & wsp.ToString
                wsp = (pkt >> 5) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString
                wsp = (pkt) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString & "]"
            End If
        ElseIf manuf = &H9A00 Then ' kauza
            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
        ElseIf manuf = &H9B00 Then ' Meteo
            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
            data += vbNewLine & "Humidity: " & GetHumidity(device.Data, 8).ToString("#0.00") & "%"
        ElseIf manuf = &H9600 Then ' Dom
            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
            ' Bit 0 of Manuf is shown as the output state, 0 or 1.
            data += vbNewLine & "Out: " & (device.Manuf And 1).ToString
        ElseIf manuf = &H9100 Or manuf = &H9400 Then
            Dim wsp As Single
            Dim pkt As UInt16

            data += vbNewLine & "Temp: " & GetTemperature(device.Data, 6, manuf).ToString("#0.00") & "°C"
            pkt = BitConverter.ToUInt16(device.Data, 4)
            If (pkt And &H8000) Then
                data += vbNewLine & "XYZ: [?,?,?]"
            Else
                wsp = (pkt >> 10) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += vbNewLine & "XYZ: [" & wsp.ToString
                wsp = (pkt >> 5) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString
                wsp = (pkt) And &H1F
                If wsp And &H10 Then
                    wsp = wsp - 31
                End If
                data += "," & wsp.ToString & "]"
            End If
        ElseIf manuf = &H8200 Then ' Licznik
            Dim mode As Byte
            Dim unit1 As String
            Dim unit2 As String
            Dim wsp As Double
            Dim battval As Byte

            ' The top two bits of byte 7 pick the units: 00 gives kWh, 01 gives m³, and anything
            ' else gives impulses.
            mode = device.Data(7) And &HC0
            If (mode = &H0) Then
                unit1 = " kWh"
                unit2 = " kW"
            ElseIf (mode = &H40) Then
                unit1 = " m³"
                unit2 = " m³/min."
            Else
                unit1 = " imp"
                unit2 = " imp/min."
            End If
            ' The low bits of the word at offset 6 are the pulses-per-unit divisor; a zero divisor
            ' shows dashes instead of dividing.
            If BitConverter.ToUInt16(device.Data, 6) And &H1FF Then
                ' Rate per minute is 60 × the word at offset 0 ÷ the divisor, e.g. 50 pulses with
                ' divisor 1000 gives 3.00 kW.
                wsp = (60 * BitConverter.ToUInt16(device.Data, 0)) / (BitConverter.ToUInt16(device.Data, 6) And &H3FF)
                data += vbNewLine & "P: " & wsp.ToString("0.00") & unit2

                ' The 32-bit count starting at offset 2 divided by the divisor gives the running
                ' total in unit1.
                wsp = (BitConverter.ToUInt32(device.Data, 2)) / (BitConverter.ToUInt16(device.Data, 6) And &H3FF)
                data += vbNewLine & "∑: " & wsp.ToString("0.00") & unit1
            Else
                data += vbNewLine & "P: - -" & unit2
                data += vbNewLine & "∑: - -" & unit1
            End If
            ' The battery, light and daily values need at least 11 bytes, since the last read uses
            ' bytes 9 and 10.
            If device.Data.Length > 10 Then
                battval = device.Data(8) >> 4
                ' The battery nibble maps linearly from 1.8 V at step 2 in 0.12 V steps, e.g. a
                ' nibble of 7 gives 2.40 V.
                data += vbNewLine & "Batt: " & (1.8 + (battval - 2) * 0.12).ToString("0.00") & "V"

                ' The low nibble of byte 8 scales 0-15 to 0-100%, e.g. 15 gives 100%.
                data += vbNewLine & "Foto: " & (((device.Data(8) And &HF) * 100) / &HF).ToString("#0") & "%"

                data += vbNewLine & "Daily: " & ((BitConverter.ToUInt16(device.Data, 9)) And &H3FFF).ToString & unit1
            End If
        ElseIf manuf = &H8900 Then
            ' Accelerometer axes are big-endian signed words divided by 4; the magnetometer axes
            ' after them are shown raw.
            data += vbNewLine & "Ax:" & GetReverseInt16(device.Data, 1) / 4
            data += vbNewLine & "Ay:" & GetReverseInt16(device.Data, 3) / 4
            data += vbNewLine & "Az:" & GetReverseInt16(device.Data, 5) / 4
            data += vbNewLine & "Mx:" & GetReverseInt16(device.Data, 7).ToString
            data += vbNewLine & "My:" & GetReverseInt16(device.Data, 9).ToString
            data += vbNewLine & "Mz:" & GetReverseInt16(device.Data, 11).ToString
        End If

        ' Every 0x9xxx type carries a battery step in the top 4 bits of the word at offset 0,
        ' shown only when it is above 1.
        If (manuf And &HF000) = &H9000 Then
            Dim battval As Byte = BitConverter.ToUInt16(device.Data, 0) >> 12

            If battval > 1 Then
                data += vbNewLine & "Batt: " & (1.8 + (battval - 2) * 0.12).ToString("0.00") & "V"
            End If
        End If

        MakeToolTip = data
    End Function

    ''' <summary>
    ''' Reads a big-endian signed 16-bit value from index and index+1, e.g. bytes FF FE give -2.
    ''' </summary>
    Private Function GetReverseInt16(ByVal b() As Byte, ByVal index As UInt32) As Int16
        Dim retVal As Int16
        retVal = b(index)
        retVal = (retVal << 8) Or b(index + 1)
        Return retVal
    End Function

    Private Sub lsvDevices_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lsvDevices.AfterLabelEdit
        ' Editing is switched back off after each edit, so labels can only be edited through
        ' mnuName_Click.
        lsvDevices.LabelEdit = False
        ' A Nothing label means the edit was cancelled; an empty label is rejected so the folder
        ' is not renamed to nothing.
        If e.Label Is Nothing Then
            ' Not really a change
        ElseIf e.Label = "" Then
            e.CancelEdit = True
        Else
            If e.Label <> lsvDevices.SelectedItems(0).SubItems(0).Text Then
                ' Renaming the row renames the folder of the same name under FilePath, keeping
                ' rows and folders in step.
                Directory.Move(FilePath & "\" & lsvDevices.SelectedItems(0).SubItems(0).Text, FilePath & "\" & e.Label)
            End If
        End If
    End Sub

    Private Sub lsvDevices_DoubleClick(sender As Object, e As EventArgs) Handles lsvDevices.DoubleClick
        Device_DoubleClick()
    End Sub

    ''' <summary>
    ''' Opens the selected row. While the wait picture is visible, an action is already running and
    ''' the click is ignored. Folder rows go to FileClick. Device rows look up the device by its
    ''' address and log in with the advertising password, using the new authentication for four type
    ''' bytes. DeviceClick then reads the data, and the folder rows are rebuilt.
    ''' </summary>
    Public Sub Device_DoubleClick()
        If picWait.Visible Then
        ElseIf lsvDevices.SelectedItems(0).Index >= devicesCount Then
            FileClick(lsvDevices.SelectedItems(0).SubItems(0).Text)
        Else
            Dim device As mireZa = GetDevice(lsvDevices.SelectedItems(0).Tag.Substring(0, 12))

            ' CurrDevice and DeviceImage are set before the Nothing check, so they hold the lookup
            ' result even when the method exits.
            CurrDevice = device
            DeviceImage = imlIcons.Images(lsvDevices.SelectedItems(0).ImageKey)

            If IsNothing(CurrDevice) Then
                Exit Sub
            End If

            If CurrDevice.NonConn And (CurrDevice.DirConn = False) Then
                MsgBox(GetStringMsg("NonConn"), MsgBoxStyle.Exclamation, CurrDevice.Name)
                Exit Sub
            End If

            lblWait.Text = GetStringMsg("connecting")

            ShowAction(True)

            DevicePswd = txtAdvPswd.Text
            Dim new_auth As Boolean = False

            If (CurrDevice.Manuf And &HFF00) = &HB200 Or (CurrDevice.Manuf And &HFF00) = &HA200 Or (CurrDevice.Manuf And &HFF00) = &HB600 Or (CurrDevice.Manuf And &HFF00) = &HB300 Then
                new_auth = True
            End If

            If Login(lsvDevices.SelectedItems(0).Tag.Substring(0, 12), DevicePswd, new_auth) = False Then
                ' A failed login still calls Disconnect before the wait state is cleared.
                Disconnect()
                ShowAction(False)
                Exit Sub
            End If

            lblWait.Text = GetStringMsg("read_data")

            DeviceClick()
            ShowAction(False)

            ' Folder rows are removed from the end so that lower indices stay valid. ShowFiles
            ' then lists them again, including any folder the read just created.
            For i As Integer = lsvDevices.Items.Count - 1 To devicesCount Step -1
                lsvDevices.Items(i).Remove()
            Next
            ShowFiles()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the busy state. picWait.Visible doubles as the busy flag checked in
    ''' Device_DoubleClick, and the scan button and password box are disabled while busy.
    ''' </summary>
    Public Sub ShowAction(ByVal show As Boolean)
        If show Then
            lblWait.Visible = True
            picWait.Visible = True
            picScan.Enabled = False
            txtAdvPswd.Enabled = False
            Me.Cursor = Cursors.WaitCursor
        Else
            picWait.Visible = False
            lblWait.Visible = False
            picScan.Enabled = True
            txtAdvPswd.Enabled = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Adds a folder row for each direct subdirectory of FilePath holding at least one .csv file;
    ''' an empty FilePath or a missing directory adds nothing.
    ''' </summary>
    Private Sub ShowFiles()
        Dim file As String
        Dim files As String()
        Dim subdir As String()
        Dim l As Integer
        Dim c As String

        If FilePath = "" Then Exit Sub

        If System.IO.Directory.Exists(FilePath) Then
            subdir = System.IO.Directory.GetDirectories(FilePath)
            l = Len(FilePath)
            For Each c In subdir
                files = System.IO.Directory.GetFiles(c, "*.csv")
                If files.Length > 0 Then
                    ' Strips FilePath and the separator after it, e.g. "C:\data\dev1" with
                    ' FilePath "C:\data" gives "dev1".
                    file = c.Substring(l + 1)
                    lsvDevices.Items.Add(file, "folder")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handler for modMireza.EvnFirmwarePercent, registered in Load, showing progress in the wait
    ''' label.
    ''' </summary>
    Private Sub ShowPercent(ByVal percent As Byte)
        lblWait.Text = percent & "%"
    End Sub

    Private Sub lsvDevices_MouseClick(sender As Object, e As MouseEventArgs) Handles lsvDevices.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The devicesCount boundary picks the menu: folder rows get the file menu, and device
            ' rows get cmsDevice only when it has items.
            If lsvDevices.SelectedItems(0).Index >= devicesCount Then
                cmsFile.Show(lsvDevices, e.Location)
            ElseIf cmsDevice.Items.Count > 0 Then
                cmsDevice.Show(lsvDevices, e.Location)
            End If
        End If
    End Sub

    Private Sub mnuName_Click(sender As Object, e As EventArgs) Handles mnuName.Click
        lsvDevices.LabelEdit = True
        lsvDevices.SelectedItems(0).BeginEdit()
    End Sub

    Private Sub mnuOpen_Click(sender As Object, e As EventArgs) Handles mnuOpen.Click
        FileClick(lsvDevices.SelectedItems(0).SubItems(0).Text)
    End Sub

    Private Sub mnuDelete_Click(sender As Object, e As EventArgs) Handles mnuDelete.Click
        If MsgBox("Czy usunąć folder" & lsvDevices.SelectedItems(0).SubItems(0).Text, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
            ' Deletes the folder and all its contents recursively, then drops its row; device rows
            ' come first, so devicesCount stays valid.
            Directory.Delete(FilePath & "\" & lsvDevices.SelectedItems(0).SubItems(0).Text, True)
            lsvDevices.Items.Remove(lsvDevices.SelectedItems(0))
        End If
    End Sub

    Private Sub mnuExport_Click(sender As Object, e As EventArgs) Handles mnuExport.Click
        sfdExport.Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
        sfdExport.FilterIndex = 1
        sfdExport.RestoreDirectory = True
        If sfdExport.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileExport(lsvDevices.SelectedItems(0).SubItems(0).Text, sfdExport.FileName)
        End If
    End Sub


    Private Sub lblPort_Click(sender As Object, e As EventArgs) Handles lblPort.Click
        ChangePort()
    End Sub

    Private Sub picPort_Click(sender As Object, e As EventArgs) Handles picPort.Click
        ChangePort()
    End Sub

    ''' <summary>
    ''' Cycles through collPort and wraps from the last entry back to 1, e.g. with three entries, 3
    ''' goes to 1. The dongle is only switched on the next picScan_Click, which compares the index
    ''' with collPortOld.
    ''' </summary>
    Private Sub ChangePort()
        If collPortIndex < collPort.Count Then
            collPortIndex = collPortIndex + 1
        Else
            collPortIndex = 1
        End If
        lblPort.Text = collPort(collPortIndex)
    End Sub

    ''' <summary>
    ''' Broadcasts an SSDP M-SEARCH whose extra header carries 16 random bytes as hex (last byte
    ''' first), sent from local UDP port 1500 to the configured address on port 1900. The expected
    ''' reply token is then derived by encrypting those bytes with AesPswd, and a listener thread is
    ''' started on the same port. Any exception, such as an unparsable address, skips the listening
    ''' step.
    ''' </summary>
    Private Sub SsdpSend()
        Dim UDP As New UdpClient(1500)
        Dim tempBuff(15) As Byte
        Dim dataBuff As Byte()
        Dim dataStr As String
        Dim i As Integer
        Dim aesKey As String

        RndStr = ""
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(tempBuff)
        End Using
        For i = 0 To 15
            RndStr = RndStr & tempBuff(15 - i).ToString("X2")
        Next
        dataStr = "M-SEARCH * HTTP/1.1" & vbCrLf
        dataStr = dataStr & "Host:239.255.255.250:1900" & vbCrLf
        dataStr = dataStr & "ST:upnp:rootdevice" & vbCrLf
        dataStr = dataStr & "Man:" & Chr(34) & "ssdp:discover" & Chr(34) & vbCrLf
        dataStr = dataStr & "MX:1" & vbCrLf
        dataStr = dataStr & "CH.mireZa.pl: " & RndStr & vbCrLf
        dataStr = dataStr & vbCrLf

        dataBuff = System.Text.ASCIIEncoding.Default.GetBytes(dataStr)

        Try
            UDP.Connect(System.Net.IPAddress.Parse(My.Settings.ssdpAddr), 1900)
            UDP.Send(dataBuff, dataBuff.Length)
            ' The sending client must release port 1500 before UDP_In binds to the same port
            ' below.
            UDP.Close()
            UDP = Nothing

            aesKey = "<AES_KEY>"
            tempBuff = AesPswd(tempBuff, aesKey)
            ' The expected token is the encrypted bytes in hex with byte pairs in the order 14-15,
            ' 12-13, down to 0-1, and it must match what a dongle sends back.
            RndStr = ""
            RndStr &= tempBuff(14).ToString("X2")
            RndStr &= tempBuff(15).ToString("X2")
            RndStr &= tempBuff(12).ToString("X2")
            RndStr &= tempBuff(13).ToString("X2")
            RndStr &= tempBuff(10).ToString("X2")
            RndStr &= tempBuff(11).ToString("X2")
            RndStr &= tempBuff(8).ToString("X2")
            RndStr &= tempBuff(9).ToString("X2")
            RndStr &= tempBuff(6).ToString("X2")
            RndStr &= tempBuff(7).ToString("X2")
            RndStr &= tempBuff(4).ToString("X2")
            RndStr &= tempBuff(5).ToString("X2")
            RndStr &= tempBuff(2).ToString("X2")
            RndStr &= tempBuff(3).ToString("X2")
            RndStr &= tempBuff(0).ToString("X2")
            RndStr &= tempBuff(1).ToString("X2")

            UDP_In = New UdpClient(1500)
            ThreadReceiveUdp = New Thread(AddressOf ReceiveUDP)
            ' timSsdp ends discovery by closing UDP_In, which unblocks Receive and ends the
            ' thread.
            timSsdp.Enabled = True
            ThreadReceiveUdp.Start()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Runs on the discovery thread until UDP_In is closed. It accepts only replies that contain
    ''' the marker string, a non-empty MYNAME value and a response token equal to RndStr. Each
    ''' accepted dongle is added to collPort, and its sender address is stored by name in
    ''' collIpAddr.
    ''' </summary>
    Public Sub ReceiveUDP()
        Dim ep As New Net.IPEndPoint(Net.IPAddress.Any, 0) 'bind to all available IP addresses
        Dim rcvBuffer() As Byte
        Dim answer As String
        Dim index1 As Integer
        Dim index2 As Integer
        Dim dongleName As String
        Dim answerRnd As String
        Try
            Do While True 'Loop thread
                rcvBuffer = UDP_In.Receive(ep)
                answer = System.Text.ASCIIEncoding.Default.GetString(rcvBuffer)
                If InStr(answer, "mireZa-LAN") > 0 Then
                    Debug.Print(ep.Address.ToString)
                    index1 = InStr(answer, "MYNAME:")
                    ' InStr positions are one-based, and 7 is the length of "MYNAME:", so e.g.
                    ' "MYNAME:abc" with CRLF at position 11 yields length 11-1-7 = 3, "abc".
                    index2 = InStr(index1 + 1, answer, vbCrLf)
                    If (index1 > 0) And ((index2 - index1) > 7) Then
                        dongleName = Mid(answer, index1 + 7, index2 - index1 - 7)
                        index1 = InStr(answer, "RE.mireZa.pl: ")
                        ' index1 is one-based while Substring is zero-based, so index1 + 13 is the
                        ' first character after the 14-character header; 32 hex characters follow.
                        If answer.Length >= (index1 + 13 + 32) Then
                            answerRnd = answer.Substring(index1 + 13, 32)
                            If answerRnd = RndStr Then
                                ' Collections and lblPort belong to the UI thread, so the update
                                ' is marshalled there with Invoke. If a matching name is the saved
                                ' port, it becomes the selection.
                                Me.Invoke(Sub()
                                              collPort.Add(dongleName)
                                              collIpAddr.Add(ep.Address.ToString, dongleName)
                                              If dongleName = My.Settings.port Then
                                                  collPortIndex = collPort.Count
                                                  collPortOld = collPortIndex
                                                  lblPort.Text = collPort(collPortIndex)
                                              End If
                                          End Sub)
                            End If
                        End If
                    End If
                End If
            Loop
        Catch ex As Exception

        End Try
    End Sub

    Private Sub timSsdp_Tick(sender As Object, e As EventArgs) Handles timSsdp.Tick
        timSsdp.Enabled = False
        UDP_In.Close()
    End Sub

    ''' <summary>
    ''' Switching language updates both modules' Lang, the title and the context menus; other texts
    ''' refresh the next time they are fetched through GetStringMsg.
    ''' </summary>
    Private Sub picFlagPl_Click(sender As Object, e As EventArgs) Handles picFlagPl.Click
        modMain.Lang = "PL"
        modMireza.Lang = modMain.Lang
        Me.Text = AppName & " " & modMain.Lang
        SetMenuLang()
    End Sub

    Private Sub picFlagEn_Click(sender As Object, e As EventArgs) Handles picFlagEn.Click
        modMain.Lang = "EN"
        modMireza.Lang = modMain.Lang
        Me.Text = AppName & " " & modMain.Lang
        SetMenuLang()
    End Sub

    ''' <summary>
    ''' Reads clipboard text as hex and skips spaces before the first digit. Each pair of characters
    ''' 0-9 or A-F becomes one byte in pData, other characters are skipped, and parsing stops after
    ''' 32 bytes.
    ''' </summary>
    Private Sub pnlTitle_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlTitle.MouseDown
        Dim iData As IDataObject = Clipboard.GetDataObject
        Dim index As Integer
        Dim pData As Byte() = New Byte(32) {}

        If iData.GetDataPresent(DataFormats.Text) Then
            Dim strData As String = CType(iData.GetData(DataFormats.Text), String)
            strData = strData.ToUpper()
            Dim temp As String = ""
            Dim a As Integer
            For a = 0 To Len(strData) - 1
                Dim t As Integer = Asc(strData.Substring(a, 1))
                If (temp <> "" Or t <> 32) Then
                    If (t >= 48 And t <= 57) Or (t >= 65 And t <= 70) Then
                        temp &= Chr(t)
                        If (Len(temp) = 2) Then
                            pData(index) = Val("&h" & temp)
                            Debug.Print(index & " " & "0x" & temp)
                            temp = ""
                            index += 1
                            If (index > 31) Then
                                Exit Sub
                            End If
                        End If
                    Else
                        Debug.Print(t)
                    End If
                End If
            Next
        End If

    End Sub

End Class
