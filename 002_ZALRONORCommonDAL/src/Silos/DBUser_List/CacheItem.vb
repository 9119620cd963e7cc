' Holds the filter arguments for a user-list query, their matching SQL parameters, and the rows of
' a cached result table. ApplyLinq derives a new item from this one: it keeps the search text and
' cache metadata, takes the five filter values from its arguments, and filters this item's
' MasterData in memory rather than querying the database again.
Imports ZALRONOR.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Data
Imports ZALRONOR.Common.Helpers
Imports FW = ZALRONOR.Common.DAL.Framework
Imports DP = ZALRONOR.Common.DAL.Constants.Enums
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.DBUser_List

	Public Class CacheItem
		Inherits FW.CacheItem

		Public Property DBSearchText As String
		Public Property IsActive As Boolean
		Public Property IsNotSystem As Boolean
		Public Property UserRoleID As Int32?
		Public Property IsWindowsUser As Boolean
		Public Property IsValid As Boolean

		''' <summary>
		''' Builds a fresh list on every read, with six input parameters, one per filter property,
		''' in declaration order.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				SQLParameters = New List(Of SqlParameter)()
				SQLParameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
				SQLParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
				SQLParameters.Add(ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSystem))
				SQLParameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID))
				SQLParameters.Add(ParameterHelper.CreateParameter("IsWindowsUser", SqlDbType.Bit, ParameterDirection.Input, Me.IsWindowsUser))
				SQLParameters.Add(ParameterHelper.CreateParameter("IsValid", SqlDbType.Bit, ParameterDirection.Input, Me.IsValid))
			End Get
		End Property

		''' <summary>
		''' Returns a new list holding the same parameter objects as a fresh SQLParameters read;
		''' ApplyLinq only checks whether it is empty.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				LinqParameters = New List(Of SqlParameter)()
				LinqParameters.AddRange(SQLParameters)
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(ByVal DBSearchText As String, ByVal IsActive As Boolean, ByVal IsNotSystem As Boolean, ByVal UserRoleID As Int32?, ByVal IsWindowsUser As Boolean, ByVal IsValid As Boolean)
			Me.DBSearchText = DBSearchText
			Me.IsActive = IsActive
			Me.IsNotSystem = IsNotSystem
			Me.UserRoleID = UserRoleID
			Me.IsWindowsUser = IsWindowsUser
			Me.IsValid = IsValid
		End Sub

		''' <summary>
		''' Each Boolean filter applies only when its argument is True, so False passes every row
		''' rather than requiring False; UserRoleID applies only when it has a value. Example:
		''' IsActive True, the other flags False and UserRoleID Nothing keeps only rows whose
		''' ISACTIVE is True.
		''' </summary>
		Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal IsNotSystem As Boolean, ByVal UserRoleID As Int32?, ByVal IsWindowsUser As Boolean, ByVal IsValid As Boolean) As CacheItem
			' The search text comes from this item because in-memory filtering cannot change it;
			' the flags set here are overwritten by the arguments just below.
			Dim afterLinqCacheItem As New CacheItem(Me.DBSearchText, Me.IsActive, Me.IsNotSystem, Me.UserRoleID, Me.IsWindowsUser, Me.IsValid)
			afterLinqCacheItem.IsActive = IsActive
			afterLinqCacheItem.IsNotSystem = IsNotSystem
			afterLinqCacheItem.UserRoleID = UserRoleID
			afterLinqCacheItem.IsWindowsUser = IsWindowsUser
			afterLinqCacheItem.IsValid = IsValid
			' Cache identity, expiry and procedure name are copied so the derived item reports the
			' same origin as the item it came from.
			afterLinqCacheItem.CacheItemID = Me.CacheItemID
			afterLinqCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			afterLinqCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			afterLinqCacheItem.ProcName = Me.ProcName
			afterLinqCacheItem.RootName = Me.RootName
			If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
				Dim resultRows As IEnumerable(Of DataRow)
				Try
					' When a role is requested, a row with a null USERROLEID compares as Nothing,
					' which Where treats as no match, so that row is dropped.
					resultRows = (From row In Me.MasterData
									Where (Not (afterLinqCacheItem.IsActive = True) OrElse (afterLinqCacheItem.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
											(Not (afterLinqCacheItem.IsNotSystem = True) OrElse (afterLinqCacheItem.IsNotSystem = True AndAlso row.Field(Of Boolean)(Fields.ISNOTSYSTEM))) AndAlso
											(Not afterLinqCacheItem.UserRoleID.HasValue OrElse (afterLinqCacheItem.UserRoleID.HasValue AndAlso row.Field(Of Int32?)(Fields.USERROLEID) = afterLinqCacheItem.UserRoleID)) AndAlso
											(Not (afterLinqCacheItem.IsWindowsUser = True) OrElse (afterLinqCacheItem.IsWindowsUser = True AndAlso row.Field(Of Boolean)(Fields.ISWINDOWSUSER))) AndAlso
											(Not (afterLinqCacheItem.IsValid = True) OrElse (afterLinqCacheItem.IsValid = True AndAlso row.Field(Of Boolean)(Fields.ISVALID)))
									Select row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for DBUser_List", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
				' instead, which keeps the columns but no rows.
				If Not resultRows Is Nothing AndAlso resultRows.Count > 0 Then
					afterLinqCacheItem.MasterData = resultRows.CopyToDataTable()
				Else
					afterLinqCacheItem.MasterData = Me.MasterData.Clone()
				End If
			Else
				' Copy takes the schema and all rows, so the new item does not share a table with
				' this one.
				afterLinqCacheItem.MasterData = Me.MasterData.Copy()
			End If
			Return afterLinqCacheItem
		End Function

	End Class

End Namespace
