<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fProgressControl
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fProgressControl))
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.miLayout = New System.Windows.Forms.FlowLayoutPanel()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.btnProgress = New System.Windows.Forms.Button()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.GroupBox1.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.ColumnCount = 1
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.miLayout, 0, 0)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 19)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 1
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 84.59016!))
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(399, 204)
		Me.TableLayoutPanel1.TabIndex = 4
		'
		'miLayout
		'
		Me.miLayout.AutoScroll = True
		Me.miLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.miLayout.Location = New System.Drawing.Point(10, 10)
		Me.miLayout.Margin = New System.Windows.Forms.Padding(10)
		Me.miLayout.Name = "miLayout"
		Me.miLayout.Size = New System.Drawing.Size(379, 184)
		Me.miLayout.TabIndex = 3
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.TableLayoutPanel1)
		Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10, 6, 10, 10)
		Me.GroupBox1.Size = New System.Drawing.Size(419, 233)
		Me.GroupBox1.TabIndex = 5
		Me.GroupBox1.TabStop = False
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.ColumnCount = 1
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.GroupBox1, 0, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 1)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(10, 6)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 2
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 87.38171!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.6183!))
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(425, 274)
		Me.TableLayoutPanel2.TabIndex = 6
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.btnProgress)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel1.Location = New System.Drawing.Point(3, 242)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(419, 29)
		Me.Panel1.TabIndex = 6
		'
		'btnProgress
		'
		Me.btnProgress.Location = New System.Drawing.Point(171, 2)
		Me.btnProgress.Name = "btnProgress"
		Me.btnProgress.Size = New System.Drawing.Size(75, 23)
		Me.btnProgress.TabIndex = 7
		Me.btnProgress.Text = "Cancel"
		Me.btnProgress.UseVisualStyleBackColor = True
		'
		'fProgressControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(445, 290)
		Me.Controls.Add(Me.TableLayoutPanel2)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "fProgressControl"
		Me.Padding = New System.Windows.Forms.Padding(10, 6, 10, 10)
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Data extraction in progress..."
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.GroupBox1.ResumeLayout(False)
		Me.TableLayoutPanel2.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
	Friend WithEvents miLayout As FlowLayoutPanel
	Friend WithEvents GroupBox1 As GroupBox
	Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
	Friend WithEvents Panel1 As Panel
	Friend WithEvents btnProgress As Button
End Class
