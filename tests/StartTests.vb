Imports System.Net.Sockets

''' <summary>
''' Covers startup (title, menus, saved port, data folders), the port cycle, the SSDP search and its
''' receiver thread, and switching the language.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_ShowsTitleSavedPortPortListAndDataFolders()
        WriteDay("Attic", "2026_12_01", "2026-12-01 10:00:00;1;20;40")
        ' An empty folder with no CSV day file must not appear in the list, unlike Attic.
        Directory.CreateDirectory(DataDir("NoCsv"))
        WithScan(Sub(form)
            Assert.Equal("drareTia EN", form.Text)
            Assert.Equal("Open", form.cmsFile.Items(0).Text)
            Assert.Equal("COM9", form.lblPort.Text)
            Assert.Contains("Attic|folder", Items(form))
            Assert.DoesNotContain("NoCsv|folder", Items(form))
            ' Waits for SSDP discovery to end so the port list also holds the dongle it found.
            PumpWhile(Function() form.timSsdp.Enabled)
            Dim ports As New List(Of String)
            Do
                CallPrivate(form, "picPort_Click", Nothing, EventArgs.Empty)
                ports.Add(form.lblPort.Text)
            Loop Until form.lblPort.Text = "COM9" OrElse ports.Count > 10
            Assert.Equal("mireZa-LAN 01", ports(0))
            Assert.Equal("CSR 0", ports(1))
            ' The cycle ends with the interfaces.txt entries in file order, back at the saved
            ' port.
            Assert.Equal({"LAN test", "COM9"}, ports.Skip(ports.Count - 2))
        End Sub, "en-US", "COM9", "LAN test,127.0.0.1", "", "COM9")
    End Sub

    <Fact>
    Public Sub Close_DuringTheSsdpSearchEndsItsReceiver()
        WithScan(Sub(form)
            Dim field = Function(name As String) form.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
            Dim receiver As Threading.Thread = field("ThreadReceiveUdp")
            ' Closing happens only after a LAN dongle has been found, so the search and its
            ' receiver thread are known to be running.
            PumpWhile(Function() Not CType(field("collPort"), Collection).Cast(Of String).Contains("mireZa-LAN 01"))
            form.Close()
            ' The receiver gets two seconds to exit after the close.
            PumpWhile(Function() receiver.IsAlive, 2)
            Assert.False(receiver.IsAlive)
        End Sub, "en-US", "")
    End Sub

    <Fact>
    Public Sub Ssdp_OnlyTheRightAnswerAddsALanDongle()
        WithScan(Sub(form)
            Dim answer As String = form.GetType().GetField("RndStr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
            Using udp As New UdpClient()
                ' Only the first reply echoes RndStr exactly; the second carries it reversed.
                For Each reply As String In {"Right" & vbCrLf & "RE.mireZa.pl: " & answer, "Wrong" & vbCrLf & "RE.mireZa.pl: " & StrReverse(answer)}
                    Dim data() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "mireZa-LAN" & vbCrLf & "MYNAME:" & reply & vbCrLf)
                    ' Both replies go to port 1500 on the loopback address, where the form's SSDP
                    ' receiver takes them.
                    udp.Send(data, data.Length, "127.0.0.1", 1500)
                Next
            End Using
            ' Both replies are handled before timSsdp stops, so collPort is checked only after
            ' that.
            PumpWhile(Function() form.timSsdp.Enabled)
            Dim ports As Collection = form.GetType().GetField("collPort", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
            Assert.Contains("Right", ports.Cast(Of String))
            Assert.DoesNotContain("Wrong", ports.Cast(Of String))
        End Sub, "en-US", "")
    End Sub

    <Fact>
    Public Sub Language_PolishLocaleAndFlagsSwitchTitleMenusAndMessages()
        WithScan(Sub(form)
            ' The pl-PL culture picks Polish at load, and an empty saved port leaves "CSR 0"
            ' shown.
            Assert.Equal("drareTia PL", form.Text)
            Assert.Equal("Otwórz", form.cmsFile.Items(0).Text)
            Assert.Equal("CSR 0", form.lblPort.Text)
            CallPrivate(form, "picFlagEn_Click", Nothing, EventArgs.Empty)
            Assert.Equal("drareTia EN", form.Text)
            Assert.Equal("Data export ...", form.cmsFile.Items(3).Text)
            ' The flags also switch the texts that GetStringMsg returns, not only the form's own
            ' captions.
            Assert.Equal("No dongle found on this port!", GetStringMsg("dongle_no"))
            CallPrivate(form, "picFlagPl_Click", Nothing, EventArgs.Empty)
            Assert.Equal("drareTia PL", form.Text)
            Assert.Equal("Usuń", form.cmsFile.Items(2).Text)
            Assert.Equal("Łączenie ...", GetStringMsg("connecting"))
            Assert.Equal("PL", modMireza.Lang)
        End Sub, "pl-PL", "")
    End Sub
End Class
