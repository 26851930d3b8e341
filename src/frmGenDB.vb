' Lets the user pick a submission and a destination folder, then has
' classAdvancedOptions.GenerateDB produce that submission's .sdf database in the folder. The list
' is filled on load without the template entry, and Begin is enabled only after a folder is
' chosen.
Imports System.Windows.Forms
Public Class frmGenDB

    Dim sLocation As String = ""
    Dim sSourceSubmission As String = ""
    Dim sTargetSubmission As String = ""

    Private Sub frmGenDB_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim lstSubmissions As List(Of String) = classDESApp.GetSubmissionList
        Dim sName As String

        For Each sName In lstSubmissions
            cboSubmissions.Items.Add(sName)
        Next

        ' Drops the template entry so it cannot be selected; nothing happens if no such entry
        ' exists.
        cboSubmissions.Items.Remove("template")

        If cboSubmissions.Items.Count > 0 Then
            cboSubmissions.SelectedIndex = 0
        End If

    End Sub

    Private Sub btnSelectSaveLoc_Click(sender As Object, e As EventArgs) Handles btnSelectSaveLoc.Click
        Dim res As DialogResult = folderBrowser.ShowDialog
        If res = Windows.Forms.DialogResult.OK Then
            sLocation = folderBrowser.SelectedPath
            lblSelectedLocation.Text = sLocation

            ' Begin stays disabled until a folder is chosen and at least one submission is listed.
            If cboSubmissions.Items.Count >= 1 Then
                btnBegin.Enabled = True
            End If

        End If
    End Sub

    Private Sub btnBegin_Click(sender As Object, e As EventArgs) Handles btnBegin.Click
        ' For selection "alpha" and folder C:\out, source is data/alpha.sdf, relative to the
        ' working directory, and target is C:\out\alpha.sdf.
        sSourceSubmission = "data/" & cboSubmissions.SelectedItem.ToString & ".sdf"
        sTargetSubmission = sLocation & IO.Path.DirectorySeparatorChar & cboSubmissions.SelectedItem.ToString & ".sdf"

        If classAdvancedOptions.GenerateDB(sSourceSubmission, sTargetSubmission) Then
            ' When the form is shown modally, setting OK closes it; on failure it stays open so
            ' the user can retry.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
