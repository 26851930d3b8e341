''' <summary>
''' The calling program's submission: the transmittal lives in the Transmittal table of
''' data/RID-agency-year.sdf, the loans in its Loan table.
''' </summary>
Public Class ExampleSubmission
    Inherits classSubmission

    ''' <summary>Transmittal table columns and the classTransmittal fields they hold.</summary>
    Private Shared ReadOnly Columns As String(,) = {
        {"RespId", "RID"}, {"AgcyCode", "agencyCode"}, {"ActvYear", "year"}, {"TaxId", "taxID"},
        {"RespName", "institutionName"}, {"RespAddr", "streetAddress"}, {"RespCity", "city"},
        {"RespState", "state"}, {"RespZip", "zipCode"}, {"ContactName", "contactName"},
        {"ContactPhone", "contactPhone"}, {"ContactFax", "contactFax"}, {"ContactEmail", "contactEmail"},
        {"ParentName", "parentName"}, {"ParentAddr", "parentStreet"}, {"ParentCity", "parentCity"},
        {"ParentState", "parentState"}, {"ParentZip", "parentZipCode"}, {"Status", "status"},
        {"NumLARs", "numLARs"}, {"ValidityEdits", "validityEdits"}, {"QualityEdits", "qualityEdits"},
        {"SyntaxEdits", "syntaxEdits"}, {"LocalEdits", "localEdits"}}

    ''' <summary>
    ''' Hands back an opened connection, and every caller below closes it in a Finally block. This
    ''' releases the .sdf file even when a query throws.
    ''' </summary>
    Private Shared Function Connect(file As String) As SqlCeConnection
        Dim conn As New SqlCeConnection("Data Source=" & file & "; Max Database Size = 4000;")
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Maps only the first Transmittal row onto a new classTransmittal, by reflection over Columns.
    ''' For example, Load("0000012345-2-2016") opens data/0000012345-2-2016.sdf relative to the
    ''' working directory. If the table is empty, _Transmittal keeps whatever it held before.
    ''' </summary>
    Public Overrides Sub Load(rid_agency_year As String)
        Dim conn As SqlCeConnection = Connect("data/" & rid_agency_year & ".sdf")
        Try
            Dim cmd As SqlCeCommand = conn.CreateCommand()
            cmd.CommandText = "SELECT * FROM Transmittal"
            Dim dr As SqlCeDataReader = cmd.ExecuteReader()
            If dr.Read() Then
                Dim TS As New classTransmittal
                For i As Integer = 0 To Columns.GetUpperBound(0)
                    ' GetField with no binding flags finds only public fields, so every
                    ' second-column name in Columns must be a public field of classTransmittal.
                    ' Otherwise field is Nothing and SetValue fails.
                    Dim field = GetType(classTransmittal).GetField(Columns(i, 1))
                    ' Columns are read by name, so every first-column name in Columns must exist
                    ' in the Transmittal table.
                    Dim value As Object = dr(Columns(i, 0))
                    ' A NULL cell leaves the field at its classTransmittal default instead of
                    ' failing the conversion.
                    If IsDBNull(value) Then Continue For
                    ' Enum fields are stored as integers. A cell holding 3 becomes the member of
                    ' that enum whose value is 3, while other fields go through Convert.ChangeType
                    ' to the field's own type.
                    field.SetValue(TS, If(field.FieldType.IsEnum, [Enum].ToObject(field.FieldType, CInt(value)), Convert.ChangeType(value, field.FieldType)))
                Next
                ' Assigned only after every column has converted, so an exception part way through
                ' leaves the earlier transmittal in place.
                _Transmittal = TS
            End If
            dr.Close()
        Finally
            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the whole table with one row: it deletes every row, then inserts the current
    ''' transmittal. The two statements share no transaction, so an insert that throws leaves the
    ''' table empty. It returns True only when exactly one row went in.
    ''' </summary>
    Protected Overrides Function SaveTransmittalToDB() As Boolean
        Dim TS As classTransmittal = Transmittal
        Dim conn As SqlCeConnection = Connect(Filename)
        Try
            Dim cmd As SqlCeCommand = conn.CreateCommand()
            cmd.CommandText = "DELETE FROM Transmittal"
            cmd.ExecuteNonQuery()
            Dim names As New List(Of String)
            ' A fresh command starts with an empty parameter list. Its values are bound to the ?
            ' placeholders by position, so they are added in the same order as the names.
            cmd = conn.CreateCommand()
            For i As Integer = 0 To Columns.GetUpperBound(0)
                names.Add(Columns(i, 0))
                Dim value As Object = GetType(classTransmittal).GetField(Columns(i, 1)).GetValue(TS)
                ' Enum values go in as their integer, matching how Load reads them back at the
                ' enum branch.
                cmd.Parameters.AddWithValue(Columns(i, 0), If(TypeOf value Is [Enum], CInt(value), value))
            Next
            ' With the 24 rows of Columns this reads INSERT INTO Transmittal (RespId, AgcyCode, …,
            ' LocalEdits) VALUES followed by 24 question marks.
            cmd.CommandText = "INSERT INTO Transmittal (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n) "?")) & ")"
            Return cmd.ExecuteNonQuery() = 1
        Finally
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sets Status on every Loan row to the integer of Incomplete. It returns True even when the
    ''' table has no rows, and an error throws instead of returning False.
    ''' </summary>
    Public Overrides Function SetAllLoansToIncomplete() As Boolean
        Dim conn As SqlCeConnection = Connect(Filename)
        Try
            Dim cmd As SqlCeCommand = conn.CreateCommand()
            cmd.CommandText = "UPDATE Loan SET Status = ?"
            ' The parameter name does not pick the slot; the value fills the single ? by position.
            cmd.Parameters.AddWithValue("status", CInt(classLoan.LoanStatus.Incomplete))
            cmd.ExecuteNonQuery()
            Return True
        Finally
            conn.Close()
        End Try
    End Function

    ' The loan members belong to a calling program's own loan screens; the example has none.
    Public Overrides Function AddLoan(ByRef loan As classLoan) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function UpdateLoan(loanNumber As String, ByRef loan As classLoan) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function DeleteLoan(loanNumber As String, Optional loanType As String = "") As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetLoanNumberList(Optional loanType As String = "") As List(Of String)
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetLoan(loanNumber As String, Optional loanType As String = "") As classLoan
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetIncompleteLoanList(Optional loanType As String = "") As List(Of String)
        Throw New NotSupportedException()
    End Function
    Public Overrides Function LoanEdit(ByRef loan As classLoan) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetEdits() As classLoan
        Throw New NotSupportedException()
    End Function
    Public Overrides Function CheckLoanNumber(loanNumber As String, Optional loanType As String = "", Optional loanRecNum As String = "") As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetLastLoanEntered(Optional loanType As String = "") As classLoan
        Throw New NotSupportedException()
    End Function
End Class
