' Holds the filter values for an error-log query and turns them into two things: a
' stored-procedure parameter list and an in-memory filter over rows already held in the inherited
' MasterData table. ApplyLinq copies this item, swaps in eight new filter values, carries over the
' inherited cache metadata, and narrows MasterData to the matching rows. A caller can therefore
' derive a narrower result from a broader cached one without another database call. DateFrom,
' DateTo and DBSearchText go to the procedure but play no part in the in-memory filter.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Framework.CacheItemOperations

Namespace Silos.ErrorLog
''' <summary>
''' CacheItemID, the expiry fields, ProcName, RootName and MasterData used below are not declared
''' here and come from the framework base class.
''' </summary>
Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem

#Region "Members"

        Public Property DateFrom As Date?

        Public Property DateTo As Date?

        Public Property DBSearchText As String

        Public Property ErrorLogID As Int32?

        Public Property ErrorNo As Int32?

        Public Property ErrorTypeID As Int32?

        ''' <summary>
        ''' Unlike the other filters this is not nullable, so False cannot mean "no value". In
        ''' ApplyLinq, False keeps every row and only True restricts the result to error rows.
        ''' </summary>
        Public Property IsError As Boolean

        Public Property MajorVersion As Int32?

        Public Property MinorVersion As Int32?

        Public Property UserName As String

        Public Property WebUserName As String

#End Region ' Members

#Region "Parameters"

        ''' <summary>
        ''' Builds a new list on every read, with eleven input parameters in a fixed order, one per
        ''' filter property. Null filters are passed to ParameterHelper as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim retVal As New List(Of SqlParameter)

                retVal.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
                retVal.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
                retVal.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))


                retVal.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.Input, ErrorLogID))
                retVal.Add(ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, ErrorNo))
                retVal.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID))
                retVal.Add(ParameterHelper.CreateParameter("IsError", SqlDbType.Bit, ParameterDirection.Input, IsError))
                retVal.Add(ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.Input, MajorVersion))
                retVal.Add(ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, MinorVersion))
                retVal.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
                retVal.Add(ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, WebUserName))

                Return retVal
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim retVal As New List(Of SqlParameter)

                ' Reading SQLParameters here builds a fresh set of parameter objects, so this list
                ' never shares SqlParameter instances with a list returned by an earlier read.
                retVal.AddRange(SQLParameters)

                Return retVal
            End Get
        End Property

#End Region ' Parameters

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets only the eleven filter properties. The inherited cache metadata keeps its defaults,
        ''' which is why ApplyLinq copies it separately.
        ''' </summary>
        Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal DBSearchText As String, ByVal ErrorLogID As Int32?, ByVal ErrorNo As Int32?, ByVal ErrorTypeID As Int32?, ByVal IsError As  _
             Boolean, ByVal MajorVersion As Int32?, ByVal MinorVersion As Int32?, ByVal UserName As String, ByVal WebUserName As String)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.DBSearchText = DBSearchText
            Me.ErrorLogID = ErrorLogID
            Me.ErrorNo = ErrorNo
            Me.ErrorTypeID = ErrorTypeID
            Me.IsError = IsError
            Me.MajorVersion = MajorVersion
            Me.MinorVersion = MinorVersion
            Me.UserName = UserName
            Me.WebUserName = WebUserName
        End Sub

#End Region ' constructors

#Region "LINQ implementation"

#Region "Callers"

        Public Function ApplyLinq(ErrorLogID As Int32?, ErrorNo As Int32?, ErrorTypeID As Int32?, ByVal  _
         IsError As Boolean, MajorVersion As Int32?, MinorVersion As Int32?, UserName As String, WebUserName As String) As CacheItem
            ' Starting from a copy of this item lets DateFrom, DateTo and DBSearchText carry over
            ' unchanged, while the next eight assignments replace every filter the arguments
            ' supply.
            Dim parentCacheKey As New CacheItem(DateFrom, DateTo, DBSearchText, Me.ErrorLogID, Me.ErrorNo, Me.ErrorTypeID, Me.IsError, _
                           Me.MajorVersion, Me.MinorVersion, Me.UserName, Me.WebUserName)

            parentCacheKey.ErrorLogID = ErrorLogID
            parentCacheKey.ErrorNo = ErrorNo
            parentCacheKey.ErrorTypeID = ErrorTypeID
            parentCacheKey.IsError = IsError
            parentCacheKey.MajorVersion = MajorVersion
            parentCacheKey.MinorVersion = MinorVersion
            parentCacheKey.UserName = UserName
            parentCacheKey.WebUserName = WebUserName
            ' The derived item keeps this item's ID, expiry settings and procedure names, so it
            ' stands for the same cache entry with a narrower row set.
            parentCacheKey.CacheItemID = CacheItemID
            parentCacheKey.CacheExpiryMins = CacheExpiryMins
            parentCacheKey.ExpiryDateTime = ExpiryDateTime
            parentCacheKey.ProcName = ProcName
            parentCacheKey.RootName = RootName

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim resultRows As IEnumerable(Of DataRow)

                ' The query is deferred, so this Try only covers building it. The row comparisons
                ' run later, when Count and CopyToDataTable enumerate the rows.
                Try
                    ' Each clause is True when its filter is unset, so only the filters that are
                    ' set constrain rows. For example, ErrorNo = 42 with IsError = False and
                    ' everything else Nothing keeps the rows whose ERRORNO is 42, whatever their
                    ' ISERROR value. UserName and WebUserName are compared case-insensitively
                    ' through ToUpper, and a null column is treated as an empty string.
                    resultRows = (
                        From row In MasterData
                        Where
                            (Not parentCacheKey.ErrorLogID.HasValue OrElse If(Not parentCacheKey.ErrorLogID.HasValue, False, row.Field(Of Int32?)(Fields.ERRORLOGID) = parentCacheKey.ErrorLogID)) AndAlso
                            (Not parentCacheKey.ErrorNo.HasValue OrElse If(Not parentCacheKey.ErrorNo.HasValue, False, row.Field(Of Int32?)(Fields.ERRORNO) = parentCacheKey.ErrorNo)) AndAlso
                            (Not parentCacheKey.ErrorTypeID.HasValue OrElse If(Not parentCacheKey.ErrorTypeID.HasValue, False, row.Field(Of Int32?)(Fields.ERRORTYPEID) = parentCacheKey.ErrorTypeID)) AndAlso
                            (Not parentCacheKey.IsError OrElse If(Not parentCacheKey.IsError, False, row.Field(Of Boolean)(Fields.ISERROR))) AndAlso
                            (Not parentCacheKey.MajorVersion.HasValue OrElse If(Not parentCacheKey.MajorVersion.HasValue, False, row.Field(Of Int32?)(Fields.MAJORVERSION) = parentCacheKey.MajorVersion)) AndAlso
                            (Not parentCacheKey.MinorVersion.HasValue OrElse If(Not parentCacheKey.MinorVersion.HasValue, False, row.Field(Of Int32?)(Fields.MINORVERSION) = parentCacheKey.MinorVersion)) AndAlso
                            (parentCacheKey.UserName Is Nothing OrElse If(parentCacheKey.UserName Is Nothing, False, If(row.Field(Of String)(Fields.USERNAME), "").ToUpper = parentCacheKey.UserName.ToUpper)) AndAlso
                            (parentCacheKey.WebUserName Is Nothing OrElse If(parentCacheKey.WebUserName Is Nothing, False, If(row.Field(Of String)(Fields.WEBUSERNAME), "").ToUpper = parentCacheKey.WebUserName.ToUpper))
                            Select row)
                catch ex As Exception
                    Throw New Exception("Linq filtering exception for ErrorLog", ex)
                End Try


                ' CopyToDataTable throws on an empty sequence, so it is only reached when at least
                ' one row matched.
                If resultRows IsNot Nothing AndAlso resultRows.Count > 0 Then
                    parentCacheKey.MasterData = resultRows.CopyToDataTable
                Else
                    ' Clone copies the schema without any rows, so a filter with no matches still
                    ' yields a table with the same columns.
                    parentCacheKey.MasterData = MasterData.Clone
                End If
                ' EndIf resultRows IsNot Nothing AndAlso resultRows.Count > 0
            Else
                ' we have the parent cache key of all rows stored in DB. No need for Linq processing
                parentCacheKey.MasterData = MasterData.Copy
            End If

            ' return
            Return parentCacheKey
        End Function

#End Region ' Callers

#End Region ' LINQ implementation

    End Class
End Namespace
