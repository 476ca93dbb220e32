''' <summary>
''' A TextBox that shows WaterMarkText in WaterMarkColor while it is empty. The watermark is only
''' painted over the box, so Text stays empty until the user types.
''' </summary>
Public Class WMTextBox
    Inherits TextBox

    Private Const WM_PAINT As Integer = &HF

    Public Property WaterMarkText As String = String.Empty
    Public Property WaterMarkColor As Color = Color.Gray

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        If m.Msg = WM_PAINT AndAlso Me.TextLength = 0 AndAlso Not String.IsNullOrEmpty(WaterMarkText) Then
            Using g As Graphics = Me.CreateGraphics()
                TextRenderer.DrawText(g, WaterMarkText, Me.Font, Me.ClientRectangle, WaterMarkColor, Me.BackColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        Me.Invalidate()
    End Sub

End Class
