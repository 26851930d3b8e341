Imports GrapeCity.ActiveReports

''' <summary>
''' One text box; callers set tbMessage.Value to the instructions they print.
''' </summary>
Public Class rptInstructions

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
