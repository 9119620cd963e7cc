' Cache entry for JobItem reads, keyed by a nullable JobID, which supplies the procedure
' parameters.
Namespace Silos.JobItem
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property JobID As Integer?

    ''' <summary>
    ''' Builds a new list and parameter on every read, so each SqlCommand gets its own SqlParameter
    ''' instances.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim p As New List(Of SqlClient.SqlParameter)
        p.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        Return p
      End Get
    End Property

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
