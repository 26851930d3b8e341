''' <summary>
''' Uploads a data file through a web service supplied by a subclass, sending it in fixed-size
''' blocks and reporting progress to a BackgroundWorker. Export calls the abstract steps in a set
''' order: GetInstData, Open, one SendBlock per full block, then Close. If cancellation is requested
''' between blocks, Cancel is called instead of Close. Each block reaches the subclass through the
''' shared protected buffer field. A failed ExportResult is returned at once, while an exception is
''' logged and rethrown.
''' </summary>
Public MustInherit Class classWebServiceExport

    Protected datFilePath As String
    Protected rid As String
    Protected agency As String
    Protected year As String
    Protected name As String
    Protected taxID As String

    ''' <summary>
    ''' Bytes per block; the buffer size and the progress step per block both come from this value.
    ''' </summary>
    Protected blockSize As Integer = 1500000
    Protected buffer() As Byte
    Protected filename As String = ""
    Protected updatePercent As Integer = 0


    Protected MustOverride Function Open() As ExportResult
    Protected MustOverride Function SendBlock() As ExportResult
    Protected MustOverride Function Close() As ExportResult
    Protected MustOverride Function Cancel() As ExportResult
    Protected MustOverride Function GetInstData() As ExportResult

    Public Structure ExportResult
        Public success As Boolean
        Public message As String
        Public code As String
    End Structure

    Public Shared Function Export(ByVal ws As classWebServiceExport, ByVal DatFilePath As String, ByVal bw As System.ComponentModel.BackgroundWorker) As ExportResult
        ws.datFilePath = DatFilePath
        Dim er As ExportResult
        Dim fs As System.IO.FileStream

        'Safeguard
        If My.Application.Info.CompanyName <> "Contoso Agency" Then
            ' Throws before any service call unless the application's company name attribute
            ' equals the fixed value.
            Throw New Exception("Unauthorized use of Web Service.")
        End If

        'Make sure that we have the institution data for the banner.  This is informative and a 'ping'.  It also sets the update
        'percent to a nice starting point.
        Dim bannerPercent As Double = 0
        Try
            er = ws.GetInstData()
            If Not er.success Then
                Return er
            End If
            ' Progress reaches 10 after GetInstData and 20 after Open. That leaves 70 points for
            ' the blocks before Close sets it to 100.
            bannerPercent += 10
            bw.ReportProgress(bannerPercent)
        Catch ex As Exception
            classSubmission.LogError("classWebServiceExport.GetInstData failed: " + ex.Message)
            Throw
        End Try

        'Open the webservice
        Try
            er = ws.Open()
            If Not er.success Then
                Return er
            End If
            bannerPercent += 10
            bw.ReportProgress(bannerPercent)
        Catch ex As Exception
            classSubmission.LogError("classWebServiceExport.Open failed: " + ex.Message)
            Throw
        End Try

        'Send the file in blocks
        fs = Nothing
        Try
            fs = New System.IO.FileStream(DatFilePath, IO.FileMode.Open, IO.FileAccess.Read)
            ws.buffer = New Byte(ws.blockSize - 1) {}

            'Figure out how much to update the update percent.
            Dim updateIncrement As Double = 70 / (fs.Length / ws.blockSize)

            ' Loops only while a whole block is read, so the short final read ends the loop with
            ' its bytes at the front of buffer. The buffer is then trimmed to the remainder,
            ' 200,000 bytes in the example above, before Close runs.
            While fs.Read(ws.buffer, 0, ws.blockSize) = ws.blockSize
                Try
                    er = ws.SendBlock()
                    If Not er.success Then
                        Return er
                    End If
                    bannerPercent += updateIncrement
                    bw.ReportProgress(bannerPercent)
                Catch ex As Exception
                    classSubmission.LogError("classWebServiceExport.SendBlock failed: " + ex.Message)
                    Throw
                End Try

                'Check to see if the user hit the cancel button.
                If bw.CancellationPending Then
                    er = ws.Cancel()
                    Return er
                End If
            End While

            'For some reason, Read does not read the last file.
            ReDim Preserve ws.buffer(CInt(fs.Length Mod ws.blockSize) - 1)
        Catch ex As Exception

            Throw
        Finally
            ' Runs on every exit, including early returns after SendBlock or Cancel.
            If Not (fs Is Nothing) Then
                fs.Close()
            End If
        End Try

        'Close the webservice
        Try
            er = ws.Close()
            If Not er.success Then
                Return er
            End If
            bannerPercent = 100
            bw.ReportProgress(bannerPercent)
        Catch ex As Exception
            classSubmission.LogError("classWebServiceExport.Close failed: " + ex.Message)
            Throw
        End Try

        ' The result of Close becomes the overall result.
        Return er
    End Function
End Class
