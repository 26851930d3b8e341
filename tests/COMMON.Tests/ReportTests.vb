''' <summary>J10 and J11: the online error report and the report preview.</summary>
Public Class ReportTests
    Inherits Workspace

    Private Function PrintErrors(form As frmEditError) As String
        form.Show()
        Dim grid As DataGridView = Find(form, "dgvErrorMessage")
        grid.Rows.Add("V100", "Respondent ID is missing")
        grid.Rows.Add("S200", "Activity year is invalid")
        Answer(Sub() Click(form, "btnPrint"), {})
        Assert.Contains("M E S S A G E: Online Error Report printed successfully.", Shown)
        Dim printed As String = File.ReadAllText("Online Error Report.txt")
        Assert.Contains("Data Entry System", printed)
        Assert.Matches("(?s)V100  Respondent ID is missing.*S200  Activity year is invalid", printed)
        Return printed
    End Function

    <Fact>
    Public Sub OnlineErrorReport_ForTheTransmittal_ShowsItsRIDAgencyAndYear()
        Dim s As ExampleSubmission = NewSubmission("0000012345", "2", "2016")
        Dim printed As String = PrintErrors(New frmEditError With {.TS = s.Transmittal})
        Assert.Contains("Transmittal Online Error Report", printed)
        Assert.Contains("Reporter ID:  0000012345", printed)
        Assert.Contains("Agency:  2", printed)
        Assert.Contains("Year:  2016", printed)
        Assert.DoesNotContain("Loan Number:", printed)
    End Sub

    <Fact>
    Public Sub OnlineErrorReport_ForALoan_ShowsTheLoanNumberAndTheSubmission()
        NewSubmission("0000012345", "2", "2016")
        Dim printed As String = PrintErrors(New frmEditError With {.Loan = New classLoan With {.loanNumber = "L-77"}})
        Assert.Contains("Loan/Application Register Online Error Report", printed)
        Assert.Contains("Reporter ID:  0000012345  Loan Number:  L-77", printed)
        Assert.Contains("Name:  First Bank", printed)
    End Sub

    <Fact>
    Public Sub ReportViewer_ShowsTheReportOnceItRuns()
        Dim form As New frmReportViewer With {.rpt = New rptOnlineError}
        form.Show()
        Dim viewer As Control = Find(form, "Viewer1")
        Assert.Contains("Loan Record Online Error Report", viewer.Controls(0).Text)
    End Sub
End Class
