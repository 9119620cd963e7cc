' Manages the database session for AppDBService. The constructors take the namespace either from
' helpers or from supplied credentials. OpenConn opens the underlying connection and queries the
' server edition to set IsAzure. For databases other than master, it also loads the per-procedure
' settings table and the config, once each. The table it stores in _dbProcDataData is shared state
' read by GetQueryTimeout, GetCacheExpiryMins and GetMaxRows, so a successful OpenConn against an
' application database must come first for those lookups to find per-procedure values. Every
' failure writes a message to DBConnection.ConnectionError and returns False.
Imports System.Data.SqlClient
Imports System.Text
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers

Partial Public Class AppDBService
  Public Property DBConnection As New ZALRONOR.Common.DAL.Framework.Connection
  Public Property APPNAMESPACE As String
  Public Property IsAzure As Boolean
  ''' <summary>
  ''' -1 marks the config as not yet loaded. OpenConn sets it to 0 after the first successful
  ''' Config.Get, so later opens skip that call.
  ''' </summary>
  Public Property PerformanceLogThreshold As Integer = -1

  Public Sub New()

    APPNAMESPACE = ZALRONOR.Common.Helpers.RENNONOR.AppNamespace

  End Sub
  Public Sub New(ByVal appDbCredentials As ZALRONOR.Common.DAL.Framework.AppDBCredentials)

    DBConnection.AppDbCredentials = appDbCredentials

    APPNAMESPACE = appDbCredentials.APPNAMESPACE
    IsAzure = appDbCredentials.IsAzure

  End Sub
  Public Function OpenConn(dbServer As String,
                           dbName As String,
                           dbUser As String,
                           dbUserPassword As String) As Boolean

    If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then
      Return False
    End If

    ' The edition query runs straight after opening. A failed or empty result counts as a failed
    ' open, and the item's message is copied into ConnectionError.
    Dim cacheItemServer As CacheItem = ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition", Nothing)
    If Not cacheItemServer.Success Then
      Me.DBConnection.ConnectionError = cacheItemServer.UserErrorMessage
      Return False
    ElseIf cacheItemServer.IsEmpty Then
      Me.DBConnection.ConnectionError = cacheItemServer.DataErrorMessage
      Return False
    Else
      ' Trim strips padding before comparing, and any edition other than exactly "SQL Azure" sets
      ' IsAzure to False.
      Me.IsAzure = cacheItemServer.Data.Rows(0).Field(Of String)("ServerEdition").Trim = "SQL Azure"
    End If

    ' Against master, neither the procedure settings nor the config are loaded.
    If dbName <> "master" Then

      ' Loaded only once per instance, so a reopen keeps the earlier table.
      If _dbProcDataData Is Nothing Then
        Dim procDataItem As CacheItem = DBProcData.Get(Nothing)
        If Not procDataItem.Success Then
          Me.DBConnection.ConnectionError = procDataItem.UserErrorMessage
          Return False
        ElseIf procDataItem.IsEmpty Then
          Me.DBConnection.ConnectionError = procDataItem.DataErrorMessage
          Return False
        Else
          _dbProcDataData = procDataItem.Data
        End If
      End If

      If Me.PerformanceLogThreshold < 0 Then
        Dim configItem As CacheItem = Config.Get(Nothing)
        If Not configItem.Success Then
          Me.DBConnection.ConnectionError = configItem.UserErrorMessage
          Return False
        ElseIf configItem.IsEmpty Then
          Me.DBConnection.ConnectionError = configItem.DataErrorMessage
          Return False
        Else
          Me.PerformanceLogThreshold = 0
        End If
      End If

    End If

    Return True

  End Function
  Public Sub CloseConn()

    DBConnection.CloseConn()

  End Sub

  ' The following are to support dynamic query timeout and max rows per call to ExecuteSqlFill
  Friend Function GetQueryTimeout(ProcID As Integer) As Integer
    Dim defaultQueryTimeout As Integer = 30

    ' usp_System_GetDBProcData never looks up the settings and always gets the default.
    If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
      Return defaultQueryTimeout
    End If

    ' Takes the first row whose PROCID matches. If there is no such row, or its QUERYTIMEOUT is
    ' null, the 30 default is returned; for example, a ProcID with a null timeout gives 30.
    Dim dataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    Dim queryTimeout As Nullable(Of Int32) = If(dataRow Is Nothing, Nothing, dataRow.Field(Of Int32?)(Silos.DBProcData.Fields.QUERYTIMEOUT))

    Return If(queryTimeout, defaultQueryTimeout)
  End Function

  Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer
    ' 900 is returned whenever the matching row or its CACHEEXPIRYMINS value is missing.
    Dim defaultCacheExpiryMins As Integer = 900

    If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
      Return defaultCacheExpiryMins
    End If

    Dim dataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    Dim cacheExpiryMins As Nullable(Of Int32) = If(dataRow Is Nothing, Nothing, dataRow.Field(Of Int32?)(Silos.DBProcData.Fields.CACHEEXPIRYMINS))

    Return If(cacheExpiryMins, defaultCacheExpiryMins)
  End Function

  Friend Function GetMaxRows(ProcID As Integer) As Nullable(Of Integer)
    ' This stays Nothing, so the result is Nothing for usp_System_GetDBProcData and whenever no
    ' row matches or MAXROWS is null.
    Dim returnValue As Nullable(Of Integer)

    If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
      Return returnValue
    End If

    Dim dataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    Dim maxRows As Nullable(Of Int32) = If(dataRow Is Nothing, Nothing, dataRow.Field(Of Int32?)(Silos.DBProcData.Fields.MAXROWS))

    Return If(maxRows, returnValue)

  End Function


  Public Property InfoMessage As StringBuilder = New StringBuilder("")
  ''' <summary>
  ''' Appends each server info message as its own line, so InfoMessage keeps growing across calls
  ''' until a caller replaces or clears it.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    InfoMessage.AppendLine(e.Message)
  End Sub

End Class
