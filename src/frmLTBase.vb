''' <summary>
''' Base form for record screens hosted in an MDI parent. On load it fills the parent and labels
''' itself with the application's current mode. Its Shown, FormClosing and FormClosed handlers
''' disable, hide, re-enable and re-show the parent's main menu while this form is open. The empty
''' Overridable click handlers are each wired to a toolbar item and a menu item, so a derived form
''' overrides one method to serve both.
''' </summary>
Public Class frmLTBase
    ''' <summary>
    ''' Read only in FormClosing; while it is False, the warning shown when the parent closes is
    ''' skipped.
    ''' </summary>
    Protected Friend FormChanged As Boolean = False
    Protected Friend FormSaved As Boolean = False
    Protected Friend FormComplete As Boolean = False

    Protected Overridable Sub frmLTBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stop anything happening if calling from designer
        If Me.DesignMode Then Exit Sub

        ' Fill makes the child take the whole MDI client area.
        Me.Dock = DockStyle.Fill

        ' Disable parent menu
        If Me.MdiParent IsNot Nothing Then Me.MdiParent.MainMenuStrip.Enabled = False

        ' Set up mode labels
        Select Case classDESApp.mode
            Case classDESApp.UserMode.Add
                Me.lblMode.Text = "Add"
            Case classDESApp.UserMode.Update
                Me.lblMode.Text = "Update"
            Case classDESApp.UserMode.Delete
                Me.lblMode.Text = "Delete"
            Case Else
                Me.lblMode.Text = "Error"
        End Select

    End Sub

    ''' <summary>
    ''' Shown fires after Load, so the menu is first disabled and then hidden once the form is
    ''' visible.
    ''' </summary>
    Private Sub frmLTBase_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Hide parent menu from view
        If Me.MdiParent IsNot Nothing Then Me.MdiParent.MainMenuStrip.Hide()
    End Sub
    Protected Overridable Sub frmLTBase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Re-enable menu
        If Me.MdiParent IsNot Nothing Then Me.MdiParent.MainMenuStrip.Enabled = True

        ' Is it the form that got closed?
        If Me.FormChanged And e.CloseReason = CloseReason.MdiFormClosing Then

            Dim response As DialogResult
            response = MessageBox.Show("Exiting the program will lose any unsaved" & _
                    " changes. Are you sure you want to exit the program?", _
                     "W A R N I N G", MessageBoxButtons.YesNo)
            ' Setting Cancel on this child's FormClosing stops the child from closing, and with it
            ' the MDI parent.
            If response = Windows.Forms.DialogResult.No Then e.Cancel = True

        End If

    End Sub

    Private Sub frmLTBase_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' FormClosed only fires for a close that was not cancelled, so the menu reappears only
        ' when the form is really gone.
        If Me.MdiParent IsNot Nothing Then Me.MdiParent.MainMenuStrip.Show()

    End Sub
    ''' <summary>
    ''' The base handlers do nothing, so each toolbar or menu item stays inert unless a derived form
    ''' overrides its method.
    ''' </summary>
    Protected Overridable Sub Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClose.Click, tbsiClose.Click
    End Sub
    Protected Overridable Sub miPrinterSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPrinterSetup.Click
    End Sub
    Protected Overridable Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiSave.Click, miSave.Click
    End Sub
    Protected Overridable Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiEdit.Click, miEditCmd.Click
    End Sub
    Protected Overridable Sub Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiFind.Click, miFind.Click
    End Sub
    Protected Overridable Sub Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiUndo.Click, miUndoChanges.Click
    End Sub
    Protected Overridable Sub Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiNext.Click, miNext.Click
    End Sub
    Protected Overridable Sub Prev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiPrev.Click, miPrevious.Click
    End Sub
    Protected Overridable Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbsiDelete.Click, miDelete.Click
    End Sub
    Protected Overridable Sub Sort_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles tbsiSort.Click, miSort.Click
    End Sub
    Protected Overridable Sub Print_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles tbsiPrint.Click, miPrint.Click
    End Sub
    Protected Overridable Sub tbsiHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbsiHelp.Click
    End Sub
    Protected Overridable Sub miContents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miContents.Click
    End Sub
    Protected Overridable Sub miHowToUse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHowToUse.Click
    End Sub
    Protected Overridable Sub miScreenHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miScreenHelp.Click
    End Sub
    Protected Overridable Sub miAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAbout.Click
    End Sub

End Class
