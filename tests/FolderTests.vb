''' <summary>
''' Checks the saved day files from the user's side: the chart form, renaming and deleting a device
''' folder, and export. The chart test writes three days for Porch. It expects the newest day to
''' open, a click at x 336 to show the 10:00 reading and Left to step to 09:59. Back must reach the
''' middle day, which shows the no-data label, and stop at the oldest, and next must stop at the
''' newest. An empty new name must be cancelled, a rename must move the folder while its file keeps
''' the old name, and a confirmed delete must remove folder and list item.
''' </summary>
Public Class FolderTests
    <Fact>
    Public Sub Chart_OpensTheNewestDayAndStepsBetweenTheOldestAndNewest()
        OnUi(Sub()
            If Directory.Exists(DataDir("Porch")) Then Directory.Delete(DataDir("Porch"), True)
            WriteDay("Porch", "2026_11_01", "2026-11-01 10:00:00;1;5;70", "2026-11-01 10:01:00;1;5.5;71")
            WriteDay("Porch", "2026_11_02", "2026-11-02 10:00:00;1;5")
            WriteDay("Porch", "2026_11_03", "2026-11-03 09:59:00;1;20;40;1010", "2026-11-03 10:00:00;1;21.25;42.5;1011")
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            modMain.Lang = "EN"
            FileClick("Porch")
            Dim chart As frmChart = Application.OpenForms.OfType(Of frmChart).Last()
            Try
                Application.DoEvents()
                Assert.Equal("Porch", chart.Text)
                Assert.Equal({"Tuesday", "11/03/2026"}, {chart.lblDay.Text, chart.lblDate.Text})
                Assert.False(chart.lblNoData.Visible)
                ' At two minutes a pixel, x = 36 + 600 / 2 is 10:00.
                CallPrivate(chart, "picChart1_MouseClick", chart.picChart1, New MouseEventArgs(MouseButtons.Left, 1, 336, 200, 0))
                Assert.True(chart.pnlInfo.Visible)
                Assert.Equal({"10:00", "21.25°C", "42.50%"}, {chart.lblInfoTime.Text, chart.lblInfoTemp.Text, chart.lblInfoHum.Text})
                CallPrivate(chart, "ProcessCmdKey", New Message(), Keys.Left)
                Assert.Equal({"09:59", "20.00°C"}, {chart.lblInfoTime.Text, chart.lblInfoTemp.Text})
                CallPrivate(chart, "picBack_Click", Nothing, EventArgs.Empty)
                Assert.Equal("11/02/2026", chart.lblDate.Text)
                Assert.True(chart.lblNoData.Visible)
                CallPrivate(chart, "picBack_Click", Nothing, EventArgs.Empty)
                CallPrivate(chart, "picBack_Click", Nothing, EventArgs.Empty)
                Assert.Equal("11/01/2026", chart.lblDate.Text)
                Assert.False(chart.lblNoData.Visible)
                For i As Integer = 1 To 3
                    CallPrivate(chart, "picNext_Click", Nothing, EventArgs.Empty)
                Next
                Assert.Equal("11/03/2026", chart.lblDate.Text)
            Finally
                chart.Close()
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub Folders_RenameRefusesAnEmptyNameAndDeleteRemovesFolderAndItem()
        For Each name As String In {"Shed", "Barn"}
            If Directory.Exists(DataDir(name)) Then Directory.Delete(DataDir(name), True)
        Next
        WriteDay("Shed", "2026_12_01", "2026-12-01 10:00:00;1;20;40")
        WithScan(Sub(form)
            Dim item As ListViewItem = Pick(form, "Shed")
            Dim edit As New LabelEditEventArgs(item.Index, "")
            CallPrivate(form, "lsvDevices_AfterLabelEdit", form.lsvDevices, edit)
            Assert.True(edit.CancelEdit)
            Assert.True(Directory.Exists(DataDir("Shed")))
            CallPrivate(form, "lsvDevices_AfterLabelEdit", form.lsvDevices, New LabelEditEventArgs(item.Index, "Barn"))
            Assert.False(Directory.Exists(DataDir("Shed")))
            Assert.True(File.Exists(Path.Combine(DataDir("Barn"), "Shed_2026_12_01.csv")))
            item.Text = "Barn"
            Messages(Sub() CallPrivate(form, "mnuDelete_Click", Nothing, EventArgs.Empty), DialogResult.Yes)
            Assert.False(Directory.Exists(DataDir("Barn")))
            Assert.DoesNotContain("Barn|folder", Items(form))
        End Sub, "en-US", "")
    End Sub

    <Fact>
    Public Sub Export_WritesEveryRowOfTheDayFilesOldestDayFirst()
        If Directory.Exists(DataDir("Loft")) Then Directory.Delete(DataDir("Loft"), True)
        WriteDay("Loft", "2026_10_02", "2026-10-02 08:00:00;1;19;50", "2026-10-02 08:01:00;1;19.5;51")
        WriteDay("Loft", "2026_10_01", "2026-10-01 23:59:00;1;18;49")
        Dim target As String = Path.GetTempFileName()
        FileExport("Loft", target)
        Assert.Equal({"2026-10-01 23:59:00;1;18;49", "2026-10-02 08:00:00;1;19;50", "2026-10-02 08:01:00;1;19.5;51"}, File.ReadAllLines(target))
    End Sub
End Class
