<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fUploadOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fUploadOptions))
        Me.frm_0 = New System.Windows.Forms.GroupBox()
        Me.grpSeismic = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lstbLoadCases = New System.Windows.Forms.CheckedListBox()
        Me.ckbFrameForces = New System.Windows.Forms.CheckBox()
        Me.ckbJointReaction = New System.Windows.Forms.CheckBox()
        Me.ckbJoinDis = New System.Windows.Forms.CheckBox()
        Me.ckbModeShapes = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtModelDescription = New System.Windows.Forms.RichTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ckAreaObjects = New System.Windows.Forms.CheckBox()
        Me.ckbGrid = New System.Windows.Forms.CheckBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.frm_0.SuspendLayout()
        Me.grpSeismic.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frm_0
        '
        Me.frm_0.BackColor = System.Drawing.SystemColors.Control
        Me.frm_0.Controls.Add(Me.grpSeismic)
        Me.frm_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frm_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm_0.Location = New System.Drawing.Point(10, 5)
        Me.frm_0.Name = "frm_0"
        Me.frm_0.Padding = New System.Windows.Forms.Padding(10, 5, 10, 10)
        Me.frm_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm_0.Size = New System.Drawing.Size(438, 598)
        Me.frm_0.TabIndex = 0
        Me.frm_0.TabStop = False
        '
        'grpSeismic
        '
        Me.grpSeismic.BackColor = System.Drawing.SystemColors.Control
        Me.grpSeismic.Controls.Add(Me.TableLayoutPanel1)
        Me.grpSeismic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSeismic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpSeismic.Location = New System.Drawing.Point(10, 18)
        Me.grpSeismic.Name = "grpSeismic"
        Me.grpSeismic.Padding = New System.Windows.Forms.Padding(10, 5, 10, 10)
        Me.grpSeismic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpSeismic.Size = New System.Drawing.Size(418, 570)
        Me.grpSeismic.TabIndex = 0
        Me.grpSeismic.TabStop = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.2268!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.7732!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 18)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 121.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(398, 542)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox2, 2)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.ckbFrameForces)
        Me.GroupBox2.Controls.Add(Me.ckbJointReaction)
        Me.GroupBox2.Controls.Add(Me.ckbJoinDis)
        Me.GroupBox2.Controls.Add(Me.ckbModeShapes)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(8, 224)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(382, 267)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Results"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lstbLoadCases)
        Me.GroupBox3.Location = New System.Drawing.Point(194, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(179, 205)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Load Cases"
        '
        'lstbLoadCases
        '
        Me.lstbLoadCases.CheckOnClick = True
        Me.lstbLoadCases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstbLoadCases.FormattingEnabled = True
        Me.lstbLoadCases.Location = New System.Drawing.Point(3, 16)
        Me.lstbLoadCases.Name = "lstbLoadCases"
        Me.lstbLoadCases.Size = New System.Drawing.Size(173, 186)
        Me.lstbLoadCases.TabIndex = 0
        '
        'ckbFrameForces
        '
        Me.ckbFrameForces.AutoSize = True
        Me.ckbFrameForces.Location = New System.Drawing.Point(18, 61)
        Me.ckbFrameForces.Name = "ckbFrameForces"
        Me.ckbFrameForces.Size = New System.Drawing.Size(90, 17)
        Me.ckbFrameForces.TabIndex = 3
        Me.ckbFrameForces.Text = "Frame Forces"
        Me.ckbFrameForces.UseVisualStyleBackColor = True
        '
        'ckbJointReaction
        '
        Me.ckbJointReaction.AutoSize = True
        Me.ckbJointReaction.Location = New System.Drawing.Point(18, 107)
        Me.ckbJointReaction.Name = "ckbJointReaction"
        Me.ckbJointReaction.Size = New System.Drawing.Size(99, 17)
        Me.ckbJointReaction.TabIndex = 2
        Me.ckbJointReaction.Text = "Joint Reactions"
        Me.ckbJointReaction.UseVisualStyleBackColor = True
        Me.ckbJointReaction.Visible = False
        '
        'ckbJoinDis
        '
        Me.ckbJoinDis.AutoSize = True
        Me.ckbJoinDis.Location = New System.Drawing.Point(18, 38)
        Me.ckbJoinDis.Name = "ckbJoinDis"
        Me.ckbJoinDis.Size = New System.Drawing.Size(115, 17)
        Me.ckbJoinDis.TabIndex = 1
        Me.ckbJoinDis.Text = "Joint Displacement"
        Me.ckbJoinDis.UseVisualStyleBackColor = True
        '
        'ckbModeShapes
        '
        Me.ckbModeShapes.AutoSize = True
        Me.ckbModeShapes.Location = New System.Drawing.Point(18, 84)
        Me.ckbModeShapes.Name = "ckbModeShapes"
        Me.ckbModeShapes.Size = New System.Drawing.Size(92, 17)
        Me.ckbModeShapes.TabIndex = 0
        Me.ckbModeShapes.Text = "Mode Shapes"
        Me.ckbModeShapes.UseVisualStyleBackColor = True
        Me.ckbModeShapes.Visible = False
        '
        'Panel2
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel2, 2)
        Me.Panel2.Controls.Add(Me.txtModelDescription)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.txtModelName)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(382, 115)
        Me.Panel2.TabIndex = 0
        '
        'txtModelDescription
        '
        Me.txtModelDescription.Location = New System.Drawing.Point(100, 36)
        Me.txtModelDescription.MaxLength = 200
        Me.txtModelDescription.Name = "txtModelDescription"
        Me.txtModelDescription.Size = New System.Drawing.Size(235, 66)
        Me.txtModelDescription.TabIndex = 3
        Me.txtModelDescription.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Description"
        '
        'txtModelName
        '
        Me.txtModelName.Location = New System.Drawing.Point(100, 8)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.Size = New System.Drawing.Size(235, 20)
        Me.txtModelName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Model Name"
        '
        'Panel1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(8, 497)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(382, 37)
        Me.Panel1.TabIndex = 3
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(102, 5)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(88, 27)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(194, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(88, 27)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox1, 2)
        Me.GroupBox1.Controls.Add(Me.ckAreaObjects)
        Me.GroupBox1.Controls.Add(Me.ckbGrid)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(8, 129)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(382, 89)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Geometry"
        '
        'ckAreaObjects
        '
        Me.ckAreaObjects.AutoSize = True
        Me.ckAreaObjects.Location = New System.Drawing.Point(18, 45)
        Me.ckAreaObjects.Name = "ckAreaObjects"
        Me.ckAreaObjects.Size = New System.Drawing.Size(87, 17)
        Me.ckAreaObjects.TabIndex = 1
        Me.ckAreaObjects.Text = "Area Objects"
        Me.ckAreaObjects.UseVisualStyleBackColor = True
        '
        'ckbGrid
        '
        Me.ckbGrid.AutoSize = True
        Me.ckbGrid.Location = New System.Drawing.Point(18, 22)
        Me.ckbGrid.Name = "ckbGrid"
        Me.ckbGrid.Size = New System.Drawing.Size(50, 17)
        Me.ckbGrid.TabIndex = 0
        Me.ckbGrid.Text = "Grids"
        Me.ckbGrid.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'fUploadOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(458, 613)
        Me.Controls.Add(Me.frm_0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fUploadOptions"
        Me.Padding = New System.Windows.Forms.Padding(10, 5, 10, 10)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upload Options"
        Me.frm_0.ResumeLayout(False)
        Me.grpSeismic.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frm_0 As System.Windows.Forms.GroupBox
    Friend WithEvents grpSeismic As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtModelName As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ckbModeShapes As System.Windows.Forms.CheckBox
    Friend WithEvents ckbJoinDis As System.Windows.Forms.CheckBox
    Friend WithEvents ckbJointReaction As System.Windows.Forms.CheckBox
    Friend WithEvents ckbFrameForces As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lstbLoadCases As System.Windows.Forms.CheckedListBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ckAreaObjects As System.Windows.Forms.CheckBox
    Friend WithEvents ckbGrid As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtModelDescription As System.Windows.Forms.RichTextBox
End Class
