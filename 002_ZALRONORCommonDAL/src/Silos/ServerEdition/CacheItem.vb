Imports System.Data.SqlClient
Namespace Silos.ServerEdition
''' <summary>
''' ServerEdition cache entry. The procedure takes no parameters, so both lists come back empty.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem
	''' <summary>
	''' Get a List of SQL Parameters
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' Every read builds a new list, so adding to it changes nothing here.
			Dim params As New List(Of SqlParameter)
			Return params
		End Get
	End Property
	''' <summary>
	''' Get a List of Linq Parameters
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)
			params.AddRange(Me.SQLParameters)
			Return params
		End Get
	End Property
End Class
End Namespace
