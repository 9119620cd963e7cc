Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Constants

Namespace Silos.ProductionList_List

#Region " CacheItem "
    ''' <summary>
    ''' Cached result of the production list query. Its six properties serve both as the procedure
    ''' arguments and as the values used to filter the cached rows.
    ''' </summary>
    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
        Property DateFrom As Date?
        Property DateTo As Date?
        Property ClientID As Integer?
        Property IsUnconfirmed As Boolean
        Property JobID As Integer?
        Property ProductionListTypeID As Integer?
        ''' <summary>
        ''' Builds a new list on every read with all six arguments, unset ones included, so the
        ''' procedure always receives the full set.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim paras As New List(Of SqlParameter)
                paras.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
                paras.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
                paras.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                paras.Add(ParameterHelper.CreateParameter("IsUnconfirmed", SqlDbType.Bit, ParameterDirection.Input, IsUnconfirmed))
                paras.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                paras.Add(ParameterHelper.CreateParameter("ProductionListTypeID", SqlDbType.Int, ParameterDirection.Input, ProductionListTypeID))
                Return paras
            End Get
        End Property
        ''' <summary>
        ''' The same six parameters copied into a separate list; ApplyLinq only checks that it
        ''' exists and is non-empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim paras As New List(Of SqlParameter)
                paras.AddRange(SQLParameters)
                Return paras
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal DateFrom As Date?,
                       ByVal DateTo As Date?,
                       ByVal ClientID As Integer?,
                       ByVal IsUnconfirmed As Boolean,
                       ByVal JobID As Integer?,
                       ByVal ProductionListTypeID As Integer?)


            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.ClientID = ClientID
            Me.IsUnconfirmed = IsUnconfirmed
            Me.JobID = JobID
            Me.ProductionListTypeID = ProductionListTypeID
        End Sub

        ''' <summary>
        ''' Returns a new item holding the rows of MasterData that match the four given values.
        ''' DateFrom and DateTo are copied from this item and are not filtered here.
        ''' </summary>
        Public Function ApplyLinq(
                       ByVal ClientID As Integer?,
                       ByVal IsUnconfirmed As Boolean,
                       ByVal JobID As Integer?,
                       ByVal ProductionListTypeID As Integer?) As CacheItem

            ' Cache metadata is copied so the returned item reports the same id, expiry and
            ' procedure as the entry it was cut from.
            Dim ret As New CacheItem(Me.DateFrom, Me.DateTo, Me.ClientID, Me.IsUnconfirmed, Me.JobID, Me.ProductionListTypeID) With {
                .ClientID = ClientID,
                .IsUnconfirmed = IsUnconfirmed,
                .JobID = JobID,
                .ProductionListTypeID = ProductionListTypeID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim q As IEnumerable(Of DataRow)
                Try
                    ' Each unset criterion falls back to 1 = 1, which passes every row.
                    ' IsUnconfirmed filters only when True, so False returns confirmed and
                    ' unconfirmed rows alike. For example, ClientID 12 with IsUnconfirmed False
                    ' and the rest Nothing keeps every row whose CLIENTID is 12.
                    q = From row In MasterData
                        Where
                            If(ret.ClientID IsNot Nothing, row.Field(Of Integer?)(Fields.CLIENTID) = ret.ClientID, 1 = 1) _
                            AndAlso If(ret.IsUnconfirmed, row.Field(Of Boolean)(Fields.ISUNCONFIRMED) = ret.IsUnconfirmed, 1 = 1) _
                            AndAlso If(ret.JobID IsNot Nothing, row.Field(Of Integer?)(Fields.JOBID) = ret.JobID, 1 = 1) _
                            AndAlso If(ret.ProductionListTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.PRODUCTIONLISTTYPEID) = ret.ProductionListTypeID, 1 = 1)
                        Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ProductionList_List", ex)
                End Try

                ' The query is deferred, so the rows are actually read here at q.Count, outside
                ' the Try above.
                If q IsNot Nothing AndAlso q.Count > 0 Then
                    ret.MasterData = q.CopyToDataTable
                Else
                    ' Clone keeps the same columns with no rows, because CopyToDataTable throws on
                    ' an empty sequence.
                    ret.MasterData = MasterData.Clone
                End If
            Else
                ' Copy rather than the same table, so changes made by the caller do not reach the
                ' cached MasterData.
                ret.MasterData = MasterData.Copy
            End If
            Return ret
        End Function

    End Class
#End Region

    ''' <summary>
    ''' Upper-case column names of the query result. ApplyLinq reads CLIENTID, ISUNCONFIRMED, JOBID
    ''' and PRODUCTIONLISTTYPEID through these fields.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public ISPICKTOPRODUCTION As String = "ISPICKTOPRODUCTION"
        Public ISRETURNTOSTOCK As String = "ISRETURNTOSTOCK"
        Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
        Public JOBFULLNAME As String = "JOBFULLNAME"
        Public JOBID As String = "JOBID"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public PRODUCTIONDATE As String = "PRODUCTIONDATE"
        Public PRODUCTIONLISTACTUALITEMCOUNT As String = "PRODUCTIONLISTACTUALITEMCOUNT"
        Public PRODUCTIONLISTID As String = "PRODUCTIONLISTID"
        Public PRODUCTIONLISTNO As String = "PRODUCTIONLISTNO"
        Public PRODUCTIONLISTTYPEID As String = "PRODUCTIONLISTTYPEID"
        Public PRODUCTIONLISTTYPENAME As String = "PRODUCTIONLISTTYPENAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CONFIRMEDBYUSERDISPLAYNAME As String = "CONFIRMEDBYUSERDISPLAYNAME"
    End Module

End Namespace
