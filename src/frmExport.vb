''' <summary>
''' Dialog form for starting or cancelling an export, where the begin button gets focus once the
''' form appears and Cancel is reported to the caller.
''' </summary>
Public Class frmExport

    Private Sub frmExport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        btnBegin.Focus()
    End Sub

    Private Sub frmExport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Set before closing so a ShowDialog caller reads Cancel as the result.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The empty body does nothing unless a subclass overrides it.
    ''' </summary>
    Protected Overridable Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
    End Sub
End Class
