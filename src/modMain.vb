Imports System.IO
Imports System.Security.Cryptography

Module modMain
    ''' <summary>
    ''' Only "PL" picks Polish in GetStringMsg; any other value gives English. modMireza has a Lang
    ''' field of its own, so setting this one leaves that module's messages unchanged.
    ''' </summary>
    Public Lang As String = "EN"
    Public Const AppName As String = "drareTia"
    Public FindColor As Color = Color.FromArgb(&H1B, &HC6, &HB4)
    ''' <summary>
    ''' Empty until Init sets it to the AppName folder under My Documents; DeviceClick, FileClick's
    ''' data and FileExport build paths on it, so Init must run first.
    ''' </summary>
    Public FilePath As String = ""

    Public CurrDevice As mireZa
    Public DeviceImage As Image
    Public DevicePswd As String

    Private shownDevices As New List(Of mireZa)

    Public Sub Init()
        FilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), AppName)
        Directory.CreateDirectory(FilePath)
    End Sub

    ''' <summary>
    ''' A key with no case comes back unchanged in both languages, so a missing translation shows
    ''' the key itself.
    ''' </summary>
    Public Function GetStringMsg(ByVal key As String) As String
        Dim pl As String = key
        Dim en As String = key
        Select Case key
            Case "dongle_find"
                pl = "Szukam dongla ..."
                en = "Looking for the dongle ..."
            Case "dongle_no"
                pl = "Nie znaleziono dongla na tym porcie !"
                en = "No dongle found on this port!"
            Case "NonConn"
                pl = "Czujnik nie przyjmuje połączeń. Wpisz jego hasło i skanuj ponownie."
                en = "The sensor takes no connection. Enter its password and scan again."
            Case "connecting"
                pl = "Łączenie ..."
                en = "Connecting ..."
            Case "read_data"
                pl = "Odczyt danych ..."
                en = "Reading data ..."
        End Select
        If Lang = "PL" Then Return pl
        Return en
    End Function

    ' modMireza hands on the same mireZa for every advertisement of a sensor in one scan.
    Public Function DeviceShow(ByVal device As mireZa) As Boolean
        ' mireZa has no Equals of its own, so Contains compares references: each sensor object is
        ' shown once, but ScanStart clears modMireza's dictionary, so a sensor seen in the next
        ' scan is a new object and is shown again.
        If shownDevices.Contains(device) Then Return False
        shownDevices.Add(device)
        Return True
    End Function

    ' Readings are little-endian hundredths: Int16 of °C, UInt16 of %.
    Public Function GetTemperature(ByVal data() As Byte, ByVal index As Integer, ByVal manuf As UInt16) As Single
        ' Example: bytes 34 08 read as 0x0834 = 2100, giving 21.0; FF FF is -1, giving -0.01. The
        ' / on integers yields a Double, narrowed to Single.
        Return BitConverter.ToInt16(data, index) / 100
    End Function

    Public Function GetHumidity(ByVal data() As Byte, ByVal index As Integer) As Single
        ' Unsigned, so FF FF gives 655.35 rather than a negative value.
        Return BitConverter.ToUInt16(data, index) / 100
    End Function

    ' AES-128 of one block; the key is the text's bytes, cut or padded with zeros to 16.
    Public Function AesPswd(ByVal data() As Byte, ByVal key As String) As Byte()
        Dim keyBytes(15) As Byte
        Dim keyText() As Byte = Text.Encoding.UTF8.GetBytes(key)
        Array.Copy(keyText, keyBytes, Math.Min(16, keyText.Length))
        Using aes As Aes = Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.None
            aes.Key = keyBytes
            ' TransformFinalBlock takes bytes 0 to 15 of data, so data needs at least 16 bytes,
            ' and with no padding the result is exactly one 16-byte block; Login sends it back
            ' hex-encoded as RESP.
            Return aes.CreateEncryptor().TransformFinalBlock(data, 0, 16)
        End Using
    End Function

    ''' <summary>
    ''' Needs a logged-in sensor in CurrDevice. Rows are grouped by day into files named
    ''' Name_yyyy_MM_dd.csv; the sorted dictionary writes them in name order, and AppendAllText adds
    ''' to existing files, so reading the same sensor twice duplicates its rows.
    ''' </summary>
    Public Sub DeviceClick()
        Dim folder As String = Path.Combine(FilePath, CurrDevice.Name)
        Dim days As New SortedDictionary(Of String, Text.StringBuilder)
        For Each rec As mireZaRecord In ReadRecords()
            Dim dayFile As String = Path.Combine(folder, CurrDevice.Name & rec.Time.ToString("_yyyy_MM_dd") & ".csv")
            Dim rows As Text.StringBuilder = Nothing
            If Not days.TryGetValue(dayFile, rows) Then
                rows = New Text.StringBuilder
                days(dayFile) = rows
            End If
            ' Row layout is time;1;temperature;humidity, for example "yyyy-MM-dd
            ' HH:mm:ss;1;18.01;54.98"; Single.ToString follows the current culture's decimal
            ' separator.
            rows.Append(rec.Time.ToString("yyyy-MM-dd HH:mm:ss") & ";1;" & rec.Temp.ToString & ";" & rec.Hum.ToString)
            ' A pressure of 0 is taken as absent, so rows without pressure keep four fields, and a
            ' reading of exactly 0 is left out as well.
            If rec.Press <> 0 Then rows.Append(";" & rec.Press.ToString)
            rows.AppendLine()
        Next
        ' The folder is made only when something was read, so an empty or failed read leaves no
        ' folder behind.
        If days.Count > 0 Then Directory.CreateDirectory(folder)
        For Each day In days
            File.AppendAllText(day.Key, day.Value.ToString)
        Next
        ' DISC goes out whether or not any record arrived.
        Disconnect()
    End Sub

    Public Sub FileClick(ByVal name As String)
        Dim chart As New frmChart
        chart.DeviceName = name
        chart.Show()
    End Sub

    Public Sub FileExport(ByVal name As String, ByVal file As String)
        Dim days() As String = Directory.GetFiles(Path.Combine(FilePath, name), "*.csv")
        ' Names share the device prefix and a zero-padded date, so sorting them puts the oldest
        ' day first regardless of the order GetFiles returns.
        Array.Sort(days)
        ' StreamWriter replaces any existing target file.
        Using sw As New StreamWriter(file)
            For Each day As String In days
                For Each line As String In IO.File.ReadAllLines(day)
                    sw.WriteLine(line)
                Next
            Next
        End Using
    End Sub
End Module
