' Shows the closing instructions after a submission file has been encrypted, telling the user how
' to e-mail it for submission. The caller sets the output file name and the submission kind
' through the two write-only properties before the form is shown. The Shown handler then reads
' both, together with the shared transmittal record, and assembles one long instruction text into
' the message area. That same text, kept in a field, is what the Print button sends to a report
' and the Save button writes to a timestamped text file. OK closes the form and Help opens a
' compiled help file.
Imports System.IO
Imports GrapeCity.ActiveReports
Public Class frmEncryptionComplete

    ''' <summary>
    ''' Full instruction text. It is only built in the Shown handler, so Print and Save reuse
    ''' exactly what the user sees rather than rebuilding it.
    ''' </summary>
    Private msg As String
    ''' <summary>
    ''' Holds the file name already broken into display lines by the setter, not the raw path.
    ''' </summary>
    Private sNewFileName As String
    ''' <summary>
    ''' Submission kind. The code branches only on the exact values "HMDA" and "CRA", and the value
    ''' is also inserted verbatim into several sentences and the e-mail subject.
    ''' </summary>
    Private _DES As String
    ''' <summary>
    ''' Two spaces used as a sub-indent after the leading tab, so the lettered and roman-numbered
    ''' items in the HMDA section nest under each step.
    ''' </summary>
    Private sInnerTab As String = "  "

    ''' <summary>
    ''' Stores the name with line breaks inserted so long paths wrap in the message. Under 25
    ''' characters it is kept as is, from 25 to 74 it is split after character 24, and from 75 on it
    ''' is split after 24 and again after the next 50. Each continuation starts with a new line and
    ''' a tab. For example, an 80-character name becomes characters 1-24, then 25-74, then 75-80.
    ''' The value must not be Nothing, since its Length is read at once.
    ''' </summary>
    Public WriteOnly Property setsNewFileName() As String
        Set(ByVal value As String)
            sNewFileName = value
            If sNewFileName.Length >= 25 Then
                If sNewFileName.Length >= 75 Then
                    sNewFileName = sNewFileName.Substring(0, 24) + Environment.NewLine + vbTab + sNewFileName.Substring(24, 50) + Environment.NewLine + vbTab + sNewFileName.Substring(74)
                Else
                    sNewFileName = sNewFileName.Substring(0, 24) + Environment.NewLine + vbTab + sNewFileName.Substring(24)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown. The Shown handler reads it once and does not rebuild
    ''' the text if it changes later.
    ''' </summary>
    Public WriteOnly Property DES() As String
        Set(ByVal value As String)
            _DES = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the text when the form first appears rather than in the constructor, so both
    ''' properties set after construction are already in place.
    ''' </summary>
    Private Sub frmEncryptionComplete_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Every value in steps 3 and 4 comes from this shared transmittal record of the current
        ' submission.
        With classDESApp.submission.Transmittal
            Dim email As String = ""
            ' Only these two kinds get an address. Any other value leaves it empty, so steps 1 and
            ' 5 name no recipient.
            If _DES = "HMDA" Then
                email = "HMDASUB@submissions.example"
            ElseIf _DES = "CRA" Then
                email = "CRASUB@submissions.example"
            End If

            ' Steps are numbered by hand, so adding or removing a step means renumbering the later
            ' ones, including the HMDA-only step 7.
            msg = "Complete the following steps to ensure a successful Internet transmission:" + Environment.NewLine + Environment.NewLine
            msg += "1)" + vbTab + "Access your Internet e-mail and prepare a message" & Environment.NewLine
            msg += vbTab + "to " + email + " for data submission." & Environment.NewLine & Environment.NewLine

            ' Step 2 shows the wrapped file name produced by the setter, whose inserted tabs line
            ' up the continuation lines under the step text.
            msg += "2)" + vbTab + "Attach the " + _DES + " submission file to the e-mail message." & Environment.NewLine & Environment.NewLine
            msg += vbTab + "The file location and name is: " + sNewFileName + "." + Environment.NewLine & Environment.NewLine

            ' Carries the same warning for either kind, only wrapped at different points.
            If _DES = "HMDA" Then
                msg += vbTab + "ONLY attach and e-mail the file name noted above with the" & Environment.NewLine
                msg += vbTab + ("'.enc' extension. An electronic Internet submission file that") & Environment.NewLine
                msg += vbTab + "is not prepared using this software WILL NOT be accepted by" & Environment.NewLine
                msg += vbTab + "your regulator as compliant.  You will be required to resubmit" & Environment.NewLine
                msg += vbTab + "your data if an invalid, noncompliant submissoin format is" & Environment.NewLine
                msg += vbTab + "used for electronic submission." & Environment.NewLine & Environment.NewLine
            Else
                msg += vbTab + "ONLY attach and e-mail the file with the .enc file extension." & Environment.NewLine
                msg += vbTab + "An electronic Internet submission file that is not prepared" & Environment.NewLine
                msg += vbTab + "using this software WILL NOT be accepted by your regulator" & Environment.NewLine
                msg += vbTab + "as compliant.  You will be required to resubmit your data if an" & Environment.NewLine
                msg += vbTab + "invalid, noncompliant submissoin format is used for electronic" & Environment.NewLine
                msg += vbTab + "submission." & Environment.NewLine & Environment.NewLine
            End If


            msg += "3)" + vbTab + "Type the following text in the body of the e-mail:" + Environment.NewLine
            msg += Environment.NewLine + vbTab + "Respondent ID" + vbTab + .RID.ToString
            ' The agency code appears twice: as its number and as the name of the matching
            ' AgencyCD member. A number with no matching member prints as digits again, since that
            ' is how enum ToString behaves.
            msg += Environment.NewLine + vbTab + "Agency Code" + vbTab + .agencyCode.ToString + " - " + CType(.agencyCode, classTransmittal.AgencyCD).ToString
            msg += Environment.NewLine + vbTab + "Respondent Name" + vbTab + .institutionName
            msg += Environment.NewLine + vbTab + "Tax ID" + vbTab + vbTab + .taxID.ToString
            msg += Environment.NewLine + vbTab + "Contact Name" + vbTab + .contactName.ToString
            msg += Environment.NewLine + vbTab + "Contact Phone" + vbTab + .contactPhone.ToString
            ' Only the HMDA body lists the record count.
            If _DES = "HMDA" Then
                msg += Environment.NewLine + vbTab + "Total LAR Count" + vbTab + .numLARs.ToString
            End If
            msg += Environment.NewLine + Environment.NewLine

            msg += "4)" + vbTab + "Type the following text in the subject line of the e-mail:"

            ' Subject line layout is year, kind, respondent ID, then agency code and name. With
            ' year Y, ID R and code C it reads "Y HMDA, R, C - name.".
            msg += Environment.NewLine + vbTab + .year.ToString + " " + _DES + ", " + .RID.ToString + ", " + .agencyCode.ToString + " - " + CType(.agencyCode, classTransmittal.AgencyCD).ToString() + "."
            msg += Environment.NewLine + Environment.NewLine

            msg += "5)" + vbTab + "Once the above steps are completed, send the e-mail message"
            msg += Environment.NewLine + vbTab + "with the attached encrypted file to " + email + "."
            msg += Environment.NewLine + Environment.NewLine

            msg += "6)" + vbTab + "Upon receipt of your submission, you will receive an automatic"
            msg += Environment.NewLine + vbTab + "response via e-mail. If you do not receive a reply within 48 hours,"
            msg += Environment.NewLine + vbTab + "please resend the file.  This automatic response ONLY confirms"
            msg += Environment.NewLine + vbTab + "that we successfully received your e-mail message; it DOES NOT"
            msg += Environment.NewLine + vbTab + "confirm that a compliant encrypted file"
            ' The file-name pattern in parentheses depends on the kind, starting with H for HMDA
            ' and C for CRA.
            If _DES = "HMDA" Then
                msg += Environment.NewLine + vbTab + "(HRID_Agency_Year.ENC) was attached. To ensure that your "
            ElseIf _DES = "CRA" Then
                msg += Environment.NewLine + vbTab + "(CRID_Agency_Year.ENC) was attached. To ensure that your "
            End If
            msg += Environment.NewLine + vbTab + "submission is marked as on time, promptly respond to all"
            msg += Environment.NewLine + vbTab + "correspondence regarding " + _DES + " processing."

            ' HMDA adds a seventh step describing the edit report follow-up, and CRA instead
            ' closes with a resend note and a pointer to the Help button. Any other value adds
            ' neither.
            If _DES = "HMDA" Then
                msg += Environment.NewLine & Environment.NewLine
                msg += "7)" + vbTab + "The following information highlights the action that is required "
                msg += Environment.NewLine + vbTab + "to be taken on your HMDA data submission.  If a compliant file "
                msg += Environment.NewLine + vbTab + "was successfully received and processed, expect the following:"

                msg += Environment.NewLine & Environment.NewLine

                ' Items a to c sit after one tab. Their wrapped lines use three sInnerTab units
                ' and the roman-numbered continuations use five, so the text lines up under each
                ' label.
                msg += vbTab + "a)" + sInnerTab + " Your institution’s HMDA data file will be processed and an"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "Edit Report will be sent via e-mail or fax.  Once the Edit"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "Report is received by your institution, the following actions"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "are required:"

                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "i." + sInnerTab + " Review the entire edit report, including all"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " supplemental reports (if applicable) and follow the"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " instructions in the letter. "

                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "ii." + sInnerTab + " Verify all edits for data accuracy."
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "iii." + sInnerTab + "Verify the Institution Register Summary."
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "iv." + sInnerTab + "If possible, scan and e-mail to hmdahelp@helpdesk.example;"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + "  otherwise, sign and FAX the Confirmation Sheet and"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + "  supplemental reports (if applicable) to 555-555-0147."
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "v." + sInnerTab + "Your institution’s HMDA submission is NOT COMPLETE "
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " until the signed Confirmation Sheet and supplemental"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " reports (if applicable) are received successfully."
                msg += Environment.NewLine & Environment.NewLine
                ' The note sits between sub-items v and vi, set off by blank lines and a
                ' single-tab indent so it stands outside the nested list.
                msg += Environment.NewLine + vbTab + "NOTE: Supplemental reports include the Summary of Q595 Edit"
                msg += Environment.NewLine + vbTab + "Report, the Macro Quality Edit Report and the Q029 Micro Edit"
                msg += Environment.NewLine + vbTab + "Report."
                msg += Environment.NewLine & Environment.NewLine

                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "vi." + sInnerTab + "If data are reported incorrectly, correct your institution’s"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " HMDA file and submit a complete resubmission."
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " For guidance on sending a complete resubmission,"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " reference the HMDA FAQs,"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + sInnerTab + " http://www.regulator.example/hmda/faqtech.htm#srs7."
                msg += Environment.NewLine & Environment.NewLine

                msg += vbTab + "b)" + sInnerTab + "If your institution DOES NOT RECEIVE an Edit Report"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "via e-mail or fax within 7- 10 business days following your"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "submission, e-mail HMDAHELP@helpdesk.example"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "(HMDASUB@submissions.example is for data submission only)."
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "In the subject heading of the e-mail type 'Outstanding Edit"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "Report' and your institution's HMDA reporting ID, agency "
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "code and state location."
                msg += Environment.NewLine & Environment.NewLine

                msg += vbTab + "c)" + sInnerTab + "Institutions are encouraged to review the OBRIVO HMDA"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "Internet resources for answers to HMDA questions prior"
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "to sending inquiries to HMDAHELP@HELPDESK.EXAMPLE. "
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "HMDA resource information can be found at "
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "http://www.regulator.example/hmda/quick.htm and "
                msg += Environment.NewLine + vbTab + sInnerTab + sInnerTab + sInnerTab + "http://www.regulator.example/hmda/timeline.htm."
            ElseIf _DES = "CRA" Then
                msg += Environment.NewLine + Environment.NewLine
                msg += vbTab + "NOTE: If you do not receive a reply within 48 hours,"
                msg += Environment.NewLine + vbTab + "please resend the file."

                msg += Environment.NewLine & Environment.NewLine
                ' This closing paragraph has no manual line breaks, so it wraps only as the
                ' message area wraps it.
                msg += "Please follow these instructions carefully. An electronic Internet submission file that is not prepared using this software WILL NOT be accepted by your regulator.  You will be required to resubmit your data if an invalid submission format is used for electronic submission."
                msg += Environment.NewLine & Environment.NewLine
                ' The Help button mentioned here is handled by btnHelp_Click below.
                msg += "For additional information regarding the requirements on transmitting your " + _DES + " submission via Internet, click on the HELP button."
            End If

            ' Assigned once, after the whole text is built.
            msgArea.Text = msg

        End With
    End Sub

    ''' <summary>
    ''' Closing neither saves nor prints, so the text is discarded with the form.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the built text into the instructions report's message box and prints it.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim rptPrint As New rptInstructions
        ' Document name labels the print job.
        rptPrint.Document.Name = "Export Instructions"
        rptPrint.tbMessage.Value = msg
        ' Run must come before Print, because Run generates the report pages that Document.Print
        ' sends to the printer.
        rptPrint.Run()
        rptPrint.Document.Print()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Looks for the help file next to the running executable and opens it at its table of
        ' contents.
        Help.ShowHelp(Me, Application.StartupPath & "\" & "Encryp.chm", HelpNavigator.TableOfContents)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The directory string is concatenated directly, so it must already end with a path
        ' separator. The stamp is month, day, two-digit year, hour in 24-hour form and minute, ten
        ' digits in all, so two saves within the same minute produce the same name.
        Dim sFilePath As String = classDESApp.strEncSubDir + "output" + Date.Now.ToString("MMddyyHHmm") + ".txt"
        Try
            ' WriteAllText replaces an existing file of that name, so a second save in the same
            ' minute overwrites the first.
            System.IO.File.WriteAllText(sFilePath, msg)
            MessageBox.Show("Output saved to file: " + Environment.NewLine + sFilePath, "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch err As Exception
            ' Any failure, such as a missing folder or denied access, is reported to the user in
            ' general terms while the exception message goes to the log with a prefix naming this
            ' save.
            MessageBox.Show("There was an error saving the output.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            classSubmission.LogError("EncryptionCompleteOutputSave - " + err.Message)
        End Try

    End Sub


End Class
