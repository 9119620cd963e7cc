' Holds one cached cost type result: it inherits row storage and load settings from the framework
' item and adds no filters. Both of its parameter lists are therefore always empty, so the stored
' procedure is called without arguments.
Imports System.Data.SqlClient

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers

Namespace Silos.CostType
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Public Properties "
#End Region

#Region " Read-only "
	Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)()

			Return params
		End Get
	End Property

	Public Shadows ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)()

			params.AddRange(SQLParameters)

			Return params
		End Get
	End Property
#End Region

#Region " Public Constructors "
	Public Sub New()
		MyBase.New()
	End Sub

#End Region

End Class
End Namespace
