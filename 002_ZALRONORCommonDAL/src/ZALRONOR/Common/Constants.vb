' Defines a shared text constant for the start of error messages in the common namespace.
Imports ZALRONOR.Common.DAL
Namespace Global.ZALRONOR.Common

    Public Module Constants
#Region "Langauge Resource Textprypes"
        Public Const AN_ERROR_OCCURRED_WHILE As String = "An error occurred while"
#End Region

    End Module

End Namespace
