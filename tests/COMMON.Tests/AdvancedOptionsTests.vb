''' <summary>J5: Generate DB and Load DB.</summary>
Public Class AdvancedOptionsTests
    Inherits Workspace

    ''' <summary>
    ''' Both files are made the same way and differ only in year, so the 2016 file passing and the
    ''' 2015 file failing shows the check turns on the year. A file that does not exist fails rather
    ''' than throwing.
    ''' </summary>
    <Fact>
    Public Sub CheckDB_AcceptsOnlyAValidYear()
        NewSubmission("0000012345", "2", "2016")
        NewSubmission("0000012345", "2", "2015")
        Assert.True(classAdvancedOptions.CheckDB("data/0000012345-2-2016.sdf"))
        Assert.False(classAdvancedOptions.CheckDB("data/0000012345-2-2015.sdf"))
        Assert.False(classAdvancedOptions.CheckDB("data/none.sdf"))
    End Sub

    <Fact>
    Public Sub BuildDESFileName_NamesTheFileFromItsTransmittal_OrERRORWithoutOne()
        NewSubmission("0000012345", "2", "2016")
        ' The expected name matches the file's own transmittal. template.sdf gives "ERROR", the
        ' case of a file with no transmittal.
        Assert.Equal("0000012345-2-2016.sdf", classAdvancedOptions.BuildDESFileName("data/0000012345-2-2016.sdf"))
        Assert.Equal("ERROR", classAdvancedOptions.BuildDESFileName("data/template.sdf"))
    End Sub

    <Fact>
    Public Sub LoadDB_MovesAFileIntoData_AndRefusesAnExistingSubmissionOrAnInvalidYear()
        NewSubmission("0000012345", "2", "2016")
        NewSubmission("0000012345", "2", "2015")
        Directory.CreateDirectory("in")
        ' The submission is moved out of data under another name and extension, so LoadDB has to
        ' rebuild data/0000012345-2-2016.sdf from the file's contents.
        File.Move("data/0000012345-2-2016.sdf", "in/copy.abk")
        File.Move("data/0000012345-2-2015.sdf", "in/old.sdf")
        Dim loaded As Boolean
        Answer(Sub() loaded = classAdvancedOptions.LoadDB(Path.Combine(Folder, "in", "copy.abk")), {})
        Assert.True(loaded)
        Assert.True(File.Exists("data/0000012345-2-2016.sdf"))
        ' The source stays where it was, and no tmp* working files are left behind in data.
        Assert.True(File.Exists("in/copy.abk"))
        Assert.Empty(Directory.GetFiles("data", "tmp*"))
        ' The same file again is refused because data now holds that submission.
        Answer(Sub() loaded = classAdvancedOptions.LoadDB(Path.Combine(Folder, "in", "copy.abk")), {})
        Assert.False(loaded)
        Assert.Contains(Shown, Function(m) m.Contains("already exists for this installation"))
        ' The 2015 file is refused for its year, and even a refused load leaves no tmp* files.
        Answer(Sub() loaded = classAdvancedOptions.LoadDB(Path.Combine(Folder, "in", "old.sdf")), {})
        Assert.False(loaded)
        Assert.Contains(Shown, Function(m) m.Contains("is not a valid year 2016"))
        Assert.Empty(Directory.GetFiles("data", "tmp*"))
    End Sub

    <Fact>
    Public Sub GenerateDB_CopiesTheChosenSubmissionIntoTheFolder_ButNeverOverAnExistingFile()
        NewSubmission("0000012345", "2", "2016")
        Directory.CreateDirectory("out")
        Dim form As New frmGenDB
        Dim result As DialogResult
        WhileShown(form, Nothing,
            Sub()
                ' Points the form's private sLocation field at the out folder by reflection, so
                ' btnBegin writes the copy there.
                GetType(frmGenDB).GetField("sLocation", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, Path.Combine(Folder, "out"))
                Find(form, "btnBegin").Enabled = True
                Answer(Sub() Click(form, "btnBegin"), {})
                result = form.DialogResult
            End Sub)
        Assert.Equal(DialogResult.OK, result)
        ' The copy opens as the same submission, with its institution name intact.
        Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("out/0000012345-2-2016.sdf"))
        ' Overwrites the copy with marker text, so the next assertion can tell whether GenerateDB
        ' wrote over it.
        File.WriteAllText("out/0000012345-2-2016.sdf", "kept")
        Dim generated As Boolean
        Answer(Sub() generated = classAdvancedOptions.GenerateDB("data/0000012345-2-2016.sdf", "out/0000012345-2-2016.sdf"), {})
        Assert.False(generated)
        Assert.Equal("kept", File.ReadAllText("out/0000012345-2-2016.sdf"))
        Assert.Contains(Shown, Function(m) m.Contains("already exists"))
    End Sub
End Class
