<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChart))
        Me.pnlTitle = New System.Windows.Forms.Panel()
        Me.picNext = New System.Windows.Forms.PictureBox()
        Me.picBack = New System.Windows.Forms.PictureBox()
        Me.pnlTime = New System.Windows.Forms.Panel()
        Me.lblDay = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.PrintChart = New System.Drawing.Printing.PrintDocument()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.lblInfoTime = New System.Windows.Forms.Label()
        Me.lblInfoHum = New System.Windows.Forms.Label()
        Me.lblInfoTemp = New System.Windows.Forms.Label()
        Me.picChart1 = New System.Windows.Forms.PictureBox()
        Me.lblNoData = New System.Windows.Forms.Label()
        Me.pnlTitle.SuspendLayout()
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTime.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        CType(Me.picChart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTitle
        '
        Me.pnlTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlTitle.Controls.Add(Me.picNext)
        Me.pnlTitle.Controls.Add(Me.picBack)
        Me.pnlTitle.Controls.Add(Me.pnlTime)
        Me.pnlTitle.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Size = New System.Drawing.Size(904, 58)
        Me.pnlTitle.TabIndex = 28
        '
        'picNext
        '
        Me.picNext.Image = My.Resources._next
        Me.picNext.Location = New System.Drawing.Point(139, 13)
        Me.picNext.Name = "picNext"
        Me.picNext.Size = New System.Drawing.Size(32, 32)
        Me.picNext.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picNext.TabIndex = 40
        Me.picNext.TabStop = False
        '
        'picBack
        '
        Me.picBack.Image = CType(resources.GetObject("picBack.Image"), System.Drawing.Image)
        Me.picBack.Location = New System.Drawing.Point(13, 13)
        Me.picBack.Name = "picBack"
        Me.picBack.Size = New System.Drawing.Size(32, 32)
        Me.picBack.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picBack.TabIndex = 39
        Me.picBack.TabStop = False
        '
        'pnlTime
        '
        Me.pnlTime.BackColor = System.Drawing.Color.Gray
        Me.pnlTime.Controls.Add(Me.lblDay)
        Me.pnlTime.Controls.Add(Me.lblDate)
        Me.pnlTime.Location = New System.Drawing.Point(53, 13)
        Me.pnlTime.Name = "pnlTime"
        Me.pnlTime.Size = New System.Drawing.Size(78, 32)
        Me.pnlTime.TabIndex = 31
        '
        'lblDay
        '
        Me.lblDay.BackColor = System.Drawing.Color.PaleTurquoise
        Me.lblDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDay.ForeColor = System.Drawing.Color.Black
        Me.lblDay.Location = New System.Drawing.Point(1, 1)
        Me.lblDay.Name = "lblDay"
        Me.lblDay.Size = New System.Drawing.Size(76, 15)
        Me.lblDay.TabIndex = 19
        Me.lblDay.Text = "lblDay"
        Me.lblDay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.PaleTurquoise
        Me.lblDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.Black
        Me.lblDate.Location = New System.Drawing.Point(1, 16)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(76, 15)
        Me.lblDate.TabIndex = 18
        Me.lblDate.Text = "lblDate"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PrintChart
        '
        '
        'pnlInfo
        '
        Me.pnlInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlInfo.BackgroundImage = My.Resources.info
        Me.pnlInfo.Controls.Add(Me.lblInfoTime)
        Me.pnlInfo.Controls.Add(Me.lblInfoHum)
        Me.pnlInfo.Controls.Add(Me.lblInfoTemp)
        Me.pnlInfo.Location = New System.Drawing.Point(845, 98)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(100, 80)
        Me.pnlInfo.TabIndex = 29
        Me.pnlInfo.Visible = False
        '
        'lblInfoTime
        '
        Me.lblInfoTime.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblInfoTime.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblInfoTime.Image = My.Resources.info
        Me.lblInfoTime.Location = New System.Drawing.Point(24, 1)
        Me.lblInfoTime.Name = "lblInfoTime"
        Me.lblInfoTime.Size = New System.Drawing.Size(60, 21)
        Me.lblInfoTime.TabIndex = 2
        Me.lblInfoTime.Text = "12:38"
        Me.lblInfoTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInfoHum
        '
        Me.lblInfoHum.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblInfoHum.ForeColor = System.Drawing.Color.Aqua
        Me.lblInfoHum.Location = New System.Drawing.Point(24, 48)
        Me.lblInfoHum.Name = "lblInfoHum"
        Me.lblInfoHum.Size = New System.Drawing.Size(75, 18)
        Me.lblInfoHum.TabIndex = 1
        Me.lblInfoHum.Text = "36,35%"
        Me.lblInfoHum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInfoTemp
        '
        Me.lblInfoTemp.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblInfoTemp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblInfoTemp.Location = New System.Drawing.Point(24, 24)
        Me.lblInfoTemp.Name = "lblInfoTemp"
        Me.lblInfoTemp.Size = New System.Drawing.Size(75, 21)
        Me.lblInfoTemp.TabIndex = 0
        Me.lblInfoTemp.Text = "-25.67°C"
        Me.lblInfoTemp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picChart1
        '
        Me.picChart1.BackColor = System.Drawing.Color.White
        Me.picChart1.Location = New System.Drawing.Point(0, 58)
        Me.picChart1.Name = "picChart1"
        Me.picChart1.Size = New System.Drawing.Size(866, 472)
        Me.picChart1.TabIndex = 14
        Me.picChart1.TabStop = False
        '
        'lblNoData
        '
        Me.lblNoData.AutoSize = True
        Me.lblNoData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblNoData.Location = New System.Drawing.Point(291, 232)
        Me.lblNoData.Name = "lblNoData"
        Me.lblNoData.Size = New System.Drawing.Size(323, 16)
        Me.lblNoData.TabIndex = 30
        Me.lblNoData.Text = "Brak rekordów z wartością temperartury i wilgotności !"
        '
        'frmChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(941, 530)
        Me.Controls.Add(Me.lblNoData)
        Me.Controls.Add(Me.picChart1)
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.pnlTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmChart"
        Me.Text = "frmChart"
        Me.pnlTitle.ResumeLayout(False)
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTime.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        CType(Me.picChart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picChart1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents pnlTime As System.Windows.Forms.Panel
    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents picNext As System.Windows.Forms.PictureBox
    Friend WithEvents picBack As System.Windows.Forms.PictureBox
    Friend WithEvents PrintChart As System.Drawing.Printing.PrintDocument
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents lblInfoHum As System.Windows.Forms.Label
    Friend WithEvents lblInfoTemp As System.Windows.Forms.Label
    Friend WithEvents lblInfoTime As System.Windows.Forms.Label
    Friend WithEvents lblNoData As System.Windows.Forms.Label
End Class
