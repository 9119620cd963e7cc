Namespace Silos.DBUser_ByUserName
Public Class CacheItem
	Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region " Properties "

	''' <summary>
	''' Key that API.Get compares cached items against, and the value sent as the VarChar
	''' CompositeUserName parameter.
	''' </summary>
	Property CompositeUserName As String

	''' <summary>
	''' Each read returns a new list with a freshly created parameter, so API.Get can attach one
	''' list to its command while keeping a separate list on the item.
	''' </summary>
	ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim params As New List(Of SqlClient.SqlParameter)
			params.Add(Helpers.ParameterHelper.CreateParameter("CompositeUserName", SqlDbType.VarChar, ParameterDirection.Input, CompositeUserName))
			Return params
		End Get
	End Property

	''' <summary>
	''' Copies SQLParameters into another new list, so it holds the same single CompositeUserName
	''' parameter.
	''' </summary>
	ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim params As New List(Of SqlClient.SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

#End Region

#Region " Constructors "

	Sub New()
		'Do not remove

	End Sub

	Sub New(ByVal CompositeUserName As String)
		Me.CompositeUserName = CompositeUserName
	End Sub

#End Region

End Class
End Namespace
