''' <summary>
''' Edits the application's saved configuration: Load copies My.Settings into the controls, and the
''' key and click handlers raise the frmChanged, branchChange, ImExDirChanged and ABDirChanged flags
''' as the user edits. Save confirms or reverts any directory change first. It then re-enters itself
''' with those flags cleared and checks the branch prefix and the backup retention. Only then does
''' saveConfig persist the controls and UpdateVariables copy the new values into classDESApp. Cancel
''' reads the same flags to decide whether to offer a save, and productLabel, taken from the form
''' title, is spliced into every warning.
''' </summary>
Public Class frmConfigOptions
    Protected frmChanged As Boolean
    Private branchChange As Boolean
    Private ImExDirChanged As Boolean
    Private ABDirChanged As Boolean
    Private productLabel As String
#Region "Save Config Options"
    ''' <summary>
    ''' Writes every control back to My.Settings and persists it with Save; any exception is
    ''' swallowed and reported only as False, which leaves the form open because btnSave_Click
    ''' closes it only on True. Being Protected Overridable, a derived form can replace what gets
    ''' stored.
    ''' </summary>
    Protected Overridable Function saveConfig() As Boolean
        Try
            My.Settings.editBeforeSave = Me.chkEditBeforeSave.Checked
            My.Settings.saveIncomplete = Me.chkSaveIncomplete.Checked
            My.Settings.warnBeforeSave = Me.chkWarnBeforeSave.Checked
            My.Settings.dispLocNames = Me.chkDispLocNames.Checked
            My.Settings.autoTab = Me.chkAutotab.Checked
            My.Settings.isBranch = Me.chkBranch.Checked
            My.Settings.branchPrefix = Me.txtPrefix.Text
            ' Save checks the retention only when a backup option is on; with NB a non-numeric
            ' box keeps the saved retention.
            If IsNumeric(Me.txtBackupCopies.Text) Then My.Settings.backRet = CInt(Me.txtBackupCopies.Text)
            ' Only optAlways maps to "ALWAYS"; any other frequency choice, including none, is
            ' stored as "ONCE", matching how Load reads it back.
            If Me.optAlways.Checked Then
                My.Settings.backFreq = "ALWAYS"
            Else
                My.Settings.backFreq = "ONCE"
            End If
            ' The three backup modes are stored as the codes "NB", "WP" and "NP", the same codes
            ' Load tests when it restores the option buttons.
            If Me.optNoBackup.Checked Then
                My.Settings.autoBack = "NB"
            ElseIf Me.optPrompt.Checked Then
                My.Settings.autoBack = "WP"
            Else
                My.Settings.autoBack = "NP"
            End If

            My.Settings.DataDir = Me.txtDataDir.Text
            My.Settings.SubmissionDir = Me.txtSubDir.Text
            My.Settings.CensusDir = Me.txtCensusDir.Text
            My.Settings.AutoBackDir = Me.txtAutoBackDir.Text
            My.Settings.ImExDir = Me.txtImExDir.Text
            My.Settings.Save()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pushes the just-saved settings into the shared classDESApp fields so the running program
    ''' sees them without reloading settings. Twelve values are copied; the data, submission and
    ''' census directories are saved but not copied here. The True/False result is not read by
    ''' btnSave_Click.
    ''' </summary>
    Private Function UpdateVariables()
        Try
            classDESApp.blnEditBeforeSave = My.Settings.editBeforeSave
            classDESApp.blnSaveIncomplete = My.Settings.saveIncomplete
            classDESApp.blnWarnBeforeSave = My.Settings.warnBeforeSave
            classDESApp.blnDispLocNames = My.Settings.dispLocNames
            classDESApp.blnAutoTab = My.Settings.autoTab
            classDESApp.blnBranch = My.Settings.isBranch
            classDESApp.strBranchPrefix = My.Settings.branchPrefix
            classDESApp.strAutoBack = My.Settings.autoBack
            classDESApp.strBackFreq = My.Settings.backFreq
            classDESApp.intBackRet = My.Settings.backRet
            classDESApp.strImExDir = My.Settings.ImExDir
            classDESApp.strAutobackDir = My.Settings.AutoBackDir
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Control Events"
    Private Sub btnImExBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImExBrowse.Click
        ' Whatever folder is picked, the text box ends with a separator, so the stored directory
        ' can be joined directly with a file name.
        Dim fbd As New FolderBrowserDialog
        Dim pthAns As DialogResult
        fbd.Description = "Select Default Import/Export Folder"
        fbd.ShowNewFolderButton = True
        fbd.RootFolder = Environment.SpecialFolder.Desktop
        fbd.SelectedPath = Me.txtImExDir.Text
        pthAns = fbd.ShowDialog
        ' Any result other than Cancel is taken as a selection and marks the directory as changed,
        ' which later forces the confirmation prompts in btnSave_Click.
        If pthAns <> Windows.Forms.DialogResult.Cancel Then
            ' Adds a trailing separator only when the path lacks one, so "C:\Data" becomes
            ' "C:\Data\" while "C:\" is kept as is.
            If fbd.SelectedPath.LastIndexOf(IO.Path.DirectorySeparatorChar) < fbd.SelectedPath.Length - 1 Then
                Me.txtImExDir.Text = fbd.SelectedPath & IO.Path.DirectorySeparatorChar
            Else
                Me.txtImExDir.Text = fbd.SelectedPath
            End If
            ImExDirChanged = True
        End If
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim fbd As New FolderBrowserDialog
        Dim pthAns As DialogResult
        fbd.Description = "Select Auto-backup Folder"
        fbd.ShowNewFolderButton = True
        fbd.RootFolder = Environment.SpecialFolder.MyComputer
        ' With no saved folder the dialog opens on an Autoback folder under the current directory,
        ' e.g. "C:\App" gives "C:\App\Autoback\", the same default Load shows.
        If Me.txtAutoBackDir.Text = "" Then
            fbd.SelectedPath = IO.Path.Combine(System.Environment.CurrentDirectory, "Autoback") & IO.Path.DirectorySeparatorChar
        Else
            fbd.SelectedPath = Me.txtAutoBackDir.Text
        End If

        pthAns = fbd.ShowDialog
        If pthAns <> Windows.Forms.DialogResult.Cancel Then
            If fbd.SelectedPath.LastIndexOf(IO.Path.DirectorySeparatorChar) < fbd.SelectedPath.Length - 1 Then
                Me.txtAutoBackDir.Text = fbd.SelectedPath & IO.Path.DirectorySeparatorChar
            Else
                Me.txtAutoBackDir.Text = fbd.SelectedPath
            End If
            ABDirChanged = True
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Any edit flag triggers the prompt. Choosing OK runs the full save path, so if validation
        ' fails there, the form stays open on the offending field instead of closing.
        If frmChanged Or ImExDirChanged Or ABDirChanged Then
            Dim msgAns As DialogResult
            msgAns = MessageBox.Show("The " & productLabel & " configuration has been modified, but has not been saved.  Click" & System.Environment.NewLine & "OK to save or Cancel to exit without saving.", "W A R N I N G", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If msgAns = Windows.Forms.DialogResult.OK Then
                btnSave_Click(sender, e)
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim msgAns, Ans As DialogResult
        ' Directory changes are confirmed one at a time. Confirming one clears its flag, and once
        ' no directory flag remains the handler calls itself again, so the second pass skips this
        ' block and goes on to the branch and retention checks.
        If ImExDirChanged Or ABDirChanged Then
            msgAns = MessageBox.Show("You have changed the " & productLabel & " system directories.  This may cause the" & System.Environment.NewLine & "system to operate incorrectly or you may not be able to access your" & System.Environment.NewLine & "existing " & productLabel & " data.  Are you sure you want to make these changes?", "W A R N I N G", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If msgAns = Windows.Forms.DialogResult.Yes Then
                If ImExDirChanged Then
                    ' A typed path may lack the trailing separator that browsing adds, so it is
                    ' added here before the user confirms.
                    If Me.txtImExDir.Text.LastIndexOf(IO.Path.DirectorySeparatorChar) < Me.txtImExDir.TextLength - 1 Then
                        Me.txtImExDir.Text = Me.txtImExDir.Text & IO.Path.DirectorySeparatorChar
                    End If
                    Dim imExAns As DialogResult
                    imExAns = System.Windows.Forms.MessageBox.Show("Default Import/Export Directory of '" & Me.txtImExDir.Text & "'", "W A R N I N G", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
                    If imExAns = Windows.Forms.DialogResult.OK Then
                        ImExDirChanged = False
                        If Not ABDirChanged Then
                            btnSave_Click(sender, e)
                            Exit Sub
                        End If
                    Else
                        ' Declining the import/export folder restores the saved value and clears
                        ' its flag. If the auto-backup folder is also pending, it still gets its
                        ' own confirmation; otherwise the handler returns without saving.
                        Me.TabPage.SelectedIndex = 1
                        Me.txtImExDir.Text = My.Settings.ImExDir
                        Me.txtImExDir.Focus()
                        ImExDirChanged = False
                        If Not ABDirChanged Then Exit Sub
                    End If
                End If
                If ABDirChanged Then
                    If Me.txtAutoBackDir.Text.LastIndexOf(IO.Path.DirectorySeparatorChar) < Me.txtAutoBackDir.TextLength - 1 Then
                        Me.txtAutoBackDir.Text = Me.txtAutoBackDir.Text & IO.Path.DirectorySeparatorChar
                    End If
                    Ans = MessageBox.Show("Default Auto-backup Directory of '" & Me.txtAutoBackDir.Text & "'", "W A R N I N G", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
                    ' Confirmation clears the last directory flag and re-enters Save so the
                    ' remaining validation and the actual save run in the fresh call; Exit Sub
                    ' stops this outer call from repeating them.
                    If Ans = Windows.Forms.DialogResult.OK Then
                        ABDirChanged = False
                        btnSave_Click(sender, e)
                        Exit Sub
                    Else
                        ' Cancelling here restores the saved auto-backup folder and ends the save,
                        ' leaving the form open for the user to press Save again.
                        Me.TabPage.SelectedIndex = 1
                        Me.txtAutoBackDir.Text = My.Settings.AutoBackDir
                        Me.txtAutoBackDir.Focus()
                        ABDirChanged = False
                        Exit Sub
                    End If
                End If
            Else
                ' Answering No to the general warning reverts every pending directory edit to its
                ' saved value and clears the flags without saving anything else. If both folders
                ' changed, both are restored.
                If ImExDirChanged Then
                    Me.TabPage.SelectedIndex = 1
                    Me.txtImExDir.Text = My.Settings.ImExDir
                    Me.txtImExDir.Focus()
                    ImExDirChanged = False
                    If Not ABDirChanged Then Exit Sub
                    Me.TabPage.SelectedIndex = 1
                    Me.txtAutoBackDir.Text = My.Settings.AutoBackDir
                    Me.txtAutoBackDir.Focus()
                    ABDirChanged = False
                    Exit Sub
                Else
                    Me.TabPage.SelectedIndex = 1
                    Me.txtAutoBackDir.Text = My.Settings.AutoBackDir
                    Me.txtAutoBackDir.Focus()
                    ABDirChanged = False
                    Exit Sub
                End If
            End If
        End If

        ' Branch messages run only when the branch state actually changes; the prefix checks run
        ' whenever the branch site is on.
        If branchChange Or Me.chkBranch.Checked Then
            Dim msg As String
            If Me.chkBranch.Checked Then
                msg = "You are modifying ALL submissions from a home office to a branch site." & System.Environment.NewLine & "A four character branch site prefix will be assigned to each loan record" & System.Environment.NewLine & "for ALL submissions in the " & productLabel & " software." & System.Environment.NewLine & System.Environment.NewLine & "Assigning the branch prefix will reduce the length of the loan number to" & System.Environment.NewLine & "21 characters.  Loan numbers with greater than 21 characters will be" & System.Environment.NewLine & "truncated during export to accomodate the branch site prefix."
                ' The conversion notice appears only when the checkbox differs from the saved
                ' setting, but the prefix rules below are enforced on every save while the branch
                ' site is on.
                If branchChange Then MessageBox.Show(msg, "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
                If Me.txtPrefix.TextLength = 0 Then
                    Me.TabPage.SelectedIndex = 0
                    ' The box turns maroon only while the modal message is up and goes back to
                    ' white once it is dismissed.
                    Me.txtPrefix.BackColor = Color.Maroon
                    MessageBox.Show("Branch Prefix is required when Branch Site option is selected.", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.txtPrefix.BackColor = Color.White
                    Me.txtPrefix.Focus()
                    Exit Sub
                End If
                ' Together with the empty check, any prefix shorter than four characters or
                ' containing a space is rejected, e.g. "AB1" or "AB 1".
                If Me.txtPrefix.TextLength < 4 Or Me.txtPrefix.Text.Contains(" ") Then
                    Me.TabPage.SelectedIndex = 0
                    Me.txtPrefix.BackColor = Color.Maroon
                    MessageBox.Show("Branch Prefix must be four characters long and cannot contain blanks.", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.txtPrefix.BackColor = Color.White
                    Me.txtPrefix.Focus()
                    Exit Sub
                End If
            Else
                ' This branch is reached only when branchChange is set and the box is unchecked,
                ' meaning the user is switching back from a branch site to home office.
                msg = "You are modifying ALL submissions from a branch site to a home office." & System.Environment.NewLine & "The branch site prefix will be removed from each loan record for ALL" & System.Environment.NewLine & "submissions in the " & productLabel & " software."
                MessageBox.Show(msg, "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        ' Retention is validated only when a backup mode is active. OrElse keeps CInt from running
        ' on non-numeric text, so "x" fails without an exception and "0" or "12" fail the 1-9
        ' range. CInt rounds, so "2.5" becomes 2 and passes.
        If Me.optPrompt.Checked Or Me.optNoPrompt.Checked Then
            If Not IsNumeric(Me.txtBackupCopies.Text) OrElse (CInt(Me.txtBackupCopies.Text) < 1 Or CInt(Me.txtBackupCopies.Text) > 9) Then
                Me.TabPage.SelectedIndex = 0
                Me.txtBackupCopies.BackColor = Color.Maroon
                MessageBox.Show("Backup retention must be 1-9", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.txtBackupCopies.BackColor = Color.White
                Me.txtBackupCopies.SelectAll()
                Me.txtBackupCopies.Focus()
                Exit Sub
            End If
        End If
        ' DialogResult becomes OK only after the settings were written, so the caller can tell a
        ' real save from a close.
        If saveConfig() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            UpdateVariables()
            MessageBox.Show("Configuration successfully saved.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Key and click handlers only raise flags. Assigning Text or Checked from code in Load raises
    ''' neither KeyPress nor Click, so loading the form does not count as an edit.
    ''' </summary>
    Private Sub txtkeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrefix.KeyPress
        frmChanged = True
    End Sub

    ''' <summary>
    ''' Delete and Backspace are handled in KeyDown because KeyPress does not see Delete. Either one
    ''' counts as an edit.
    ''' </summary>
    Private Sub txtBackupCopies_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBackupCopies.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Back
                frmChanged = True
        End Select
    End Sub

    ''' <summary>
    ''' Keys matching the 1-to-9 case, ".", and Backspace are accepted as edits. Every other key is
    ''' marked Handled, so it never reaches the box, and the user hears a beep.
    ''' </summary>
    Private Sub txtBackupCopies_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBackupCopies.KeyPress
        Select Case e.KeyChar.ToString()
            Case 1 To 9
                frmChanged = True
            Case ".", Chr(Keys.Back)
                frmChanged = True
            Case Else
                e.Handled = True
                Beep()
        End Select
    End Sub

    ''' <summary>
    ''' Typing in the directory box, not only browsing, marks it changed. The trailing separator for
    ''' typed paths is added later in btnSave_Click.
    ''' </summary>
    Private Sub txtImExDir_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtImExDir.KeyPress
        ImExDirChanged = True
    End Sub

    Private Sub chkSaveIncomplete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveIncomplete.Click
        ' When incomplete records may not be saved, edit-before-save is forced on and hidden, so
        ' it cannot be turned off independently.
        If Me.chkSaveIncomplete.Checked Then
            Me.chkEditBeforeSave.Visible = True
        Else
            Me.chkEditBeforeSave.Checked = True
            Me.chkEditBeforeSave.Visible = False
        End If
        frmChanged = True
    End Sub

    Private Sub chkBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBranch.Click
        ' Clearing the prefix when the branch site is switched off means an empty prefix is what
        ' gets saved for home-office mode.
        If Me.chkBranch.Checked Then
            Me.lblPrefix.Visible = True
            Me.txtPrefix.Visible = True
            Me.txtPrefix.Focus()
        Else
            Me.txtPrefix.Text = ""
            Me.lblPrefix.Visible = False
            Me.txtPrefix.Visible = False
        End If
        ' branchChange compares against the saved setting rather than the previous click, so
        ' ticking the box on and then off again leaves no pending branch conversion.
        If Me.chkBranch.Checked = My.Settings.isBranch Then
            branchChange = False
        Else
            branchChange = True
        End If
        frmChanged = True
    End Sub

    Private Sub optNoBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNoBackup.CheckedChanged
        ' The frequency and retention groups are hidden while backups are off; the retention check
        ' in btnSave_Click is skipped in that mode as well.
        If Me.optNoBackup.Checked Then
            Me.grpBackFreq.Visible = False
            Me.grpBackupRet.Visible = False
        Else
            Me.grpBackFreq.Visible = True
            Me.grpBackupRet.Visible = True
        End If
    End Sub

    Private Sub checkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutotab.Click, chkWarnBeforeSave.Click, chkDispLocNames.Click, chkEditBeforeSave.Click, optOnceADay.Click, optNoPrompt.Click, optNoBackup.Click, optPrompt.Click, optAlways.Click
        frmChanged = True
    End Sub

    Private Sub txtAutoBackDir_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoBackDir.KeyPress
        ABDirChanged = True
    End Sub

    Private Sub frmConfigOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The product is read from the first four characters of the form title, trimmed, e.g. "CRA
        ' Options" yields "CRA" and "HMDA Setup" yields "HMDA"; any other title leaves the label
        ' empty.
        productLabel = Me.Text.Substring(0, 4).Trim()
        If productLabel <> "HMDA" And productLabel <> "CRA" Then
            productLabel = ""
        End If

        Me.chkSaveIncomplete.Checked = My.Settings.saveIncomplete
        Me.chkEditBeforeSave.Checked = My.Settings.editBeforeSave
        Me.chkWarnBeforeSave.Checked = My.Settings.warnBeforeSave
        Me.chkDispLocNames.Checked = My.Settings.dispLocNames
        Me.chkAutotab.Checked = My.Settings.autoTab
        Me.chkBranch.Checked = My.Settings.isBranch
        Me.txtPrefix.Text = My.Settings.branchPrefix
        ' The integer retention setting is converted to text implicitly for the box.
        Me.txtBackupCopies.Text = My.Settings.backRet
        If My.Settings.backFreq = "ALWAYS" Then
            Me.optAlways.Checked = True
        Else
            Me.optOnceADay.Checked = True
        End If
        If My.Settings.autoBack = "NB" Then
            Me.optNoBackup.Checked = True
        ElseIf My.Settings.autoBack = "WP" Then
            Me.optPrompt.Checked = True
        Else
            Me.optNoPrompt.Checked = True
        End If

        Me.txtSubDir.Text = My.Settings.SubmissionDir
        Me.txtCensusDir.Text = My.Settings.CensusDir
        ' An empty saved auto-backup folder is replaced by the Autoback default under the current
        ' directory. This only changes the text box, so the default is written to settings only
        ' when the form is saved.
        If My.Settings.AutoBackDir = "" Then
            Me.txtAutoBackDir.Text = IO.Path.Combine(System.Environment.CurrentDirectory, "Autoback") & IO.Path.DirectorySeparatorChar
        Else
            Me.txtAutoBackDir.Text = My.Settings.AutoBackDir
        End If
        Me.txtDataDir.Text = My.Settings.DataDir
        Me.txtImExDir.Text = My.Settings.ImExDir

        ' These visibility steps repeat the click handlers because setting Checked from code
        ' raises no Click. The optNoBackup CheckedChanged handler fires only when that button
        ' actually changes, so its layout is set explicitly here too.
        If Me.chkSaveIncomplete.Checked Then
            Me.chkEditBeforeSave.Visible = True
        Else
            Me.chkEditBeforeSave.Checked = True
            Me.chkEditBeforeSave.Visible = False
        End If

        If Me.optNoBackup.Checked Then
            Me.grpBackFreq.Visible = False
            Me.grpBackupRet.Visible = False
        Else
            Me.grpBackFreq.Visible = True
            Me.grpBackupRet.Visible = True
        End If

        If Me.chkBranch.Checked Then
            Me.lblPrefix.Visible = True
            Me.txtPrefix.Visible = True
        Else
            Me.lblPrefix.Visible = False
            Me.txtPrefix.Visible = False
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The label is recomputed from the title exactly as in Load, and a help file is opened
        ' only for the two known products; any other title makes Help do nothing.
        productLabel = Me.Text.Substring(0, 4).Trim()
        If productLabel <> "HMDA" And productLabel <> "CRA" Then
            productLabel = ""
        End If

        If productLabel = "HMDA" Then
            Help.ShowHelp(Me, Application.StartupPath & "\HMDADES.chm", HelpNavigator.Topic, "hmdades\HMDA_Configuration_Options.htm")
        ElseIf productLabel = "CRA" Then
            Help.ShowHelp(Me, Application.StartupPath & "\CRADES.chm", HelpNavigator.Topic, "crades\CRA_Configuration_Options_General.htm")
        End If
    End Sub
#End Region
End Class
