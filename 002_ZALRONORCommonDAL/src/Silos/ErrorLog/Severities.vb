Namespace Silos.ErrorLog
    ''' <summary>
    ''' Error log types by severity, for failures that are logged and then handled: a warning is
    ''' written as a handled exception.
    ''' </summary>
    Public Enum Severities
        Warning = Constants.Enums.ErrorType.WindowsHandledException
    End Enum
End Namespace
