' Holds one cached client-list result together with the filters it was fetched for, and turns
' those filters into stored-procedure parameters. The API fills MasterData from the database using
' SQLParameters. ApplyLinq later makes a per-request copy by filtering the cached rows in memory
' on account manager, client type and active flag, reading columns through the names in Fields.
' The search text is sent to the procedure only and is never applied in memory.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports System.Data

Namespace Silos.Client_List

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem


        Public Sub New()
        End Sub

        ''' <summary>
        ''' Records the requested filters, which the API compares against those of cached entries.
        ''' </summary>
        Public Sub New(ByVal DBSearchText As String, ByVal AccountManagerUID As Integer?, ByVal ClientTypeID As Integer?, ByVal IsActive As Boolean)
            Me.DBSearchText = DBSearchText
            Me.AccountManagerUID = AccountManagerUID
            Me.ClientTypeID = ClientTypeID
            Me.IsActive = IsActive
        End Sub


        Public Property DBSearchText As String
        Public Property AccountManagerUID As Integer?
        Public Property ClientTypeID As Integer?
        Public Property IsActive As Boolean


        ''' <summary>
        ''' Builds a fresh list on every read, with one input parameter per filter; Nothing filters
        ''' are passed to ParameterHelper as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, Me.AccountManagerUID))
                parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientTypeID))
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same four parameters as SQLParameters, so its count is always 4 and ApplyLinq
        ''' always takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new item carrying the caller's filters and this entry's id, expiry and
        ''' procedure data, with rows narrowed from this entry's MasterData; this entry is only
        ''' read.
        ''' </summary>
        Public Function ApplyLinq(ByVal AccountManagerUID As Integer?, ByVal ClientTypeID As Integer?, ByVal IsActive As Boolean) As CacheItem
            Dim LResult As CacheItem = New CacheItem(Me.DBSearchText, Me.AccountManagerUID, Me.ClientTypeID, Me.IsActive)
            LResult.AccountManagerUID = AccountManagerUID
            LResult.ClientTypeID = ClientTypeID
            LResult.IsActive = IsActive
            LResult.CacheItemID = Me.CacheItemID
            LResult.CacheExpiryMins = Me.CacheExpiryMins
            LResult.ExpiryDateTime = Me.ExpiryDateTime
            LResult.ProcName = Me.ProcName
            LResult.RootName = Me.RootName
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim FilteredData As IEnumerable(Of DataRow)
                Try
                    ' Each filter is skipped when unset; for example, AccountManagerUID 7,
                    ' ClientTypeID Nothing and IsActive True keep rows whose ACCOUNTMANAGERUID is
                    ' 7 and whose ISACTIVE is true, whatever their client type.
                    FilteredData = (From row In Me.MasterData Where (Not LResult.AccountManagerUID.HasValue OrElse (LResult.AccountManagerUID.HasValue AndAlso row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = LResult.AccountManagerUID)) AndAlso (Not LResult.ClientTypeID.HasValue OrElse (LResult.ClientTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = LResult.ClientTypeID)) AndAlso (Not LResult.IsActive OrElse (LResult.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))).Select (Function(row) row)
                Catch LINQEx As Exception
                    Throw New Exception("Linq filtering exception for Client_List", LINQEx)
                End Try
                ' An empty match gets Clone, which has the same columns and no rows, because
                ' CopyToDataTable cannot build a table from an empty sequence.
                If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
                    LResult.MasterData = FilteredData.CopyToDataTable
                Else
                    LResult.MasterData = Me.MasterData.Clone
                End If
            Else
                LResult.MasterData = Me.MasterData.Copy
            End If

            Return LResult

        End Function

    End Class

End Namespace


Namespace Silos.Client_List
    Public Class CacheExpiry


    End Class
End Namespace
