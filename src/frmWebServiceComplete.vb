''' <summary>
''' Displays a confirmation message after a submission has been transmitted; the message is built
''' once when the form is shown and then reused for printing and saving. Callers set sResult and DES
''' before showing the form. The Shown handler reads the current transmittal from
''' classDESApp.submission and assembles msg from its fields and the server response. When DES is
''' "HMDA" it also adds a block of follow-up instructions, then places the text in msgArea. The
''' print and save handlers both output the same msg field, so they depend on the Shown handler
''' having built it first.
''' </summary>
Public Class frmWebServiceComplete
    ''' <summary>
    ''' Shared between the Shown handler, which builds it, and the print and save handlers, which
    ''' output it unchanged; it starts empty.
    ''' </summary>
    Dim msg As String = ""
    ''' <summary>
    ''' Server response text; if never set it stays Nothing, and the Server Response heading is then
    ''' followed only by a blank line.
    ''' </summary>
    Dim _sResult As String
    ''' <summary>
    ''' Selects the extra instruction block; any value other than "HMDA", including Nothing, skips
    ''' it.
    ''' </summary>
    Dim _DES As String
    ''' <summary>
    ''' Two spaces used as an indent unit and repeated after a leading tab to align wrapped lines,
    ''' e.g. three copies add six spaces after the tab.
    ''' </summary>
    Dim sInnerTab As String = "  "

    ''' <summary>
    ''' Read only inside the Shown handler, so setting it after the form has been shown does not
    ''' change the displayed text.
    ''' </summary>
    Public WriteOnly Property sResult() As String
        Set(ByVal value As String)
            _sResult = value
        End Set
    End Property

    ''' <summary>
    ''' Like sResult, this must be set before the form is shown to affect the message.
    ''' </summary>
    Public WriteOnly Property DES() As String
        Set(ByVal value As String)
            _DES = value
        End Set
    End Property


    ''' <summary>
    ''' Reads the transmittal when the form appears rather than when it is constructed, so the text
    ''' reflects the submission at display time.
    ''' </summary>
    Private Sub frmWebServiceComplete_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Dim coTrans As classTransmittal = classDESApp.submission.Transmittal

        ' Uses plain assignment rather than &=, so msg is rebuilt from scratch.
        msg = "Your submission for activity year " & coTrans.year & " has been successfully transmitted to the Federal Reserve Board."
        msg &= Environment.NewLine

        msg &= Environment.NewLine & "Client Transmission Details:"
        ' Uses the local PC clock in the current culture's default format, not a server timestamp.
        msg &= Environment.NewLine & "PC Date/Time" & vbTab & Date.Now.ToString
        ' Short labels get two tabs so their values line up with those of single-tab longer
        ' labels.
        msg &= Environment.NewLine & "Resp. ID" & vbTab & vbTab & coTrans.RID.ToString
        ' Shows the raw code followed by the name of the matching classTransmittal.AgencyCD
        ' member; if the code has no named member, the enum's ToString returns the number again.
        msg &= Environment.NewLine & "Agency Code" & vbTab & coTrans.agencyCode.ToString & " - " & CType(coTrans.agencyCode, classTransmittal.AgencyCD).ToString
        msg &= Environment.NewLine & "Resp. Name" & vbTab & coTrans.institutionName
        msg &= Environment.NewLine & "Tax ID" & vbTab & vbTab & coTrans.taxID.ToString
        msg &= Environment.NewLine & "Contact Name" & vbTab & coTrans.contactName.ToString
        msg &= Environment.NewLine & "Contact Phone" & vbTab & coTrans.contactPhone.ToString
        msg &= Environment.NewLine

        msg &= Environment.NewLine & "Server Response:"
        ' Only Nothing is skipped; the trailing line break below is added either way.
        If Not _sResult Is Nothing Then
            msg &= Environment.NewLine & _sResult
        End If
        msg &= Environment.NewLine

        msg &= Environment.NewLine & "Please read and print or save this page for your records."


        ' Only this exact value appends the instruction block; everything after it is part of the
        ' same message.
        If _DES = "HMDA" Then
            msg &= Environment.NewLine & Environment.NewLine
            msg &= "The following information highlights the action that is required "
            msg &= Environment.NewLine & "to be taken on your HMDA data submission."
            msg &= Environment.NewLine & Environment.NewLine

            ' Chr(9) is a tab; numbered items start at one tab, and their wrapped lines add three
            ' indent units so they sit under the item text.
            msg &= Chr(9) & "1)" & sInnerTab & " Your institution’s HMDA data file will be processed and an"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "Edit Report will be sent via e-mail or fax.  Once the Edit"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "Report is received by your institution, the following actions"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "are required:"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "i." & sInnerTab & " Review the entire edit report, including all"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " supplemental reports (if applicable) and follow the"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " instructions in the letter. "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "ii." & sInnerTab & " Verify all edits for data accuracy."
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "iii." & sInnerTab & "Verify the Institution Register Summary."
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "iv." & sInnerTab & "Sign and FAX the Confirmation Sheet and supplemental "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & "  reports (if applicable) to 202-452-6497."
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "v." & sInnerTab & "Your institution’s HMDA submission is NOT COMPLETE "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " until the signed Confirmation Sheet and supplemental"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " reports (if applicable) are received successfully."

            msg &= Environment.NewLine & Environment.NewLine
            ' Printed at plain tab level between items v and vi, outside the roman-numeral
            ' indentation.
            msg &= Environment.NewLine & Chr(9) & "NOTE: Supplemental reports include the Summary of Q595 Edit"
            msg &= Environment.NewLine & Chr(9) & "Report, the Macro Quality Edit Report and the Q029 Micro Edit"
            msg &= Environment.NewLine & Chr(9) & "Report."

            msg &= Environment.NewLine & Environment.NewLine
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "vi." & sInnerTab & "If data are reported incorrectly, correct your institution’s"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " HMDA file and submit a complete resubmission."
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " For guidance on sending a complete resubmission,"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " reference the HMDA FAQs,"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & sInnerTab & sInnerTab & " http://www.ffiec.gov/hmda/faqtech.htm#srs7."

            msg &= Environment.NewLine & Environment.NewLine
            ' Starts without a leading newline because the two newlines above already separate it
            ' from the previous paragraph.
            msg &= Chr(9) & "2)" & sInnerTab & "If your institution DOES NOT RECEIVE an Edit Report"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "via e-mail or fax within 7- 10 business days following your"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "submission, e-mail HMDAHELP@frb.gov"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "(HMDASUB@frb.gov is for data submission only)."
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "In the subject heading of the e-mail type 'Outstanding Edit"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "Report' and your institution's HMDA reporting ID, agency "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "code and state location."

            msg &= Environment.NewLine & Environment.NewLine
            msg &= Chr(9) & "3)" & sInnerTab & "Institutions are encouraged to review the FFIEC HMDA"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "Internet resources for answers to HMDA questions prior"
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "to sending inquiries to HMDAHELP@FRB.GOV. "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "HMDA resource information can be found at "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "http://www.ffiec.gov/hmda/quick.htm and "
            msg &= Environment.NewLine & Chr(9) & sInnerTab & sInnerTab & sInnerTab & "http://www.ffiec.gov/hmda/timeline.htm."

        End If

        'WARNING: Adding newline characters to text will NOT convert into carriage returns in a Textbox,
        'Use Environment.NewLine instead

        Me.msgArea.Text = msg
    End Sub

    ''' <summary>
    ''' Closes without saving or printing; msg is discarded with the form.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Renders the displayed text into an rptInstructions report and sends it to the printer.
    ''' </summary>
    Private Sub btnPrint_Click(sender As System.Object, e As System.EventArgs) Handles btnPrint.Click
        Dim rptPrint As New rptInstructions

        ' Limits the rendered report to one page.
        rptPrint.MaxPages = 1
        rptPrint.Document.Name = "Transmission Success"
        rptPrint.tbMessage.Value = msg
        ' Run must come before Print, since it generates the document that Print sends.
        rptPrint.Run()
        GrapeCity.ActiveReports.PrintExtension.Print(rptPrint.Document)
    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        ' The folder path is concatenated directly, so strEncSubDir must end with a separator. The
        ' stamp has month, day, two-digit year, 24-hour hour and minute, so two saves within the
        ' same minute produce the same name.
        Dim sFilename As String = classDESApp.strEncSubDir & "output" & DateTime.Now.ToString("MMddyyHHmm") & ".txt"
        Try
            ' WriteAllText creates the file or overwrites an existing one, so a second save in the
            ' same minute replaces the first.
            System.IO.File.WriteAllText(sFilename, Me.msg)
            MessageBox.Show("Output saved to file: " & Environment.NewLine & sFilename, "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any exception, such as a bad path or missing permission, shows the same generic
            ' message; the detail goes only to the error log.
            MessageBox.Show("There was an error saving the output.", "E R R O R", MessageBoxButtons.OK, MessageBoxIcon.Error)
            classSubmission.LogError("WebServiceCompleteOutputSave - " & ex.Message)
        End Try
    End Sub

End Class
