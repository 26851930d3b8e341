' Provides helpers for exporting a submission database. They count records not yet ready, check an
' output path's parent folder, and run a bulk update that marks every record and the transmittal
' as exported. Database failures are logged and shown to the user, and the connection is closed
' either way.
Imports System.IO
Imports System.Data.SqlServerCe

Public Class classExport

''' <summary>
''' Returns 1 when any row's STATUS text is neither the Complete nor the Exported code, 0 when none
''' is, and -1 after a logged and displayed database error.
''' </summary>
Public Shared Function errorsExist(sFileName As String, sTableName As String) As Integer

    Dim cmdSelect As SqlCeCommand
    Dim connect As SqlCeConnection
    Dim rtnCode As Integer = 0
    Dim i As Integer = 0
    connect = New SqlCeConnection("Data Source=" & sFileName & ";Max Database Size = 4000;")
    Try
        connect.Open()

        cmdSelect = connect.CreateCommand()
        ' The enum values give the text codes: Complete is 2 and Exported is 4, so the filter
        ' reads STATUS <> '2' AND STATUS <> '4'. Doubling ] keeps the table name inside its
        ' brackets.
        cmdSelect.CommandText = "SELECT COUNT (*) FROM [" & sTableName.Replace("]", "]]") & "]" & _
            "  WHERE STATUS <> '" & CInt(classLoan.LoanStatus.Complete).ToString.Trim & "' AND STATUS <> '" & CInt(classLoan.LoanStatus.Exported).ToString.Trim & "'"

        i = CInt(cmdSelect.ExecuteScalar())
    Catch e As Exception
        classSubmission.LogError("ErrorsExist - " & e.Message)
        MessageBox.Show("A database error has occurred." & Environment.NewLine & "Please contact Technical Support for assistance." & _
         Environment.NewLine & Environment.NewLine & "Export will now Terminate.", "E R R O R", _
         MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1
    Finally
        connect.Close()
    End Try
    If i > 0 Then
        rtnCode = 1
    End If
    Return rtnCode
End Function

''' <summary>
''' True only when the path has a directory separator and its parent folder exists; a bare file name gives
''' False.
''' </summary>
Public Shared Function dirExists(ByVal sFilePath As String) As Boolean
    If sFilePath.Contains(IO.Path.DirectorySeparatorChar) Then
        Dim FileInf As New FileInfo(sFilePath)
        ' A relative parent folder is resolved against the current working directory.
        Dim DirInf As New DirectoryInfo(FileInf.Directory.ToString)
        Return DirInf.Exists
    End If
    Return False
End Function

Public Shared Function setRecsAsEx(ByVal sFileName As String, ByVal sTableName As String)

    Dim cmdUpdate As SqlCeCommand
    Dim connect As New SqlCeConnection("Data Source=" & sFileName & ";Max Database Size = 4000;")
    Try
        connect.Open()

        cmdUpdate = connect.CreateCommand()
        ' There is no WHERE clause, so every row becomes Exported, including rows that errorsExist
        ' would have counted.
        cmdUpdate.CommandText = "UPDATE [" & sTableName.Replace("]", "]]") & "]" & _
            "  SET STATUS = '" & CInt(classLoan.LoanStatus.Exported).ToString.Trim & "'"

        cmdUpdate.ExecuteNonQuery()

        ' Transmittal hands back a copy, so the changed status takes effect only through
        ' UpdateTransmittal, whose False result is not checked here.
        Dim TS As classTransmittal = classDESApp.submission.Transmittal
        TS.status = classTransmittal.TSStatus.Exported
        classDESApp.submission.UpdateTransmittal(TS)

    Catch e As Exception
        classSubmission.LogError("setRecsAsEx - " & e.Message)
        MessageBox.Show("A database error has occurred." & Environment.NewLine & "Please contact Technical Support for assistance." & _
         Environment.NewLine & Environment.NewLine & "Export will now Terminate.", "E R R O R", _
         MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
        connect.Close()
    End Try

End Function

End Class
