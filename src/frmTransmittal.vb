''' <summary>
''' Edits a single transmittal sheet in a Windows Forms dialog. Key and text handlers filter each
''' field, mark the form dirty through FormChanged, and move focus onward once a field fills when
''' blnAutoTab is on. Load builds the agency list and, in Update mode, copies submission.Transmittal
''' into TS and into the controls; Undo restores the controls from TS the same way. Saving gathers
''' the controls into tempTS through Edit_Click and runs the submission's edit checks. Only when
''' every blocking edit list is empty does it swap tempTS into TS and store it, putting the prior TS
''' back whenever the user or the store declines.
''' </summary>
Public Class frmTransmittal

    ''' <summary>
    ''' Holds the answer to the Add-mode cancel prompt in Close_Click.
    ''' </summary>
    Protected dlResult As DialogResult
    ''' <summary>
    ''' The transmittal as last loaded or saved. Undo restores the controls from it, and Save_Click
    ''' replaces it with tempTS only after the edits pass.
    ''' </summary>
    Protected TS As classTransmittal
    ''' <summary>
    ''' Filled by Edit_Click from the controls and run through the edit checks; Save_Click reads its
    ''' edit lists to decide whether to store it.
    ''' </summary>
    Protected tempTS As classTransmittal
    ''' <summary>
    ''' A single error dialog instance is reused; Edit_Click hands it the checked transmittal before
    ''' each ShowDialog.
    ''' </summary>
    Protected edits As New frmEditError
    ''' <summary>
    ''' Reset to False at the start of every Save_Click and set True when the save stops at
    ''' validation, at the edits or at a declined prompt.
    ''' </summary>
    Protected saveAborted As Boolean = False
    ''' <summary>
    ''' Cleared by CheckRID when it rejects a dashed ID, so the next txt_Enter leaves the caret
    ''' where CheckRID put it instead of resetting it.
    ''' </summary>
    Private validRID As Boolean = True
    ''' <summary>
    ''' True while code fills the controls in Load and Undo, so txt_MaskInputRejected stays silent
    ''' for stored values that do not fit a mask.
    ''' </summary>
    Private loadingForm As Boolean = False
    ''' <summary>
    ''' Set by Edit_Click; False means EditTS itself failed, which makes Save_Click stop before
    ''' looking at any edit list.
    ''' </summary>
    Private editComplete As Boolean = True

#Region "Transmittal Form Validation Methods"
    ''' <summary>
    ''' Empty text and ten-character text pass untouched. A dash-free ID is left-padded with zeros,
    ''' e.g. "12345" becomes "0000012345", and passes. A dashed ID of another length is rejected
    ''' only while focus sits in a text, masked or combo control.
    ''' </summary>
    Private Function CheckRID() As Boolean
        If Not txtRID.Text = "" And txtRID.Text.Length <> 10 Then
            If Not txtRID.Text.Contains("-") Then
                txtRID.Text = txtRID.Text.PadLeft(10, "0")
            ElseIf TypeName(Me.ActiveControl) = "ComboBox" Or TypeName(Me.ActiveControl) = "TextBox" Or TypeName(Me.ActiveControl) = "MaskedTextBox" Then
                ' On rejection the caret goes to the end of txtRID and validRID is cleared, so
                ' txt_Enter does not move the caret back to the start.
                MessageBox.Show("Respondent ID must be in the form of 0000000000 or 00-0000000", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
                validRID = False
                txtRID.Select()
                txtRID.SelectionStart = txtRID.TextLength
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' An empty overridable hook wired to txtRID.KeyPress, so a derived form can filter Respondent
    ''' ID keys.
    ''' </summary>
    Protected Overridable Sub RIDKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRID.KeyPress
    End Sub
    ''' <summary>
    ''' Shared by the zip code and year boxes. Digits and backspace pass and mark the form changed,
    ''' a dash is refused in the year box but accepted in the zip box, and any other key is
    ''' swallowed with a beep.
    ''' </summary>
    Private Sub textNumberKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInstZipCode.KeyPress, txtYear.KeyPress
        Dim fieldText As String = sender.Text
        Select Case e.KeyChar.ToString
            Case CStr(Keys.Delete), Chr(Keys.Back)
                ' Backspace on an empty box only beeps; nothing is removed, so the form is not
                ' marked changed.
                If fieldText.Length = 0 Then
                    Beep()
                Else
                    FormChanged = True
                End If
            Case "-"c
                If sender.Name = "txtYear" Then
                    Beep()
                    e.Handled = True
                ElseIf sender.Name = "txtRID" Then
                    If sender.SelectionStart <> 2 Then
                        Beep()
                        e.Handled = True
                    End If
                Else
                    ' A key at MaxLength beeps but is not marked handled; the text box's own
                    ' MaxLength keeps the text from growing.
                    If fieldText.Length >= sender.MaxLength Then
                        Beep()
                    End If
                    FormChanged = True
                End If
            Case "0"c To "9"c
                If fieldText.Length >= sender.MaxLength Then
                    Beep()
                End If
                FormChanged = True
            Case Else
                Beep()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Back or Delete in an empty free-text box beeps and is handled. Otherwise the form is marked
    ''' changed, since text will be removed.
    ''' </summary>
    Private Sub txtContactName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtContactName.KeyDown, txtEmail.KeyDown, txtInstAddress.KeyDown, txtInstCity.KeyDown, txtInstName.KeyDown, txtInstState.KeyDown
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If sender.Text.Length = 0 Then
                Beep()
                e.Handled = True
            Else
                FormChanged = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any typed character in these fields counts as a change; no filtering is done here.
    ''' </summary>
    Private Sub txtAlphaNumeric_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtContactName.KeyPress, txtEmail.KeyPress, txtInstAddress.KeyPress, txtInstCity.KeyPress, txtInstName.KeyPress
        FormChanged = True
    End Sub
    ''' <summary>
    ''' Only letters, backspace and "." pass; the designer forces them to upper case.
    ''' </summary>
    Private Sub txtInstState_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInstState.KeyPress
        If Char.IsLetter(e.KeyChar) Then
            FormChanged = True
        ElseIf e.KeyChar = Chr(Keys.Back) Then
            FormChanged = True
        ElseIf e.KeyChar = "."c Then
            FormChanged = True
        Else
            Beep()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Validates and zero-pads the ID each time focus leaves txtRID. The result is not used here
    ''' because CheckRID already reports the problem and refocuses.
    ''' </summary>
    Private Sub txtRID_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRID.Leave
        CheckRID()
    End Sub
    ''' <summary>
    ''' Every agency change marks the form dirty. With auto-tab on, picking a value moves straight
    ''' to the next control in tab order.
    ''' </summary>
    Private Sub ddlAgencyCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlAgencyCode.TextChanged
        FormChanged = True
        If blnAutoTab Then
            CType(Me.GetNextControl(sender, True), Control).Focus()
        End If
    End Sub
    ''' <summary>
    ''' With auto-tab on, filling a box to its MaxLength moves focus to the next control in tab
    ''' order.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.TextChanged, txtInstState.TextChanged, txtInstName.TextChanged, txtInstCity.TextChanged, txtInstAddress.TextChanged, txtEmail.TextChanged, txtContactName.TextChanged, txtRID.TextChanged
        FormChanged = True
        If blnAutoTab Then
            If sender.Text.Length = sender.MaxLength Then
                CType(Me.GetNextControl(sender, True), Control).Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The masked phone and fax boxes auto-tab only when every required mask position is filled,
    ''' not when a length is reached.
    ''' </summary>
    Private Sub txtContactPhoneFax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtContactPhone.TextChanged, txtContactFax.TextChanged
        FormChanged = True
        If blnAutoTab Then
            If CType(sender, MaskedTextBox).MaskCompleted = True Then
                CType(Me.GetNextControl(sender, True), Control).Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Puts the caret at the start of the masked boxes on focus, so typing fills the mask from its
    ''' first position.
    ''' </summary>
    Private Sub txtContactPhone_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtContactPhone.GotFocus, txtContactFax.GotFocus, txtTaxID.GotFocus
        sender.SelectionStart = 0
        sender.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' A completed tax ID jumps to txtInstName explicitly rather than to the next tab stop.
    ''' </summary>
    Private Sub txtTaxID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTaxID.TextChanged
        FormChanged = True
        If blnAutoTab Then
            If txtTaxID.MaskCompleted() = True Then
                txtInstName.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A full zip code likewise jumps to txtContactName explicitly.
    ''' </summary>
    Private Sub txtInstZipCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInstZipCode.TextChanged
        FormChanged = True
        If blnAutoTab Then
            If txtInstZipCode.TextLength = txtInstZipCode.MaxLength Then
                txtContactName.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Normally clears the selection and puts the caret at the start on entry. Right after a
    ''' CheckRID rejection it skips this once and sets validRID back to True.
    ''' </summary>
    Private Sub txt_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.Enter, txtInstZipCode.Enter, txtInstState.Enter, txtInstName.Enter, txtInstCity.Enter, txtInstAddress.Enter, txtEmail.Enter, txtContactName.Enter, txtRID.Enter
        If validRID Then
            sender.SelectionStart = 0
            sender.SelectionLength = 0
        Else
            validRID = True
        End If
    End Sub
    ''' <summary>
    ''' Two typed digits get "20" prefixed, so the year reaches the four characters Save_Click
    ''' requires; other lengths are left as typed.
    ''' </summary>
    Private Sub txtYear_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.LostFocus
        If txtYear.Text.Length = 2 Then
            txtYear.Text = txtYear.Text.Insert(0, "20")
        End If
    End Sub
    ''' <summary>
    ''' Mask rejections beep only while the user types, not while Load or Undo copy stored values
    ''' into the masks.
    ''' </summary>
    Private Sub txt_MaskInputRejected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles txtTaxID.MaskInputRejected, txtContactPhone.MaskInputRejected, txtContactFax.MaskInputRejected
        If Not loadingForm Then
            Beep()
        End If
    End Sub
    ''' <summary>
    ''' Back or Delete clears both the text and the selection, leaving the combo with no agency.
    ''' </summary>
    Private Sub ddlAgencyCode_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ddlAgencyCode.KeyDown
        Select Case e.KeyValue
            Case Keys.Back, Keys.Delete
                ddlAgencyCode.Text = "" 'sets delete button to be recognized by system
                ddlAgencyCode.SelectedIndex = -1
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Typing a digit selects the item whose Id column equals that digit. Every key is marked
    ''' handled, so nothing typed reaches the combo text.
    ''' </summary>
    Private Sub ddlAgencyCode_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ddlAgencyCode.KeyPress
        Select Case e.KeyChar
            Case "0"c To "9"c
                For Each item In sender.Items
                    If item.row.ItemArray(1) = e.KeyChar Then
                        CType(sender, ComboBox).SelectedItem = item
                    End If
                Next
        End Select
        e.Handled = True
    End Sub
#End Region

    ''' <summary>
    ''' Copies the controls into a new transmittal, trimming each text; it is overridable so a
    ''' derived form can gather the fields differently.
    ''' </summary>
    Protected Overridable Function GatherTSFormFields() As classTransmittal
        Dim formTS As New classTransmittal

        ' PadRight(1) keeps Substring from failing on empty text. The code is the first character
        ' of the display, e.g. "2" from "2 - ...", and a blank combo yields "-1".
        formTS.agencyCode = ddlAgencyCode.Text.PadRight(1).Substring(0, 1)
        If formTS.agencyCode = " " Then
            formTS.agencyCode = "-1"
        End If
        formTS.city = txtInstCity.Text.Trim
        formTS.contactEmail = txtEmail.Text.Trim
        formTS.contactFax = txtContactFax.Text.Trim
        formTS.contactName = txtContactName.Text.Trim
        formTS.contactPhone = txtContactPhone.Text.Trim
        formTS.institutionName = txtInstName.Text.Trim
        formTS.RID = txtRID.Text.Trim
        formTS.state = txtInstState.Text.Trim
        formTS.streetAddress = txtInstAddress.Text.Trim
        formTS.taxID = txtTaxID.Text.Trim
        formTS.year = txtYear.Text.Trim
        formTS.zipCode = txtInstZipCode.Text.Trim

        Return formTS
    End Function

#Region "ToolStrip Methods"
    ''' <summary>
    ''' Runs the base handler, then asks before discarding unsaved changes; answering No keeps the
    ''' form open.
    ''' </summary>
    Protected Overrides Sub Close_Click(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Close_Click(sender, e)
        If FormChanged = True Then
            If MessageBox.Show("The current record has been modified, but not saved. Closing the Transmittal " _
                               & "screen will cause any unsaved changes to be lost. " & System.Environment.NewLine _
                               & "Are you sure you want to close the Transmittal screen?", _
                                "W A R N I N G", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) _
                = Windows.Forms.DialogResult.No Then Exit Sub
        End If
        ' Add mode needs a further confirmation and closes only on Yes; Delete and Update close
        ' directly.
        Select Case mode
            Case UserMode.Add
                dlResult = MessageBox.Show("Exiting now will cancel the submission add.  Are you sure that is what" _
                                           & System.Environment.NewLine & "you want to do?", "W A R N I N G", MessageBoxButtons.YesNo)
                If dlResult = DialogResult.Yes Then
                    ' The data/RID-agency-year.sdf file is deleted only when TS has moved past the
                    ' Add status.
                    If TS.status <> classTransmittal.TSStatus.Add Then
                        ' The path is relative to the working directory and is built as
                        ' RID-agency-year from TS.
                        System.IO.File.Delete("data/" & TS.RID & "-" & TS.agencyCode & "-" & TS.year & ".sdf")
                    End If
                    Me.Close()
                End If
            Case UserMode.Delete
                Me.Close()
            Case UserMode.Update
                Me.Close()
        End Select

    End Sub
    ''' <summary>
    ''' Steps run in this order: ID check, four-character year, Edit_Click, then storing only if
    ''' tempTS has no validity, syntax or local edits. Each early exit leaves the controls as the
    ''' user typed them.
    ''' </summary>
    Protected Overrides Sub Save_Click(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Save_Click(sender, e)
        saveAborted = False
        If FormChanged = True Then
            If Not CheckRID() Then
                saveAborted = True
                Exit Sub
            End If

            ' Only the length is checked here; the content is left to the edit checks.
            If txtYear.Text.Length < 4 Then
                MessageBox.Show("Please enter a valid activity year.", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                saveAborted = True
                Exit Sub
            End If
            ' Passing this sender suppresses Edit_Click's summary boxes, which appear only for the
            ' Edit toolbar or menu items; the edit dialog itself can still appear.
            Edit_Click(sender, e)
            If Not editComplete Then
                saveAborted = True
                Exit Sub
            End If
            ' Quality edits are not part of this test, so a sheet with only quality edits can
            ' still be saved after the dialog has shown them.
            If tempTS.validityEdits.Length = 0 And _
               tempTS.syntaxEdits.Length = 0 And _
               tempTS.localEdits.Length = 0 Then
                ' TS goes back to priorTS when the user stops the save, so Undo and Close act on
                ' what was last saved.
                Dim priorTS As classTransmittal = TS
                TS = tempTS

                ' In Update mode the stored key (year, RID, agency) is compared with the new one.
                ' A change needs explicit consent because the associated loans move with it.
                If mode = UserMode.Update Then
                    Dim oldTS As classTransmittal = submission.Transmittal
                    If Not oldTS.year = TS.year Or _
                        Not oldTS.RID = TS.RID Or _
                        Not oldTS.agencyCode = TS.agencyCode Then
                        Dim keyResponse As DialogResult = MessageBox.Show("You have changed a key field (Respondent ID, Agency Code, or Activity" & System.Environment.NewLine _
                                                & "Year). This will change the Transmittal Sheet AND all loans associated" & System.Environment.NewLine _
                                                & "with " & oldTS.RID & "-" & oldTS.agencyCode & "-" & oldTS.year & ".  Those records will now be " _
                                                  & "associated with submission " & System.Environment.NewLine _
                                                & TS.RID & "-" & TS.agencyCode & "-" & TS.year _
                                                & "." & System.Environment.NewLine & System.Environment.NewLine _
                                                & "If you have changed the Activity Year, it will be necessary to perform a" & System.Environment.NewLine _
                                                & "batch edit prior to exporting to the Federal Reserve Board." & System.Environment.NewLine _
                                                & "Are you sure you want to save this Transmittal Sheet?", "W A R N I N G", _
                                                    MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                        If keyResponse = DialogResult.No Then
                            TS = priorTS
                            saveAborted = True
                            Exit Sub
                        End If
                    End If
                End If

                Dim verifyResponse As DialogResult = MessageBox.Show("PLEASE VERIFY YOUR RESPONDENT MAILING ADDRESS AND CONTACT INFORMATION..." & System.Environment.NewLine & System.Environment.NewLine _
                                        & "...the Respondent name, city and state provided is the information that will display " & _
                                          "on the institution's public disclosure statement." & System.Environment.NewLine & System.Environment.NewLine _
                                        & "...your Edit Report, IRS Report and all correspondence will be e-mailed using the contact information supplied." & System.Environment.NewLine & System.Environment.NewLine _
                                        & "...the contact person may receive a phone call or e-mail to answer reporting questions." & System.Environment.NewLine & System.Environment.NewLine _
                                        & "...all contact information must be correct to ensure proper notification of reporting deadlines." & _
                                          System.Environment.NewLine & System.Environment.NewLine _
                                        & "Would you like to save this record?", "W A R N I N G", _
                                            MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                ' Cancel restores priorTS and stops the save, leaving the form open with the
                ' edited values.
                If verifyResponse = DialogResult.OK Then
                    Dim success As String
                    If mode = UserMode.Add Then
                        success = "been created"
                    Else
                        success = "successfully saved"
                    End If

                    If mode = UserMode.Add Then
                        ' In Add mode the submission file must be created before the transmittal
                        ' is added. The "may already exist" message shows only while TS is still
                        ' in Add status.
                        If Not classSubmission.CreateSubmissionFile(TS) Then
                            If TS.status = classTransmittal.TSStatus.Add Then
                                MessageBox.Show("This Transmittal Sheet cannot be saved. The submission file could not be " _
                                               & "created. A submission for " & TS.RID & "-" & TS.agencyCode & "-" _
                                               & TS.year & " may already exist.", "W A R N I N G", _
                                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit Sub
                        Else
                            If Not submission.AddTransmittal(TS) Then
                                MessageBox.Show("This Transmittal Sheet cannot be saved due to a database error.", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                            FormSaved = True
                            subChanged = True
                        End If
                    ElseIf mode = UserMode.Update Then
                        ' On failure TS goes back to priorTS, so Undo and Close act on the last
                        ' saved sheet.
                        If submission.UpdateTransmittal(TS) = False Then
                            TS = priorTS
                            FormSaved = False
                            MessageBox.Show("This Transmittal Sheet cannot be saved, either a duplicate submission " _
                                + "already exists or a database error has occurred.", "W A R N I N G", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        Else
                            ' A new activity year sends the loans, now under the new key, back
                            ' through the edits.
                            If Not priorTS.year = TS.year Then submission.SetAllLoansToIncomplete()
                            FormSaved = True
                            subChanged = True
                        End If
                    End If
                    ' The name follows the RID-agency-year pattern, e.g. "0000012345-2-" followed
                    ' by the year.
                    Dim subName As String = TS.RID & "-" & TS.agencyCode & "-" & TS.year
                    MessageBox.Show("The " & subName & " submission has " & success & ".  You" _
                                    & System.Environment.NewLine & "will be taken to the Front Page where you may work with this" _
                                    & System.Environment.NewLine & "submission.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Every successful save ends by closing the form.
                    lblStatus.Text = "Complete"
                    Me.Close()
                Else
                    TS = priorTS
                    saveAborted = True
                End If
            Else
                ' Reached when any of the three edit lists is non-empty; Edit_Click has already
                ' shown the edit dialog.
                lblStatus.Text = "Errors"
                saveAborted = True
                MessageBox.Show("This Transmittal Sheet is incomplete or contains errors.  The Transmittal" & System.Environment.NewLine _
                                           & "Sheet must be complete and error-free before it can be stored.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            saveAborted = True
            MessageBox.Show("There has been no change to the current Transmittal.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Gathers the controls into tempTS and runs submission.EditTS on it; both Save_Click and the
    ''' Edit command use this path.
    ''' </summary>
    Protected Overrides Sub Edit_Click(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Edit_Click(sender, e)
        tempTS = GatherTSFormFields()
        editComplete = True
        ' editComplete is set True before the call, so a failure from an earlier run does not
        ' linger.
        If Not submission.EditTS(tempTS) Then
            MessageBox.Show("Edit check encountered a problem.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            editComplete = False
            Exit Sub
        Else
            ' A complete sheet shows the edit dialog only when quality edits exist; an incomplete
            ' sheet always shows it.
            If tempTS.status = classTransmittal.TSStatus.Complete Then
                If tempTS.qualityEdits <> "" Then
                    edits.TS = tempTS
                    edits.ShowDialog()
                End If
                ' The summary box appears only when Edit is invoked from its toolbar button or
                ' menu item, not from Save_Click.
                If sender.Name = "tbsiEdit" Or sender.Name = "miEditCmd" Then
                    MessageBox.Show("This Transmittal Sheet is complete and error-free.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                edits.TS = tempTS
                edits.ShowDialog()
                If sender.Name = "tbsiEdit" Or sender.Name = "miEditCmd" Then
                    MessageBox.Show("This Transmittal Sheet is incomplete or contains errors.  The Transmittal" _
                                               & System.Environment.NewLine & "Sheet must be complete and error-free before you can export the" _
                                               & System.Environment.NewLine & "submission to the Federal Reserve Board.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the controls from TS, or blanks them in Add mode, with loadingForm set so mask
    ''' rejections do not beep. FormChanged is cleared last because the text changes above set it.
    ''' </summary>
    Protected Overrides Sub Undo_Click(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Undo_Click(sender, e)
        If FormChanged = False Then
            MessageBox.Show("There has been no change to the current Transmittal Sheet.", "M E S S A G E", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            loadingForm = True
            If mode = UserMode.Add Then
                txtRID.ResetText()
                ddlAgencyCode.ResetText()
                txtTaxID.ResetText()
                txtYear.ResetText()
                txtInstName.ResetText()
                txtInstAddress.ResetText()
                txtInstCity.ResetText()
                txtInstState.ResetText()
                txtInstZipCode.ResetText()
                txtContactName.ResetText()
                txtContactPhone.ResetText()
                txtContactFax.ResetText()
                txtEmail.ResetText()
            Else
                ' Setting -1 first clears any current pick. If TS.agencyCode matches no Id, the
                ' combo shows the raw code as its text.
                ddlAgencyCode.SelectedValue = -1
                ddlAgencyCode.SelectedValue = TS.agencyCode
                If ddlAgencyCode.SelectedIndex = -1 Then
                    ddlAgencyCode.Text = TS.agencyCode
                End If
                txtInstCity.Text = TS.city
                txtEmail.Text = TS.contactEmail
                txtContactFax.Text = TS.contactFax
                txtContactName.Text = TS.contactName
                txtContactPhone.Text = TS.contactPhone
                txtInstName.Text = TS.institutionName
                txtRID.Text = TS.RID
                txtInstState.Text = TS.state
                txtInstAddress.Text = TS.streetAddress
                txtTaxID.Text = TS.taxID
                txtYear.Text = TS.year
                txtInstZipCode.Text = TS.zipCode
            End If
            txtRID.Focus()
            FormChanged = False
            loadingForm = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Hides the delete, navigation, find and sort commands, builds the agency list, and in Update
    ''' mode loads submission.Transmittal into TS and the controls.
    ''' </summary>
    Protected Overridable Sub frmTransmittal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadingForm = True
        miDelete.Visible = False
        miPrevious.Visible = False
        miNext.Visible = False
        miFind.Visible = False
        miSort.Visible = False
        ToolStripSeparator2.Visible = False
        ToolStripSeparator3.Visible = False
        tbsiDelete.Visible = False
        tbsiFind.Visible = False
        tbsiNext.Visible = False
        tbsiPrev.Visible = False
        tbsiSort.Visible = False
        del_prev_separator.Visible = False
        miScreenHelp.Text = "Transmittal Screen Help"

        ' In Add mode TS stays this empty transmittal, and Close_Click reads its status before
        ' deleting any file.
        TS = New classTransmittal
        ' Four rows are added and the first (blank, Id "0") is removed, so the combo offers three
        ' agencies with string Ids "1" to "3".
        Dim dt As New DataTable()
        dt.Columns.Add(New DataColumn("Display", GetType(String)))
        dt.Columns.Add(New DataColumn("Id", GetType(String)))
        dt.Rows.Add(dt.NewRow())
        dt.Rows.Add(dt.NewRow())
        dt.Rows.Add(dt.NewRow())
        dt.Rows.Add(dt.NewRow())
        dt.Rows(0)(0) = ""
        dt.Rows(0)(1) = "0"
        dt.Rows(1)(0) = "1 - The Office of the Comptroller of the Currency"
        dt.Rows(1)(1) = "1"
        dt.Rows(2)(0) = "2 - Federal Reserve System"
        dt.Rows(2)(1) = "2"
        dt.Rows(3)(0) = "3 - Federal Deposit Insurance Corporation"
        dt.Rows(3)(1) = "3"
        dt.Rows.RemoveAt(0)

        ddlAgencyCode.DataSource = dt
        ddlAgencyCode.DisplayMember = "Display"
        ddlAgencyCode.ValueMember = "Id"
        ' Starts with no selection, so GatherTSFormFields returns "-1" as the code until the user
        ' picks an agency.
        ddlAgencyCode.SelectedIndex = -1

        ' Follows the same restore steps as Undo, including the fallback to raw agency text.
        If mode = UserMode.Update Then
            TS = submission.Transmittal
            ddlAgencyCode.SelectedValue = -1
            ddlAgencyCode.SelectedValue = TS.agencyCode
            If ddlAgencyCode.SelectedIndex = -1 Then
                ddlAgencyCode.Text = TS.agencyCode
            End If
            txtInstCity.Text = TS.city
            txtEmail.Text = TS.contactEmail
            txtContactFax.Text = TS.contactFax
            txtContactName.Text = TS.contactName
            txtContactPhone.Text = TS.contactPhone
            txtInstName.Text = TS.institutionName
            txtRID.Text = TS.RID
            txtInstState.Text = TS.state
            txtInstAddress.Text = TS.streetAddress
            txtTaxID.Text = TS.taxID
            txtYear.Text = TS.year
            txtInstZipCode.Text = TS.zipCode
        End If

        If mode = UserMode.Add Then
            lblStatus.Text = "New"
        Else
            lblStatus.Text = submission.Transmittal.status.ToString
            ' Once the submission is exported, the activity year is locked by disabling txtYear
            ' and showing the warning label.
            If submission.Transmittal.status = classTransmittal.TSStatus.Exported Then
                MessageBox.Show("This submission has been previously exported.  Therefore the Activity" _
                                & System.Environment.NewLine & "Year cannot be changed." & System.Environment.NewLine _
                                & System.Environment.NewLine & "If you are attempting to create a submission for a new activity year, you" _
                                & System.Environment.NewLine & "must create a new submisison.  See the help text on New" _
                                & System.Environment.NewLine & "Submission/Adding a Transmittal Sheet for more information.", "M E S S A G E", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtYear.Enabled = False
                lblActYearWarn.Visible = True
            End If
        End If

        ' Cleared after filling because the assignments above fired the TextChanged handlers that
        ' set it.
        FormChanged = False
        txtRID.Focus()
        loadingForm = False
    End Sub

    ''' <summary>
    ''' Selects txtRID again once the form is visible, since Focus called during Load can have no
    ''' effect before the form shows.
    ''' </summary>
    Private Sub frmTransmittal_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtRID.Select()
    End Sub
End Class
