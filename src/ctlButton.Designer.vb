<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlButton
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.panContainer = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.miIcon = New System.Windows.Forms.PictureBox()
        Me.miCaption = New System.Windows.Forms.Label()
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.panContainer.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.miIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panContainer
        '
        Me.panContainer.BackColor = System.Drawing.Color.White
        Me.panContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panContainer.Controls.Add(Me.TableLayoutPanel1)
        Me.panContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panContainer.Location = New System.Drawing.Point(0, 0)
        Me.panContainer.Name = "panContainer"
        Me.panContainer.Padding = New System.Windows.Forms.Padding(3)
        Me.panContainer.Size = New System.Drawing.Size(110, 152)
        Me.panContainer.TabIndex = 21
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.miIcon, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.miCaption, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.97842!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.02158!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(102, 144)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'miIcon
        '
        Me.miIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.miIcon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.miIcon.Image = My.Resources.Resources.building
        Me.miIcon.Location = New System.Drawing.Point(3, 3)
        Me.miIcon.Name = "miIcon"
        Me.miIcon.Size = New System.Drawing.Size(96, 104)
        Me.miIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.miIcon.TabIndex = 0
        Me.miIcon.TabStop = False
        '
        'miCaption
        '
        Me.miCaption.AutoEllipsis = True
        Me.miCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.miCaption.Location = New System.Drawing.Point(3, 110)
        Me.miCaption.Name = "miCaption"
        Me.miCaption.Size = New System.Drawing.Size(96, 34)
        Me.miCaption.TabIndex = 12
        Me.miCaption.Text = "E Shape"
        Me.miCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.panContainer)
        Me.MinimumSize = New System.Drawing.Size(72, 72)
        Me.Name = "ctlButton"
        Me.Size = New System.Drawing.Size(110, 152)
        Me.panContainer.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.miIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panContainer As System.Windows.Forms.Panel
    Friend WithEvents miCaption As System.Windows.Forms.Label
    Friend WithEvents tipMain As System.Windows.Forms.ToolTip
    Friend WithEvents miIcon As System.Windows.Forms.PictureBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
