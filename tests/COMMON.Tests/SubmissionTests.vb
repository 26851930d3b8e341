''' <summary>J1 and J2: submission files, the transmittal sheet and the submission manager.</summary>
Public Class SubmissionTests
    Inherits Workspace

    <Fact>
    Public Sub CreateSubmissionFile_CopiesTheTemplate_AndRefusesAnExistingFile()
        ' A status of Incomplete, left unchanged after a successful create, shows that only a
        ' refusal sets it to Add.
        Dim TS As New classTransmittal With {.RID = "0000012345", .agencyCode = "2", .year = "2016", .status = classTransmittal.TSStatus.Incomplete}
        Assert.True(classSubmission.CreateSubmissionFile(TS))
        Assert.True(File.Exists("data/0000012345-2-2016.sdf"))
        Assert.Equal(classTransmittal.TSStatus.Incomplete, TS.status)
        ' A refusal leaves the status at Add, which is what makes the sheet say "may already exist".
        Assert.False(classSubmission.CreateSubmissionFile(TS))
        Assert.Equal(classTransmittal.TSStatus.Add, TS.status)
    End Sub

    <Fact>
    Public Sub UpdateTransmittal_KeepsData_RenamesOnANewKey_AndRefusesAnExistingTarget()
        ' This second stored submission exists so that a later rename onto its key can be refused.
        NewSubmission("0000099999", "2", "2016")
        Dim s As ExampleSubmission = NewSubmission("0000012345", "2", "2016")
        Dim TS As classTransmittal = s.Transmittal
        TS.institutionName = "Second Bank"
        ' The key is unchanged, so only the data is updated in place.
        Assert.True(s.UpdateTransmittal(TS))
        ' The submission keeps the object it is given, so each change starts from a fresh copy.
        TS = s.Transmittal
        TS.RID = "0000054321"
        ' A changed RID renames the file: the old one is gone, and the new one loads with the
        ' institution name kept from the first update.
        Assert.True(s.UpdateTransmittal(TS))
        Assert.False(File.Exists("data/0000012345-2-2016.sdf"))
        Dim reloaded As New ExampleSubmission
        reloaded.Load("0000054321-2-2016")
        Assert.Equal("Second Bank", reloaded.Transmittal.institutionName)

        TS = s.Transmittal
        TS.RID = "0000099999"
        ' Renaming onto an existing file is refused. The in-memory RID stays 0000054321, and both
        ' files keep their own institution names.
        Assert.False(s.UpdateTransmittal(TS))
        Assert.Equal("0000054321", s.Transmittal.RID)
        Assert.Equal("Second Bank", classSubmission.GetInstitutionFromFile("data/0000054321-2-2016.sdf"))
        Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("data/0000099999-2-2016.sdf"))
    End Sub

    <Fact>
    Public Sub UpdateTransmittal_ReportsARefusedSave_AndKeepsTheStoredSubmission()
        NewSubmission("0000012345", "2", "2016")
        ' This submission loads the stored file normally but refuses every database save.
        Dim s As New RefusingSubmission
        s.Load("0000012345-2-2016")
        Dim TS As classTransmittal = s.Transmittal
        TS.institutionName = "Second Bank"
        ' A refused data change returns False and restores the in-memory transmittal. A refused
        ' key change also leaves the file under its old name.
        Assert.False(s.UpdateTransmittal(TS))
        Assert.Equal("First Bank", s.Transmittal.institutionName)
        TS = s.Transmittal
        TS.RID = "0000054321"
        Assert.False(s.UpdateTransmittal(TS))
        Assert.Equal("0000012345", s.Transmittal.RID)
        Assert.True(File.Exists("data/0000012345-2-2016.sdf"))
        Assert.False(File.Exists("data/0000054321-2-2016.sdf"))
    End Sub

    <Fact>
    Public Sub SubmissionList_HoldsStoredSubmissions_AndAMissingFileHasNoInstitution()
        NewSubmission("0000012345", "2", "2016")
        ' The sort makes the check independent of list order. The list includes the template file,
        ' which the submission manager filters out.
        Assert.Equal({"0000012345-2-2016", "template"}, classDESApp.GetSubmissionList().OrderBy(Function(n) n))
        ' A missing file gives an empty name instead of an exception.
        Assert.Equal("", classSubmission.GetInstitutionFromFile("data/none.sdf"))
    End Sub

    <Fact>
    Public Sub TransmittalSheet_Add_PadsTheRID_AndSaveStoresTheSubmission_ButNotTwice()
        ' The same add runs twice. The second attempt finds the file from the first and must
        ' report it instead of overwriting it.
        For Each attempt As String In {"first", "second"}
            classDESApp.submission = New ExampleSubmission
            classDESApp.mode = classDESApp.UserMode.Add
            Dim main As New Form
            Dim sheet As frmTransmittal = OpenSheet(main)
            ' A five-digit RID is expected to be left-padded with zeros to ten digits when saved.
            Find(sheet, "txtRID").Text = "12345"
            Find(sheet, "ddlAgencyCode").SelectedValue = "2"
            Find(sheet, "txtYear").Text = "2016"
            Find(sheet, "txtInstName").Text = "First Bank"
            ' Clearing Shown keeps the second attempt's checks from matching messages left by the
            ' first.
            Shown.Clear()
            ' Answers go to message boxes and frmEditError in the order they appear, and every one
            ' after the first gets OK.
            Answer(Sub() Click(sheet, "tbsiSave"), {DialogResult.OK}, "frmEditError")
            Assert.Equal("0000012345", Find(sheet, "txtRID").Text)
            If attempt = "first" Then
                Assert.Contains(Shown, Function(m) m.Contains("submission has been created"))
                Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("data/0000012345-2-2016.sdf"))
            Else
                Assert.Contains(Shown, Function(m) m.Contains("0000012345-2-2016 may already exist"))
            End If
            ' Closing the main window raises a confirmation. Yes lets it and the sheet close
            ' before the next attempt opens a new one.
            Answer(Sub() main.Close(), {DialogResult.Yes})
        Next
    End Sub

    ''' <summary>A caller's submission whose database refuses every save.</summary>
    Private Class RefusingSubmission
        Inherits ExampleSubmission
        Protected Overrides Function SaveTransmittalToDB() As Boolean
            Return False
        End Function
    End Class

    <Fact>
    Public Sub TransmittalSheet_Add_UndoClears_AndCancellingRemovesTheFileOfAFailedSave()
        classDESApp.submission = New RefusingSubmission
        classDESApp.mode = classDESApp.UserMode.Add
        Dim sheet As frmTransmittal = OpenSheet(New Form)
        Find(sheet, "txtRID").Text = "12345"
        ' Undo is expected to clear what was typed, leaving txtRID empty.
        Click(sheet, "tbsiUndo")
        Assert.Equal("", Find(sheet, "txtRID").Text)
        Find(sheet, "txtRID").Text = "0000012345"
        Find(sheet, "ddlAgencyCode").SelectedValue = "2"
        Find(sheet, "txtYear").Text = "2016"
        Answer(Sub() Click(sheet, "tbsiSave"), {DialogResult.OK}, "frmEditError")
        ' The file is created before the refused database save, so a failed save leaves it on
        ' disk.
        Assert.Contains(Shown, Function(m) m.Contains("cannot be saved due to a database error"))
        Assert.True(File.Exists("data/0000012345-2-2016.sdf"))
        ' Answering No keeps the sheet open. Answering Yes to both confirmations closes it and
        ' deletes the file left by the failed save.
        Answer(Sub() Click(sheet, "tbsiClose"), {DialogResult.No})
        Assert.True(sheet.Visible)
        Answer(Sub() Click(sheet, "tbsiClose"), {DialogResult.Yes, DialogResult.Yes})
        Assert.False(sheet.Visible)
        Assert.False(File.Exists("data/0000012345-2-2016.sdf"))
    End Sub

    ''' <summary>A caller's submission whose edit check fails.</summary>
    Private Class FailingEditSubmission
        Inherits ExampleSubmission
        Public Overrides Function EditTS(TS As classTransmittal) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Fills only the key fields in Add mode, so the edit check and the save decide what happens
    ''' next.
    ''' </summary>
    Private Shared Function OpenAddSheet(submission As classSubmission) As frmTransmittal
        classDESApp.submission = submission
        classDESApp.mode = classDESApp.UserMode.Add
        Dim sheet As frmTransmittal = OpenSheet(New Form)
        Find(sheet, "txtRID").Text = "0000012345"
        Find(sheet, "ddlAgencyCode").SelectedValue = "2"
        Find(sheet, "txtYear").Text = "2016"
        Return sheet
    End Function

    <Fact>
    Public Sub TransmittalSheet_Add_AFailedEditCheckStoresNothing()
        Dim sheet As frmTransmittal = OpenAddSheet(New FailingEditSubmission)
        Answer(Sub() Click(sheet, "tbsiSave"), {})
        ' Exactly one error and no file show that the failed edit check stops the save before any
        ' file is created.
        Assert.Equal({"E R R O R: Edit check encountered a problem."}, Shown)
        Assert.False(File.Exists("data/0000012345-2-2016.sdf"))
    End Sub

    <Fact>
    Public Sub TransmittalSheet_Add_CancellingTheVerificationLeavesAnExistingSubmissionAlone()
        NewSubmission("0000012345", "2", "2016")
        Dim sheet As frmTransmittal = OpenAddSheet(New ExampleSubmission)
        ' The first OK passes the edit dialog, and Cancel refuses the verification for the
        ' existing key. The stored file keeps "First Bank".
        Answer(Sub() Click(sheet, "tbsiSave"), {DialogResult.OK, DialogResult.Cancel}, "frmEditError")
        Answer(Sub() Click(sheet, "tbsiClose"), {DialogResult.Yes, DialogResult.Yes})
        Assert.False(sheet.Visible)
        Assert.Equal("First Bank", classSubmission.GetInstitutionFromFile("data/0000012345-2-2016.sdf"))
    End Sub

    <Fact>
    Public Sub TransmittalSheet_Update_AYearChangeRenamesTheSubmission_AndSetsLoansIncomplete()
        NewSubmission("0000012345", "2", "2016")
        ' One loan with Status 2, so a change of status after the rename can be seen.
        Sql("data/0000012345-2-2016.sdf", "INSERT INTO Loan (Status, LoanNumber) VALUES (2, 'L1')")
        classDESApp.mode = classDESApp.UserMode.Update
        Dim main As New Form
        Dim sheet As frmTransmittal = OpenSheet(main)
        Assert.Equal("First Bank", Find(sheet, "txtInstName").Text)
        Find(sheet, "txtYear").Text = "2017"
        ' Cancelling the last confirmation changes no loan.
        Answer(Sub() Click(sheet, "tbsiSave"), {DialogResult.OK, DialogResult.Yes, DialogResult.Cancel}, "frmEditError")
        ' The loan still has Status 2 after the cancelled save. With OK as the last answer, the
        ' file is renamed to the 2017 key and the loan's Status becomes 3.
        Assert.Equal(2L, Sql("data/0000012345-2-2016.sdf", "SELECT Status FROM Loan"))
        Answer(Sub() Click(sheet, "tbsiSave"), {DialogResult.OK, DialogResult.Yes, DialogResult.OK}, "frmEditError")
        Assert.True(File.Exists("data/0000012345-2-2017.sdf"))
        Assert.False(File.Exists("data/0000012345-2-2016.sdf"))
        Assert.Equal(3L, Sql("data/0000012345-2-2017.sdf", "SELECT Status FROM Loan"))
        main.Close()
    End Sub

    <Fact>
    Public Sub SubmissionManager_ListsWithoutTheTemplate_ShowsTheInstitution_AndDeletesAfterTwoConfirmations()
        NewSubmission("0000012345", "2", "2016")
        Dim owner As New Form
        owner.Show()
        Dim manager As New frmSubmissionManager
        Dim listed, institution As String
        WhileShown(manager, owner,
            Sub()
                Dim list As ListBox = Find(manager, "lbSubmissions")
                ' The list is expected to hold only the stored submission and not the template.
                listed = String.Join(",", list.Items.Cast(Of String)())
                ' Selecting an entry is expected to fill the institution label from that
                ' submission's file.
                list.SelectedIndex = 0
                institution = Find(manager, "lblSelectedInstName").Text
                ' Deleting needs two confirmations, OK and then Yes. Afterwards the list is empty,
                ' hence nothing after the "|".
                Answer(Sub() Click(manager, "btnDelete"), {DialogResult.OK, DialogResult.Yes})
                listed &= "|" & String.Join(",", list.Items.Cast(Of String)())
                Click(manager, "btnExit")
            End Sub)
        Assert.Equal("0000012345-2-2016|", listed)
        Assert.Equal("First Bank", institution)
        Assert.False(File.Exists("data/0000012345-2-2016.sdf"))
        ' Exiting the manager is expected to close its owner as well, which disposes it.
        Assert.True(owner.IsDisposed)
    End Sub
End Class
