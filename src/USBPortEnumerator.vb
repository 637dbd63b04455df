Namespace Global.mireZaLib

    Public Class USBPortEnumerator
        ' The COM ports of the USB serial devices with that VID and PID, as the FTDI driver records
        ' them in the registry.
        Public Shared Function GetCOMPortNumberForUSBDevice(ByVal vid As String, ByVal pid As String) As Collection
            Dim ports As New Collection
            Dim bus As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Enum\FTDIBUS")
            If bus Is Nothing Then Return ports
            For Each device As String In bus.GetSubKeyNames()
                If device.ToUpper.StartsWith("VID_" & vid & "+PID_" & pid) Then
                    For Each instance As String In bus.OpenSubKey(device).GetSubKeyNames()
                        Dim params As Microsoft.Win32.RegistryKey = bus.OpenSubKey(device & "\" & instance & "\Device Parameters")
                        If params IsNot Nothing AndAlso params.GetValue("PortName") IsNot Nothing Then ports.Add(params.GetValue("PortName"))
                    Next
                End If
            Next
            Return ports
        End Function
    End Class
End Namespace
