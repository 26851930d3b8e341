' Abstract base for one submission, stored as a SQL Server Compact file named
' data/RID-agencyCode-year.sdf and described by a privately held transmittal. Callers get only a
' clone of the transmittal, so changes flow back through AddTransmittal or UpdateTransmittal.
' These put the new transmittal in place, call the subclass's SaveTransmittalToDB and restore the
' previous one on failure; a change of RID, agency code or year renames the file. Shared helpers
' create a submission from a template, read its institution name, and make, prune and restore
' numbered backups.
Imports System.IO

Public MustInherit Class classSubmission
    ''' <summary>
    ''' Every path property reads this field through Transmittal, so replacing it also moves
    ''' Filename, ExportFilename and the rest to the new identity.
    ''' </summary>
    Protected _Transmittal As classTransmittal

    Public sortOrder As enumLoanSortOrder

    Public Enum enumLoanSortOrder
        EntryOrder
        ActionTakenOrder
        LoanNumberOrder
    End Enum

    Public MustOverride Sub Load(rid_agency_year As String)
    Protected MustOverride Function SaveTransmittalToDB() As Boolean
    Public MustOverride Function AddLoan(ByRef loan As classLoan) As Boolean
    Public MustOverride Function UpdateLoan(loanNumber As String, ByRef loan As classLoan) As Boolean
    Public MustOverride Function DeleteLoan(loanNumber As String, Optional loanType As String = "") As Boolean
    Public MustOverride Function GetLoanNumberList(Optional loanType As String = "") As List(Of String)
    Public MustOverride Function GetLoan(loanNumber As String, Optional loanType As String = "") As classLoan
    Public MustOverride Function GetIncompleteLoanList(Optional loanType As String = "") As List(Of String)
    Public MustOverride Function LoanEdit(ByRef loan As classLoan) As Boolean
    Public MustOverride Function GetEdits() As classLoan
    Public MustOverride Function CheckLoanNumber(loanNumber As String, Optional loanType As String = "", Optional loanRecNum As String = "") As Boolean
    Public MustOverride Function GetLastLoanEntered(Optional loanType As String = "") As classLoan
    Public MustOverride Function SetAllLoansToIncomplete() As Boolean

    Protected Sub New()
    End Sub

    Public Shared Function CreateSubmissionFile(ByRef TS As classTransmittal) As Boolean
        ' Example: RID 0123456789, agency 1 and year 2016 give data/0123456789-1-2016.sdf, a
        ' 17-character submission name that the backup code later cuts out of backup file names.
        Dim filename As String = "data/" & TS.RID & "-" & TS.agencyCode & "-" & TS.year & ".sdf"
        Dim saveStatus As classTransmittal.TSStatus = TS.status
        TS.status = classTransmittal.TSStatus.Add
        Try
            ' Copying without overwrite fails when the submission already exists. TS then keeps
            ' the Add status set above, because the restore below is skipped.
            File.Copy("data/template.sdf", filename)
        Catch err As Exception
            LogError("CreateSubmissionFile failed. - " & err.Message)
            Return False
        End Try
        TS.status = saveStatus
        Return True
    End Function

    Public Sub UnloadSubmission()
        ' Afterwards Transmittal returns Nothing, and every file name property throws until a
        ' transmittal is added again.
        _Transmittal = Nothing
    End Sub

    ''' <summary>
    ''' Refuses if the target exists. Old file is deleted only once the copy exists; on any
    ''' exception or refused save the copy is removed and the old transmittal restored.
    ''' </summary>
    Private Function RenameSubmission(TS As classTransmittal) As Boolean
        ' Built from the incoming TS, while oldFileName still uses the current transmittal because
        ' the swap has not happened yet.
        Dim newFileName As String = "data/" & TS.RID & "-" & TS.agencyCode & "-" & TS.year & ".sdf"
        Dim oldFileName As String = Filename
        ' This is a clone taken through the property, so the restore puts back an equal copy
        ' rather than the original object.
        Dim oldTransmittal = Transmittal

        If File.Exists(newFileName) Then
            Return False
        End If
        Try
            File.Copy(oldFileName, newFileName)
            _Transmittal = TS
            ' With _Transmittal swapped, Filename now resolves to the new file. A refused save
            ' is undone like any other failure.
            If Not SaveTransmittalToDB() Then Throw New IOException("The transmittal was not saved.")
            If File.Exists(newFileName) Then
                File.Delete(oldFileName)
            End If
        Catch
            ' Deleting a missing file does not throw, so this step also covers a failure in
            ' File.Copy itself.
            File.Delete(newFileName)
            _Transmittal = oldTransmittal
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The base versions of BatchEdit, GetStatuses and the CommDev functions below with empty
    ''' bodies return False; subclasses supply the real work.
    ''' </summary>
    Public Overridable Function BatchEdit(Optional ByRef bw As System.ComponentModel.BackgroundWorker = Nothing) As Boolean

    End Function

    Public Overridable Function GetStatuses(ByRef numTSQedits As Integer, ByRef numTSSEdits As Integer, ByRef numTSVEdits As Integer, ByRef numLars As Integer, _
                                            ByRef numLarsWithVEdits As Integer, ByRef numLarSEdits As Integer, ByRef numLarQEdits As Integer, ByRef numLarVEdits As Integer) As Boolean

    End Function

    ''' <summary>
    ''' Marks the caller's object Incomplete, since TS is a reference, and saves nothing.
    ''' </summary>
    Public Overridable Function EditTS(TS As classTransmittal) As Boolean
        TS.status = classTransmittal.TSStatus.Incomplete
        Return True
    End Function

    Public Shared Sub LogError(msg As String)
        Dim logfile As String = "error.log"

        Try
            ' Appends a timestamped line, month first, to error.log in the working directory. If
            ' that write fails, the message is shown in a dialog instead of being thrown.
            System.IO.File.AppendAllText(logfile, System.DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss") & " " & msg & System.Environment.NewLine)
        Catch exc2 As System.Exception
            MessageBox.Show("There was an error writing to the error log:     " & msg & Environment.NewLine & exc2.ToString, "E R R O R",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ' Code for calculating various filenames/paths
    Public ReadOnly Property Filename
        Get
            ' Needs a loaded transmittal: with none, Transmittal is Nothing and this throws. Each
            ' of the three reads also clones the transmittal through the property.
            Return "data/" & Transmittal.RID & "-" & Transmittal.agencyCode & "-" & Transmittal.year & ".sdf"
        End Get
    End Property
    Public ReadOnly Property CensusFilename
        Get
            ' Uses the last two digits of the year, so 2016 gives census/census16.sdf. A year
            ' shorter than four characters throws.
            Return "census/census" & Transmittal.year.Substring(2, 2) & ".sdf"
        End Get
    End Property

    Public ReadOnly Property ExportFilename
        Get
            ' Uses underscores instead of hyphens and no folder, for example 0123456789_1_2016.DAT
            ' in the working directory, with .ENC for the encrypted form below.
            Return Transmittal.RID & "_" & Transmittal.agencyCode & "_" & Transmittal.year & ".DAT"
        End Get
    End Property
    Public ReadOnly Property ExportEncFilename
        Get
            Return Transmittal.RID & "_" & Transmittal.agencyCode & "_" & Transmittal.year & ".ENC"
        End Get
    End Property

    Public Shared Function GetInstitutionFromFile(filename As String) As String
        Dim lister As SqlServerCe.SqlCeCommand
        Dim conn As SqlServerCe.SqlCeConnection = Nothing
        Dim inst As String = ""

        Try
            conn = New SqlServerCe.SqlCeConnection("Data Source=" & filename & ";Max Database Size = 4000;")
            conn.Open()
            lister = conn.CreateCommand
            ' Takes respname from the first row the query returns. Any error leaves the empty
            ' string and is not logged.
            lister.CommandText = "select respname from transmittal"
            inst = CStr(lister.ExecuteScalar())
        Catch ex As Exception
        Finally
            conn.Close()
        End Try
        Return inst

    End Function

    Public Shared Function CreateBackupFile(selectFile As String, manualBackup As Boolean) As BackupReturn
        ' Check that the auto-back path exists
        If Not Directory.Exists(classDESApp.strAutobackDir) Then
            Return BackupReturn.BadPath
        End If

        Dim curFileName As String = "data/" & selectFile & ".sdf"
        Dim backFileName As String
        Dim maxBackFileNumber As Integer = 0
        Try
            ' A backup name is the 17-character submission name, a hyphen, a number and a
            ' four-character extension, so the number starts at index 18 with length Length - 22.
            ' For example, 0123456789-1-2016-12.abk has length 24 and yields 12. Manual and
            ' automatic backups share one sequence. An exception stops the scan, and numbering
            ' continues from the highest number already seen.
            For Each backFile As String In Directory.GetFiles(classDESApp.strAutobackDir, selectFile & "*")
                Dim bf As New FileInfo(backFile)
                If CInt(bf.Name.Substring(18, bf.Name.Length - 22)) > maxBackFileNumber Then
                    maxBackFileNumber = CInt(bf.Name.Substring(18, bf.Name.Length - 22))
                End If
            Next
        Catch ex As Exception
        End Try
        maxBackFileNumber = maxBackFileNumber + 1

        If manualBackup Then
            ' The folder setting is joined directly to the submission name, so it must end with a
            ' directory separator.
            backFileName = classDESApp.strAutobackDir & selectFile & "-" & maxBackFileNumber.ToString & ".mbk"
        Else
            backFileName = classDESApp.strAutobackDir & selectFile & "-" & maxBackFileNumber.ToString & ".abk"
        End If

        Try
            File.Copy(curFileName, backFileName)
            ' File.Copy keeps the source's time, which Mono also reports as CreationTime; the pruning
            ' below orders backups by CreationTime, so the backup takes the time it was made.
            File.SetLastWriteTime(backFileName, Now)
            ' ONCE keeps only today's newest automatic backup for this submission, which is
            ' usually the one just written.
            If classDESApp.strBackFreq = "ONCE" Then
                LeaveOneBackupFilePerDay(selectFile)
            End If
            ' Only .abk files are counted, so manual .mbk backups neither count toward the
            ' retention limit nor get removed by it.
            If GetNumAutoBacks(selectFile) > classDESApp.intBackRet Then
                AdjustForRetentionSettings(selectFile)
            End If
        Catch ex As Exception
            LogError("Create Backup File Failed. " & ex.Message)
            Return BackupReturn.SomeError
        End Try
        Return BackupReturn.Success

    End Function

    Public Shared Function RestoreBackupFile(selectFile As String) As Boolean
        Dim fiFile As New FileInfo(selectFile)
        ' The first 17 characters of the backup name are the submission name. The copy replaces
        ' the submission only once the backup has been opened, so a failed restore keeps it.
        Dim destFileName As String = "data/" & fiFile.Name.Substring(0, 17) & ".sdf"
        Try
            ' Overwrite is on, so the current submission file is replaced. A failed copy is logged
            ' and reported as False.
            File.Copy(selectFile, destFileName, True)
        Catch ex As Exception
            LogError("Restore of backup file failed. " & ex.Message)
            Return False
        End Try

        Return True
    End Function

    Private Shared Sub LeaveOneBackupFilePerDay(selectFile As String)
        Dim aryFiles() As String
        Dim fiBackFile As FileInfo
        Dim bfCreationTime As Date
        ' Any backup made today is newer than this start value, so the newest one found today
        ' becomes the file to keep.
        Dim tmSaveTime As Date = Date.Now.AddDays(-1)
        Dim backFileToSave As String = ""
        Dim tdy As String = Date.Today.ToShortDateString

        aryFiles = Directory.GetFiles(classDESApp.strAutobackDir)
        Dim fileDate As String = ""

        ' First, find latest auto back file created today to be last remaining
        ' Second, delete all other auto backup files created today
        For Each backFile As String In aryFiles
            fiBackFile = New FileInfo(backFile)
            ' The pattern accepts only .abk names whose first ten characters are ten digits, or
            ' two digits, a hyphen and seven digits. These must be followed by one digit, a
            ' four-digit year and a backup number.
            If System.Text.RegularExpressions.Regex.IsMatch(fiBackFile.Name, "^(\d{10}|(\d{2}\-\d{7}))\-\d{1}\-\d{4}\-(\d)+\.abk$") Then
                fileDate = fiBackFile.Name.Substring(0, 17)
                bfCreationTime = fiBackFile.CreationTime
                ' Only this submission's backups created today take part. Ties keep the first file
                ' listed, because the comparison is strict.
                If selectFile = fileDate AndAlso tdy = bfCreationTime.Date.ToShortDateString AndAlso Date.Compare(bfCreationTime, tmSaveTime) > 0 Then
                    tmSaveTime = bfCreationTime
                    backFileToSave = backFile
                End If
            End If
        Next

        For Each backFile As String In aryFiles
            fiBackFile = New FileInfo(backFile)
            If System.Text.RegularExpressions.Regex.IsMatch(fiBackFile.Name, "^(\d{10}|(\d{2}\-\d{7}))\-\d{1}\-\d{4}\-(\d)+\.abk$") Then
                fileDate = fiBackFile.Name.Substring(0, 17)
                bfCreationTime = fiBackFile.CreationTime
                If selectFile = fileDate AndAlso tdy = bfCreationTime.Date.ToShortDateString AndAlso backFile <> backFileToSave Then
                    Try
                        File.Delete(backFile)
                    Catch ex As Exception
                        LogError("LeaveOneBackupFilePerDay failed. - " & ex.Message)
                        ' Rethrowing sends the failure to CreateBackupFile, which logs it again
                        ' and returns SomeError.
                        Throw
                    End Try
                End If
            End If
        Next

    End Sub

    Private Shared Sub AdjustForRetentionSettings(selectFile As String)
        Dim aryFiles() As String
        Dim fiBackFile As FileInfo
        Dim bfCreationTime As Date
        Dim tmSaveTime As Date = Date.Now
        Dim backFileToDelete As String = ""
        Dim fileDate As String = ""

        Dim backupsToRemove As Integer = GetNumAutoBacks(selectFile)

        ' Runs once per file over the limit. For example, 7 automatic backups with a retention of
        ' 5 give two passes, each deleting the backup with the earliest creation time.
        For i As Integer = 1 To (backupsToRemove - classDESApp.intBackRet)

            aryFiles = Directory.GetFiles(classDESApp.strAutobackDir)
            ' Each pass rescans the folder and restarts from now, so the file removed in the
            ' previous pass cannot be picked again.
            tmSaveTime = Date.Now

            For Each backFile As String In aryFiles
                fiBackFile = New FileInfo(backFile)
                If System.Text.RegularExpressions.Regex.IsMatch(fiBackFile.Name, "^(\d{10}|(\d{2}\-\d{7}))\-\d{1}\-\d{4}\-(\d)+\.abk$") Then
                    fileDate = fiBackFile.Name.Substring(0, 17)
                    If selectFile = fileDate Then
                        bfCreationTime = fiBackFile.CreationTime
                        If Date.Compare(bfCreationTime, tmSaveTime) < 0 Then
                            backFileToDelete = backFile
                            tmSaveTime = bfCreationTime
                        End If
                    End If
                End If
            Next

            Try
                File.Delete(backFileToDelete)
            Catch ex As Exception
                LogError("RemoveOldestBackup failed. - " & ex.Message)
                Throw
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Counts .abk backups in the backup folder whose first 17 characters equal the submission
    ''' name; this count is what gets compared with intBackRet.
    ''' </summary>
    Private Shared Function GetNumAutoBacks(selectFile As String) As Integer
        Dim aryFiles As String()
        Dim fiBackFile As FileInfo

        aryFiles = Directory.GetFiles(classDESApp.strAutobackDir)
        Dim fileDate As String = ""
        Dim nBackupNum As Integer = 0

        For Each backFile As String In aryFiles
            fiBackFile = New FileInfo(backFile)
            If System.Text.RegularExpressions.Regex.IsMatch(fiBackFile.Name, "^(\d{10}|(\d{2}\-\d{7}))\-\d{1}\-\d{4}\-(\d)+\.abk$") Then
                fileDate = fiBackFile.Name.Substring(0, 17)
                If fileDate = selectFile Then
                    nBackupNum += 1
                End If
            End If
        Next

        Return nBackupNum
    End Function

    Public Function AddTransmittal(TS As classTransmittal) As Boolean
        _Transmittal = TS
        ' SaveTransmittalToDB runs with the new transmittal already in place. On failure the field
        ' is cleared, leaving no transmittal loaded.
        If Not SaveTransmittalToDB() Then
            _Transmittal = Nothing
            Return False
        Else
            Return True
        End If
    End Function

    Public Function UpdateTransmittal(TS As classTransmittal) As Boolean
        ' With no transmittal loaded, nothing is saved and True is returned.
        If _Transmittal IsNot Nothing Then
            ' A change to any of the three fields that make up the file name, such as year 2015 to
            ' 2016, goes through the rename instead of an in-place save.
            If _Transmittal.agencyCode <> TS.agencyCode Or _Transmittal.RID <> TS.RID Or _Transmittal.year <> TS.year Then
                Return RenameSubmission(TS)
            End If
            Dim oldTS = _Transmittal
            Try
                _Transmittal = TS
                If Not SaveTransmittalToDB() Then
                    _Transmittal = oldTS
                    Return False
                End If
            Catch ex As Exception
                _Transmittal = oldTS
                Return False
            End Try

        End If
        Return True
    End Function

    Public ReadOnly Property Transmittal As classTransmittal
        Get
            ' The clone keeps callers from changing the held transmittal directly, and each read
            ' makes a new copy.
            If _Transmittal Is Nothing Then
                Return Nothing
            Else
                Return _Transmittal.Clone
            End If
        End Get
    End Property

    ' Commercial/Development code
    Public Overridable Function NewCommDevLoan(ByRef loan As classLoan) As Boolean
    End Function

    Public Overridable Function GetCommDevLoan(ByRef type As String) As classLoan
        Return New Object
    End Function

    Public Overridable Function UpdateCommDevLoan(ByRef loan As classLoan) As Boolean

    End Function
    ''' <summary>
    ''' The base version reports success without deleting anything.
    ''' </summary>
    Public Overridable Function DeleteCommDevLoan(loanType As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetCommDevLoanEdits() As classLoan
        Return New Object
    End Function


End Class
