''' <summary>J3: the configuration options dialog and My.Settings.</summary>
Public Class ConfigOptionsTests
    Inherits Workspace

    ''' <summary>The settings as a new run of the program reads them from disk.</summary>
    Private Shared Function SavedSettings() As Object
        ' Passing True lets Activator use a non-public constructor. A new instance is used instead
        ' of the shared Default one, so reads show what was last stored and not what the dialog
        ' may have changed in memory.
        Return Activator.CreateInstance(GetType(classDESApp).Assembly.GetType("COMMON.My.MySettings"), True)
    End Function

    Private Shared Function OpenOptions() As frmConfigOptions
        ' The dialog is shown non-modally, so the caller can keep driving its controls.
        ' Workspace.Dispose disposes any form still open.
        Dim form As New frmConfigOptions With {.Text = "HMDA Configuration Options"}
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub Save_PersistsTheSettings_AndUpdatesClassDESApp()
        Dim form As frmConfigOptions = OpenOptions()
        ' Clicking optPrompt and then optAlways is expected to give strAutoBack "WP" and
        ' strBackFreq "ALWAYS" below. An empty answer list dismisses every message box with OK.
        Click(form, "optPrompt")
        Click(form, "optAlways")
        Find(form, "txtBackupCopies").Text = "7"
        Answer(Sub() Click(form, "btnSave"), {})
        Assert.Contains("M E S S A G E: Configuration successfully saved.", Shown)
        Assert.Equal(7, classDESApp.intBackRet)
        Assert.Equal("ALWAYS", classDESApp.strBackFreq)
        Assert.Equal("WP", classDESApp.strAutoBack)
        ' The values are checked three ways: in classDESApp's shared fields, in a freshly loaded
        ' settings instance, and in a second dialog whose text box is filled from the stored
        ' retention.
        Dim saved As Object = SavedSettings()
        Assert.Equal(7, saved("backRet"))
        Assert.Equal("ALWAYS", saved("backFreq"))
        Assert.Equal("7", Find(OpenOptions(), "txtBackupCopies").Text)
    End Sub

    <Fact>
    Public Sub Save_WithoutBackups_NeedsNoRetention()
        Dim form As New frmConfigOptions With {.Text = "HMDA Configuration Options"}
        ' ShowDialog only returns once the dialog closes, so this relies on a successful save
        ' closing it.
        WhileShown(form, Nothing,
            Sub()
                Click(form, "optNoBackup")
                ' With optNoBackup chosen, an empty retention must not trigger the 1-9 warning;
                ' the exact single-message check below proves it did not.
                Find(form, "txtBackupCopies").Text = ""
                Answer(Sub() Click(form, "btnSave"), {})
            End Sub)
        Assert.Equal({"M E S S A G E: Configuration successfully saved."}, Shown)
        Assert.Equal("NB", SavedSettings()("autoBack"))
    End Sub

    ''' <summary>A calling program's options dialog whose settings cannot be stored.</summary>
    Private Class UnsavableOptions
        Inherits frmConfigOptions
        ''' <summary>
        ''' Reporting that nothing was stored lets the test check that btnSave then leaves
        ''' DialogResult at None.
        ''' </summary>
        Protected Overrides Function saveConfig() As Boolean
            Return False
        End Function
    End Class

    <Fact>
    Public Sub Save_ThatStoresNothing_LeavesTheDialogOpen()
        Dim form As New UnsavableOptions With {.Text = "HMDA Configuration Options"}
        Dim result As DialogResult
        WhileShown(form, Nothing,
            Sub()
                Answer(Sub() Click(form, "btnSave"), {})
                result = form.DialogResult
                ' The refused save keeps the dialog open, so btnCancel is what ends ShowDialog.
                Click(form, "btnCancel")
            End Sub)
        Assert.Equal(DialogResult.None, result)
    End Sub

    <Fact>
    Public Sub Save_RefusesAClearedPrefix_WhenTheBranchSiteWasAlreadyOn()
        ' Here the shared Default instance is changed, not a fresh one. The dialog opened next
        ' therefore starts with the branch site on and a prefix, though nothing was stored.
        Dim settings As Object = GetType(classDESApp).Assembly.GetType("COMMON.My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings("isBranch") = True
        settings("branchPrefix") = "AB12"
        Try
            Dim form As frmConfigOptions = OpenOptions()
            Find(form, "txtPrefix").Text = ""
            Answer(Sub() Click(form, "btnSave"), {})
            Assert.Equal({"W A R N I N G: Branch Prefix is required when Branch Site option is selected."}, Shown)
        Finally
            ' Reload discards the unsaved changes to Default, so later tests see the stored values
            ' again.
            settings.Reload()
        End Try
    End Sub

    <Fact>
    Public Sub Save_RefusesAMissingOrShortBranchPrefix_AndARetentionOutsideOneToNine()
        ' Read before any click, so the last check can prove that none of the three refused saves
        ' stored isBranch.
        Dim wasBranch As Boolean = SavedSettings()("isBranch")
        Dim form As frmConfigOptions = OpenOptions()
        ' Workspace.Click calls CheckBox.OnClick, which toggles the box as a user click does.
        Click(form, "chkBranch")
        Answer(Sub() Click(form, "btnSave"), {})
        Assert.Contains("W A R N I N G: Branch Prefix is required when Branch Site option is selected.", Shown)
        ' A two-character prefix fails the four-character rule. "AB12" then passes it, so the next
        ' warning can only come from the retention of 0.
        Find(form, "txtPrefix").Text = "AB"
        Answer(Sub() Click(form, "btnSave"), {})
        Assert.Contains("W A R N I N G: Branch Prefix must be four characters long and cannot contain blanks.", Shown)
        Find(form, "txtPrefix").Text = "AB12"
        Click(form, "optNoPrompt")
        Find(form, "txtBackupCopies").Text = "0"
        Answer(Sub() Click(form, "btnSave"), {})
        Assert.Contains("W A R N I N G: Backup retention must be 1-9", Shown)
        Assert.DoesNotContain("M E S S A G E: Configuration successfully saved.", Shown)
        ' Still visible means no refused save closed the dialog.
        Assert.True(form.Visible)
        Assert.Equal(wasBranch, SavedSettings()("isBranch"))
    End Sub
End Class
