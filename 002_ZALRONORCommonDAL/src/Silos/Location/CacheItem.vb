Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Namespace Silos.Location
Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		''' <remarks>
		''' <para>If LocationID is specified, an exact match is required. If omitted, the default Location is returned.</para>
		''' </remarks>
		Public Property LocationID As System.Nullable(Of Integer)


		''' <summary>
		''' Returns the SQL parameters used to populate the silo.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
				Return parameters
			End Get
		End Property

		''' <summary>
		''' Returns the parameters used to filter the local cache in place of the actual stored procedure parameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				' There is only one parameter here, so this copies SQLParameters unchanged.
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property


		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal LocationID As System.Nullable(Of Integer))

			' Sets as class properties. Used in cache matching.
			Me.LocationID = LocationID

		End Sub

	End Class
End Namespace
