Option Explicit On
Option Strict On

Namespace Silos.DBUserRole
''' <summary>
''' Cache management object for DBUserRole
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

	''' <summary>
	''' Defines if the Role has SQLRole as False
	''' </summary>
	''' <value>Return is optional</value>
	''' <returns>Parameter type is BIT</returns>
	Public Property IsNotSQLRole As Boolean

	''' <summary>
	''' Defines if the Role has System as False
	''' </summary>
	''' <value>Return is optional</value>
	''' <returns>Parameter type is BIT</returns>
	Public Property IsNotSystem As Boolean

	''' <summary>
	''' Defines if the Role is user defined
	''' </summary>
	''' <value>Return is optional</value>
	''' <returns>Parameter type is BIT</returns>
	Public Property IsUserDefined As Boolean

    ''' <summary>
    ''' Gets the SQL parameter to be used with a query for this object
    ''' </summary>
    ''' <returns>Return is a list of SQL parameters</returns>
    Public ReadOnly Property SQLParameters As List(Of SQLClient.SqlParameter)
        Get
            ' There are always three BIT input parameters, in this order. A False flag is still
            ' sent as 0, not left out.
            Dim params As New List(Of SQLClient.SqlParameter)
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotSQLRole", SqlDbType.Bit, ParameterDirection.Input, IsNotSQLRole))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsUserDefined", SqlDbType.Bit, ParameterDirection.Input, IsUserDefined))
            Return params
        End Get
    End Property

	''' <summary>
	''' Assembles a parameters list to be used with Extensions.ApplyLinq method 
	''' </summary>
	''' <returns>Return is a list of SQL parameters</returns>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			' A new list is built on each call, so a caller that changes it does not alter
			' SQLParameters.
			Dim params As New List(Of SQLClient.SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

	''' <summary>
	''' Creates an instance of this class
	''' </summary>
	''' <remarks>Calls the parent classes (DAL.Framework.CacheItem) New method</remarks>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Creates an instance of this class
	''' </summary>
	''' <remarks>Assigns the arguments to the class properties</remarks>
	Public Sub New(IsNotSQLRole As [Boolean], IsNotSystem As [Boolean], IsUserDefined As [Boolean])
		Me.IsNotSQLRole = IsNotSQLRole
		Me.IsNotSystem = IsNotSystem
		Me.IsUserDefined = IsUserDefined
	End Sub

	''' <summary>
	''' Applies LINQ expression(s) to this object
	''' </summary>
	''' <remarks>Creates a clone of this object and retrieves a local copy of the cached DataTable apply/filter the required data</remarks>
	Public Function ApplyLinq(IsNotSQLRole As [Boolean], IsNotSystem As [Boolean], IsUserDefined As [Boolean]) As CacheItem

		' The flags copied from Me are overwritten straight away by the arguments. The cache ID,
		' expiry time, proc name and root name carry over from the source item.
		Dim item As New CacheItem(Me.IsNotSQLRole, Me.IsNotSystem, Me.IsUserDefined)
        item.IsNotSQLRole = IsNotSQLRole
		item.IsNotSystem = IsNotSystem
		item.IsUserDefined = IsUserDefined
		item.CacheItemID = Me.CacheItemID
		item.CacheExpiryMins = Me.CacheExpiryMins
		item.ExpiryDateTime = Me.ExpiryDateTime
		item.ProcName = Me.ProcName
		item.RootName = Me.RootName

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim qResults As IEnumerable(Of DataRow)
			Try
				' Each flag filters only when it is True; False places no restriction on that
				' column. For example, IsNotSQLRole = True with the other two False keeps only
				' rows whose ISNOTSQLROLE is True.
				qResults = From row In Me.MasterData Where (Not IsNotSQLRole OrElse (IsNotSQLRole AndAlso row.Field(Of [Boolean])(Fields.ISNOTSQLROLE))) AndAlso (Not IsNotSystem OrElse (IsNotSystem AndAlso row.Field(Of [Boolean])(Fields.ISNOTSYSTEM))) AndAlso (Not IsUserDefined OrElse (IsUserDefined AndAlso row.Field(Of [Boolean])(Fields.ISUSERDEFINED)))
								Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for DBUserRole", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives the
			' same schema with no rows.
			If qResults IsNot Nothing AndAlso qResults.Count > 0 Then
				item.MasterData = qResults.CopyToDataTable()
			Else
				item.MasterData = Me.MasterData.Clone()
			End If
		Else
			' Copy brings both schema and rows, so the new item never shares the cached DataTable.
			item.MasterData = Me.MasterData.Copy()
		End If

		Return item

	End Function

End Class
End Namespace
