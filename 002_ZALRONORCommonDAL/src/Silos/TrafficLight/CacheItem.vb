Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.TrafficLight
    ''' <summary>
    ''' Adds the TrafficLightID filter to the framework cache item. It also adds ApplyLinq, which
    ''' turns the cached master table into a filtered copy.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The stored procedure takes no parameters. Each read returns a new empty list.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                Return params
            End Get
        End Property

        ''' <summary>
        ''' Set only on copies made by ApplyLinq, to record which filter produced them.
        ''' </summary>
        Public Property TrafficLightID As Int32?

        ''' <summary>
        ''' Always holds the TrafficLightID entry followed by the SQL parameters, so its count is at
        ''' least one.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)

                params.Add(ParameterHelper.CreateParameter("TrafficLightID", SqlDbType.Int, ParameterDirection.Input, TrafficLightID))
                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property

        ''' <summary>
        ''' Copies the identifying and expiry fields into a new item. It then gives that item only
        ''' the rows of MasterData that match the filter. The source item and its table are left
        ''' unchanged.
        ''' </summary>
        Public Function ApplyLinq(TrafficLightID As Int32?) As CacheItem

            Dim ret As New CacheItem
            ret.TrafficLightID = TrafficLightID
            ret.CacheItemID = CacheItemID
            ret.CacheExpiryMins = CacheExpiryMins
            ret.ExpiryDateTime = ExpiryDateTime
            ret.ProcName = ProcName
            ret.RootName = RootName

            ' LinqParameters always has the TrafficLightID entry, so this branch is taken even
            ' when the ID is Nothing. In that case the Where clause keeps every row.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)

                Try
                    rows = From row In MasterData
                           Where
                               ' A Nothing ID passes every row. Otherwise a row with ID 3 matches
                               ' a filter of 3. A row with a null TRAFFICLIGHTID compares as
                               ' Nothing, which counts as false, so that row is dropped.
                               If((TrafficLightID IsNot Nothing), row.Field(Of Int32?)(Fields.TRAFFICLIGHTID) = TrafficLightID, True)
                           Select
                               row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TrafficLight", ex)
                End Try

                ' where all linq parameters exist then 
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why a filter with no
                    ' matches takes the Clone path below.
                    ret.MasterData = rows.CopyToDataTable   ' pick out the rows
                Else
                    ret.MasterData = MasterData.Clone       ' give them the shape
                End If

            Else
                ret.MasterData = MasterData.Copy            ' give them all
            End If

            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Column names of the stored procedure's result table. ApplyLinq filters on TRAFFICLIGHTID.
    ''' </summary>
    Public Module Fields
        Public ADMINNAME As String = "ADMINNAME"
        Public BACKCOLORHEX As String = "BACKCOLORHEX"
        Public FORECOLORHEX As String = "FORECOLORHEX"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public TRAFFICLIGHTNAME As String = "TRAFFICLIGHTNAME"
        Public ISAMBER As String = "ISAMBER"
        Public ISBLACK As String = "ISBLACK"
        Public ISBLUE As String = "ISBLUE"
        Public ISBROWN As String = "ISBROWN"
        Public ISCYAN As String = "ISCYAN"
        Public ISDARKBLUE As String = "ISDARKBLUE"
        Public ISDARKGREY As String = "ISDARKGREY"
        Public ISGREEN As String = "ISGREEN"
        Public ISGREY As String = "ISGREY"
        Public ISGREYEDOUT As String = "ISGREYEDOUT"
        Public ISLIGHTPURPLE As String = "ISLIGHTPURPLE"
        Public ISPURPLE As String = "ISPURPLE"
        Public ISRED As String = "ISRED"
        Public ISWHITE As String = "ISWHITE"
        Public ISYELLOW As String = "ISYELLOW"
    End Module

End Namespace
