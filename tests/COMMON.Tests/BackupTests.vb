''' <summary>J4: backups in the auto-backup folder, and restoring one.</summary>
Public Class BackupTests
    Inherits Workspace

    ''' <summary>
    ''' Matches the data/&lt;Name&gt;.sdf file that NewSubmission builds for this RID, agency and
    ''' year.
    ''' </summary>
    Private Const Name As String = "0000012345-2-2016"

    Public Sub New()
        NewSubmission("0000012345", "2", "2016")
        ' ALWAYS with a retention of 9 keeps every backup these tests make, unless a test changes
        ' the settings.
        classDESApp.strBackFreq = "ALWAYS"
        classDESApp.intBackRet = 9
    End Sub

    Private Function Backups() As String()
        Return Directory.GetFiles("Autoback").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    ''' <summary>Backups a second apart, so their creation times tell them apart.</summary>
    Private Sub Backup(manual As Boolean)
        Threading.Thread.Sleep(1100)
        Assert.Equal(BackupReturn.Success, classSubmission.CreateBackupFile(Name, manual))
    End Sub

    <Fact>
    Public Sub AutobackWorking_AsksFirst_CancelMakesNoBackup_OKMakesOneSilently()
        classDESApp.strAutoBack = "WP"
        ' Cancel at the first prompt makes no backup. OK makes exactly one, numbered 1, and only a
        ' single message is shown along the way.
        Answer(Sub() Call New frmAutobackWorking With {.selectFile = Name}.ShowDialog(), {DialogResult.Cancel})
        Assert.Empty(Backups())
        Shown.Clear()
        Answer(Sub() Call New frmAutobackWorking With {.selectFile = Name}.ShowDialog(), {DialogResult.OK})
        Assert.Equal({Name & "-1.abk"}, Backups())
        Assert.Single(Shown)
    End Sub

    <Fact>
    Public Sub CreateBackupFile_NumbersManualAndAutomaticBackupsInOneSequence()
        Backup(True)
        Backup(False)
        Backup(True)
        ' Manual (.mbk) and automatic (.abk) backups draw on one counter: 1, 2, 3.
        Assert.Equal({Name & "-1.mbk", Name & "-2.abk", Name & "-3.mbk"}, Backups())
    End Sub

    <Fact>
    Public Sub CreateBackupFile_KeepsOneAutomaticBackupADay_OrTheRetainedNumber_ButEveryManualOne()
        classDESApp.strBackFreq = "ONCE"
        ' A submission changed yesterday: its backups made today still count as today's.
        File.SetLastWriteTime("data/" & Name & ".sdf", Now.AddDays(-1))
        Backup(True)
        Backup(False)
        Backup(False)
        ' Under ONCE, manual 1 stays, and the automatic backups 2 and 3 are made. Only 3 remains,
        ' so the later automatic backup of the day replaces the earlier one.
        Assert.Equal({Name & "-1.mbk", Name & "-3.abk"}, Backups())
        classDESApp.strBackFreq = "ALWAYS"
        classDESApp.intBackRet = 2
        Backup(False)
        Backup(False)
        ' With ALWAYS and a retention of 2, automatic backups 4 and 5 are kept and 3 is dropped.
        ' Manual 1 is not counted against the retention, and numbering continues at 4 although 2
        ' is gone.
        Assert.Equal({Name & "-1.mbk", Name & "-4.abk", Name & "-5.abk"}, Backups())
    End Sub

    <Fact>
    Public Sub CreateBackupFile_ReportsAMissingFolderAsBadPath_AndAMissingSubmissionAsSomeError()
        ' A submission with no file gives SomeError, checked while the backup folder is still
        ' valid.
        Assert.Equal(BackupReturn.SomeError, classSubmission.CreateBackupFile("0000099999-2-2016", False))
        classDESApp.strAutobackDir = Path.Combine(Folder, "none") & Path.DirectorySeparatorChar
        ' Once the backup folder does not exist, even an existing submission gives BadPath.
        Assert.Equal(BackupReturn.BadPath, classSubmission.CreateBackupFile(Name, False))
    End Sub

    <Fact>
    Public Sub RestoreBackupFile_BringsTheBackedUpSubmissionBack_ButKeepsItWhenTheBackupCannotBeRead()
        Backup(True)
        Dim TS As classTransmittal = classDESApp.submission.Transmittal
        TS.institutionName = "Changed Bank"
        ' The change is saved to the data file, so the restore below is seen in the file itself.
        classDESApp.submission.UpdateTransmittal(TS)
        Assert.Equal({Name & "-1.mbk"}, classDESApp.GetBackupFileList())
        Assert.True(classSubmission.RestoreBackupFile(Path.Combine("Autoback", Name & "-1.mbk")))
        ' Restoring brings back the institution name saved in backup 1.
        Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("data/" & Name & ".sdf"))
        ' A backup that cannot be read leaves the submission as it is.
        Assert.False(classSubmission.RestoreBackupFile(Path.Combine("Autoback", Name & "-2.mbk")))
        Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("data/" & Name & ".sdf"))
    End Sub
End Class
