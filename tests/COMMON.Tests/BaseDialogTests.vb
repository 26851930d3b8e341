''' <summary>J12: the base dialogs for the calling programs, and frmLTBase's shell.</summary>
Public Class BaseDialogTests
    Inherits Workspace

    <Fact>
    Public Sub Find_InBranchMode_PutsTheNumberAfterThePrefix_AndDeleteModeRenamesTheButtons()
        ' The branch settings and mode are shared static state. blnBranch is put back in Finally
        ' so later tests do not run in branch mode.
        classDESApp.blnBranch = True
        classDESApp.strBranchPrefix = "BR01"
        classDESApp.mode = classDESApp.UserMode.Delete
        Try
            Dim form As New frmFind
            form.Show()
            Dim prefix As TextBox = Find(form, "txtBranchPrefix")
            Dim number As TextBox = Find(form, "txtLoanNumber")
            Assert.True(prefix.Visible)
            Assert.Equal("BR01", prefix.Text)
            ' In branch mode the number box takes 21 characters and starts 2 pixels right of the
            ' prefix box.
            Assert.Equal(21, number.MaxLength)
            Assert.Equal(prefix.Right + 2, number.Left)
            Assert.Equal("&Next Loan Record", Find(form, "btnNextLoan").Text)
            Assert.Equal("&Previous Loan Record", Find(form, "btnPrevLoan").Text)
            ' OK closes and disposes the non-modal form.
            Click(form, "btnOk")
            Assert.True(form.IsDisposed)
        Finally
            classDESApp.blnBranch = False
        End Try
    End Sub

    <Fact>
    Public Sub LTBase_HidesTheMainMenu_AsksBeforeTheMainWindowDropsChanges_AndRestoresTheMenu()
        NewSubmission("0000012345", "2", "2016")
        classDESApp.mode = classDESApp.UserMode.Update
        Dim main As New Form
        Dim sheet As frmTransmittal = OpenSheet(main)
        Dim menu As MenuStrip = main.MainMenuStrip
        Assert.False(menu.Visible)
        Assert.False(menu.Enabled)
        Find(sheet, "txtInstName").Text = "Changed Bank"
        ' Answering No to the exit warning keeps both windows open; the assertions confirm it was
        ' the unsaved-changes message.
        Answer(Sub() main.Close(), {DialogResult.No})
        Assert.Contains(Shown, Function(m) m.Contains("Exiting the program will lose any unsaved changes."))
        Assert.True(main.Visible)
        Assert.True(sheet.Visible)
        ' Closing the sheet shows and enables the main menu again.
        sheet.Close()
        Assert.True(menu.Visible)
        Assert.True(menu.Enabled)
    End Sub

    <Theory>
    <InlineData(GetType(frmSort), "btnCancel")>
    <InlineData(GetType(frmBatchEdit), "btnCancel")>
    <InlineData(GetType(frmExport), "btnCancel")>
    <InlineData(GetType(frmImport), "btnCancel")>
    <InlineData(GetType(frmExportStatus), "btnCancel")>
    <InlineData(GetType(frmExportWebService), "btnCancel")>
    Public Sub BaseDialog_OpensWithItsLayout_AndClosesByItsButton(form As Type, button As String)
        ' Each dialog is created from its type alone, shown, and closed by its cancel button. It
        ' must end hidden, with its controls built.
        Dim dialog As Form = Activator.CreateInstance(form)
        WhileShown(dialog, Nothing, Sub() Click(dialog, button))
        Assert.NotEmpty(dialog.Controls)
        Assert.False(dialog.Visible)
    End Sub
End Class
