' Holds the optional filters for the JobProduct cache and turns them into stored procedure
' parameters. SQLParameters builds six input parameters from the properties, and LinqParameters
' returns them in a separate list. ApplyLinq copies this item, replaces four of the filter values
' with its arguments and keeps the cache metadata. It then narrows MasterData in memory with a
' LINQ query over the inherited table, so one loaded result set can answer narrower requests
' without another database call.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports System.Linq.Enumerable

Namespace Silos.JobProduct
#Region "     Cache Item     "

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "     Public Properties     "
        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property DBSearchText As String

        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property ClientID As Nullable(Of Integer)

        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property FilterProductTypeID As Nullable(Of Integer)

        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property IsNotConsumable As Boolean

        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property JobID As Nullable(Of Integer)

        ''' <summary>
        ''' Optional Parameter
        ''' </summary>
        Public Property JobProductID As Nullable(Of Integer)

        ''' <summary>
        ''' Builds a new list on every access, in a fixed order, one parameter per property. The
        ''' Nullable properties are passed as they stand, so how an absent value is sent is left to
        ''' ParameterHelper.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim myList As New List(Of SqlParameter)
                myList.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                myList.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                myList.Add(ParameterHelper.CreateParameter("FilterProductTypeID", SqlDbType.Int, ParameterDirection.Input, FilterProductTypeID))
                myList.Add(ParameterHelper.CreateParameter("IsNotConsumable", SqlDbType.Bit, ParameterDirection.Input, IsNotConsumable))
                myList.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                myList.Add(ParameterHelper.CreateParameter("JobProductID", SqlDbType.Int, ParameterDirection.Input, JobProductID))
                Return myList
            End Get
        End Property

        ''' <summary>
        ''' Returns a second list holding the same parameter objects as a fresh SQLParameters call.
        ''' With six entries it is never empty, which is what ApplyLinq tests before it filters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim allParams As New List(Of SqlParameter)
                allParams.AddRange(SQLParameters)
                Return allParams
            End Get
        End Property

#End Region

        Public Sub New()
        End Sub

#Region "     New     "

        Public Sub New(
            DBSearchText As String,
            ClientID As Nullable(Of Integer),
            FilterProductTypeID As Nullable(Of Integer),
            IsNotConsumable As Boolean,
            JobID As Nullable(Of Integer),
            JobProductID As Nullable(Of Integer))
            'Optional Fields
            Me.DBSearchText = DBSearchText
            Me.ClientID = ClientID
            Me.FilterProductTypeID = FilterProductTypeID
            Me.IsNotConsumable = IsNotConsumable
            Me.JobID = JobID
            Me.JobProductID = JobProductID
        End Sub

#End Region

        ''' <summary>
        ''' Returns a new item and leaves this one unchanged. DBSearchText and FilterProductTypeID
        ''' keep this item's values and take no part in the row filter, while the four arguments
        ''' replace the stored filters and drive it.
        ''' </summary>
        Public Function ApplyLinq(ClientID As Nullable(Of Integer),
                                  IsNotConsumable As Boolean,
                                  JobID As Nullable(Of Integer),
                                  JobProductID As Nullable(Of Integer)) As CacheItem

            Dim returnObject As New CacheItem(Me.DBSearchText, Me.ClientID, Me.FilterProductTypeID, Me.IsNotConsumable, Me.JobID, Me.JobProductID)
            'linq Fields
            returnObject.ClientID = ClientID
            returnObject.IsNotConsumable = IsNotConsumable
            returnObject.JobID = JobID
            returnObject.JobProductID = JobProductID

            'boiler plate
            returnObject.CacheItemID = Me.CacheItemID
            ' Carries over the ID, expiry and procedure metadata so the derived item shares the
            ' source's identity and expiry time.
            returnObject.CacheExpiryMins = Me.CacheExpiryMins
            returnObject.ExpiryDateTime = Me.ExpiryDateTime
            returnObject.ProcName = Me.ProcName
            returnObject.RootName = Me.RootName

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' A filter is skipped when its argument is absent: a null ID or a False
                    ' IsNotConsumable lets every row through. A given ID keeps only rows whose
                    ' column equals it, and rows where that column is null do not match.
                    ' IsNotConsumable True keeps rows whose flag is True and treats null as False.
                    ' Example: ClientID 5, JobID Nothing and IsNotConsumable False keep every row
                    ' with CLIENTID 5, whatever its job.
                    filteredRows = From row In Me.MasterData
                                   Where (Not returnObject.ClientID.HasValue OrElse (returnObject.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = returnObject.ClientID)) _
                                   AndAlso (Not returnObject.IsNotConsumable OrElse (returnObject.IsNotConsumable AndAlso row.Field(Of Boolean?)(Fields.ISNOTCONSUMABLE).GetValueOrDefault())) _
                                   AndAlso (Not returnObject.JobID.HasValue OrElse (returnObject.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = returnObject.JobID)) _
                                   AndAlso (Not returnObject.JobProductID.HasValue OrElse (returnObject.JobProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBPRODUCTID) = returnObject.JobProductID))
                                   Select row
                Catch ex As Exception
                    ' Wraps errors raised while the query is built; the query itself runs later,
                    ' when Count and CopyToDataTable enumerate it.
                    Throw New Exception("Linq filtering exception for JobProduct", ex)
                End Try

                ' The rows are enumerated here for Count and again for the copy. With no match,
                ' Clone gives an empty table with the master's columns, because CopyToDataTable
                ' throws on an empty sequence.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    returnObject.MasterData = filteredRows.CopyToDataTable
                Else
                    returnObject.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the returned item does not share a
                ' table with this one.
                returnObject.MasterData = Me.MasterData.Copy
            End If

            Return returnObject

        End Function

    End Class

#End Region

End Namespace
