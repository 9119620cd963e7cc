Namespace Enums
    ''' <summary>
    ''' Why a screen was aborted.
    ''' </summary>
    Public Enum CriticalErrorTypes
        UNHANDLED_EXCEPTION = 0
    End Enum
End Namespace
