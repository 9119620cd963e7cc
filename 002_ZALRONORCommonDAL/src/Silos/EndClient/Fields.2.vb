Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports Microsoft.SqlServer

Namespace Silos.EndClient

Public Module Fields
	
	''' <summary>
	''' Column names read from end-client rows. ApplyLinq reads ISACTIVE as a Boolean.
	''' </summary>
	Public ENDCLIENTID As String = "ENDCLIENTID"
    Public ENDCLIENTNAME As String = "ENDCLIENTNAME"
    Public ISACTIVE As String = "ISACTIVE"



End Module
End Namespace
