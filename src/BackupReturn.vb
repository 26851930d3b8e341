''' <summary>
''' Backup Return constants
''' </summary>
''' <remarks></remarks>
Public Enum BackupReturn
    ''' <summary>
    ''' Zero is the enum default, so an unset result reads as Success.
    ''' </summary>
    Success = 0
    BadPath = 1
    SomeError = 2
End Enum
