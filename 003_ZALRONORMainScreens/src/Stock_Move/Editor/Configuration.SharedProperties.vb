Imports ZALRONOR.Common.Constants

Namespace Stock_Move.Editor
Partial Public Class Configuration
#Region " Public Shared Properties "

#End Region ' Public Shared Properties

#Region " Private Shared Properties "

#End Region ' Private Shared Properties
End Class
End Namespace
