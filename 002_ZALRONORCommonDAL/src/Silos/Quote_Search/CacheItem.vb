' Holds one Quote_Search request and its cached result. The four search arguments serve both as
' the stored procedure's parameters and as the keys API.Get matches on. ApplyLinq turns a cached
' item, which may have been fetched with wider arguments, into a new item whose rows meet the
' caller's own IsActive, QuoteID and ClientID, using the column names in Fields.
Imports System.Data

Namespace Silos.Quote_Search

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property DBSearchText As String
    Public Property IsActive As Boolean
    Public Property QuoteID As Integer?
    Public Property ClientID As Integer?

    ''' <summary>
    ''' Rebuilt on every read from the current property values, in the order DBSearchText, IsActive,
    ''' QuoteID, ClientID, so later property changes alter what is sent.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim ListOfParams As New List(Of System.Data.SqlClient.SqlParameter)
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", System.Data.SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", System.Data.SqlDbType.Bit, ParameterDirection.Input, IsActive))
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("QuoteID", System.Data.SqlDbType.Int, ParameterDirection.Input, QuoteID))
            ListOfParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", System.Data.SqlDbType.Int, ParameterDirection.Input, ClientID))

            Return ListOfParams
        End Get
    End Property

    ''' <summary>
    ''' Holds the same four parameters as SQLParameters; ApplyLinq filters only when this list is
    ''' non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim ListOfParams As New List(Of System.Data.SqlClient.SqlParameter)
            ListOfParams.AddRange(SQLParameters)

            Return ListOfParams
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal DBSearchText As String, ByVal IsActive As Boolean, ByVal QuoteID As Integer?, ByVal ClientID As Integer?)

        Me.DBSearchText = DBSearchText
        Me.IsActive = IsActive
        Me.QuoteID = QuoteID
        Me.ClientID = ClientID
    End Sub
    ''' <summary>
    '''  This function is dynamically generated. Linq parameters are any parameters not defined by the procs database_key
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal QuoteID As Integer?, ByVal ClientID As Integer?) As CacheItem

        ' The result starts from this item's values and then takes the caller's filter values. It
        ' therefore reports what was asked for while keeping the cached search text, ID, expiry
        ' and procedure names.
        Dim _cacheItemResult = New CacheItem(DBSearchText, Me.IsActive, Me.QuoteID, Me.ClientID)
        _cacheItemResult.IsActive = IsActive
        _cacheItemResult.QuoteID = QuoteID
        _cacheItemResult.ClientID = ClientID
        _cacheItemResult.CacheItemID = CacheItemID
        _cacheItemResult.CacheExpiryMins = CacheExpiryMins
        _cacheItemResult.ExpiryDateTime = ExpiryDateTime
        _cacheItemResult.ProcName = ProcName
        _cacheItemResult.RootName = RootName
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim resultSet As IEnumerable(Of DataRow)
            Try
                ' Each condition is skipped when its argument is unset. IsActive False keeps all
                ' rows, while True keeps only rows whose ISACTIVE is True. A Nothing QuoteID or
                ' ClientID keeps all rows; otherwise the column must equal it. Example: IsActive
                ' True, QuoteID 7 and ClientID Nothing keep active rows of quote 7 for any client.
                resultSet = From row In MasterData
                            Where (If(IsActive, row.Field(Of Boolean)(Fields.ISACTIVE) = True, True) AndAlso
                                If(QuoteID Is Nothing, True, row.Field(Of Integer?)(Fields.QUOTEID) = QuoteID) AndAlso
                                If(ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = ClientID))
                            Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Quote_Search", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is a
            ' Clone of MasterData, with the same columns and zero rows.
            If Not resultSet Is Nothing AndAlso resultSet.Count > 0 Then
                _cacheItemResult.MasterData = resultSet.CopyToDataTable
            Else
                _cacheItemResult.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the caller never shares the cached table.
            _cacheItemResult.MasterData = MasterData.Copy
        End If
        Return _cacheItemResult
    End Function

End Class
Public Class CacheExpiry

End Class
''' <summary>
''' Column names of the procedure's result set; ApplyLinq reads ISACTIVE, QUOTEID and CLIENTID by
''' these names.
''' </summary>
Public Module Fields
    '<summary>
    '<para>Property = CLIENTNAME.</para>
    '<para>Field = CLIENT.CLIENTNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 201.</para>
    '</summary>
    Public CLIENTNAME As String = "CLIENTNAME"
    '<summary>
    '<para>Property = ISACTIVE.</para>
    '<para>Field = QUOTE.ISACTIVE.</para>
    '<para>Type = Boolean.</para>
    '</summary>
    Public ISACTIVE As String = "ISACTIVE"
    '<summary>
    '<para>Property = QUOTEID.</para>
    '<para>Field = QUOTE.QUOTEID.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public QUOTEID As String = "QUOTEID"
    '<summary>
    '<para>Property = QUOTENOTEXT.</para>
    '<para>Field = QUOTE.QUOTENOTEXT.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 17.</para>
    '</summary>
    Public QUOTENOTEXT As String = "QUOTENOTEXT"
    '<summary>
    '<para>Property = QUOTESTATUSNAME.</para>
    '<para>Field = QUOTE.QUOTESTATUSNAME.</para>
    '<para>Type = String.</para>
    '<para>Max Length = 100.</para>
    '</summary>
    Public QUOTESTATUSNAME As String = "QUOTESTATUSNAME"
    '<summary>
    '<para>Property = TRAFFICLIGHTID.</para>
    '<para>Field = QUOTE.TRAFFICLIGHTID.</para>
    '<para>Type = Byte.</para>
    '</summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    '<summary>
    '<para>Property = CLIENTID.</para>
    '<para>Field = QUOTE.CLIENTID.</para>
    '<para>Type = Integer.</para>
    '</summary>
    Public CLIENTID As String = "CLIENTID"


End Module
End Namespace
