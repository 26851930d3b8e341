''' <summary>
''' Base dialog for batch edits whose button and load handlers are overridable hooks for derived
''' forms. Only Cancel has default behaviour: it sets DialogResult, which closes a modal dialog.
''' </summary>
Public Class frmBatchEdit

    Protected Overridable Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Left empty, so clicking does nothing unless a derived form overrides it.
    ''' </summary>
    Protected Overridable Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

    End Sub

    Protected Overridable Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

    End Sub

    Protected Overridable Sub btnBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBegin.Click

    End Sub

    Protected Overridable Sub frmBatchEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
