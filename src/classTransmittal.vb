''' <summary>
''' Cover-sheet data for one institution. Every field is a String, Integer or enum, so the
''' MemberwiseClone copy shares no mutable state with the original.
''' </summary>
Public Class classTransmittal
    Implements ICloneable

    Public status As TSStatus

    Public RID As String
    Public agencyCode As String     'Stores the Agency Code/Universal ID for the current institution.
    Public year As String           'Stores the period this institution's data applies to.
    Public taxID As String
    Public institutionName As String
    Public streetAddress As String
    Public city As String
    Public state As String
    Public zipCode As String
    Public contactName As String
    Public contactPhone As String
    Public contactFax As String
    Public contactEmail As String
    Public parentName As String
    Public parentStreet As String
    Public parentCity As String
    Public parentState As String
    Public parentZipCode As String
    ''' <summary>
    ''' Only these five fields start initialized; the other strings stay Nothing until assigned.
    ''' </summary>
    Public numLARs As Integer = 0
    Public validityEdits As String = ""
    Public qualityEdits As String = ""
    Public syntaxEdits As String = ""
    Public localEdits As String = ""

    Enum TSStatus
        Add = 0
        Errors = 1
        Complete = 2
        Incomplete = 3
        Exported = 4
        'NOTE 1:  Exported institutions have LAR Status 'exported.'
        'NOTE 2:  If an institution is marked complete, then this value takes affect for both the transmittal sheet and all the lars.
        'NOTE 3:  If an transmittal is marked for exporting, that is done in classInstitution.  We do not do it here because there are errors to check for in classInstitution.
    End Enum
    Enum AgencyCD
        OCC = 1     'Office of the Comptroller of the Currency
        FRS = 2     'Federal Reserve System
        FDIC = 3    'Federal Deposit Insurance Corporation
        NCUA = 5    'National Credit Union Administration
        HUD = 7     'Department of Housing and Urban Development
        CFPB = 9    'Consumer Financial Protection Bureau
    End Enum

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Function Clone() As classTransmittal
        Clone = CType(MemberwiseClone(), classTransmittal)
    End Function

    ''' <summary>
    ''' Two transmittals are equal when agencyCode, RID and year match; every other field is
    ''' ignored. An operand that is Nothing throws, so test for that with Is Nothing. Equals is not
    ''' overridden, so collections still compare by reference.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal lhs As classTransmittal, ByVal rhs As classTransmittal) As Boolean
        If (lhs.agencyCode <> rhs.agencyCode) Then Return False
        If (lhs.RID <> rhs.RID) Then Return False
        If (lhs.year <> rhs.year) Then Return False
        'Super silly to have to do things this way as lhs is the same object as classInstitution.transmittal.
        Return True
    End Operator
    Public Overloads Shared Operator <>(ByVal lhs As classTransmittal, ByVal rhs As classTransmittal) As Boolean
        Return Not (lhs = rhs)
    End Operator

End Class
