''' <summary>
''' Drives frmScan through the modTest helpers on the one UI thread. Each fact loads the form with a
''' culture, a saved port and an interfaces list, invokes its private click handlers by reflection,
''' and checks the device list, the tooltips or the message boxes. The theory calls the private
''' MakeToolTip on a hand-built mireZa record, so decoding is checked without any scan. Scan returns
''' only once timScan has stopped, so the list is read after each scan ends.
''' </summary>
Public Class ScanTests
    <Fact>
    Public Sub Scan_ListsEachSensorOncePerScanSortedWithIconAndTooltip()
        WithScan(Sub(form)
            form.txtAdvPswd.Text = "garden1"
            ' Each entry is item text and image key joined by a pipe, the same shape that Items
            ' builds.
            Dim sensors() As String = {"Kitchen|dev_93", "Cellar|dev_b2", "<Boiler>|dev_96", "Freezer|deve_92", "Garden|dev_9b", "Power meter|dev_82"}
            Scan(form)
            Assert.Equal(sensors, Items(form).Take(6))
            ' A second scan must give the same first six entries, so a rescan does not add
            ' duplicate sensors.
            Scan(form)
            Assert.Equal(sensors, Items(form).Take(6))
            ' Every entry after the sensors must be a data folder.
            Assert.DoesNotContain(Items(form).Skip(6), Function(i) Not i.EndsWith("|folder"))
            ' Pick clears the selection and selects the Kitchen item before its tooltip is read.
            Assert.Equal("D4:C0:FF:EE:00:93" & vbNewLine & "-----------------------------" & vbNewLine & "Tx Power: 4 dBm" & vbNewLine & "Rx Rssi: -58 dBm" &
                         vbNewLine & "Temp: 21.50°C" & vbNewLine & "Humidity: 45.20%" & vbNewLine & "XYZ: [1,1,1]" & vbNewLine & "Batt: 2.88V", Pick(form, "Kitchen").ToolTipText)
        End Sub, "en-US", "LAN test", "LAN test,127.0.0.1")
    End Sub

    <Fact>
    Public Sub Scan_PortWithoutDongleShowsMessageAndStaysUsable()
        WithScan(Sub(form)
            ' Messages wraps the click because a message box blocks the call until the helper's
            ' timer answers it with OK.
            Assert.Equal({"No dongle found on this port!"}, Messages(Sub() CallPrivate(form, "picScan_Click", Nothing, EventArgs.Empty)))
            ' After the failed search the form must be idle again: scan enabled and the wait
            ' picture hidden.
            Assert.True(form.picScan.Enabled)
            Assert.False(form.picWait.Visible)
        End Sub, "en-US", "COM_NONE", "COM_NONE")
    End Sub

    ' Advertised bytes as the tooltip reads them: readings in hundredths, battery in the top nibble.
    <Theory>
    <InlineData(&H9200, "0070000000800A08", "XYZ: [?,?,?]|Temp: 20.58°C|Batt: 2.40V")>
    <InlineData(&H9304, "00B00000A17BF6FF3412", "BATT: LOW !|Temp: -0.10°C|Humidity: 46.60%|XYZ: [-1,-2,1]")>
    <InlineData(&H9A00, "00100000000034FE", "Temp: -4.60°C")>
    <InlineData(&H9B00, "00C000000000D2041027", "Temp: 12.34°C|Humidity: 100.00%|Batt: 3.00V")>
    <InlineData(&H9601, "0000000000005014", "Temp: 52.00°C|Out: 1")>
    <InlineData(&H9400, "0020000001800100", "Temp: 0.01°C|XYZ: [?,?,?]")>
    <InlineData(&H8240, "320040E20100E843B76400", "P: 3.00 m³/min.|∑: 123.46 m³|Batt: 2.88V|Foto: 47%|Daily: 100 m³")>
    <InlineData(&H8200, "320040E20100E803B764", "P: 3.00 kW|∑: 123.46 kWh")>
    <InlineData(&H8200, "0000000000000000", "P: - - kW|∑: - - kWh")>
    <InlineData(&H8900, "00FFFC0008000400640000FF9C", "Ax:-1|Ay:2|Az:1|Mx:100|My:0|Mz:-100")>
    Public Sub Tooltip_DecodesEachSensorType(ByVal manuf As Integer, ByVal data As String, ByVal lines As String)
        ' This runs on the UI thread because it creates a frmScan, although the form is never
        ' shown.
        OnUi(Sub()
            Dim device As New mireZa With {.Addr = "D4C0FFEE0001", .Manuf = manuf, .Rssi = -60, .Power = 4,
                .Data = Enumerable.Range(0, data.Length \ 2).Select(Function(i) Convert.ToByte(data.Substring(2 * i, 2), 16)).ToArray()}
            ' The expected texts use dots as decimal separators, so the culture is fixed before
            ' the tooltip is built.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim tip As String = CallPrivate(New frmScan, "MakeToolTip", device)
            For Each line As String In lines.Split("|"c)
                ' Each expected line only has to follow some newline in the tip, so the order of
                ' lines is not checked.
                Assert.Contains(vbNewLine & line, tip)
            Next
        End Sub)
    End Sub
End Class
