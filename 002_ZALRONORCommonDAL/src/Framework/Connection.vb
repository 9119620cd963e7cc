' Wraps a single SqlConnection built from the credentials held in AppDbCredentials. OpenConn
' stores new credentials, closes any current connection and tries to open a fresh one, reporting
' failure through its return value and ConnectionError. Conn reconnects on demand from the stored
' credentials whenever the connection is not open. CloseConn and Dispose close and drop the
' connection.
Imports ZALRONOR.Common.Helpers
Imports System.Data.SqlClient

Namespace Framework
  Public Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Any server name containing this text switches the connection string to encrypted transport
    ''' with certificate validation.
    ''' </summary>
    Public Const AZURE_DOMAIN_NAME As String = "database.windows.net"

    Private _connection As SqlConnection
    Public Property AppDbCredentials As AppDBCredentials
    Public Property ConnectionError As String
    Public Property SuppressFeedback As Boolean

    Public Sub New()
      AppDbCredentials = New AppDBCredentials
    End Sub

    Public ReadOnly Property IsOpen As Boolean
      Get
        If _connection Is Nothing Then
          Return False
        Else
          Return (_connection.State = ConnectionState.Open)
        End If
      End Get
    End Property

    ''' <summary>
    ''' Rebuilt on every read, so it always reflects the current credentials. Pooling is on and the
    ''' connect timeout is 5 seconds.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
      Get
        Dim csb As New SqlConnectionStringBuilder()
        With csb
          .WorkstationID = Environment.MachineName
          .ApplicationName = RennoNor.AppDisplayName
          .Pooling = True
          .IntegratedSecurity = False
          .ConnectTimeout = 5
          .DataSource = AppDbCredentials.Server
          .InitialCatalog = AppDbCredentials.Database
          .UserID = AppDbCredentials.UserName
          .Password = AppDbCredentials.Password
          If AppDbCredentials.Server.Contains(AZURE_DOMAIN_NAME) Then
            .Encrypt = True
            .TrustServerCertificate = False
          End If
        End With
        Return csb.ConnectionString
      End Get
    End Property

    Public ReadOnly Property Conn As SqlConnection
      Get
        ' Opens a new connection only when none is open and all four credentials are non-empty.
        ' Otherwise it returns the current connection, which may be Nothing or closed. Open errors
        ' here are not caught and reach the caller.
        If ConnectionState <> ConnectionState.Open AndAlso
           Not String.IsNullOrEmpty(AppDbCredentials.Server) AndAlso
           Not String.IsNullOrEmpty(AppDbCredentials.Database) AndAlso
           Not String.IsNullOrEmpty(AppDbCredentials.UserName) AndAlso
           Not String.IsNullOrEmpty(AppDbCredentials.Password) Then
          _connection = New SqlConnection(ConnectionString)
          ConnectionError = ""
          _connection.Open()
        End If
        Return _connection
      End Get
    End Property

    Public ReadOnly Property ConnectionState As ConnectionState
      Get
        ' A missing connection reports Closed, so callers never need a null check before comparing
        ' states.
        Return If(_connection Is Nothing, ConnectionState.Closed, _connection.State)
      End Get
    End Property

    Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean
      AppDbCredentials.Server = dbServer
      AppDbCredentials.Database = dbName
      AppDbCredentials.UserName = dbUser
      AppDbCredentials.Password = dbUserPassword

      ConnectionError = ""

      ' Any existing connection is closed and discarded before the new one is created.
      If _connection IsNot Nothing Then
        CloseConn()
      End If

      Dim success As Boolean = False
      ' If any credential is empty, nothing is attempted and the function returns False with
      ' ConnectionError left empty.
      If Not String.IsNullOrEmpty(AppDbCredentials.Server) AndAlso Not String.IsNullOrEmpty(AppDbCredentials.UserName) AndAlso Not String.IsNullOrEmpty(AppDbCredentials.Database) AndAlso Not String.IsNullOrEmpty(AppDbCredentials.Password) Then

        _connection = New SqlConnection(ConnectionString)

        Try
          _connection.Open()
          If ConnectionState = ConnectionState.Open Then
            success = True
          End If
        Catch ex As SqlException
          ' SQL errors are recorded silently. Other failures are also passed to
          ' RennoNor.HandleError, unless SuppressFeedback is set or no handler is assigned.
          ConnectionError = ex.Message
          Return False
        Catch ex As Exception
          ConnectionError = ex.Message
          If Not SuppressFeedback Then
            RennoNor.HandleError?.Invoke(ex.Message)
          End If
          Return False
        End Try

      End If

      Return success
    End Function

    Public Sub CloseConn()
      If _connection IsNot Nothing Then
        If _connection.State = ConnectionState.Open Then
          _connection.Close()
        End If
      End If
      ' Cleared even when the connection was not open, so the next Conn access builds a new one.
      _connection = Nothing
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' CloseConn runs whether or not disposing is True, and only on the first call; later calls
      ' do nothing.
      If Not Me._disposedValue Then
        If disposing Then
        End If

        CloseConn()
      End If
      Me._disposedValue = True
    End Sub

    '' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class
End Namespace
