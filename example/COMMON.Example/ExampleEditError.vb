''' <summary>
''' The calling program's edit dialog: one grid row per code in its record's four edit lists,
''' which the example stores comma-separated.
''' </summary>
Public Class ExampleEditError
    Inherits frmEditError

    Protected Overrides Sub frmEditError_Load(sender As Object, e As EventArgs)
        Dim record As Object = If(TS IsNot Nothing, TS, Loan)
        If record Is Nothing Then Return
        Dim lists As String(,) = {{record.validityEdits, "Validity edit"}, {record.qualityEdits, "Quality edit"},
                                  {record.syntaxEdits, "Syntax edit"}, {record.localEdits, "Local edit"}}
        For i As Integer = 0 To lists.GetUpperBound(0)
            For Each code As String In lists(i, 0).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                dgvErrorMessage.Rows.Add(code, lists(i, 1))
            Next
        Next
    End Sub
End Class
