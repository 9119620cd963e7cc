' Carries the single JobID filter for job option fetches and builds parameter lists from it,
' creating a new list on every property read.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.JobOption
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property JobID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get

                Dim p As New List(Of SqlClient.SqlParameter)

                p.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                Return p
            End Get

        End Property

        ''' <summary>
        ''' Currently holds exactly the SQLParameters entries, copied into a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get

                Dim p As New List(Of SqlClient.SqlParameter)
                p.AddRange(SQLParameters)

                Return p
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(JobID As Integer?)
            Me.JobID = JobID
        End Sub

    End Class

End Namespace
