Namespace Constants
    ''' <summary>
    ''' Error types a screen passes to Configuration.SetAbortAndClose. The values follow the data
    ''' layer's error types for screen errors (19 unhandled, 21 data).
    ''' </summary>
    Public Enum ErrorType
        Exception = 19
    End Enum

    Public Enum AbortAndCloseType
        UnExpectedError = 19
    End Enum

    Public Enum AbortAndCloseErrorType
        ConfigurationOther = 19
    End Enum
End Namespace
