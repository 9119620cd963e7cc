Imports ZALRONOR.Common.DAL.Framework

Namespace Silos.RemoteServerType

Public Class CacheItem
  Inherits Framework.CacheItem


  ''' <summary>
  ''' Builds a new, empty list on each call, so no parameters are sent to
  ''' usp_System_GetRemoteServerType.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get

      'Every property that comes into the CacheItem implicitly cascades a SQLParameter, ready to pass directly to a Stored Proc.

      Dim result As New List(Of SqlClient.SqlParameter)

      Return result

    End Get
  End Property

  ''' <summary>
  ''' A separate list from SQLParameters, so callers can add to it without changing what the proc
  ''' receives.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim result As New List(Of SqlClient.SqlParameter)
      result.AddRange(Me.SQLParameters)

      Return result
    End Get
  End Property

End Class

End Namespace
