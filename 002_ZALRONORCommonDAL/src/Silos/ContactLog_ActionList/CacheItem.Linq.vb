' Gives the ContactLog_ActionList cache item an in-memory filter over its cached rows. ApplyLinq
' builds a new CacheItem from this one's filter values and cache settings, replacing four of the
' values with its arguments. When the inherited SQL parameter list has entries, it keeps only the
' MasterData rows that match the supplied values; otherwise it copies every row. The Fields module
' supplies the column names the filter reads.
Namespace Silos.ContactLog_ActionList

Partial Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Leaves every filter property at its default, so values must be assigned afterwards.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the five filter values; ApplyLinq uses this to seed its result from the current item.
    ''' </summary>
    Public Sub New(
            ActionByUID As Integer?,
            ActionFilterID As Integer?,
            ClientID As Integer?,
            Subject As String,
            SupplierID As Integer?
            )
        Me.ActionByUID = ActionByUID
        Me.ActionFilterID = ActionFilterID
        Me.ClientID = ClientID
        Me.Subject = Subject
        Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Example: ActionByUID 5, ClientID Nothing, Subject "abc" and SupplierID Nothing keep only
    ''' rows with ACTIONBYUID 5 whose SUBJECT upper-cases to "ABC".
    ''' </summary>
    Public Overloads Function ApplyLinq(
        ActionByUID As Integer?,
        ClientID As Integer?,
        Subject As String,
        SupplierID As Integer?
        ) As CacheItem

        Dim result As New CacheItem(
            Me.ActionByUID,
            Me.ActionFilterID,
            Me.ClientID,
            Me.Subject,
            Me.SupplierID
            )

        ' ActionFilterID is not an argument, so the result keeps this item's value, and the filter
        ' below never tests it.
        result.ActionByUID = ActionByUID
        result.ClientID = ClientID
        result.Subject = Subject
        result.SupplierID = SupplierID
        ' Carries the cache identity, expiry and source names over, so the filtered result
        ' describes the same cached entry.
        result.CacheItemID = Me.CacheItemID
        result.CacheExpiryMins = Me.CacheExpiryMins
        result.ExpiryDateTime = Me.ExpiryDateTime
        result.ProcName = Me.ProcName
        result.RootName = Me.RootName

        ' With no SQL parameters, filtering is skipped and the result gets all rows.
        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim linqData As IEnumerable(Of DataRow)
            Try
                ' A clause whose argument is Nothing evaluates to True and adds no restriction. A
                ' null SUBJECT compares as an empty string, and both sides are upper-cased. The
                ' query is deferred, so rows are read when Count and CopyToDataTable run below.
                linqData =
                    From row In Me.MasterData
                    Where (
                      If(Not result.ActionByUID Is Nothing AndAlso result.ActionByUID.HasValue,
                         If(Not result.ActionByUID Is Nothing AndAlso result.ActionByUID.HasValue,
                            row.Field(Of Integer?)(Fields.ACTIONBYUID) = result.ActionByUID, False), True)
                     ) AndAlso
                     (
                      If(Not result.ClientID Is Nothing AndAlso result.ClientID.HasValue,
                         If(Not result.ClientID Is Nothing AndAlso result.ClientID.HasValue,
                            row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID, False), True)
                     ) AndAlso
                     (
                      If(Not result.Subject Is Nothing,
                         If(Not result.Subject Is Nothing,
                            If(row.Field(Of String)(Fields.SUBJECT), "").ToUpper = result.Subject.ToUpper, False), True)
                     ) AndAlso
                     (
                      If(Not result.SupplierID Is Nothing AndAlso result.SupplierID.HasValue,
                         If(Not result.SupplierID Is Nothing AndAlso result.SupplierID.HasValue,
                            row.Field(Of Integer?)(Fields.SUPPLIERID) = result.SupplierID, False), True)
                     )
                    Select row
            Catch ex As Exception
                ' Wraps the error with the silo name and keeps the original as the inner
                ' exception.
                Throw New Exception("Linq filtering exception for ContactLog_ActionList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches fall through to Clone,
            ' which gives the same columns and no rows.
            If Not linqData Is Nothing AndAlso linqData.Count > 0 Then
                result.MasterData = linqData.CopyToDataTable
            Else
                result.MasterData = Me.MasterData.Clone 'an empty datatable to avoid null refs
            End If

        Else
            ' Copy duplicates schema and rows, so the result does not share its table with this
            ' item.
            result.MasterData = Me.MasterData.Copy
        End If

        Return result

    End Function

    ''' <summary>
    ''' Builds a new list on each read, so callers that change it leave SQLParameters untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(Me.SQLParameters)
            Return result
        End Get
    End Property

End Class

''' <summary>
''' Column names read from MasterData rows. They are public fields rather than constants, so any
''' assignment changes every lookup that uses them.
''' </summary>
Public Module Fields
    Public ACTIONBYUID As String = "ACTIONBYUID"
    Public ACTIONDATE As String = "ACTIONDATE"
    Public ACTIONFILTERID As String = "ACTIONFILTERID"
    Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public CLIENTID As String = "CLIENTID"
    Public COMPANYNAME As String = "COMPANYNAME"
    Public CONTACTLOGID As String = "CONTACTLOGID"
    Public CONTACTLOGSTATUSNAME As String = "CONTACTLOGSTATUSNAME"
    Public CONTACTNAME As String = "CONTACTNAME"
    Public ISCLIENT As String = "ISCLIENT"
    Public ISSUPPLIER As String = "ISSUPPLIER"
    Public SUBJECT As String = "SUBJECT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ACTIONBYUSERINITIALS As String = "ACTIONBYUSERINITIALS"
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
End Module

End Namespace
