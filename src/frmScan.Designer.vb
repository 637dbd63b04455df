<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScan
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScan))
        Me.pnlTitle = New System.Windows.Forms.Panel()
        Me.lblWait = New System.Windows.Forms.Label()
        Me.picFlagPl = New System.Windows.Forms.PictureBox()
        Me.picFlagEn = New System.Windows.Forms.PictureBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.picPort = New System.Windows.Forms.PictureBox()
        Me.txtAdvPswd = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.picScan = New System.Windows.Forms.PictureBox()
        Me.picWait = New System.Windows.Forms.PictureBox()
        Me.lsvDevices = New System.Windows.Forms.ListView()
        Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.timScan = New System.Windows.Forms.Timer(Me.components)
        Me.cmsFile = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.timSsdp = New System.Windows.Forms.Timer(Me.components)
        Me.sfdExport = New System.Windows.Forms.SaveFileDialog()
        Me.cmsDevice = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.pnlTitle.SuspendLayout()
        CType(Me.picFlagPl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFlagEn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picScan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitle
        '
        Me.pnlTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlTitle.Controls.Add(Me.lblWait)
        Me.pnlTitle.Controls.Add(Me.picFlagPl)
        Me.pnlTitle.Controls.Add(Me.picFlagEn)
        Me.pnlTitle.Controls.Add(Me.lblPort)
        Me.pnlTitle.Controls.Add(Me.picPort)
        Me.pnlTitle.Controls.Add(Me.txtAdvPswd)
        Me.pnlTitle.Controls.Add(Me.PictureBox1)
        Me.pnlTitle.Controls.Add(Me.picLogo)
        Me.pnlTitle.Controls.Add(Me.picScan)
        Me.pnlTitle.Controls.Add(Me.picWait)
        Me.pnlTitle.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Size = New System.Drawing.Size(626, 58)
        Me.pnlTitle.TabIndex = 1
        '
        'lblWait
        '
        Me.lblWait.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblWait.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblWait.Location = New System.Drawing.Point(399, 35)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(134, 13)
        Me.lblWait.TabIndex = 1
        Me.lblWait.Text = "100%"
        Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblWait.Visible = False
        '
        'picFlagPl
        '
        Me.picFlagPl.Image = CType(resources.GetObject("picFlagPl.Image"), System.Drawing.Image)
        Me.picFlagPl.Location = New System.Drawing.Point(516, 8)
        Me.picFlagPl.Name = "picFlagPl"
        Me.picFlagPl.Size = New System.Drawing.Size(24, 24)
        Me.picFlagPl.TabIndex = 12
        Me.picFlagPl.TabStop = False
        '
        'picFlagEn
        '
        Me.picFlagEn.Image = CType(resources.GetObject("picFlagEn.Image"), System.Drawing.Image)
        Me.picFlagEn.Location = New System.Drawing.Point(486, 8)
        Me.picFlagEn.Name = "picFlagEn"
        Me.picFlagEn.Size = New System.Drawing.Size(24, 24)
        Me.picFlagEn.TabIndex = 11
        Me.picFlagEn.TabStop = False
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.lblPort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblPort.Location = New System.Drawing.Point(82, 29)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(115, 13)
        Me.lblPort.TabIndex = 10
        Me.lblPort.Text = "mireZa_Lan0123456"
        '
        'picPort
        '
        Me.picPort.ErrorImage = CType(resources.GetObject("picPort.ErrorImage"), System.Drawing.Image)
        Me.picPort.Image = CType(resources.GetObject("picPort.Image"), System.Drawing.Image)
        Me.picPort.Location = New System.Drawing.Point(76, 24)
        Me.picPort.Name = "picPort"
        Me.picPort.Size = New System.Drawing.Size(153, 24)
        Me.picPort.TabIndex = 9
        Me.picPort.TabStop = False
        '
        'txtAdvPswd
        '
        Me.txtAdvPswd.BackColor = System.Drawing.Color.Gray
        Me.txtAdvPswd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAdvPswd.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtAdvPswd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAdvPswd.Location = New System.Drawing.Point(246, 29)
        Me.txtAdvPswd.Name = "txtAdvPswd"
        Me.txtAdvPswd.Size = New System.Drawing.Size(122, 14)
        Me.txtAdvPswd.TabIndex = 6
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(240, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(153, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'picLogo
        '
        Me.picLogo.Location = New System.Drawing.Point(552, 13)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(64, 30)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLogo.TabIndex = 5
        Me.picLogo.TabStop = False
        '
        'picScan
        '
        Me.picScan.BackColor = System.Drawing.Color.Red
        Me.picScan.Image = CType(resources.GetObject("picScan.Image"), System.Drawing.Image)
        Me.picScan.Location = New System.Drawing.Point(8, 8)
        Me.picScan.Name = "picScan"
        Me.picScan.Size = New System.Drawing.Size(60, 40)
        Me.picScan.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picScan.TabIndex = 4
        Me.picScan.TabStop = False
        '
        'picWait
        '
        Me.picWait.Image = CType(resources.GetObject("picWait.Image"), System.Drawing.Image)
        Me.picWait.Location = New System.Drawing.Point(452, 8)
        Me.picWait.Name = "picWait"
        Me.picWait.Size = New System.Drawing.Size(24, 24)
        Me.picWait.TabIndex = 2
        Me.picWait.TabStop = False
        Me.picWait.Visible = False
        '
        'lsvDevices
        '
        Me.lsvDevices.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lsvDevices.LargeImageList = Me.imlIcons
        Me.lsvDevices.Location = New System.Drawing.Point(0, 68)
        Me.lsvDevices.Name = "lsvDevices"
        Me.lsvDevices.Size = New System.Drawing.Size(434, 217)
        Me.lsvDevices.TabIndex = 2
        Me.lsvDevices.UseCompatibleStateImageBehavior = False
        '
        'imlIcons
        '
        Me.imlIcons.ImageStream = CType(resources.GetObject("imlIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imlIcons.Images.SetKeyName(0, "dev_0")
        Me.imlIcons.Images.SetKeyName(1, "dev_80")
        Me.imlIcons.Images.SetKeyName(2, "dev_82")
        Me.imlIcons.Images.SetKeyName(3, "dev_83")
        Me.imlIcons.Images.SetKeyName(4, "dev_84")
        Me.imlIcons.Images.SetKeyName(5, "dev_88")
        Me.imlIcons.Images.SetKeyName(6, "dev_91")
        Me.imlIcons.Images.SetKeyName(7, "dev_92")
        Me.imlIcons.Images.SetKeyName(8, "dev_93")
        Me.imlIcons.Images.SetKeyName(9, "dev_94")
        Me.imlIcons.Images.SetKeyName(10, "dev_96")
        Me.imlIcons.Images.SetKeyName(11, "dev_a0")
        Me.imlIcons.Images.SetKeyName(12, "dev_a1")
        Me.imlIcons.Images.SetKeyName(13, "dev_a2")
        Me.imlIcons.Images.SetKeyName(14, "dev_b2")
        Me.imlIcons.Images.SetKeyName(15, "dev_b3")
        Me.imlIcons.Images.SetKeyName(16, "dev_b4")
        Me.imlIcons.Images.SetKeyName(17, "dev_c0")
        Me.imlIcons.Images.SetKeyName(18, "dev_c1")
        Me.imlIcons.Images.SetKeyName(19, "folder")
        Me.imlIcons.Images.SetKeyName(20, "deve_80")
        Me.imlIcons.Images.SetKeyName(21, "deve_82")
        Me.imlIcons.Images.SetKeyName(22, "deve_83")
        Me.imlIcons.Images.SetKeyName(23, "deve_84")
        Me.imlIcons.Images.SetKeyName(24, "deve_88")
        Me.imlIcons.Images.SetKeyName(25, "deve_91")
        Me.imlIcons.Images.SetKeyName(26, "deve_92")
        Me.imlIcons.Images.SetKeyName(27, "deve_93")
        Me.imlIcons.Images.SetKeyName(28, "deve_94")
        Me.imlIcons.Images.SetKeyName(29, "deve_a2")
        Me.imlIcons.Images.SetKeyName(30, "deve_b4")
        Me.imlIcons.Images.SetKeyName(31, "dev_b5")
        Me.imlIcons.Images.SetKeyName(32, "dev_b6")
        Me.imlIcons.Images.SetKeyName(33, "dev_b1")
        Me.imlIcons.Images.SetKeyName(34, "dev_b7")
        Me.imlIcons.Images.SetKeyName(35, "deve_95")
        Me.imlIcons.Images.SetKeyName(36, "dev_95")
        Me.imlIcons.Images.SetKeyName(37, "dev_89")
        Me.imlIcons.Images.SetKeyName(38, "dev_9a")
        Me.imlIcons.Images.SetKeyName(39, "deve_9a")
        Me.imlIcons.Images.SetKeyName(40, "dev_9b")
        Me.imlIcons.Images.SetKeyName(41, "deve_9b")
        Me.imlIcons.Images.SetKeyName(42, "dev_9d")
        Me.imlIcons.Images.SetKeyName(43, "dev_9c")
        '
        'timScan
        '
        Me.timScan.Interval = 400
        '
        'cmsFile
        '
        Me.cmsFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuName, Me.mnuDelete, Me.mnuExport})
        Me.cmsFile.Name = "cmsFile"
        Me.cmsFile.Size = New System.Drawing.Size(175, 92)
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(174, 22)
        Me.mnuOpen.Text = "Otwórz"
        '
        'mnuName
        '
        Me.mnuName.Name = "mnuName"
        Me.mnuName.Size = New System.Drawing.Size(174, 22)
        Me.mnuName.Text = "Zmień nazwę"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(174, 22)
        Me.mnuDelete.Text = "Usuń"
        '
        'mnuExport
        '
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(174, 22)
        Me.mnuExport.Text = "Eksport danych ..."
        '
        'timSsdp
        '
        Me.timSsdp.Interval = 4000
        '
        'cmsDevice
        '
        Me.cmsDevice.Name = "cmsDevice"
        Me.cmsDevice.Size = New System.Drawing.Size(61, 4)
        '
        'frmScan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(627, 341)
        Me.Controls.Add(Me.lsvDevices)
        Me.Controls.Add(Me.pnlTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmScan"
        Me.Text = "Form1"
        Me.pnlTitle.ResumeLayout(False)
        Me.pnlTitle.PerformLayout()
        CType(Me.picFlagPl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFlagEn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picScan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFile.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents picScan As System.Windows.Forms.PictureBox
    Friend WithEvents picWait As System.Windows.Forms.PictureBox
    Friend WithEvents lblWait As System.Windows.Forms.Label
    Friend WithEvents lsvDevices As System.Windows.Forms.ListView
    Friend WithEvents timScan As System.Windows.Forms.Timer
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents cmsFile As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtAdvPswd As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picPort As System.Windows.Forms.PictureBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents timSsdp As System.Windows.Forms.Timer
    Friend WithEvents mnuExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sfdExport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents picFlagEn As System.Windows.Forms.PictureBox
    Friend WithEvents picFlagPl As System.Windows.Forms.PictureBox
    Friend WithEvents cmsDevice As System.Windows.Forms.ContextMenuStrip
End Class
