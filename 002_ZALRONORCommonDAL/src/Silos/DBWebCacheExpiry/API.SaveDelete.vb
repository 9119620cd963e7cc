' Runs the save and delete stored procedures for the cache-expiry record, each through a fresh
' connection opened with the credentials held by the partial class. Both methods follow the same
' path. They stamp the last-activity time, build a ProcResult, show the hourglass and open the
' connection. Then they execute the procedure, and Finalise records either success or the caught
' exception. The inner Finally runs the matching CacheExpiry hook and closes the connection, and
' the outer Finally hides the hourglass. Database and runtime errors inside the inner Try never
' reach the caller; they come back inside the returned ProcResult.
Namespace Silos.DBWebCacheExpiry

  Partial Public Class API

#Region " SAVE Method "

    ''' <summary>
    ''' ProcID is sent as an InputOutput parameter and the procedure's returned ID becomes the
    ''' result's ReturnValue. A Nothing ProcID is passed to the helper as a Nothing value.
    ''' </summary>
    Public Function Save(
                        ProcID As Int32?
                        ) As Framework.ProcResult


      ' Init parameters
      ' ..
      Dim params As New List(Of SqlClient.SqlParameter)
      Dim errmsg As String = Nothing

      ' Init RENNONOR
      ' ..
      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        params.Add(Helpers.ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.InputOutput, If(ProcID Is Nothing, CType(Nothing, Object), CType(ProcID, Int32))))

        ' Init the proc result object
        ' ..
        Dim procResult As New Framework.ProcResult With {.ProcName = "usp_System_SaveDBWebCacheExpiry", .RootName = "DBWebCacheExpiry", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Using conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand = Nothing
          Dim procStartTicks As Int64 = DateTime.Now.Ticks
          Try
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveDBWebCacheExpiry), .CommandText = procResult.ProcName}
            cmd.Parameters.AddRange(params.ToArray)
            cmd.ExecuteNonQuery()

            ' A DBNull output is turned into an exception so that it goes through the general
            ' Catch below. The caller then gets a finalised failed result rather than a
            ' ReturnValue of Nothing that looks like success.
            If cmd.Parameters("@ProcID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for ProcID")
            End If

            procResult.ReturnValue = CType(cmd.Parameters("@ProcID").Value, Int32?)
            procResult.Finalise(errmsg, procStartTicks)

          Catch sqlex As SqlClient.SqlException
            procResult.Finalise(errmsg, procStartTicks, Nothing, Nothing, sqlex)
          Catch ex As Exception
            procResult.Finalise(errmsg, procStartTicks, Nothing, ex)
          Finally
            ' Runs on success and on failure alike, before the connection is closed.
            CacheExpiry.ExpireSaveRelatedCache()

            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
          End Try
        End Using

        Return procResult

      Finally

        ' Runs on every exit path, including an exception thrown while building parameters before
        ' the hourglass was shown.
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

#Region " DELETE Method "

    ''' <summary>
    ''' Takes no arguments, so the parameter list stays empty and the procedure runs without
    ''' parameters.
    ''' </summary>
    Public Function Delete(
                          ) As Framework.ProcResult


      ' Init parameters
      ' ..
      Dim params As New List(Of SqlClient.SqlParameter)
      Dim errmsg As String = Nothing

      ' Init RENNONOR
      ' ..
      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try


        ' Init the proc result object
        ' ..
        Dim procResult As New Framework.ProcResult With {.ProcName = "usp_System_DeleteDBWebCacheExpiry", .RootName = "DBWebCacheExpiry", .Parameters = params, .ProcType = Constants.Enums.ProcType.DELETE, .PerformanceLogThreshold = Common.Helpers.RENNONOR.DataLayer.PerformanceLogThreshold}

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Using conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand = Nothing
          Dim procStartTicks As Int64 = DateTime.Now.Ticks
          Try
            conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_DeleteDBWebCacheExpiry), .CommandText = procResult.ProcName}
            cmd.Parameters.AddRange(params.ToArray)
            cmd.ExecuteNonQuery()

            procResult.Finalise(errmsg, procStartTicks)

          Catch sqlex As SqlClient.SqlException
            procResult.Finalise(errmsg, procStartTicks, Nothing, Nothing, sqlex)
          Catch ex As Exception
            procResult.Finalise(errmsg, procStartTicks, Nothing, ex)
          Finally
            ' As in Save, the delete hook runs whether or not the procedure succeeded.
            CacheExpiry.ExpireDeleteRelatedCache()

            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
          End Try
        End Using

        Return procResult

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

  End Class

End Namespace
