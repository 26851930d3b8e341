''' <summary>
''' Holds one loan record as text fields, with a status and the text of its validity, quality,
''' syntax and local edits. Clone makes a memberwise copy, which acts as a full copy because every
''' field is a string or the status enum. The = and &lt;&gt; operators compare only loanNumber, so
''' two loans with the same number but different types or amounts are equal, and a Nothing operand
''' throws.
''' </summary>
Public Class classLoan
    Implements ICloneable
    Public Enum LoanStatus
        Add
        Errors
        Complete
        Incomplete
        Exported
    End Enum

    Public RecordID As String

    Public status As LoanStatus
    Public loanType As String
    Public loanNumber As String
    Public loanAmount As String
    Public actionTakenType As String
    Public actionTakenDate As String
    Public msa As String
    Public state As String
    Public county As String
    Public tract As String

    Public validityEdits As String = ""
    Public qualityEdits As String = ""
    Public syntaxEdits As String = ""
    Public localEdits As String = ""

    Function Clone() As classLoan
        Clone = DirectCast(Me.MemberwiseClone, classLoan)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ' override == and != operators so that classLoan return True when instance values are the same
    ' rather than True when refering to the same object

    Public Shared Operator =(ByVal lhs As classLoan, ByVal rhs As classLoan) As Boolean
        Return (lhs.loanNumber = rhs.loanNumber)
    End Operator

    Public Shared Operator <>(ByVal lhs As classLoan, ByVal rhs As classLoan) As Boolean
        Return Not (lhs = rhs)
    End Operator

End Class
