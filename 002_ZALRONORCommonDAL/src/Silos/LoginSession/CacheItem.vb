' Defines the cache entry for one login-session query, keyed by a nullable DBUserID and extending
' the framework CacheItem. API.Get matches cached entries on DBUserID and reads SQLParameters to
' build the procedure's single input.
Namespace Silos.LoginSession

    Public Class CacheItem
        Inherits ZALRONOR.Common.DAL.Framework.CacheItem


        Public Property DBUserID As Integer?

#Region " Parameters "

        ''' <summary>
        ''' Built anew on each read, so every caller gets its own SqlParameter instances.
        ''' </summary>
        Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get

                Dim params As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)

                params.Add(ZALRONOR.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.DBUserID))

                Return params

            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, freshly built, in a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
            Get

                Dim params As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)

                params.AddRange(SQLParameters)

                Return params

            End Get
        End Property

#End Region

        ''' <summary>
        ''' Leaves DBUserID as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal DBUserID As Integer?)

            Me.DBUserID = DBUserID

        End Sub

    End Class

End Namespace
