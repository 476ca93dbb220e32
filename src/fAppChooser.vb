''' <summary>
''' A dialog that lets the user pick ETABS or SAP2000. On load, the caption is set from
''' xAppViewer.ApplicationName. OK stores the pick in xAppViewer.AppType and returns
''' DialogResult.OK. Cancel returns DialogResult.Cancel without touching AppType.
''' </summary>
Public Class fAppChooser

    Private Sub fAppChooser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = xAppViewer.ApplicationName
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' If neither button is checked, AppType keeps its earlier value but OK is still returned.
        If rBtnETABS.Checked = True Then
            ' ETABS
            xAppViewer.AppType = eApp.ETABS
        ElseIf rBtnSAP.Checked = True Then
            ' SAP2000
            xAppViewer.AppType = eApp.SAP2000
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
