' Extends the framework cache entry with two optional ID filters for DBSchedule results.
' SQLParameters turns the IDs into stored-procedure inputs. ApplyLinq builds a separate item whose
' MasterData keeps only the rows matching the caller's IDs, and it carries over the cached entry's
' key, expiry and procedure details.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.DBSchedule

Public Class CacheItem
    Inherits ZALRONOR.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' Leaves both IDs Nothing, so the procedure gets no filter values and ApplyLinq keeps every
    ''' row.
    ''' </summary>
    Sub New()

    End Sub


    Sub New(ScheduleID As Int32?,
            SchedulerID As Int32?)

        Me.ScheduleID = ScheduleID

        Me.SchedulerID = SchedulerID

    End Sub

    Public Property ScheduleID As Int32?

    Public Property SchedulerID As Int32?



    ''' <summary>
    ''' Built fresh on each read from the current IDs, so changing an ID changes the next parameter
    ''' list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get

            Dim parameters = New List(Of SqlClient.SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
            parameters.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))

            Return parameters

        End Get
    End Property

    ''' <summary>
    ''' Always holds the same two parameters as SQLParameters, so its Count is 2.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get

            Dim parameters = New List(Of SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property

    Public Function ApplyLinq(ScheduleID As Int32?,
                                SchedulerID As Int32?
                                ) As CacheItem

        ' The constructor values are replaced straight away by the caller's IDs, which drive the
        ' filter.
        Dim filtered = New CacheItem(Me.ScheduleID, Me.SchedulerID)

        filtered.ScheduleID = ScheduleID
        filtered.SchedulerID = SchedulerID

        filtered.CacheItemID = Me.CacheItemID
        filtered.CacheExpiryMins = Me.CacheExpiryMins
        filtered.ExpiryDateTime = Me.ExpiryDateTime
        filtered.ProcName = Me.ProcName
        filtered.RootName = Me.RootName

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim filteredRows As IEnumerable(Of DataRow)

            Try

                ' A Nothing filter matches every row. For example, ScheduleID 3 with SchedulerID
                ' Nothing keeps all rows whose SCHEDULEID is 3, whatever their SCHEDULERID.
                filteredRows = From row In Me.MasterData
                                    Where If(filtered.ScheduleID Is Nothing, True, row.Field(Of Int32?)(Fields.SCHEDULEID) = filtered.ScheduleID) _
                                    AndAlso If(filtered.SchedulerID Is Nothing, True, row.Field(Of Int32?)(Fields.SCHEDULERID) = filtered.SchedulerID)
                                    Select row

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for DBSchedule", ex)

            End Try

            ' CopyToDataTable throws on an empty sequence, so zero matches fall back to Clone,
            ' which gives the same columns with no rows.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                filtered.MasterData = filteredRows.CopyToDataTable()
            Else
                filtered.MasterData = Me.MasterData.Clone()
            End If

        Else
            filtered.MasterData = Me.MasterData.Copy()
        End If


        Return filtered

    End Function

End Class
End Namespace
