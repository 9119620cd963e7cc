' Extends the framework CacheItem for this silo. SQLParameters returns a new empty list on each
' read, and LinqParameters returns another new list that copies those entries.
Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.DBUser_IsNotTwoFactorSent
	Public Class CacheItem
		Inherits ZALRONOR.Common.DAL.Framework.CacheItem

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)

				Return parameters
			End Get
		End Property
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)

				parameters.AddRange(Me.SQLParameters)

				Return parameters
			End Get
		End Property
		
	End Class
End Namespace
