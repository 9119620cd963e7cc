Namespace Helpers
    Public NotInheritable Class MessageHelper
        ''' <summary>
        ''' The same value as CriticalErrorTypes.UNHANDLED_EXCEPTION, under a constant name.
        ''' </summary>
        Public Const ERROR_MAIN_UNHANDLED_EXCEPTION As Enums.CriticalErrorTypes = Enums.CriticalErrorTypes.UNHANDLED_EXCEPTION
    End Class
End Namespace
