' Holds process-wide state for the data entry application: the current user mode, the loaded
' submission and a change flag, plus copies of the user settings taken once when the class is
' first used. Other classes read these shared fields directly; for example, the backup code reads
' strAutobackDir, strBackFreq and intBackRet. Two helpers list submission files and backup files
' in fixed folders relative to the working directory.
Imports System.IO


Public Class classDESApp

    Public Enum UserMode
        Add
        Update
        Delete
    End Enum
    Public Shared mode As UserMode
    Public Shared submission As classSubmission
    Public Shared subChanged As Boolean = False

    ''' <summary>
    ''' These settings are copied when the class initializes, so a later change to My.Settings is
    ''' not seen here unless the field is assigned again.
    ''' </summary>
    Public Shared blnEditBeforeSave As Boolean = My.Settings.editBeforeSave
    Public Shared blnSaveIncomplete As Boolean = My.Settings.saveIncomplete
    Public Shared blnWarnBeforeSave As Boolean = My.Settings.warnBeforeSave
    Public Shared blnDispLocNames As Boolean = My.Settings.dispLocNames
    Public Shared blnAutoTab As Boolean = My.Settings.autoTab

    Public Shared blnBranch As Boolean = My.Settings.isBranch
    Public Shared strBranchPrefix As String = My.Settings.branchPrefix

    Public Shared strAutoBack As String = My.Settings.autoBack
    Public Shared strBackFreq As String = My.Settings.backFreq
    Public Shared intBackRet As Integer = My.Settings.backRet

    Public Shared ReadOnly validYears As String = "2016"

    Public Shared strImExDir As String = My.Settings.ImExDir
    Public Shared strEncSubDir As String = My.Settings.SubmissionDir
    Public Shared strAutobackDir As String = My.Settings.AutoBackDir


    ''' <summary>
    ''' Returns submission names (file names without ".sdf") from the "data" folder under the
    ''' working directory. If listing fails, it logs and returns an empty list.
    ''' </summary>
    Public Shared Function GetSubmissionList() As List(Of String)
        Dim lstSubmission As New List(Of String)
        Dim fileEntries As String()
        Dim FullPath As String
        Try
            ' Only the top folder is searched, and the template used to create submissions also
            ' ends in .sdf, so it appears in the list as template.
            fileEntries = Directory.GetFiles("data", "*.sdf")
            For Each FullPath In fileEntries
                lstSubmission.Add(Path.GetFileNameWithoutExtension(FullPath))
            Next FullPath
        Catch err As Exception
            classSubmission.LogError("GetSubmissionList failed. - " & err.Message)
        End Try

        Return lstSubmission
    End Function

    Public Shared Function GetBackupFileList() As List(Of String)
        Dim lstBackups As New List(Of String)
        Dim fileEntries As String()
        Dim aFile As String
        Try
            ' Reads the fixed relative Autoback folder with any extension, so both .abk and .mbk
            ' backups appear. Any exception is swallowed and the list gathered so far is returned.
            fileEntries = Directory.GetFiles("Autoback")
            For Each aFile In fileEntries
                lstBackups.Add(Path.GetFileName(aFile))
            Next aFile
        Catch
        End Try

        Return lstBackups
    End Function


End Class
