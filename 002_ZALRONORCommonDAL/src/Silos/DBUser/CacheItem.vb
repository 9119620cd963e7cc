Namespace Silos.DBUser
	Public Class CacheItem
		Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region " Properties "

		''' <summary>
		''' Nullable, so an item made with the parameterless constructor carries no ID, and that
		''' null is passed as-is into the DBUserID parameter.
		''' </summary>
		Property DBUserID As Integer?

		''' <summary>
		''' Builds a new list on every read, so a list handed to one command is never the one
		''' returned on the next read.
		''' </summary>
		ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim params As New List(Of SqlClient.SqlParameter)
				params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
				Return params
			End Get
		End Property

		''' <summary>
		''' Copies SQLParameters into another new list, so it holds the same single DBUserID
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

		Public Sub New()
			'Do not remove

		End Sub

		Public Sub New(ByVal DBUserID As Integer?)
			Me.DBUserID = DBUserID
		End Sub

#End Region

	End Class
End Namespace
