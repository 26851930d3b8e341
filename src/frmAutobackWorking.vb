' Backs up the current submission to selectFile on a background thread and reports failures once
' the backup finishes. When the auto backup setting is "WP", Load first asks for confirmation and
' cancels the form if the user refuses. Shown starts the worker only while DialogResult is still
' None. The worker stores its BackupReturn in result, and the completion handler reads it on the
' UI thread before closing the form.
Imports System.ComponentModel

Public Class frmAutobackWorking

    Public selectFile As String
    Private result As BackupReturn

    Private Sub frmAutobackWorking_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    Private Sub frmAutobackWorking_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If (classDESApp.strAutoBack = "WP") Then
            Dim answer As MsgBoxResult
            answer = MsgBox("Auto backup is ready to backup the current submission." + Environment.NewLine + _
                              "Click OK to perform the backup.  Click Cancel to end the backup.", MsgBoxStyle.OkCancel, "W A R N I N G")
            If (answer <> MsgBoxResult.Ok) Then
                ' Mono still raises Shown after a Close in Load, so Shown checks this result.
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            End If

        End If

    End Sub

    Private Sub frmAutobackWorking_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A Cancel set in Load stops the worker from starting, so a declined backup never runs.
        If Me.DialogResult = DialogResult.None Then BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        result = classSubmission.CreateBackupFile(selectFile, False)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Success shows no message, and any value not listed here also closes silently.
        Select Case result
            Case BackupReturn.Success
            Case BackupReturn.BadPath
                MessageBox.Show("The backup location " & classDESApp.strAutobackDir + Environment.NewLine + " does not exist.  Unable to backup submission.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case BackupReturn.SomeError
                MessageBox.Show("Error during backup. Unable to backup submission.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
        Me.Close()
    End Sub
End Class
