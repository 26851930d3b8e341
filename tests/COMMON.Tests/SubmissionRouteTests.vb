''' <summary>J8 and J9: e-mail (encryption) and web-service submission, behind their company checks.</summary>
Public Class SubmissionRouteTests
    Inherits Workspace

    Private Shared Function Worker() As ComponentModel.BackgroundWorker
        ' Every call builds a new worker with progress and cancellation switched on. It is passed
        ' in but never started with RunWorkerAsync here.
        Return New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
    End Function

    <Fact>
    Public Sub Encrypt_RefusesThisCallingProgram_LogsIt_AndWritesNothing()
        File.WriteAllText("lar.txt", "loan data")
        ' Encrypt is expected to return False, create no output file, and append its reason to
        ' encrerror.log in the working folder.
        Assert.False(classEncryptor.Encrypt("lar.txt", "lar.enc", Worker()))
        Assert.False(File.Exists("lar.enc"))
        Assert.Contains("Unauthorized use of Encryption Utility.", File.ReadAllText("encrerror.log"))
    End Sub

    ''' <summary>A calling program's web service, recording the steps that Export calls.</summary>
    Private Class RecordingExport
        Inherits classWebServiceExport
        ''' <summary>
        ''' Steps stays empty if Export refuses before calling any overridable step.
        ''' </summary>
        Public ReadOnly Steps As New List(Of String)

        Private Function Record(name As String) As ExportResult
            Steps.Add(name)
            ' Every step reports success, so nothing but the refusal can stop Export.
            Return New ExportResult With {.success = True}
        End Function
        Protected Overrides Function Open() As ExportResult
            Return Record("Open")
        End Function
        Protected Overrides Function SendBlock() As ExportResult
            Return Record("SendBlock")
        End Function
        Protected Overrides Function Close() As ExportResult
            Return Record("Close")
        End Function
        Protected Overrides Function Cancel() As ExportResult
            Return Record("Cancel")
        End Function
        Protected Overrides Function GetInstData() As ExportResult
            Return Record("GetInstData")
        End Function
    End Class

    <Fact>
    Public Sub Export_ThrowsForThisCallingProgram_BeforeAnyStep()
        File.WriteAllText("lar.dat", "loan data")
        Dim ws As New RecordingExport
        ' Export is shared and takes the instance to drive. The refusal is expected as a plain
        ' Exception carrying this message.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() classWebServiceExport.Export(ws, "lar.dat", Worker()))
        Assert.Equal("Unauthorized use of Web Service.", ex.Message)
        Assert.Empty(ws.Steps)
    End Sub

    <Fact>
    Public Sub EncryptInProc_RunsTheRefusedEncryptionOfAFileWithoutExtension_AndShowsTheFailure()
        NewSubmission("0000012345", "2", "2016")
        File.WriteAllText("lar", "loan data")
        ' The input has no extension, and the expected output is "lar.enc", so ".enc" is added to
        ' the full name.
        Dim form As New frmEncryptInProc With {.SetsFilePath = Path.Combine(Folder, "lar"), .DES = "HMDA"}
        ' Listing frmEncryptionComplete means a completion dialog would be closed and recorded in
        ' Shown. The exact check below would then fail, so only the error box may appear.
        Answer(Sub() form.ShowDialog(), {}, "frmEncryptionComplete")
        Assert.Equal({"E R R O R: The encryption failed; see encrerror.log."}, Shown)
        Assert.Contains("Unauthorized use of Encryption Utility.", File.ReadAllText("encrerror.log"))
        Assert.False(File.Exists("lar.enc"))
    End Sub

    ''' <summary>Shows a completion dialog, then prints and saves its text.</summary>
    Private Function PrintAndSave(form As Form) As String
        Dim text As String = Nothing
        WhileShown(form, Nothing,
            Sub()
                ' The text is read before printing, so the saved file can be compared with exactly
                ' what the dialog showed.
                text = Find(form, "msgArea").Text
                Click(form, "btnPrint")
                ' Saving raises a message box naming the output file. Single() then requires
                ' exactly one output*.txt in the folder.
                Answer(Sub() Click(form, "btnSave"), {})
                Click(form, "btnOK")
            End Sub)
        Assert.Contains(Shown, Function(m) m.StartsWith("M E S S A G E: Output saved to file: "))
        Assert.Equal(text, File.ReadAllText(Directory.GetFiles(".", "output*.txt").Single()))
        Return text
    End Function

    <Fact>
    Public Sub EncryptionComplete_BuildsTheInstructionsFromTheTransmittal_AndPrintsAndSavesThem()
        NewSubmission("0000012345", "2", "2016")
        ' The path is long enough to be wrapped. Substring(0, 24) is "/home/user/submissions/0",
        ' and the rest, "000012345_2_2016.enc", is expected on the next line after a tab.
        Dim newFile As String = "/home/user/submissions/0000012345_2_2016.enc"
        Dim text As String = PrintAndSave(New frmEncryptionComplete With {.setsNewFileName = newFile, .DES = "HMDA"})
        Assert.Contains(vbTab & "Respondent ID" & vbTab & "0000012345", text)
        ' Agency code "2" is expected to be shown as "2 - FRS" in the text.
        Assert.Contains(vbTab & "Agency Code" & vbTab & "2 - FRS", text)
        Assert.Contains(vbTab & "Respondent Name" & vbTab & "First Bank", text)
        Assert.Contains(vbTab & "2016 HMDA, 0000012345, 2 - FRS.", text)
        Assert.Contains(newFile.Substring(0, 24) & Environment.NewLine & vbTab & newFile.Substring(24) & ".", text)
        ' Printing is expected to write "Export Instructions.txt" beginning with the instruction
        ' heading.
        Assert.StartsWith("Complete the following steps", File.ReadAllText("Export Instructions.txt"))
    End Sub

    <Fact>
    Public Sub WebServiceComplete_ShowsTheTransmissionDetailsAndTheAnswer_AndPrintsOnePage()
        NewSubmission("0000012345", "2", "2016")
        ' sResult is expected to appear verbatim under "Server Response:".
        Dim text As String = PrintAndSave(New frmWebServiceComplete With {.sResult = "Receipt 42 accepted", .DES = "HMDA"})
        Assert.Contains("Your submission for activity year 2016 has been successfully transmitted", text)
        Assert.Contains("Resp. ID" & vbTab & vbTab & "0000012345", text)
        Assert.Contains("Agency Code" & vbTab & "2 - FRS", text)
        Assert.Contains("Server Response:" & Environment.NewLine & "Receipt 42 accepted", text)
        Dim printed As String = File.ReadAllText("Transmission Success.txt")
        Assert.StartsWith("Your submission for activity year 2016", printed)
        ' No form feed in the printed file means the text fitted on one page.
        Assert.DoesNotContain(vbFormFeed, printed)
    End Sub
End Class
