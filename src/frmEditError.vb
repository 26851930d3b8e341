''' <summary>
''' Shows a record's online edit errors in a grid and can print them as a report. The OK button sets
''' DialogResult to OK and closes the form. Print copies the grid's first two cells of each row into
''' a Code/Description table and fills the report header from one of three sources, checked in this
''' order: TS, then Loan, then loanNum. Only the TS branch hides the loan-number fields. The other
''' two branches take agency, name, RID and year from the current submission's transmittal.
''' </summary>
Public Class frmEditError
    ''' <summary>
    ''' Checked first when printing, so it wins over Loan and loanNum if several are set.
    ''' </summary>
    Public TS As classTransmittal       'Transmittal error object
    Public Loan As classLoan            'Loan error object
    ''' <summary>
    ''' Printed only when both TS and Loan are Nothing.
    ''' </summary>
    Public loanNum As String            'loan number

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Cursor.Current = Cursors.WaitCursor
        Dim dtErrors As New DataTable
        dtErrors.Columns.Add("Code")
        dtErrors.Columns.Add("Description")
        ' Cells are read by position, so the grid's first two columns must hold the code and
        ' description in that order.
        For Each dgRow As DataGridViewRow In dgvErrorMessage.Rows
            dtErrors.Rows.Add(dgRow.Cells.Item(0).Value, dgRow.Cells.Item(1).Value)
        Next

        Dim rptOnlineError As New rptOnlineError
        ' Prefixes the application's product name and a space to the header text set in the
        ' report's design.
        rptOnlineError.lblHeader.Text = My.Application.Info.ProductName & " " & rptOnlineError.lblHeader.Text
        If Not (TS Is Nothing) Then
            rptOnlineError.lblRecordHeader.Text = "Transmittal Online Error Report"
            rptOnlineError.lblLoanNumber.Visible = False
            rptOnlineError.txtLoanNumber.Visible = False
            rptOnlineError.txtAgency.Text = TS.agencyCode
            rptOnlineError.txtName.Text = TS.institutionName
            rptOnlineError.txtRID.Text = TS.RID
            rptOnlineError.txtYear.Text = TS.year
        ElseIf Not (Loan Is Nothing) Then
            rptOnlineError.lblRecordHeader.Text = "Loan/Application Register Online Error Report"
            rptOnlineError.txtLoanNumber.Text = Loan.loanNumber
            ' Only the loan number comes from Loan; the institution fields describe the submission
            ' as a whole.
            rptOnlineError.txtAgency.Text = classDESApp.submission.Transmittal.agencyCode
            rptOnlineError.txtName.Text = classDESApp.submission.Transmittal.institutionName
            rptOnlineError.txtRID.Text = classDESApp.submission.Transmittal.RID
            rptOnlineError.txtYear.Text = classDESApp.submission.Transmittal.year
        Else
            rptOnlineError.lblRecordHeader.Text = "Loan Record Online Error Report"
            rptOnlineError.txtLoanNumber.Text = loanNum
            rptOnlineError.txtAgency.Text = classDESApp.submission.Transmittal.agencyCode
            rptOnlineError.txtName.Text = classDESApp.submission.Transmittal.institutionName
            rptOnlineError.txtRID.Text = classDESApp.submission.Transmittal.RID
            rptOnlineError.txtYear.Text = classDESApp.submission.Transmittal.year
        End If
        rptOnlineError.DataSource = dtErrors
        rptOnlineError.DataMember = dtErrors.TableName
        rptOnlineError.Document.Name = "Online Error Report"
        rptOnlineError.Document.Printer.PrinterName = ""
        ' The report is rendered here before printing, because Print works on the finished
        ' Document's pages.
        rptOnlineError.Run()
        ' The success message depends on this result, so a print that doesn't go ahead shows no
        ' message.
        Dim printed As Boolean = GrapeCity.ActiveReports.PrintExtension.Print(rptOnlineError.Document, True, True)

        ' The wait cursor is reset before any message box, so it is cleared whether or not
        ' printing succeeded.
        Cursor.Current = Cursors.Default
        If printed Then MessageBox.Show("Online Error Report printed successfully.", "M E S S A G E", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Protected Overridable Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

    End Sub

    Protected Overridable Sub frmEditError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

End Class
