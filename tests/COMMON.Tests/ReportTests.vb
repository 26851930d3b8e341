''' <summary>J10 and J11: the online error report and the report preview.</summary>
Public Class ReportTests
    Inherits Workspace

    ''' <summary>Prints from the example's edit dialog, which lists the record's edit codes.</summary>
    Private Function PrintErrors(form As frmEditError) As String
        ' The print is expected to write "Online Error Report.txt" into the working folder, which
        ' is the workspace folder.
        form.Show()
        Answer(Sub() Click(form, "btnPrint"), {})
        Assert.Contains("M E S S A G E: Online Error Report printed successfully.", Shown)
        Dim printed As String = File.ReadAllText("Online Error Report.txt")
        Assert.Contains("Data Entry System", printed)
        Return printed
    End Function

    <Fact>
    Public Sub OnlineErrorReport_ForTheTransmittal_ListsItsCodesUnderItsRIDAgencyAndYear()
        Dim TS As classTransmittal = NewSubmission("0000012345", "2", "2016").Transmittal
        ' The edit lists are comma-separated. The pattern expects each code on its own line with
        ' its edit type, validity codes before syntax codes.
        TS.validityEdits = "V105,V110"
        TS.syntaxEdits = "S010"
        Dim printed As String = PrintErrors(New ExampleEditError With {.TS = TS})
        ' (?s) lets .* cross line breaks, so only the order of the pieces is checked.
        Assert.Matches("(?s)Transmittal Online Error Report.*Reporter ID:  0000012345.*Agency:  2.*Year:  2016" &
                       ".*V105  Validity edit.*V110  Validity edit.*S010  Syntax edit", printed)
        Assert.DoesNotContain("Loan Number:", printed)
    End Sub

    <Fact>
    Public Sub OnlineErrorReport_ForALoan_ListsItsCodesUnderTheLoanNumberAndTheSubmission()
        NewSubmission("0000012345", "2", "2016")
        ' The loan carries only its number and edits. Reporter ID and "First Bank"
        ' (NewSubmission's default name) must come from the submission that NewSubmission made
        ' current.
        Dim printed As String = PrintErrors(New ExampleEditError With {.Loan = New classLoan With {.loanNumber = "L-77", .localEdits = "L900"}})
        Assert.Matches("(?s)Loan/Application Register Online Error Report.*Reporter ID:  0000012345  Loan Number:  L-77" &
                       ".*Name:  First Bank.*L900  Local edit", printed)
    End Sub

    <Fact>
    Public Sub ReportViewer_ShowsTheReportOnceItRuns()
        ' The report is expected to run when the form is shown. The viewer's first child control
        ' then holds the rendered title.
        Dim form As New frmReportViewer With {.rpt = New rptOnlineError}
        form.Show()
        Dim viewer As Control = Find(form, "Viewer1")
        Assert.Contains("Loan Record Online Error Report", viewer.Controls(0).Text)
    End Sub
End Class
