' Copies, validates and imports SQL Server Compact database files, reporting each outcome in a
' message box and sending failures to classSubmission.LogError. LoadDB drives the import path: it
' calls CheckDB to confirm the file's Transmittal year is one of classDESApp.validYears, copies
' the file to a temporary name, and asks BuildDESFileName for the name the submission should live
' under in the data folder. Each helper opens and closes its own connection, so they can be called
' in any order.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Windows.Forms

Public Class classAdvancedOptions
    ''' <summary>
    ''' Copies the source only when the target does not already exist, so an existing file is never
    ''' overwritten. Returns True on success and False either when the target exists or when the
    ''' copy throws.
    ''' </summary>
    Public Shared Function GenerateDB(strSourceFile As String, strTargetFile As String) As Boolean
        Try
            If Not File.Exists(strTargetFile) Then
                File.Copy(strSourceFile, strTargetFile)
            Else
                MessageBox.Show("The selected target file, " & strTargetFile & " already exists." &
                                Environment.NewLine & Environment.NewLine &
                                "Try again with a different path or Submission.", "E R R O R",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            MessageBox.Show(strTargetFile & " was successfully generated.", "S U C C E S S")
        Catch ex As Exception
            MessageBox.Show("There was an error generating the database file. View the error log for more details.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            classSubmission.LogError("Generate Database Failure - " & ex.Message)
            Return False
        End Try
        Return True
    End Function

    Public Shared Function CheckDB(strFilename As String) As Boolean
        Dim cmd As SqlCeCommand
        ' The connection string embeds the path unescaped, and the 4000 size limit is repeated in
        ' BuildDESFileName.
        Dim cn As SqlCeConnection = New SqlCeConnection("Data Source=" & strFilename & "; Max Database Size = 4000;")
        Dim strYear As String = ""
        Try
            cmd = cn.CreateCommand()
            cmd.CommandText = "SELECT ActvYear FROM Transmittal"
            cn.Open()
            ' ExecuteScalar returns the first column of the first row, so only the first
            ' Transmittal row decides the year.
            strYear = CStr(cmd.ExecuteScalar())
            If Not classDESApp.validYears.Contains(strYear) Then
                Return False
            End If
        Catch ex As Exception
            classSubmission.LogError("CheckDB in classAdvancedOptions failed - " & ex.Message)
            Return False
        Finally
            ' Finally runs on the early Return False and on the exception path too, so the
            ' connection is closed on every exit.
            cn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds the submission's file name from three Transmittal values, each trimmed. For example,
    ''' values "R1 ", "A2" and "Y3" give "R1-A2-Y3.sdf". Any failure, including a query that returns
    ''' no row so that ToString is called on Nothing, yields "ERROR" instead.
    ''' </summary>
    Public Shared Function BuildDESFileName(strFilename As String) As String
        Dim cmd As SqlCeCommand
        Dim cn As SqlCeConnection = New SqlCeConnection("Data Source=" & strFilename & "; Max Database Size = 4000;")
        Dim strRespId As String = ""
        Dim strAgcyCode As String = ""
        Dim strActvYear As String = ""
        Try
            cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = "SELECT RespId FROM Transmittal"
            strRespId = cmd.ExecuteScalar().ToString.Trim
            cmd.CommandText = "SELECT AgcyCode FROM Transmittal"
            strAgcyCode = cmd.ExecuteScalar().ToString.Trim
            cmd.CommandText = "SELECT ActvYear FROM Transmittal"
            strActvYear = cmd.ExecuteScalar().ToString.Trim
        Catch ex As Exception
            classSubmission.LogError("BuildDESFileName in classAdvancedOptions failed - " & ex.Message)
            Return "ERROR"
        Finally
            cn.Close()
        End Try
        Return strRespId & "-" & strAgcyCode & "-" & strActvYear & ".sdf"
    End Function

    Public Shared Function LoadDB(strInFilename As String) As Boolean
        ' The temporary name is a timestamp to the second under the relative data folder, which
        ' resolves against the current working directory.
        Dim strTmpFString As String = "data/tmp" & DateTime.Now.ToString("MMddyyHHmmss") & ".sdf"
        Dim strNewFilename As String = ""
        Try
            ' Validation runs on the caller's file before anything is copied, so a rejected file
            ' leaves no temporary copy behind.
            If Not CheckDB(strInFilename) Then
                MessageBox.Show("The file you selected, " & strInFilename & " is not a valid year " & classDESApp.validYears & " DES database or backup file." &
                                Environment.NewLine & Environment.NewLine &
                                "Try again with a different file.", "E R R O R",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' The name is read from the copy rather than the original, so the file that is renamed
            ' is the one that was queried.
            File.Copy(strInFilename, strTmpFString)

            'Check for submission conflicts
            strNewFilename = "data/" & BuildDESFileName(strTmpFString)
            ' BuildDESFileName returns "ERROR" on failure, so the data/ prefixed name still
            ' contains it.
            If strNewFilename.Contains("ERROR") Then
                MessageBox.Show("An error ocurred while processing the database file." & Environment.NewLine &
                                Environment.NewLine &
                                "View the error.log file for more details", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
                File.Delete(strTmpFString)
                Return False
            End If
            ' An existing file with the same name means that submission is already installed. The
            ' temporary copy is removed and the existing file is left untouched.
            If File.Exists(strNewFilename) Then
                MessageBox.Show("The submission you are trying to load already exists for this installation." &
                                Environment.NewLine &
                                Environment.NewLine &
                                "Try again with a different file or use the 'Import DAT' option from the submission window.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
                File.Delete(strTmpFString)
                Return False
            Else
                ' The move gives the temporary copy its final name, so the submission appears
                ' under the name built from its own Transmittal data.
                File.Move(strTmpFString, strNewFilename)
                File.Delete(strTmpFString)
                MessageBox.Show("The database or backup was successfully loaded." &
                                Environment.NewLine &
                                Environment.NewLine &
                                "It will appear in your submission window.", "S U C C E S S", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("There was an error loading the database file. View the error log for more details.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            classSubmission.LogError("Load Database Failure - " & ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
