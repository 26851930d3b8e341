''' <summary>
''' Dialog that opens either of two tools as a centred modal child. When a child returns OK, this
''' dialog also ends with OK, so its caller can react.
''' </summary>
Public Class frmAdvancedOptions

    Private Sub btnGenDB_Click(sender As Object, e As EventArgs) Handles btnGenDB.Click
        Dim frm = New frmGenDB()
        frm.StartPosition = FormStartPosition.CenterParent

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.DialogResult = DialogResult.OK
        End If
        ' Disposed explicitly because a form shown with ShowDialog is not disposed when it closes.
        frm.Dispose()
    End Sub

    Private Sub btnLoadDB_Click(sender As Object, e As EventArgs) Handles btnLoadDB.Click
        Dim frm = New frmLoadDB()
        frm.StartPosition = FormStartPosition.CenterParent

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.DialogResult = DialogResult.OK
        End If
        frm.Dispose()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
