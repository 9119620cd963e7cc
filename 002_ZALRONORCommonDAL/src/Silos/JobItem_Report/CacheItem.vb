' Holds the JobID argument for usp_GetJobItem_Report and turns it into SQL parameters, on top of
' the shared cache item base that carries the fetched data and expiry details.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.JobItem_Report


Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Type safe Stored Procedure Parameters "

    Public Property JobID as integer?

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(
        JobID as integer?
                )
        Me.JobID = JobID
    End Sub

#End Region

#Region "SQLParameters"

    ''' <summary>
    ''' Builds a new list of new SqlParameter objects on every read, so each command gets its own
    ''' instances.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

            Return params
        End Get
    End Property

#End Region

#Region "LinqParameters"

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

End Class

Public Class CacheExpiry

End Class

End Namespace
