Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.VehicleModel
''' <summary>
''' One cached read result, holding the IsActive and ManufacturerID filters it was loaded with.
''' </summary>
Public Class CacheItem
	Inherits ZALRONOR.Common.DAL.Framework.CacheItem
	' properties
	Public Property IsActive As Boolean
	Public Property ManufacturerID As Integer?

	''' <summary>
	''' Builds new parameter objects on every read, so each command gets its own.
	''' </summary>
	Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)

			parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
			parameters.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
			Return parameters
		End Get
	End Property

	''' <summary>
	''' Holds the same two filters as the procedure, so ApplyLinq always filters on both.
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)

			parameters.AddRange(Me.SQLParameters)
			Return parameters
		End Get
	End Property
	' constructors
	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(
	ByVal IsActive As Boolean, _
	ByVal ManufacturerID As Integer? _
	)
		Me.IsActive = IsActive
		Me.ManufacturerID = ManufacturerID
	End Sub

	Public Function ApplyLinq(
	ByVal IsActive As Boolean, _
	ByVal ManufacturerID As Integer? _
	) As CacheItem

		' set what caller has provided with default filter values.  The caller is always looking for specific overrides to the defaults.
		Dim item As New CacheItem(Me.IsActive, Me.ManufacturerID)
		item.IsActive = IsActive
		item.ManufacturerID = ManufacturerID
		' set what the cache provides
		item.CacheItemID = Me.CacheItemID
		item.CacheExpiryMins = Me.CacheExpiryMins
		item.ExpiryDateTime = Me.ExpiryDateTime
		item.ProcName = Me.ProcName
		item.RootName = Me.RootName

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			' If there is a problem in the statement the debugger sends the user to VBAPI code without raising an Exception
			' However the debugger immediately jumps to the real line of code in this dll that raised the Exception
			' Therefore to debug problems in the statement that generate Exceptions try adding .ToList() to see the error in context but
			' remove later otherwise VBAPI performs multiple executions - each occurs when a user uses a property to interrogte the statement
			Dim filtered As IEnumerable(Of DataRow)
			Try
				' An IsActive of False keeps all rows; True keeps only rows whose ISACTIVE is
				' true. A Nothing ManufacturerID keeps all rows, and a row with a null
				' MANUFACTURERID never matches a given id.
				filtered = From row In Me.MasterData
					Where ((Not item.IsActive OrElse (item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso (item.ManufacturerID Is Nothing OrElse (item.ManufacturerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = item.ManufacturerID)))
					Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for VehicleModel", ex)
			End Try

			' The query runs here, outside the Try above. When nothing matches, the result is an
			' empty table with the same columns, because CopyToDataTable throws on an empty
			' sequence.
			If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
				item.MasterData = filtered.CopyToDataTable
			Else
				item.MasterData = Me.MasterData.Clone
			End If
		Else
			item.MasterData = Me.MasterData.Copy
		End If

		Return item

	End Function
End Class
End Namespace
