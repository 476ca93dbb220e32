<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlContainer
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
        Me.miLayout = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'miLayout
        '
        Me.miLayout.AutoSize = True
        Me.miLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.miLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.miLayout.Location = New System.Drawing.Point(0, 0)
        Me.miLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.miLayout.Name = "miLayout"
        Me.miLayout.Size = New System.Drawing.Size(104, 146)
        Me.miLayout.TabIndex = 0
        '
        'ctlContainer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.Controls.Add(Me.miLayout)
        Me.Name = "ctlContainer"
        Me.Size = New System.Drawing.Size(104, 146)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents miLayout As System.Windows.Forms.FlowLayoutPanel
End Class
