' Encrypts one file on a background worker while showing progress. The caller sets the source
' path, DES text and iExType before the form loads. Load works out the ".enc" output name, sizes
' the progress bar to the number of chunks and starts bw1. DoWork hands the paths and the worker
' to classEncryptor.Encrypt. Each progress report moves the bar one step. On completion the form
' shows an error, or the completion dialog unless iExType is 1, and then closes.
Imports System.ComponentModel
Imports System.IO

Public Class frmEncryptInProc
    Private frmComp As New frmEncryptionComplete
    Private iExType As Integer = 0
    Private sFilePath As String = ""
    ''' <summary>
    ''' Friend, so code in the same assembly can read the output path once Load has set it.
    ''' </summary>
    Friend sNewFileName As String = ""
    Private _DES As String
    Public WriteOnly Property SetsFilePath() As String
        Set(ByVal prop_value As String)
            sFilePath = prop_value
        End Set
    End Property

    Public WriteOnly Property DES() As String
        Set(ByVal prop_value As String)
            _DES = prop_value
        End Set
    End Property

    Public WriteOnly Property SetiExType() As Integer
        Set(ByVal prop_value As Integer)
            iExType = prop_value
        End Set
    End Property

    Private Sub frmEncryptInProc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' With no path set, the worker is never started and the form stays open.
        If sFilePath.Length = 0 Then Exit Sub
        ' set to 0
        pbStatus.Value = 0
        ' Replaces the last extension, e.g. "lar.txt" becomes "lar.enc"; a name with none gets
        ' ".enc" added.
        sNewFileName = Path.ChangeExtension(sFilePath, ".enc")

        ' If the file can't be opened, the bar keeps its defaults and encryption is still
        ' attempted.
        Try
            Dim fs As New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
            Dim iLen As Long = fs.Length
            fs.Close()
            ' "/" yields a Double that is rounded into Maximum: 2.5 chunks gives 2 (banker's
            ' rounding), and 3.6 gives 4.
            pbStatus.Maximum = iLen / classEncryptor.ChunkSize
            pbStatus.Enabled = True

        Catch ex As Exception

        End Try
        ' Encrypt runs off the UI thread, and its progress and completion events drive the
        ' handlers below.
        bw1.RunWorkerAsync()

    End Sub
    Private Sub bw1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw1.RunWorkerCompleted

        ' iExType 1 skips the completion dialog; otherwise this form closes only after it. A
        ' failed encryption, logged by classEncryptor, shows that instead.
        If e.Error IsNot Nothing OrElse Not e.Result Then
            MessageBox.Show("The encryption failed; see encrerror.log.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf iExType <> 1 Then
            ' The completion dialog receives the output path and the DES text set by the caller.
            frmComp.setsNewFileName = sNewFileName
            frmComp.DES = _DES
            frmComp.ShowDialog()
        End If
        ' Reached in all three cases, so the form never outlives the operation.
        Me.Close()

    End Sub

    Private Sub bw1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw1.DoWork

        ' The Boolean result is what RunWorkerCompleted tests alongside e.Error.
        e.Result = classEncryptor.Encrypt(sFilePath, sNewFileName, CType(sender, BackgroundWorker))

    End Sub
    Private Sub bw1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bw1.ProgressChanged
        ' The bar moves by its Step for each report and ignores the reported percentage, so the
        ' bar fills when there is one report per chunk.
        pbStatus.PerformStep()
    End Sub

End Class
