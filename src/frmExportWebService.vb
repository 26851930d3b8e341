''' <summary>
''' Export form whose three button handlers are Protected Overridable, so a derived form can replace
''' any of them; only the Cancel handler acts here, closing the form.
''' </summary>
Public Class frmExportWebService

    Protected Overridable Sub btnBegin_Click(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) Handles btnBegin.Click

    End Sub

    Protected Overridable Sub btnCancel_Click(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) Handles btnCancel.Click
        ' An override of this handler replaces this call, so it must close the form itself for
        ' Cancel to keep working.
        Me.Close()
    End Sub

    Protected Overridable Sub btnHelp_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles btnHelp.Click

    End Sub
End Class
