' Cache entry for the by-job query: it adds the JobID filter to the framework item and builds new
' SqlParameter objects from that filter each time they are read.
Imports System.Data
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.PurchaseOrder_ByJob

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property JobID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlParameter)
                ' The nullable JobID is passed to the parameter helper as is, including when it is
                ' Nothing.
                sqlParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                Return sqlParams
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                ' This copies a newly built SQLParameters list, so LinqParameters shares no
                ' parameter objects with any earlier read.
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal JobID As Integer?)
            Me.JobID = JobID
        End Sub

    End Class

End Namespace
