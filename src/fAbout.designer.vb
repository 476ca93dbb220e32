<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fAbout))
        Me.frm = New System.Windows.Forms.GroupBox()
        Me.lblBuildInfo = New System.Windows.Forms.Label()
        Me.lblWebLink = New System.Windows.Forms.LinkLabel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.lblWeb = New System.Windows.Forms.Label()
        Me.lblTot = New System.Windows.Forms.Label()
        Me.lblAvail = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCopyR = New System.Windows.Forms.Label()
        Me.imgIcon = New System.Windows.Forms.PictureBox()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.lblWin = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.lblSP = New System.Windows.Forms.Label()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.frm.SuspendLayout()
        CType(Me.imgIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frm
        '
        Me.frm.BackColor = System.Drawing.SystemColors.Control
        Me.frm.Controls.Add(Me.lblBuildInfo)
        Me.frm.Controls.Add(Me.lblWebLink)
        Me.frm.Controls.Add(Me.cmdOK)
        Me.frm.Controls.Add(Me.lblDays)
        Me.frm.Controls.Add(Me.lblWeb)
        Me.frm.Controls.Add(Me.lblTot)
        Me.frm.Controls.Add(Me.lblAvail)
        Me.frm.Controls.Add(Me.Label3)
        Me.frm.Controls.Add(Me.lblCopyR)
        Me.frm.Controls.Add(Me.imgIcon)
        Me.frm.Controls.Add(Me.lbl1)
        Me.frm.Controls.Add(Me.lbl2)
        Me.frm.Controls.Add(Me.lbl4)
        Me.frm.Controls.Add(Me.lblWin)
        Me.frm.Controls.Add(Me.Label2)
        Me.frm.Controls.Add(Me.Label1)
        Me.frm.Controls.Add(Me.Line1)
        Me.frm.Controls.Add(Me.lblSP)
        Me.frm.Controls.Add(Me.lbl3)
        Me.frm.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm.Location = New System.Drawing.Point(11, 9)
        Me.frm.Name = "frm"
        Me.frm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm.Size = New System.Drawing.Size(349, 318)
        Me.frm.TabIndex = 2
        Me.frm.TabStop = False
        '
        'lblBuildInfo
        '
        Me.lblBuildInfo.ForeColor = System.Drawing.Color.Black
        Me.lblBuildInfo.Location = New System.Drawing.Point(77, 36)
        Me.lblBuildInfo.Name = "lblBuildInfo"
        Me.lblBuildInfo.Size = New System.Drawing.Size(246, 20)
        Me.lblBuildInfo.TabIndex = 33
        '
        'lblWebLink
        '
        Me.lblWebLink.AutoSize = True
        Me.lblWebLink.Location = New System.Drawing.Point(131, 117)
        Me.lblWebLink.Name = "lblWebLink"
        Me.lblWebLink.Size = New System.Drawing.Size(107, 13)
        Me.lblWebLink.TabIndex = 12
        Me.lblWebLink.TabStop = True
        Me.lblWebLink.Text = "www.vendor-site.example"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(142, 284)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 30
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lblDays
        '
        Me.lblDays.BackColor = System.Drawing.Color.Transparent
        Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDays.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblDays.Location = New System.Drawing.Point(69, 311)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDays.Size = New System.Drawing.Size(273, 16)
        Me.lblDays.TabIndex = 28
        '
        'lblWeb
        '
        Me.lblWeb.AutoSize = True
        Me.lblWeb.BackColor = System.Drawing.SystemColors.Control
        Me.lblWeb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeb.ForeColor = System.Drawing.Color.Black
        Me.lblWeb.Location = New System.Drawing.Point(96, 117)
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWeb.Size = New System.Drawing.Size(30, 13)
        Me.lblWeb.TabIndex = 11
        Me.lblWeb.Text = "web:"
        '
        'lblTot
        '
        Me.lblTot.BackColor = System.Drawing.SystemColors.Control
        Me.lblTot.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTot.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblTot.Location = New System.Drawing.Point(217, 169)
        Me.lblTot.Name = "lblTot"
        Me.lblTot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTot.Size = New System.Drawing.Size(101, 16)
        Me.lblTot.TabIndex = 22
        Me.lblTot.Text = "Total"
        '
        'lblAvail
        '
        Me.lblAvail.AutoSize = True
        Me.lblAvail.BackColor = System.Drawing.SystemColors.Control
        Me.lblAvail.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAvail.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvail.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblAvail.Location = New System.Drawing.Point(217, 187)
        Me.lblAvail.Name = "lblAvail"
        Me.lblAvail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAvail.Size = New System.Drawing.Size(50, 13)
        Me.lblAvail.TabIndex = 24
        Me.lblAvail.Text = "Available"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.6!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label3.Location = New System.Drawing.Point(80, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(243, 20)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "ValneFen"
        '
        'lblCopyR
        '
        Me.lblCopyR.BackColor = System.Drawing.SystemColors.Control
        Me.lblCopyR.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyR.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyR.ForeColor = System.Drawing.Color.Black
        Me.lblCopyR.Location = New System.Drawing.Point(79, 56)
        Me.lblCopyR.Name = "lblCopyR"
        Me.lblCopyR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyR.Size = New System.Drawing.Size(260, 16)
        Me.lblCopyR.TabIndex = 3
        Me.lblCopyR.Text = "Copyright 1984-2015 Brightline Engineering Labs "
        '
        'imgIcon
        '
        Me.imgIcon.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgIcon.Image = CType(resources.GetObject("imgIcon.Image"), System.Drawing.Image)
        Me.imgIcon.Location = New System.Drawing.Point(6, 16)
        Me.imgIcon.Name = "imgIcon"
        Me.imgIcon.Size = New System.Drawing.Size(68, 76)
        Me.imgIcon.TabIndex = 26
        Me.imgIcon.TabStop = False
        '
        'lbl1
        '
        Me.lbl1.BackColor = System.Drawing.SystemColors.Control
        Me.lbl1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl1.Location = New System.Drawing.Point(79, 156)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl1.Size = New System.Drawing.Size(120, 16)
        Me.lbl1.TabIndex = 20
        Me.lbl1.Text = "Physical Memory"
        '
        'lbl2
        '
        Me.lbl2.BackColor = System.Drawing.SystemColors.Control
        Me.lbl2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl2.Location = New System.Drawing.Point(96, 172)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl2.Size = New System.Drawing.Size(120, 16)
        Me.lbl2.TabIndex = 21
        Me.lbl2.Text = "Total:"
        '
        'lbl4
        '
        Me.lbl4.BackColor = System.Drawing.SystemColors.Control
        Me.lbl4.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl4.Location = New System.Drawing.Point(79, 213)
        Me.lbl4.Name = "lbl4"
        Me.lbl4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl4.Size = New System.Drawing.Size(120, 16)
        Me.lbl4.TabIndex = 25
        Me.lbl4.Text = "Windows Version:"
        '
        'lblWin
        '
        Me.lblWin.AutoSize = True
        Me.lblWin.BackColor = System.Drawing.Color.Transparent
        Me.lblWin.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWin.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWin.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblWin.Location = New System.Drawing.Point(96, 229)
        Me.lblWin.Name = "lblWin"
        Me.lblWin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWin.Size = New System.Drawing.Size(51, 13)
        Me.lblWin.TabIndex = 26
        Me.lblWin.Text = "Windows"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(96, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(247, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Brightline Engineering Labs"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(79, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(246, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "A product of:"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Line1.Location = New System.Drawing.Point(66, 147)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(232, 1)
        Me.Line1.TabIndex = 13
        '
        'lblSP
        '
        Me.lblSP.AutoSize = True
        Me.lblSP.BackColor = System.Drawing.Color.Transparent
        Me.lblSP.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSP.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblSP.Location = New System.Drawing.Point(96, 245)
        Me.lblSP.Name = "lblSP"
        Me.lblSP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSP.Size = New System.Drawing.Size(70, 13)
        Me.lblSP.TabIndex = 27
        Me.lblSP.Text = "Service pack"
        '
        'lbl3
        '
        Me.lbl3.BackColor = System.Drawing.SystemColors.Control
        Me.lbl3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl3.Location = New System.Drawing.Point(96, 188)
        Me.lbl3.Name = "lbl3"
        Me.lbl3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl3.Size = New System.Drawing.Size(120, 16)
        Me.lbl3.TabIndex = 23
        Me.lbl3.Text = "Available:"
        '
        'fAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 342)
        Me.Controls.Add(Me.frm)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fAbout"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About ValneFen"
        Me.frm.ResumeLayout(False)
        Me.frm.PerformLayout()
        CType(Me.imgIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frm As System.Windows.Forms.GroupBox
    Friend WithEvents lblBuildInfo As System.Windows.Forms.Label
    Friend WithEvents lblWebLink As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents lblWeb As System.Windows.Forms.Label
    Friend WithEvents lblTot As System.Windows.Forms.Label
    Friend WithEvents lblAvail As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblCopyR As System.Windows.Forms.Label
    Friend WithEvents imgIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lbl2 As System.Windows.Forms.Label
    Friend WithEvents lbl4 As System.Windows.Forms.Label
    Friend WithEvents lblWin As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Line1 As System.Windows.Forms.Label
    Friend WithEvents lblSP As System.Windows.Forms.Label
    Friend WithEvents lbl3 As System.Windows.Forms.Label
End Class
