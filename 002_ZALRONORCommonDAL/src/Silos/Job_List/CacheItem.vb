' Holds the search criteria for a job list together with cached result rows, and turns those
' criteria into SQL parameters or applies them in memory. SQLParameters maps each criterion to a
' typed input parameter, and LinqParameters returns a copy of that list. ApplyLinq builds a new
' item from this one and replaces twelve of its criteria with the caller's values. It then copies
' the cache settings across and filters this item's MasterData rows into the new item's table. The
' source item and its MasterData are not changed by any of this.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Data.SqlClient

Namespace Silos.Job_List


''' <summary>
''' Carries the criteria as properties; MasterData, CacheItemID, CacheExpiryMins, ExpiryDateTime,
''' ProcName and RootName come from the base CacheItem.
''' </summary>
Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The four date bounds reach the database only through SQLParameters; ApplyLinq copies them to
    ''' the new item unchanged and does not test rows against them.
    ''' </summary>
    Public Property CompletionDateFrom As Date?

    Public Property CompletionDateTo As Date?

    Public Property StartDateFrom As Date?

    Public Property StartDateTo As Date?
    Public Property BuildTypeID As Integer?

    Public Property CabTypeID As Integer?

    ''' <summary>
    ''' ApplyLinq compares this to the row's chassis number after upper-casing both, so "ab12"
    ''' matches "AB12"; a null column value counts as an empty string.
    ''' </summary>
    Public Property ChassisNo As String
    Public Property ClientContactID As Integer?

    Public Property ClientID As Integer?

    Public Property EndClientID As Integer?

    ''' <summary>
    ''' Not nullable, so it cannot mean "no filter" by being Nothing: in ApplyLinq, True keeps only
    ''' rows whose active flag is true, while False applies no restriction and keeps inactive rows
    ''' too.
    ''' </summary>
    Public Property IsActive As Boolean

    Public Property JobByUID As Integer?

    Public Property JobNo As Integer?

    ''' <summary>
    ''' JobStatusID and PORef, like the date bounds, are sent as SQL parameters but are neither
    ''' overridden nor filtered on by ApplyLinq.
    ''' </summary>
    Public Property JobStatusID As Integer?

    Public Property PORef As String
    Public Property ProductionYear As Integer?

    Public Property QuoteID As Integer?

    Public Property QuoteNo As Integer?

    ''' <summary>
    ''' Builds a new list on every read, with eighteen input parameters named after their properties
    ''' and in declaration order; a Nothing criterion is passed to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim pList As New List(Of SqlParameter)
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompletionDateFrom", SqlDbType.Date, ParameterDirection.Input, CompletionDateFrom))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompletionDateTo", SqlDbType.Date, ParameterDirection.Input, CompletionDateTo))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("StartDateFrom", SqlDbType.Date, ParameterDirection.Input, StartDateFrom))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("StartDateTo", SqlDbType.Date, ParameterDirection.Input, StartDateTo))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("BuildTypeID", SqlDbType.Int, ParameterDirection.Input, BuildTypeID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("CabTypeID", SqlDbType.Int, ParameterDirection.Input, CabTypeID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ChassisNo", SqlDbType.VarChar, ParameterDirection.Input, ChassisNo))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientContactID", SqlDbType.Int, ParameterDirection.Input, ClientContactID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("EndClientID", SqlDbType.Int, ParameterDirection.Input, EndClientID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobByUID", SqlDbType.Int, ParameterDirection.Input, JobByUID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobNo", SqlDbType.Int, ParameterDirection.Input, JobNo))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobStatusID", SqlDbType.Int, ParameterDirection.Input, JobStatusID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("PORef", SqlDbType.VarChar, ParameterDirection.Input, PORef))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductionYear", SqlDbType.Int, ParameterDirection.Input, ProductionYear))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", SqlDbType.Int, ParameterDirection.Input, QuoteID))
            pList.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteNo", SqlDbType.Int, ParameterDirection.Input, QuoteNo))

            Return pList

        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list holding the parameters of SQLParameters, so each read rebuilds all
    ''' eighteen.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim pList As New List(Of SqlParameter)
            pList.AddRange(SQLParameters)
            Return pList
        End Get
    End Property

    ''' <summary>
    ''' Leaves every nullable criterion and both strings as Nothing and IsActive False, which under
    ''' ApplyLinq's rules restricts no rows.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigns each argument to the property of the same name; ApplyLinq uses this to copy all
    ''' current criteria before overriding some.
    ''' </summary>
    Public Sub New(completionDateFrom As Date?, completionDateTo As Date?, startDateFrom As Date?, startDateTo As Date?, buildTypeID As Integer?, cabTypeID As Integer?, chassisNo As String, clientContactID As Integer?, clientID As Integer?, endClientID As Integer?, isActive As Boolean, jobByUID As Integer?, jobNo As Integer?, jobStatusID As Integer?, pORef As String, productionYear As Integer?, quoteID As Integer?, quoteNo As Integer?)
        Me.CompletionDateFrom = completionDateFrom
        Me.CompletionDateTo = completionDateTo
        Me.StartDateFrom = startDateFrom
        Me.StartDateTo = startDateTo
        Me.BuildTypeID = buildTypeID
        Me.CabTypeID = cabTypeID
        Me.ChassisNo = chassisNo
        Me.ClientContactID = clientContactID
        Me.ClientID = clientID
        Me.EndClientID = endClientID
        Me.IsActive = isActive
        Me.JobByUID = jobByUID
        Me.JobNo = jobNo
        Me.JobStatusID = jobStatusID
        Me.PORef = pORef
        Me.ProductionYear = productionYear
        Me.QuoteID = quoteID
        Me.QuoteNo = quoteNo
    End Sub


    Public Function ApplyLinq(buildTypeID As Integer?, cabTypeID As Integer?, chassisNo As String, clientContactID As Integer?, clientID As Integer?, endClientID As Integer?, isActive As Boolean, jobByUID As Integer?, jobNo As Integer?, productionYear As Integer?, quoteID As Integer?, quoteNo As Integer?) As CacheItem
        ' Starts from a full copy of this item's criteria so JobStatusID, PORef and the date
        ' bounds survive. The assignments below then replace the other twelve with the arguments,
        ' and a Nothing argument clears that filter rather than keeping this item's value.
        Dim newCacheItem As New CacheItem(CompletionDateFrom, CompletionDateTo, StartDateFrom, StartDateTo, Me.BuildTypeID, Me.CabTypeID, Me.ChassisNo, Me.ClientContactID, Me.ClientID, Me.EndClientID, Me.IsActive, Me.JobByUID, Me.JobNo, Me.JobStatusID, PORef, Me.ProductionYear, Me.QuoteID, Me.QuoteNo)

        newCacheItem.BuildTypeID = buildTypeID
        newCacheItem.CabTypeID = cabTypeID
        newCacheItem.ChassisNo = chassisNo
        newCacheItem.ClientContactID = clientContactID
        newCacheItem.ClientID = clientID
        newCacheItem.EndClientID = endClientID
        newCacheItem.IsActive = isActive
        newCacheItem.JobByUID = jobByUID
        newCacheItem.JobNo = jobNo
        newCacheItem.ProductionYear = productionYear
        newCacheItem.QuoteID = quoteID
        newCacheItem.QuoteNo = quoteNo

        ' The cache identity and expiry settings are copied so the filtered item carries the same
        ' name, procedure and expiry as its source.
        newCacheItem.CacheItemID = Me.CacheItemID
        newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        newCacheItem.ProcName = Me.ProcName
        newCacheItem.RootName = Me.RootName

        ' Filtering runs only when LinqParameters has entries; otherwise the new item gets a full
        ' copy of the rows.
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim query As IEnumerable(Of DataRow)

            Try
                query = MasterData.AsEnumerable().Where(
                    Function(row)
                        ' Each criterion that is Nothing passes every row, and a set criterion
                        ' keeps only rows whose column equals it. Comparing Integer? values yields
                        ' Nothing when the column is null, and the outer If turns a Nothing result
                        ' into False. So with ClientID = 5, a row with a null client column is
                        ' dropped, while a row with client 5 stays only if every other test also
                        ' passes.
                        Return If((
                          (newCacheItem.BuildTypeID Is Nothing OrElse If(newCacheItem.BuildTypeID.HasValue, row.Field(Of Integer?)(Fields.BUILDTYPEID) = newCacheItem.BuildTypeID, False)) AndAlso
                          (newCacheItem.CabTypeID Is Nothing OrElse If(newCacheItem.CabTypeID.HasValue, row.Field(Of Integer?)(Fields.CABTYPEID) = newCacheItem.CabTypeID, False)) AndAlso
                          (newCacheItem.ChassisNo Is Nothing OrElse If(newCacheItem.ChassisNo IsNot Nothing, If(row.Field(Of String)(Fields.CHASSISNO), "").ToUpper = newCacheItem.ChassisNo.ToUpper, False)) AndAlso
                          (newCacheItem.ClientContactID Is Nothing OrElse If(newCacheItem.ClientContactID.HasValue, row.Field(Of Integer?)(Fields.CLIENTCONTACTID) = newCacheItem.ClientContactID, False)) AndAlso
                          (newCacheItem.ClientID Is Nothing OrElse If(newCacheItem.ClientID.HasValue, row.Field(Of Integer?)(Fields.CLIENTID) = newCacheItem.ClientID, False)) AndAlso
                          (newCacheItem.EndClientID Is Nothing OrElse If(newCacheItem.EndClientID.HasValue, row.Field(Of Integer?)(Fields.ENDCLIENTID) = newCacheItem.EndClientID, False)) AndAlso
                          (If(newCacheItem.IsActive, If(newCacheItem.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE), False), True)) AndAlso
                          (newCacheItem.JobByUID Is Nothing OrElse If(newCacheItem.JobByUID.HasValue, row.Field(Of Integer?)(Fields.JOBBYUID) = newCacheItem.JobByUID, False)) AndAlso
                          (newCacheItem.JobNo Is Nothing OrElse If(newCacheItem.JobNo.HasValue, row.Field(Of Integer?)(Fields.JOBNO) = newCacheItem.JobNo, False)) AndAlso
                          (newCacheItem.ProductionYear Is Nothing OrElse If(newCacheItem.ProductionYear.HasValue, row.Field(Of Integer?)(Fields.PRODUCTIONYEAR) = newCacheItem.ProductionYear, False)) AndAlso
                          (newCacheItem.QuoteID Is Nothing OrElse If(newCacheItem.QuoteID.HasValue, row.Field(Of Integer?)(Fields.QUOTEID) = newCacheItem.QuoteID, False)) AndAlso
                          (newCacheItem.QuoteNo Is Nothing OrElse If(newCacheItem.QuoteNo.HasValue, row.Field(Of Integer?)(Fields.QUOTENO) = newCacheItem.QuoteNo, False))
                               ), False)
                    End Function).Select(Function(row) row)

            Catch ex As Exception
                ' Rethrows with the Job_List context, keeping the original error as the inner
                ' exception.
                Throw New Exception("Linq filtering exception for Job_List", ex)
            End Try

            ' CopyToDataTable throws on a sequence with no rows, so an empty result gets Clone
            ' instead: a table with the same columns and no rows. Count runs the Where filter
            ' once, and CopyToDataTable runs it again.
            If Not query Is Nothing AndAlso query.Count > 0 Then
                newCacheItem.MasterData = query.CopyToDataTable
            Else
                newCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            newCacheItem.MasterData = Me.MasterData.Copy
        End If

        Return newCacheItem
    End Function

End Class

End Namespace
