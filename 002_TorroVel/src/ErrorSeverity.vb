''' <summary>
''' Orders four severities from Informational at 0 to Critical at 3; zero is the default value.
''' </summary>
Public Enum ErrorSeverity
    Informational = 0
    Warning = 1
    RecordError = 2
    Critical = 3
End Enum
