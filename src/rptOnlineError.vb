' Constructing rptOnlineError runs InitializeComponent to set up its components.
Imports GrapeCity.ActiveReports

Public Class rptOnlineError

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
