Public Class frmMailSupport

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' frmProgress, the main form, is only hidden after the backup; closing it ends the program.
    ''' </summary>
    Private Sub frmMailSupport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmProgress.Close()
    End Sub

End Class
