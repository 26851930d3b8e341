Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' This form is used to choose a database or backup file to be loaded.  No work is done here to load any of the data into a database, however; it is simply passed to the LoadDB() procedure which handles loading the databases.
''' </summary>
Public Class frmLoadDB
    Dim sFilename As String = ""

    Private Sub frmLoadDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBegin.Click

        ' Setting DialogResult closes a modally shown form, so it closes only when LoadDB
        ' succeeds; on failure it stays open for another try.
        If classAdvancedOptions.LoadDB(sFilename) = True Then Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim BrowseForSDF As New OpenFileDialog
        Dim browseResult As DialogResult

        With BrowseForSDF
            .Title = "Select DES Database or Backup File"
            .AddExtension = False
            .Filter = "DES Database (*.SDF;*.ABK;*.MBK)|*.SDF;*.ABK;*.MBK;*.sdf;*.abk;*.mbk|All files (*.*)|*.*"

            .ValidateNames = True
            .CheckFileExists = True
            .RestoreDirectory = True
            .InitialDirectory = classDESApp.strImExDir
        End With

        browseResult = BrowseForSDF.ShowDialog

        If browseResult <> Windows.Forms.DialogResult.Cancel Then
            lblSelectedLocation.Text = BrowseForSDF.FileName
            sFilename = BrowseForSDF.FileName
            ' Begin starts disabled, so sFilename is always a picked file by the time Begin is
            ' clicked.
            btnBegin.Enabled = True
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
