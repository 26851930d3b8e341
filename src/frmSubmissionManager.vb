''' <summary>
''' Lists stored submissions so the user can open, delete or start one. The list is rebuilt from
''' classDESApp.GetSubmissionList each time the form is shown, with three reserved names taken out.
''' Each entry stands for a file at "data/&lt;name&gt;.sdf". Selecting an entry shows the
''' institution read from that file and enables Open and Delete. Open, Import and New close the form
''' here, and New also sets classDESApp.mode to Add.
''' </summary>
Public Class frmSubmissionManager

    Protected Overridable Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Me.Close()
    End Sub

    Protected Overridable Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Me.Close()
    End Sub

    Protected Overridable Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Me.Close()
        classDESApp.mode = classDESApp.UserMode.Add
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Deletion needs two confirmations, OK on the first warning and then Yes on the second,
        ' and any other answer leaves the file in place.
        Dim result As DialogResult = MessageBox.Show("Deleting this submission will permanently erase all loan data for " + lbSubmissions.SelectedItem + ". " + Environment.NewLine + "Click OK to delete this submission or Cancel to go back to the submission manager window.", "W A R N I N G", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

        If result = DialogResult.OK Then
            If MessageBox.Show("Are you sure that you want to DELETE submission " + lbSubmissions.SelectedItem + "?", "W A R N I N G", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                Try
                    ' The path is relative to the working directory, so item "ABC" gives
                    ' "data/ABC.sdf", and the list entry is removed only if the delete does not
                    ' throw.
                    System.IO.File.Delete("data/" + lbSubmissions.SelectedItem + ".sdf")
                    lbSubmissions.Items.Remove(lbSubmissions.SelectedItem)
                Catch ex As Exception
                    MessageBox.Show("Submission " + lbSubmissions.SelectedItem + " could not be deleted because it is being used by another process" & System.Environment.NewLine & "or is open by another user.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    classSubmission.LogError("Error in delete submission from Submission Manager - " & ex.Message)

                End Try

                ' The buttons are disabled after either outcome and come back on only when a new
                ' selection is made.
                btnDelete.Enabled = False
                btnOpen.Enabled = False
            End If
        End If
    End Sub

    Protected Overridable Sub frmSubmissionManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Protected Overridable Sub frmSubmissionManager_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim submissions = classDESApp.GetSubmissionList

        lbSubmissions.Items.Clear()
        For Each itm As String In submissions
            lbSubmissions.Items.Add(itm)
        Next


        ' These names come back from the submission list but are hidden from the user, and Remove
        ' does nothing when a name is absent.
        lbSubmissions.Items.Remove("template")
        lbSubmissions.Items.Remove("CENSUS")
        lbSubmissions.Items.Remove("SecuritiesTable")

        ' Nothing is selected after reloading, so Open and Delete start disabled and the
        ' institution label starts blank.
        btnOpen.Enabled = False
        btnDelete.Enabled = False
        lblSelectedInstName.Text = ""
        ' Any submission already held in classDESApp.submission is unloaded each time this form is
        ' shown.
        If Not classDESApp.submission Is Nothing Then
            classDESApp.submission.UnloadSubmission()
        End If

    End Sub

    Private Sub lbSubmissions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSubmissions.DoubleClick
        ' Double-clicking with no item selected does nothing; otherwise it runs the same handler
        ' as the Open button.
        If Not lbSubmissions.SelectedItem Is Nothing Then
            btnOpen_Click(sender, e)
        End If
    End Sub


    Private Sub lbSubmissions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSubmissions.SelectedIndexChanged
        ' When the selection is cleared, the else branch blanks the label but leaves the buttons
        ' as they were.
        If Not lbSubmissions.SelectedItem Is Nothing Then
            btnOpen.Enabled = True
            btnDelete.Enabled = True
            Dim filePath As String = "data/" + lbSubmissions.SelectedItem + ".sdf"

            lblSelectedInstName.Text = classSubmission.GetInstitutionFromFile(filePath)

        Else
            lblSelectedInstName.Text = ""
        End If
    End Sub

    Protected Overridable Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Closing the owner as well ends the session from here instead of returning to the owner
        ' form.
        Me.Close()
        Me.Owner.Close()
    End Sub

    Protected Overridable Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

    End Sub

    Protected Overridable Sub btnAdvanced_Click(sender As System.Object, e As System.EventArgs) Handles btnAdvanced.Click

    End Sub

End Class
