''' <summary>
''' When shown, moves focus to btnBegin; the overridable help-click handler has an empty body.
''' </summary>
Public Class frmImport
    Private Sub frmImport_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        btnBegin.Focus()
    End Sub

    Protected Overridable Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

    End Sub

End Class
