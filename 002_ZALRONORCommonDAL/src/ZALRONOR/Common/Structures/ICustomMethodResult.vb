' Read-only outcome contract: Success, ErrorMessage, UserErrorMessage and HasUserErrorMessage, all
' supplied by each implementer.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common.Structures
    Public Interface ICustomMethodResult
        ReadOnly Property ErrorMessage As String
        ReadOnly Property UserErrorMessage As String
        ReadOnly Property Success As Boolean
        ReadOnly Property HasUserErrorMessage As Boolean
    End Interface
End Namespace
