<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fModelChooser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fModelChooser))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.tsbUploadModel = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbChangeView = New System.Windows.Forms.ToolStripButton()
        Me.btnSearch = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.tsbHelp = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmiFAQs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiZENLELIXOnTheWeb = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFeedback = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbExit = New System.Windows.Forms.ToolStripButton()
        Me.tsbMore = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmiAccountSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLogout = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.tspProgressBar = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspSelectedCloud = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspColudStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tsMain.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ZENLELIXCloud.png")
        Me.ImageList1.Images.SetKeyName(1, "dropbox.png")
        Me.ImageList1.Images.SetKeyName(2, "google_drive.png")
        Me.ImageList1.Images.SetKeyName(3, "iCloud.png")
        Me.ImageList1.Images.SetKeyName(4, "OneDrive.png")
        '
        'tsMain
        '
        Me.tsMain.CanOverflow = False
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.tsbUploadModel, Me.tsbDelete, Me.ToolStripSeparator1, Me.tsbRefresh, Me.tsbChangeView, Me.btnSearch, Me.ToolStripSeparator2, Me.ToolStripLabel3, Me.tsbHelp, Me.tsbExit, Me.tsbMore})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(763, 27)
        Me.tsMain.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 24)
        '
        'tsbUploadModel
        '
        Me.tsbUploadModel.Image = Global.DorleRix.My.Resources.Resources.Upload20x20
        Me.tsbUploadModel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUploadModel.Name = "tsbUploadModel"
        Me.tsbUploadModel.Size = New System.Drawing.Size(106, 24)
        Me.tsbUploadModel.Text = "&Upload Model"
        Me.tsbUploadModel.ToolTipText = "Upload the current model to cloud storage."
        '
        'tsbDelete
        '
        Me.tsbDelete.Image = Global.DorleRix.My.Resources.Resources.msEditDelete20
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(64, 24)
        Me.tsbDelete.Text = "&Delete"
        Me.tsbDelete.ToolTipText = "Delete the selected model."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'tsbRefresh
        '
        Me.tsbRefresh.Image = Global.DorleRix.My.Resources.Resources.Refresh20x20
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Size = New System.Drawing.Size(70, 24)
        Me.tsbRefresh.Text = "&Refresh"
        Me.tsbRefresh.ToolTipText = "Refresh the list of models in cloud storage."
        '
        'tsbChangeView
        '
        Me.tsbChangeView.Image = Global.DorleRix.My.Resources.Resources.GridView32x32
        Me.tsbChangeView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChangeView.Name = "tsbChangeView"
        Me.tsbChangeView.Size = New System.Drawing.Size(100, 24)
        Me.tsbChangeView.Text = "Change &View"
        Me.tsbChangeView.ToolTipText = "Change between thumbnail and list view."
        '
        'btnSearch
        '
        Me.btnSearch.Image = CType(resources.GetObject("btnSearch.Image"), System.Drawing.Image)
        Me.btnSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(66, 24)
        Me.btnSearch.Text = "Search"
        Me.btnSearch.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(0, 24)
        '
        'tsbHelp
        '
        Me.tsbHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFAQs, Me.ToolStripSeparator6, Me.tsmiZENLELIXOnTheWeb, Me.tsmiFeedback, Me.ToolStripSeparator7, Me.tsmiAbout})
        Me.tsbHelp.Image = Global.DorleRix.My.Resources.Resources.msHelpETABSHelp20
        Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbHelp.Name = "tsbHelp"
        Me.tsbHelp.Size = New System.Drawing.Size(65, 24)
        Me.tsbHelp.Text = "&Help"
        '
        'tsmiFAQs
        '
        Me.tsmiFAQs.Image = Global.DorleRix.My.Resources.Resources.msHelpETABSHelp20
        Me.tsmiFAQs.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiFAQs.Name = "tsmiFAQs"
        Me.tsmiFAQs.Size = New System.Drawing.Size(164, 22)
        Me.tsmiFAQs.Text = "FA&Qs..."
        Me.tsmiFAQs.ToolTipText = "Access frequently asked questions."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(161, 6)
        '
        'tsmiZENLELIXOnTheWeb
        '
        Me.tsmiZENLELIXOnTheWeb.Image = Global.DorleRix.My.Resources.Resources.msHelpZENLELIXOnTheWeb20
        Me.tsmiZENLELIXOnTheWeb.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiZENLELIXOnTheWeb.Name = "tsmiZENLELIXOnTheWeb"
        Me.tsmiZENLELIXOnTheWeb.Size = New System.Drawing.Size(164, 22)
        Me.tsmiZENLELIXOnTheWeb.Text = "ZENLELIX on the &Web..."
        Me.tsmiZENLELIXOnTheWeb.ToolTipText = "Access the ZENLELIX website."
        '
        'tsmiFeedback
        '
        Me.tsmiFeedback.Image = Global.DorleRix.My.Resources.Resources.msFileCommentsAndLog20
        Me.tsmiFeedback.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiFeedback.Name = "tsmiFeedback"
        Me.tsmiFeedback.Size = New System.Drawing.Size(164, 22)
        Me.tsmiFeedback.Text = "&Feedback..."
        Me.tsmiFeedback.ToolTipText = "Submit feedback."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(161, 6)
        '
        'tsmiAbout
        '
        Me.tsmiAbout.Image = Global.DorleRix.My.Resources.Resources.msHelpAboutETABS20
        Me.tsmiAbout.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiAbout.Name = "tsmiAbout"
        Me.tsmiAbout.Size = New System.Drawing.Size(164, 22)
        Me.tsmiAbout.Text = "&About..."
        '
        'tsbExit
        '
        Me.tsbExit.Image = Global.DorleRix.My.Resources.Resources.msFileExit20
        Me.tsbExit.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbExit.Name = "tsbExit"
        Me.tsbExit.Size = New System.Drawing.Size(49, 24)
        Me.tsbExit.Text = "E&xit"
        Me.tsbExit.ToolTipText = "Exit the application."
        '
        'tsbMore
        '
        Me.tsbMore.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbMore.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbMore.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAccountSettings, Me.tsmiLogout})
        Me.tsbMore.Image = CType(resources.GetObject("tsbMore.Image"), System.Drawing.Image)
        Me.tsbMore.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMore.Name = "tsbMore"
        Me.tsbMore.Size = New System.Drawing.Size(29, 24)
        Me.tsbMore.Text = "..."
        '
        'tsmiAccountSettings
        '
        Me.tsmiAccountSettings.Image = Global.DorleRix.My.Resources.Resources.msOptionsSaveSettings20
        Me.tsmiAccountSettings.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiAccountSettings.Name = "tsmiAccountSettings"
        Me.tsmiAccountSettings.Size = New System.Drawing.Size(173, 22)
        Me.tsmiAccountSettings.Text = "Account &Settings..."
        Me.tsmiAccountSettings.ToolTipText = "Manage account settings."
        '
        'tsmiLogout
        '
        Me.tsmiLogout.Image = Global.DorleRix.My.Resources.Resources.Logout20x20
        Me.tsmiLogout.ImageTransparentColor = System.Drawing.Color.White
        Me.tsmiLogout.Name = "tsmiLogout"
        Me.tsmiLogout.Size = New System.Drawing.Size(173, 22)
        Me.tsmiLogout.Text = "&Logout"
        Me.tsmiLogout.ToolTipText = "Logout from ZENLELIX Cloud and close the application."
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(1)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(757, 442)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tspProgressBar, Me.tspMessage, Me.ToolStripStatusLabel1, Me.tspSelectedCloud, Me.tspColudStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 475)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(763, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tspProgressBar
        '
        Me.tspProgressBar.Image = Global.DorleRix.My.Resources.Resources.pb
        Me.tspProgressBar.Name = "tspProgressBar"
        Me.tspProgressBar.Size = New System.Drawing.Size(16, 17)
        Me.tspProgressBar.Visible = False
        '
        'tspMessage
        '
        Me.tspMessage.BackColor = System.Drawing.SystemColors.Control
        Me.tspMessage.Name = "tspMessage"
        Me.tspMessage.Size = New System.Drawing.Size(39, 17)
        Me.tspMessage.Text = "Ready"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(709, 17)
        Me.ToolStripStatusLabel1.Spring = True
        '
        'tspSelectedCloud
        '
        Me.tspSelectedCloud.BackColor = System.Drawing.SystemColors.Control
        Me.tspSelectedCloud.Name = "tspSelectedCloud"
        Me.tspSelectedCloud.Size = New System.Drawing.Size(0, 17)
        '
        'tspColudStatus
        '
        Me.tspColudStatus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tspColudStatus.Image = Global.DorleRix.My.Resources.Resources.cloudNotOK
        Me.tspColudStatus.Name = "tspColudStatus"
        Me.tspColudStatus.Size = New System.Drawing.Size(16, 17)
        Me.tspColudStatus.Text = "ToolStripStatusLabel2"
        Me.tspColudStatus.Visible = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 27)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 448.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(763, 448)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'fModelChooser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(763, 497)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.StatusStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(772, 536)
        Me.Name = "fModelChooser"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ETABS Cloud Viewer  Dashboard"
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tspMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tspSelectedCloud As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CtrlTsButton1 As ctrlTsLabel
    Friend WithEvents tspProgressBar As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tspColudStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbUploadModel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tsbChangeView As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents CtrlTsLabel1 As ctrlTsLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMore As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmiAccountSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLogout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbHelp As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmiFAQs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiZENLELIXOnTheWeb As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFeedback As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAbout As System.Windows.Forms.ToolStripMenuItem
End Class
