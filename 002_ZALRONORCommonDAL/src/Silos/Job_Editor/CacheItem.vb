' Cache entry for the Job_Editor silo, keyed by JobID, which it turns into stored-procedure
' parameters on request.
Imports System.Data.SqlClient
Namespace Silos.Job_Editor

    Public Class CacheItem : Inherits Framework.CacheItem

        Public Property JobID As Integer?

        ''' <summary>
        ''' Builds a new list of new parameters on each read, so every caller gets objects not yet
        ''' attached to any command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result = New List(Of SqlParameter)

                result.Add(Helpers.ParameterHelper.CreateParameter("JobID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, JobID))

                Return result
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the parameters from one fresh SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result = New List(Of SqlParameter)

                result.AddRange(SQLParameters)

                Return result
            End Get
        End Property

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(JobID As Integer?)
            MyBase.New
            Me.JobID = JobID
        End Sub

    End Class

End Namespace
