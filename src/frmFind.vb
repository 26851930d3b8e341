''' <summary>
''' A loan-record find form: its find, front-page, first/last, next/previous and help buttons are
''' wired to empty overridable handlers for a derived form to fill. The load handler adapts button
''' captions and the loan-number box to the mode and branch settings in classDESApp. OK closes the
''' form and closing disposes it.
''' </summary>
Public Class frmFind
    Protected Overridable Sub FrontPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnFrontPage.Click

    End Sub

    Protected Overridable Sub Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnFind.Click

    End Sub

    Protected Overridable Sub FirstLoan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnFirstLoan.Click

    End Sub

    Protected Overridable Sub LastLoan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnLastLoan.Click

    End Sub

    Protected Overridable Sub NextIncompleteLoan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnNextLoan.Click

    End Sub

    Protected Overridable Sub PrevIncompleteLoan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnPrevLoan.Click

    End Sub

    Protected Overridable Sub Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnHelp.Click

    End Sub

    Private Sub frmFind_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' After disposal this instance cannot be shown again, so each use needs a new form.
        Me.Dispose()

    End Sub

    Private Sub frmFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Delete mode drops the "incomplete" wording from these captions; the ampersand keeps N
        ' and P as access keys.
        If classDESApp.mode = classDESApp.UserMode.Delete Then
            Me.btnNextLoan.Text = "&Next Loan Record"
            Me.btnPrevLoan.Text = "&Previous Loan Record"
        End If

        ' The branch prefix is shown as fixed text blended into the form, and the loan-number box
        ' is limited to 21 characters and placed 2 pixels right of the prefix.
        If classDESApp.blnBranch Then
            txtBranchPrefix.Visible = True
            txtBranchPrefix.BackColor = Me.BackColor
            txtBranchPrefix.Text = classDESApp.strBranchPrefix
            txtLoanNumber.MaxLength = 21
            txtLoanNumber.Left = txtBranchPrefix.Right + 2
        End If

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Closing raises FormClosed, which then disposes the form.
        Me.Close()
    End Sub
End Class
