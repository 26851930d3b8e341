''' <summary>J7: the export helpers.</summary>
Public Class ExportTests
    Inherits Workspace

    <Fact>
    Public Sub ErrorsExist_CountsLoansNeitherCompleteNorExported_UntilSetRecsAsExMarksAllExported()
        ' NewSubmission creates data/0000012345-2-2016.sdf from the template. Filename is expected
        ' to name that file.
        Dim s As ExampleSubmission = NewSubmission("0000012345", "2", "2016")
        Dim file As String = s.Filename
        ' Per the assertions, rows with Status 2 or 4 are not counted and a row with Status 3 is.
        Sql(file, "INSERT INTO Loan (Status) VALUES (2), (4)")
        Assert.Equal(0, classExport.errorsExist(file, "Loan"))
        Sql(file, "INSERT INTO Loan (Status) VALUES (3)")
        Assert.Equal(1, classExport.errorsExist(file, "Loan"))
        ' After setRecsAsEx no row is counted, and the transmittal's stored status becomes
        ' Exported. A separately loaded submission reads that status back.
        classExport.setRecsAsEx(file, "Loan")
        Assert.Equal(0, classExport.errorsExist(file, "Loan"))
        Dim reloaded As New ExampleSubmission
        reloaded.Load("0000012345-2-2016")
        Assert.Equal(classTransmittal.TSStatus.Exported, reloaded.Transmittal.status)
    End Sub

    <Fact>
    Public Sub ErrorsExist_ReportsAnUnreadableTableAsMinusOne()
        NewSubmission("0000012345", "2", "2016")
        Dim result As Integer
        ' A missing table is expected to raise a database-error message box, which Answer
        ' dismisses with OK. The call then returns -1 instead of throwing.
        Answer(Sub() result = classExport.errorsExist("data/0000012345-2-2016.sdf", "NoSuchTable"), {})
        Assert.Equal(-1, result)
        Assert.Contains(Shown, Function(m) m.Contains("A database error has occurred."))
    End Sub

    <Fact>
    Public Sub DirExists_IsTrueOnlyForAPathWhoseFolderExists()
        ' Only the folder part is checked: "data" exists in the workspace though out.dat does not.
        ' A bare file name has no folder and gives False.
        Assert.True(classExport.dirExists(Path.Combine(Folder, "data", "out.dat")))
        Assert.False(classExport.dirExists(Path.Combine(Folder, "none", "out.dat")))
        Assert.False(classExport.dirExists("out.dat"))
    End Sub
End Class
