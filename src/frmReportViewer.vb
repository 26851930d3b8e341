' Callers set rpt before showing the form. On load its document is bound to Viewer1, the printer
' name is cleared and the report runs.
Imports GrapeCity.ActiveReports


Public Class frmReportViewer


    Private Sub frmReportViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Viewer1.Document = Me.rpt.Document
        Me.rpt.Document.Printer.PrinterName = ""
        Me.rpt.Run(True)
    End Sub

    Public rpt As SectionReport
End Class
