' Shows one day of a device's readings as a chart, with one file per day. On Shown the form lists
' and sorts the files under FilePath\DeviceName and opens the last one. readData fills the
' minute-indexed TempTab, HumTab and PressTab tables and NoData, ShowDate sets the date labels,
' and paintChart draws on a scale image chosen by mode, which Load sets from the screen width. The
' back and next buttons repeat the same three steps for a neighbouring file; paintChart must come
' last because it copies Text and lblDate.Text into the image. Clicks, arrow keys and the wheel
' move infoTime, and ShowInfo places pnlInfo on the chosen curve at that minute.
Imports System.Windows.Forms

Public Class frmChart
	Public DeviceName As String
	''' <summary>
	''' Full file paths sorted as strings; fileIndex is the position of the day currently shown.
	''' </summary>
	Private Files() As String
	Private fileIndex As Integer
	''' <summary>
	''' Each table is indexed by minute of day (0 to 1439); readData resets temperature to -100 and
	''' the others to 0, which the drawing and info routines treat as no reading.
	''' </summary>
	Private TempTab(1440) As Single
	Private HumTab(1440) As Single
	Private PressTab(1440) As Single
	''' <summary>
	''' Load sets only 1 (one pixel per minute) or 2 (one pixel per two minutes); the Case 3
	''' branches run only if mode is set to 3.
	''' </summary>
	Private mode As Integer
	''' <summary>
	''' Minute of day shown in the info panel; the handlers that change it keep it between 0 and
	''' 1439.
	''' </summary>
	Private infoTime As Integer
	''' <summary>
	''' True puts the panel on the humidity curve, False on the temperature curve.
	''' </summary>
	Private infoMode As Boolean				'Info Location Top/Bottom
	Private NoData As Boolean
	''' <summary>
	''' Yo is the pixel gap from the image bottom up to the time axis, and Xo is the pixel column of
	''' minute 0.
	''' </summary>
	Private Const Yo As Integer = 30
	Private Const Xo As Integer = 36
	''' <summary>
	''' Plotted width in pixels, 1440 or 720, used to reject clicks to the right of the plot.
	''' </summary>
	Private ChartWidth As UInteger

	Private Sub frmChart_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		If Asc(e.KeyChar) = Keys.Left And infoTime < 1439 Then infoTime += 1
		' Refreshes the panel after every character key, whether or not infoTime changed.
		ShowInfo()
	End Sub

	Private Sub frmChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		pnlTitle.BackColor = Color.FromArgb(&H33, &H38, &H3C)
		lblDay.BackColor = Color.FromArgb(&HCE, &HF1, &HED)
		lblDate.BackColor = Color.FromArgb(&HCE, &HF1, &HED)
		picBack.BackColor = Color.FromArgb(&H1B, &HC6, &HB4)
		picNext.BackColor = Color.FromArgb(&H1B, &HC6, &HB4)
		Select Case Lang
			Case "PL"
				lblNoData.Text = "Brak rekordów z wartością temperatury i wilgotności !"
			Case "EN"
				lblNoData.Text = "There are no records with temperature & humidity!"
		End Select
		lblInfoHum.ForeColor = Color.FromArgb(&H1B, &HC6, &HB4)
		lblInfoTemp.ForeColor = Color.FromArgb(&HFA, &H62, &H0)
		' Parenting the panel to the chart makes its Left and Top chart coordinates, which
		' ShowInfo relies on, and lets the transparent background show the plot.
		pnlInfo.Parent = picChart1
		pnlInfo.BackColor = Color.Transparent
		' Mode 1 needs room for 1440 plot pixels plus the Xo margin (36 + 1440 = 1476 inside a
		' 1512-pixel box); narrower screens get the half-width layout.
		If Screen.PrimaryScreen.Bounds.Width > 1528 Then
			mode = 1
			Width = 1518
			picChart1.Width = 1512
			ChartWidth = 1440
		Else
			mode = 2
			Width = 798
			picChart1.Width = 792
			ChartWidth = 720
		End If
		' Centres the no-data message using the form width just chosen.
		lblNoData.Left = (Width - lblNoData.Width) / 2
	End Sub

	Private Sub frmChart_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
		pnlTitle.Width = Width
	End Sub

	Private Sub frmChart_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		' A missing directory makes GetFiles throw; an empty one leaves fileIndex at -1, so
		' Files(fileIndex) throws.
		Files = System.IO.Directory.GetFiles(FilePath & "\" & DeviceName)
		' String order puts days in date order when names differ only in the date part read by
		' getDate, so the last entry is the latest day.
		Array.Sort(Files)
		fileIndex = Files.Length - 1
		readData(Files(fileIndex))
		ShowDate(getDate(Files(fileIndex)))
		' Text and lblDate.Text must both be set before paintChart, which draws them into the
		' bitmap.
		Text = DeviceName
		paintChart()
	End Sub

	Private Sub ShowDate(ByVal d As Date)
		' Any Lang other than PL or EN leaves both labels unchanged.
		Select Case Lang
			Case "PL"
				lblDate.Text = d.ToString("dd-MM-yyyy")
				Select Case d.DayOfWeek
					Case DayOfWeek.Sunday
						lblDay.Text = "niedziela"
					Case DayOfWeek.Monday
						lblDay.Text = "poniedziałek"
					Case DayOfWeek.Tuesday
						lblDay.Text = "wtorek"
					Case DayOfWeek.Wednesday
						lblDay.Text = "środa"
					Case DayOfWeek.Thursday
						lblDay.Text = "czwartek"
					Case DayOfWeek.Friday
						lblDay.Text = "piątek"
					Case DayOfWeek.Saturday
						lblDay.Text = "sobota"
				End Select
			Case "EN"
				' Joining the parts with a literal slash keeps the separator fixed, whereas a
				' "MM/dd/yyyy" format would use the current culture's date separator.
				lblDate.Text = d.ToString("MM") & "/" & d.ToString("dd") & "/" & d.ToString("yyyy")
				Select Case d.DayOfWeek
					Case DayOfWeek.Sunday
						lblDay.Text = "Sunday"
					Case DayOfWeek.Monday
						lblDay.Text = "Monday"
					Case DayOfWeek.Tuesday
						lblDay.Text = "Tuesday"
					Case DayOfWeek.Wednesday
						lblDay.Text = "Wednesday"
					Case DayOfWeek.Thursday
						lblDay.Text = "Thursday"
					Case DayOfWeek.Friday
						lblDay.Text = "Friday"
					Case DayOfWeek.Saturday
						lblDay.Text = "Saturday"
				End Select
		End Select

	End Sub

	Private Function getDate(ByVal file As String) As Date
		' Takes the 10 characters that end 4 before the end of the path, so a name shaped like
		' YYYY_MM_DD plus a dot and a three-letter extension yields year, month and day; other
		' shapes give wrong parts and can make the Date constructor throw.
		Dim Dt As String = file.Substring(file.Length - 14, 10)
		Dim tab() As String = Split(Dt, "_")
		Return New Date(Val(tab(0)), Val(tab(1)), Val(tab(2)))
	End Function

	Private Function readData(ByVal file As String) As Boolean
		Dim line As String
		Dim line_array() As String = Nothing
		Dim min As Integer = 0
		' Only indices 0 to 1439 are reset; element 1440 of each table is never written here.
		For min = 0 To 1440 - 1
			TempTab(min) = -100
			HumTab(min) = 0
			PressTab(min) = 0
		Next
		' Stays True unless at least one row is stored; painting and ShowInfo both check it.
		NoData = True
		Dim sr As New System.IO.StreamReader(file)
		While True
			line = sr.ReadLine()
			' Comparing a string to Nothing with = also matches an empty string, so reading stops
			' at the first blank line as well as at end of file.
			If line = Nothing Then Exit While
			line_array = line.Split(";")
			' Expected row is time;flag;temperature;humidity with an optional ;pressure, and only
			' rows whose flag parses to 1 are stored.
			If (line_array.Length > 2) Then
				Try
					If CDbl(line_array(1)) = 1 Then
						If line_array.Length = 4 Then
							Dim drd As Date = DateTime.Parse(line_array(0))
							' Minute of day: 13:45 gives 45 + 60 * 13 = 825. A later row for the
							' same minute overwrites the earlier one.
							min = drd.Minute + 60 * drd.Hour
							' A parse failure skips the rest of the row, but tables already
							' written for that minute keep their new values.
							TempTab(min) = Single.Parse(line_array(2))
							HumTab(min) = Single.Parse(line_array(3))
							NoData = False
						ElseIf line_array.Length = 5 Then
							Dim drd As Date = DateTime.Parse(line_array(0))
							min = drd.Minute + 60 * drd.Hour
							TempTab(min) = Single.Parse(line_array(2))
							HumTab(min) = Single.Parse(line_array(3))
							PressTab(min) = Single.Parse(line_array(4))
							NoData = False
						End If
					End If
				Catch ex As Exception
					'ignore
				End Try
			End If
		End While
		sr.Close()
		' Always True; callers ignore it and read NoData instead.
		Return True
	End Function

	''' <summary>
	''' Renders a fixed 480-by-300 plot in which each pixel column covers three minutes and each
	''' degree three pixels, with 0°C sitting 90 pixels above the axis.
	''' </summary>
	Private Sub paintChart3(ByRef pic As PictureBox)
		Dim bmp As Bitmap

		bmp = New Bitmap(pic.Width, pic.Height)
		Dim g As Graphics = Graphics.FromImage(bmp)

		Dim penGreyAxis As New Pen(Color.Gray, 1)
		Dim penGreyBoldAxis As New Pen(Color.Gray, 3)
		Dim fontScale As New Font("Tahoma", 8)
		Dim brushScale As New SolidBrush(Color.Black)
		Dim scaleFormat As New StringFormat
		Dim rectScale As New RectangleF(2, bmp.Height - Yo + 8, 100, 30)
		Dim penTemp As Pen = New Pen(Color.OrangeRed, 1)

		g.DrawLine(penGreyBoldAxis, Xo, bmp.Height - Yo, 516, bmp.Height - Yo)
		g.DrawLine(penGreyAxis, Xo, bmp.Height - Yo - 300, Xo, bmp.Height - Yo + 8)
		g.DrawLine(penGreyAxis, 516, bmp.Height - Yo - 300, 516, bmp.Height - Yo + 8)
		g.DrawLine(penGreyAxis, Xo, bmp.Height - Yo - 300, 516, bmp.Height - Yo - 300)

		Dim dashValues As Single() = {1, 3}
		Dim penLightGreyAxis As Pen = New Pen(Color.Gray, 1)
		penLightGreyAxis.DashPattern = dashValues

		Dim x As Integer
		Dim y As Integer

		For x = 1 To 7
			' The major grid every 60 pixels is 180 minutes, matching the three-hour labels; the
			' 20-pixel minor ticks mark hours.
			g.DrawLine(penGreyAxis, x * 60 + Xo, bmp.Height - Yo, x * 60 + Xo, bmp.Height - Yo + 8)
			g.DrawLine(penLightGreyAxis, x * 60 + Xo, bmp.Height - Yo - 300, x * 60 + Xo, bmp.Height - Yo)
		Next

		For x = 1 To 23
			g.DrawLine(penGreyAxis, x * 20 + Xo, bmp.Height - Yo, x * 20 + Xo, bmp.Height - Yo + 4)
		Next

		rectScale.X = 22
		g.DrawString("00:00", fontScale, brushScale, rectScale, scaleFormat)

		rectScale.X = 82
		g.DrawString("03:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 142
		g.DrawString("06:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 202
		g.DrawString("09:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 262
		g.DrawString("12:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 322
		g.DrawString("15:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 382
		g.DrawString("18:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 442
		g.DrawString("21:00", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.X = 502
		g.DrawString("24:00", fontScale, brushScale, rectScale, scaleFormat)

		' Horizontal lines every 30 pixels are 10°C steps; the solid one at 90 pixels is 0°C.
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 270, 516, bmp.Height - Yo - 270)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 240, 516, bmp.Height - Yo - 240)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 210, 516, bmp.Height - Yo - 210)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 180, 516, bmp.Height - Yo - 180)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 150, 516, bmp.Height - Yo - 150)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 120, 516, bmp.Height - Yo - 120)
		g.DrawLine(penGreyAxis, Xo, bmp.Height - Yo - 90, 516, bmp.Height - Yo - 90)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - 60, 516, bmp.Height - Yo - 60)
		g.DrawLine(penLightGreyAxis, Xo, bmp.Height - Yo - Yo, 516, bmp.Height - Yo - Yo)

		rectScale.X = 6
		' Each label sits 6 pixels above its grid line, so the -20°C line at 30 pixels uses Xo
		' (36) as the label offset.
		rectScale.Y = bmp.Height - Yo - Xo
		g.DrawString("-20°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 66
		g.DrawString("-10°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 96
		g.DrawString("  0°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 126
		g.DrawString("10°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 156
		g.DrawString("20°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 186
		g.DrawString("30°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 216
		g.DrawString("40°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 246
		g.DrawString("50°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 276
		g.DrawString("60°C", fontScale, brushScale, rectScale, scaleFormat)
		rectScale.Y = bmp.Height - Yo - 306
		g.DrawString("70°C", fontScale, brushScale, rectScale, scaleFormat)

		For x = 1 To 479
			'draw line p1 To p2
			y = 3 * TempTab(3 * x - 3) + 90
			Dim y2 As Integer = 3 * TempTab(3 * x) + 90
			If (y2 > 0) And (y > 0) Then
				g.DrawLine(penTemp, x + Xo - 1, bmp.Height - Yo - y, x + Xo, bmp.Height - Yo - y2)
			End If
		Next

		g.Dispose()
		pic.SizeMode = PictureBoxSizeMode.AutoSize
		pic.Image = bmp
	End Sub

	''' <summary>
	''' Half-width renderer over the scale_m.png background. Column x joins minutes 2x-2 and 2x;
	''' temperature uses 4 pixels per degree with 0°C 120 pixels above the axis, and humidity uses 4
	''' pixels per percent.
	''' </summary>
	Private Sub paintChart2(ByRef pic As PictureBox)
		Dim img As Bitmap
		Dim textFormat As New StringFormat
		Dim rectText As New RectangleF(2, 0, 100, 30)
		Dim tempMin As Single
		Dim tempMax As Single
		Dim avg As Single
		Dim count As Integer

		Dim installationDir As String = New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName
		Dim penHum As Pen = New Pen(Color.FromArgb(&H1B, &HC6, &HB4), 1)
		Dim penTemp As Pen = New Pen(Color.FromArgb(&HFA, &H62, &H0), 1)

		If IO.File.Exists(installationDir & "/scale_m.png") Then
			img = Image.FromFile(installationDir & "/scale_m.png", True)
		End If

		Dim g As Graphics = Graphics.FromImage(img)
		Dim x As Integer
		Dim y As Integer

		For x = 1 To 720 - 1
			'draw line p1 To p2
			y = 4 * TempTab(2 * x - 2) + 120
			' 25°C maps to 4 * 25 + 120 = 220 pixels; the -100 sentinel gives -280 and is not
			' drawn.
			Dim y2 As Integer = 4 * TempTab(2 * x) + 120
			If (y2 > 0) And (y > 0) Then g.DrawLine(penTemp, x + Xo - 1, img.Height - Yo - y, x + Xo, img.Height - Yo - y2)
		Next
		tempMin = 100
		tempMax = -100
		' Counts minute x only when it and the minute before both exceed -30°C, so a lone reading
		' does not affect min, max or average.
		For x = 1 To 1438
			If (TempTab(x - 1) > -30) And (TempTab(x) > -30) Then
				If (TempTab(x) > tempMax) Then tempMax = TempTab(x)
				If (TempTab(x) < tempMin) Then tempMin = TempTab(x)
				avg += TempTab(x)
				count += 1
			End If
		Next
		' -100 marks "no statistics", which the avg > -30 test below uses to skip the text.
		If count <> 0 Then avg /= count Else avg = -100
		For x = 1 To 720 - 1
			' Humidity segments are drawn only where both end minutes hold a nonzero reading.
			If (HumTab(2 * x - 2) > 0) And (HumTab(2 * x) > 0) Then
				y = 4 * HumTab(2 * x - 2)
				Dim y2 As Integer = 4 * HumTab(2 * x)
				g.DrawLine(penHum, x + Xo - 1, img.Height - Yo - y, x + Xo, img.Height - Yo - y2)
			End If
		Next

		Dim fontScale As New Font("Tahoma", 10)
		Dim brushScale As New SolidBrush(Color.Black)

		' All header text shares one row 418 pixels above the axis.
		rectText.Y = img.Height - Yo - 418
		If NoData Then
			lblNoData.Visible = True
		Else
			lblNoData.Visible = False
			If avg > -30 Then
				rectText.X = 366
				g.DrawString("avg= " & avg.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
				rectText.X = 266
				g.DrawString("min= " & tempMin.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
				rectText.X = 466
				g.DrawString("max= " & tempMax.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
			End If
		End If
		rectText.X = Xo
		g.DrawString(Me.Text, fontScale, brushScale, rectText, textFormat)
		rectText.X = 686
		g.DrawString(lblDate.Text, fontScale, brushScale, rectText, textFormat)
		' The pressure box sits 624 pixels right of Xo and 380 above the axis in this layout.
		ShowPressure(g, img.Height, 624, 380)
		g.Dispose()
		pic.SizeMode = PictureBoxSizeMode.AutoSize
		pic.Image = img
	End Sub

	''' <summary>
	''' Full-width renderer over scale_h.png with one pixel column per minute; scaling, statistics
	''' and header text follow paintChart2, with positions spread for the wider image.
	''' </summary>
	Private Sub paintChart1(ByRef pic As PictureBox)
		Dim img As Bitmap
		Dim textFormat As New StringFormat
		Dim rectText As New RectangleF(2, 0, 100, 30)
		Dim tempMax As Single
		Dim tempMin As Single
		Dim avg As Single
		Dim count As Integer

		Dim installationDir As String = New System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName
		Dim penHum As Pen = New Pen(Color.FromArgb(&H1B, &HC6, &HB4), 1)
		Dim penTemp As Pen = New Pen(Color.FromArgb(&HFA, &H62, &H0), 1)

		If IO.File.Exists(installationDir & "/scale_h.png") Then
			img = Image.FromFile(installationDir & "/scale_h.png", True)
		End If

		Dim g As Graphics = Graphics.FromImage(img)
		Dim x As Integer
		Dim y As Integer

		For x = 1 To 1440 - 1
			'draw line p1 To p2
			y = 4 * TempTab(x - 1) + 120
			Dim y2 As Integer = 4 * TempTab(x) + 120
			If (y2 > 0) And (y > 0) Then g.DrawLine(penTemp, x + Xo - 1, img.Height - Yo - y, x + Xo, img.Height - Yo - y2)
		Next
		tempMin = 100
		tempMax = -100
		For x = 1 To 1438
			If (TempTab(x - 1) > -30) And (TempTab(x) > -30) Then
				If (TempTab(x) > tempMax) Then tempMax = TempTab(x)
				If (TempTab(x) < tempMin) Then tempMin = TempTab(x)
				avg += TempTab(x)
				count += 1
			End If
		Next
		If count <> 0 Then avg /= count Else avg = -100
		For x = 1 To 1440 - 1
			If (HumTab(x - 1) > 0) And (HumTab(x) > 0) Then
				y = 4 * HumTab(x - 1)
				Dim y2 As Integer = 4 * HumTab(x)
				g.DrawLine(penHum, x + Xo - 1, img.Height - Yo - y, x + Xo, img.Height - Yo - y2)
			End If
		Next

		Dim fontScale As New Font("Tahoma", 10)
		Dim brushScale As New SolidBrush(Color.Black)

		rectText.Y = img.Height - Yo - 418
		If NoData Then
			lblNoData.Visible = True
		Else
			lblNoData.Visible = False
			If avg > -30 Then
				rectText.X = 726
				g.DrawString("avg= " & avg.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
				rectText.X = 626
				g.DrawString("min= " & tempMin.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
				rectText.X = 816
				g.DrawString("max= " & tempMax.ToString("#0.0") & "°C", fontScale, brushScale, rectText, textFormat)
			End If
		End If
		rectText.X = Xo
		g.DrawString(Me.Text, fontScale, brushScale, rectText, textFormat)
		rectText.X = 1406
		g.DrawString(lblDate.Text, fontScale, brushScale, rectText, textFormat)
		' Same pressure box, placed at 1340 for the wide layout.
		ShowPressure(g, img.Height, 1340, 380)
		g.Dispose()
		pic.SizeMode = PictureBoxSizeMode.AutoSize
		pic.Image = img
	End Sub

	''' <summary>
	''' Draws the day's mean pressure and, when readings span at least three hours, a trend arrow; x
	''' and y place the box relative to Xo and the axis.
	''' </summary>
	Private Sub ShowPressure(ByVal g As Graphics, ByVal Height As Integer, ByVal x As Integer, ByVal y As Integer)
		Dim cnt As Integer
		Dim pAvg As Single
		Dim rectText As New RectangleF(Xo + x + 6 - 40, Height - Yo - y + 20, 80, 18)
		Dim m As Integer
		Dim n As Integer
		Dim pAvg2 As Single
		Dim bgBrush As New SolidBrush(Color.FromArgb(&H80, &HD6, &HDA, &HCB))
		Dim foreBrush As New SolidBrush(Color.FromArgb(&HFF, &H41, &H69, &HE1))
		Dim textFont As New Font("Tahoma", 10)
		Dim scaleFormat As New StringFormat
		Dim i As Integer

		For i = 0 To 1440 - 1
			' Only values strictly between 720 and 1270 count, so the 0 sentinel and anything
			' outside that range are ignored.
			If ((PressTab(i) > 720) And (PressTab(i) < 1270)) Then
				pAvg += PressTab(i)
				cnt += 1
			End If
		Next
		' With no valid pressure reading, nothing is drawn.
		If cnt = 0 Then Exit Sub
		pAvg /= cnt
		g.FillRectangle(bgBrush, Xo + x - rectText.Width / 2, Height - Yo - y, 100, 40)
		g.DrawImage(My.Resources.pressure_16, Xo + x, Height - Yo - y + 4)
		g.DrawString(pAvg.ToString("#.#") & " hPa", textFont, foreBrush, rectText, scaleFormat)
		' After this loop i is the last valid minute, and the next loop finds the first; both
		' exist because cnt was nonzero.
		For i = 1440 - 1 To 0 Step -1
			If ((PressTab(i) > 720) And (PressTab(i) < 1270)) Then Exit For
		Next
		n = i
		For i = 0 To 1440 - 1
			If ((PressTab(i) > 720) And (PressTab(i) < 1270)) Then Exit For
		Next
		m = i

		If n - m < 180 Then Exit Sub	'jak dane sa mniej niż dla 3 godzin
		' Splits the covered span at its midpoint: a first valid minute of 60 and a last of 1000
		' give halves 0..530 and 531..1439. Each half contains one of the end readings, so neither
		' count below is zero.
		m = (m + n) / 2
		n = m + 1

		pAvg = 0
		cnt = 0
		For i = 0 To m
			If (PressTab(i) > 720) And (PressTab(i) < 1270) Then
				pAvg += PressTab(i)
				cnt += 1
			End If
		Next
		pAvg /= cnt

		pAvg2 = 0
		cnt = 0
		For i = n To 1440 - 1
			If ((PressTab(i) > 720) And (PressTab(i) < 1270)) Then
				pAvg2 += PressTab(i)
				cnt += 1
			End If
		Next
		pAvg2 /= cnt
		' A rise of more than 2 hPa from the first-half mean to the second shows an up arrow, a
		' fall of more than 2 shows a down arrow, and anything else a sideways arrow.
		If pAvg2 - pAvg > 2 Then
			g.DrawImage(My.Resources.arrow_up, Xo + x + 40, Height - Yo - y + 20)
		Else
			If pAvg2 - pAvg < -2 Then
				g.DrawImage(My.Resources.arrow_down, Xo + x + 40, Height - Yo - y + 20)
			Else
				g.DrawImage(My.Resources.arrow_right, Xo + x + 40, Height - Yo - y + 20)
			End If
		End If
	End Sub

	Private Sub paintChart()
		' The previous bitmap is kept until the new one is assigned and only then disposed, so the
		' picture box never holds a disposed image.
		Dim oldImage As Image = picChart1.Image
		Select Case mode
			Case 1
				paintChart1(picChart1)
			Case 2
				paintChart2(picChart1)
			Case 3
				paintChart3(picChart1)
		End Select
		If oldImage IsNot Nothing Then oldImage.Dispose()
		' The info panel belongs to the previous image and stays hidden until the next click.
		pnlInfo.Visible = False
	End Sub

	Private Sub picBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBack.Click
		' Stops at the first file; the steps below follow the same order as frmChart_Shown.
		If fileIndex = 0 Then Exit Sub
		fileIndex -= 1
		readData(Files(fileIndex))
		ShowDate(getDate(Files(fileIndex)))
		paintChart()
	End Sub

	Private Sub picNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picNext.Click
		' Stops at the last file.
		If fileIndex = Files.Length - 1 Then Exit Sub
		fileIndex += 1
		readData(Files(fileIndex))
		ShowDate(getDate(Files(fileIndex)))
		paintChart()
	End Sub

	Private Sub PrintChart_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintChart.PrintPage
		' Prints the current chart bitmap unscaled at the top-left margin.
		e.Graphics.DrawImage(picChart1.Image, e.MarginBounds.Left, e.MarginBounds.Top)
	End Sub

	Private Sub PrintChart_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintChart.QueryPageSettings
		' Requests landscape for every page printed.
		e.PageSettings.Landscape = True
	End Sub

	Private Sub picChart1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picChart1.MouseClick
		' Clicks left of minute 0, right of the plot or below the axis are ignored.
		If e.X <= Xo Then Exit Sub
		If e.X >= Xo + ChartWidth Then Exit Sub
		If e.Y >= picChart1.Height - Yo Then Exit Sub
		Dim humY As Integer
		Dim tempY As Integer
		' tempY and humY are the curves' heights above the axis at that minute, left at 0
		' where there is no reading.
		Select Case mode
			Case 1
				' In mode 1 each pixel column is one minute.
				infoTime = e.X - Xo
				If TempTab(infoTime) > -30 Then tempY = 4 * TempTab(infoTime) + 120
				If HumTab(infoTime) > 0 Then humY = 4 * HumTab(infoTime)
				Debug.Print(e.Y & "  " & tempY & "   " & humY)
			Case 2
				' In mode 2 each pixel is two minutes: a click at 136 gives (136 - 36) * 2 = 200,
				' which is 03:20.
				infoTime = (e.X - Xo) * 2
				If TempTab(infoTime) > -30 Then tempY = 4 * TempTab(infoTime) + 120
				If HumTab(infoTime) > 0 Then humY = 4 * HumTab(infoTime)
				Debug.Print(e.Y & "  " & tempY & "   " & humY)
			Case 3
		End Select
		' Turns heights into pixel rows so they can be compared with the click's Y; a missing
		' reading puts its row on the axis.
		humY = picChart1.Height - Yo - humY
		tempY = picChart1.Height - Yo - tempY
		' The panel follows whichever curve is vertically nearer the click, falling back to
		' temperature when that minute has no humidity. In mode 3 infoTime keeps its previous
		' value.
		If Math.Abs(e.Y - humY) < Math.Abs(e.Y - tempY) Then infoMode = True Else infoMode = False
		If HumTab(infoTime) = 0 Then infoMode = False
		pnlInfo.Visible = True
		ShowInfo()
	End Sub

	Private Sub frmChart_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
		' Wheel scrolling acts only while the panel is shown.
		If pnlInfo.Visible = False Then Exit Sub
		If e.Delta < 0 Then
			' Moves in ten-minute steps, and wheel down moves later; the limits never take
			' infoTime outside 0 to 1439.
			If infoTime < 1429 Then infoTime += 10
		Else
			If infoTime > 10 Then infoTime -= 10
		End If
		ShowInfo()
	End Sub

	Private Sub ShowInfo()
		If NoData Then Exit Sub
		Dim humHeight As Integer, curveHeight As Integer
		Select Case mode
			Case 1
				' Centres the panel on the pixel column for infoTime, halved in mode 2.
				pnlInfo.Left = (Xo + infoTime) - (pnlInfo.Width / 2)
				If TempTab(infoTime) > -30 Then curveHeight = 4 * TempTab(infoTime) + 120
				If HumTab(infoTime) > 0 Then humHeight = 4 * HumTab(infoTime)
			Case 2
				pnlInfo.Left = (Xo + infoTime / 2) - (pnlInfo.Width / 2)
				If TempTab(infoTime) > -30 Then curveHeight = 4 * TempTab(infoTime) + 120
				If HumTab(infoTime) > 0 Then humHeight = 4 * HumTab(infoTime)
			Case 3
		End Select
		If TempTab(infoTime) > -30 Then lblInfoTemp.Text = TempTab(infoTime).ToString("#0.00") & "°C" Else lblInfoTemp.Text = "- -"
		If HumTab(infoTime) > 0 Then lblInfoHum.Text = HumTab(infoTime).ToString("#0.00") & "%" Else lblInfoHum.Text = "- -"
		' Adding the minutes to the zero Date gives a clock time: 825 becomes 13:45.
		lblInfoTime.Text = (New Date).AddMinutes(infoTime).ToString("HH:mm")
		If infoMode Then curveHeight = humHeight
		' When the chosen curve has no reading at this minute, the panel is placed at half the
		' chart height instead.
		If curveHeight = 0 Then curveHeight = picChart1.Height / 2
		' Puts the panel's bottom edge curveHeight pixels above the axis, on the curve point.
		pnlInfo.Top = picChart1.Height - Yo - pnlInfo.Height - curveHeight
	End Sub

	Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
		' Runs before the focused control sees the key, so the arrows move the panel one minute
		' instead of moving focus; returning True consumes the key.
		Select Case (keyData)
			Case Keys.Right
				If infoTime < 1439 Then infoTime += 1
				ShowInfo()
				Return True
			Case Keys.Left
				If infoTime > 0 Then infoTime -= 1
				ShowInfo()
				Return True
			' Matches only Ctrl+P, which prints the current chart.
			Case Keys.Control Or Keys.P
				PrintChart.DefaultPageSettings.Landscape = True
				PrintChart.Print()
				Return True
		End Select
		Return MyBase.ProcessCmdKey(msg, keyData)
	End Function
End Class
