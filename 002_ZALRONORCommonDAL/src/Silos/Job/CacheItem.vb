' Holds the nullable job ID that keys a cached job lookup and turns it into stored-procedure
' parameters. SQLParameters builds a new one-item list each time it is read, and LinqParameters
' copies that list, so callers can change the returned list without affecting later reads.
Namespace Silos.Job

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem
#Region " Partial1 "

#End Region

#Region " Properties "

#Region "Public Properties"

        Public Property JobID As Integer?

#End Region

#Region "Public Properties - Parameters"

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parms As New List(Of SqlClient.SqlParameter)
                ' The parameter is named JobID, typed as Int and input-only; its value is whatever
                ' JobID holds, including Nothing.
                parms.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                Return parms
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parms As New List(Of SqlClient.SqlParameter)
                parms.AddRange(SQLParameters)

                Return parms
            End Get
        End Property

#End Region

#End Region

#Region " Clone "

#End Region

#Region " Constructors "

        Public Sub New()

        End Sub

        Public Sub New(
         ByVal JobID As Integer?
        )

            Me.JobID = JobID

        End Sub

#End Region

    End Class

End Namespace
