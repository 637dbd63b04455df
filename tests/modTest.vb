Imports System.Globalization
Imports System.Reflection
Imports System.Threading

' Helpers that drive the program's forms as a user would, under Xvfb.
Module modTest
    Public ReadOnly ProgramDir As String = Path.GetDirectoryName(Application.ExecutablePath)
    Private ReadOnly uiQueue As New Concurrent.BlockingCollection(Of Action)
    Private uiThread As Thread

    ' Windows Forms under Mono hands posted work to the first thread that made a form, so every
    ' test that drives a form runs on that one thread.
    Public Sub OnUi(ByVal test As Action)
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each work As Action In uiQueue.GetConsumingEnumerable()
                                          work()
                                      Next
                                  End Sub) With {.IsBackground = True}
            uiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            uiQueue.Add(Sub()
                            Try
                                test()
                            Catch ex As Exception
                                failure = ex
                            End Try
                            done.Set()
                        End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Public Function DataDir(ByVal name As String) As String
        modMain.Init()
        Return Path.Combine(modMain.FilePath, name)
    End Function

    Public Sub WriteDay(ByVal folder As String, ByVal day As String, ParamArray rows() As String)
        Directory.CreateDirectory(DataDir(folder))
        File.WriteAllLines(Path.Combine(DataDir(folder), folder & "_" & day & ".csv"), rows)
    End Sub

    ' frmScan loaded as the program loads it, its SSDP search sent to this machine.
    Public Function LoadScan(ByVal culture As String, ByVal port As String, ParamArray interfaces() As String) As frmScan
        DongleStub.modDongle.Start(Path.Combine(ProgramDir, "sensors.txt"))
        Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Global.drareTia.My.MySettings.Default("ssdpAddr") = "127.0.0.1"
        Global.drareTia.My.MySettings.Default.port = port
        File.WriteAllLines(Path.Combine(ProgramDir, "interfaces.txt"), interfaces)
        Dim form As New frmScan
        form.Show()
        Return form
    End Function

    ' Runs the test on frmScan loaded as the program loads it, and closes the form after it.
    Public Sub WithScan(ByVal test As Action(Of frmScan), ByVal culture As String, ByVal port As String, ParamArray interfaces() As String)
        OnUi(Sub()
                 Dim form As frmScan = LoadScan(culture, port, interfaces)
                 Try
                     test(form)
                 Finally
                     CloseScan(form)
                 End Try
             End Sub)
    End Sub

    ' The SSDP receiver lets go of its port when timSsdp ends the discovery. The program has one
    ' frmScan for its life; a closed one of a test lets go of the driver's events too.
    Public Sub CloseScan(ByVal form As frmScan)
        PumpWhile(Function() form.timSsdp.Enabled)
        form.Close()
        For Each handlers As String In {"NewNameEvent", "EvnFirmwarePercentEvent"}
            GetType(modMireza).GetField(handlers, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Next
    End Sub

    Public Sub Scan(ByVal form As frmScan)
        CallPrivate(form, "picScan_Click", Nothing, EventArgs.Empty)
        PumpWhile(Function() form.timScan.Enabled)
    End Sub

    Public Function Pick(ByVal form As frmScan, ByVal name As String) As ListViewItem
        form.lsvDevices.SelectedItems.Clear()
        Dim item As ListViewItem = form.lsvDevices.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name)
        item.Selected = True
        Return item
    End Function

    Public Function Items(ByVal form As frmScan) As String()
        Return form.lsvDevices.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.ImageKey).ToArray()
    End Function

    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Sub PumpWhile(ByVal busy As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While busy() AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ' Runs the action and answers each message box it shows; returns their texts.
    Public Function Messages(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       texts.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                       box.DialogResult = answer
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Stop()
        Return texts
    End Function
End Module
