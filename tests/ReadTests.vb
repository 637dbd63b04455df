''' <summary>
''' Runs sensor reads from a scan through to the day files. Reading Kitchen must give three day
''' files, 1440 rows in the first day and pressure on the third day's last row. The folder must be
''' listed below the device, and a second read must append, doubling the first day to 2880 rows.
''' With the advertising password set to "wrong", Kitchen and Cellar must give the wrong-password
''' message while scanning stays enabled, and &lt;Boiler&gt; must give the NonConn message. After
''' the right password and a rescan, Cellar must read without a message and write two day files.
''' </summary>
Public Class ReadTests
    <Fact>
    Public Sub Read_WritesOneFileADayListsTheFolderAndAppends()
        If Directory.Exists(DataDir("Kitchen")) Then Directory.Delete(DataDir("Kitchen"), True)
        WithScan(Sub(form)
            Scan(form)
            Pick(form, "Kitchen")
            form.Device_DoubleClick()
            Dim days() As String = Directory.GetFiles(DataDir("Kitchen")).OrderBy(Function(f) f).ToArray()
            Assert.Equal({"Kitchen_2026_12_13.csv", "Kitchen_2026_12_14.csv", "Kitchen_2026_12_15.csv"}, days.Select(Function(f) Path.GetFileName(f)))
            Dim rows() As String = File.ReadAllLines(days(0))
            Assert.Equal(1440, rows.Length)
            Assert.Equal("2026-12-13 00:01:00;1;18.01;54.98", rows(1))
            Assert.Equal("2026-12-15 23:59:00;1;20;50;1013", File.ReadAllLines(days(2)).Last())
            Assert.Contains("Kitchen|folder", Items(form).Skip(6))
            Assert.Equal("Kitchen|dev_93", Items(form)(0))
            Pick(form, "Kitchen")
            form.Device_DoubleClick()
            Assert.Equal(2880, File.ReadAllLines(days(0)).Length)
        End Sub, "en-US", "LAN test", "LAN test,127.0.0.1")
    End Sub

    <Fact>
    Public Sub Login_WrongPasswordWritesNothingAndNewKindAnswersTheChallenge()
        If Directory.Exists(DataDir("Cellar")) Then Directory.Delete(DataDir("Cellar"), True)
        WithScan(Sub(form)
            form.txtAdvPswd.Text = "wrong"
            Scan(form)
            For Each name As String In {"Kitchen", "Cellar"}
                Pick(form, name)
                Assert.Equal({"Wrong password of the sensor!"}, Messages(AddressOf form.Device_DoubleClick))
                Assert.True(form.picScan.Enabled)
            Next
            Pick(form, "<Boiler>")
            Assert.Equal({GetStringMsg("NonConn")}, Messages(AddressOf form.Device_DoubleClick))
            Assert.False(Directory.Exists(DataDir("Cellar")))
            form.txtAdvPswd.Text = "cellar2"
            Scan(form)
            Pick(form, "Cellar")
            Assert.Empty(Messages(AddressOf form.Device_DoubleClick))
            Assert.Equal(2, Directory.GetFiles(DataDir("Cellar")).Length)
        End Sub, "en-US", "LAN test", "LAN test,127.0.0.1")
    End Sub
End Class
