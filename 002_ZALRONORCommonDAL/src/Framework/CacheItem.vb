' Holds the outcome of one stored-procedure or SQL select call: the request details, the returned
' DataTable, the cache expiry and the error state. Finalise records how the call ended. It
' classifies any SQL, DAL or validation failure, drops the data, zeroes the cache lifetime,
' measures execution time, and logs errors or slow successful procedure calls through
' ErrorLog.Save. Readers then check Success and the row-count properties or call GetSingleValue.
' The message properties build their text from ErrorType, ProcName, RootName, SelectCommand and
' the private ErrorMessageText.
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports System.Data.SqlClient

Namespace Framework
  Public Class CacheItem

    ' *************************************************************************************
    ' Begin SPROC Related Properties
    ' *************************************************************************************
    Public Property ProcName As String
    Public Property RootName As String
    Public Property RootDisplayName As String
    Public Property SelectCommand As String
    Public Property Parameters As List(Of SqlParameter)
    Public Property QueryTimeout As Integer
    Public Property PerformanceLogThreshold As Integer
    Public Property MaxRows As Integer?
    Public Property IsMaxRows As Boolean
    ' *************************************************************************************
    ' End SPROC Related Properties
    ' *************************************************************************************

    ' *************************************************************************************
    ' Begin Cache Related Properties
    ' *************************************************************************************
    Friend Property MasterData As DataTable
    Public Property CacheItemID As Long     ' This is the PK in the DB table (IDENTITY column), NOT the user ID
    ''' <summary>
    ''' Set by the CacheExpiryMins setter as the current time plus that many minutes, so it is only
    ''' meaningful once CacheExpiryMins has been given a value.
    ''' </summary>
    Public Property ExpiryDateTime As Date
    ' *************************************************************************************
    ' End Cache Related Properties
    ' *************************************************************************************

    ' *************************************************************************************
    ' Begin Error Related Properties
    ' *************************************************************************************
    Public Property ErrorNumber As Integer?
    Public Property ErrorType As Enums.ErrorType
    Public Property ErrorTypeName As String
    ''' <summary>
    ''' Milliseconds, filled by Finalise only when it receives a start timer; otherwise it stays
    ''' Nothing.
    ''' </summary>
    Public Property ExecutionTime As Integer?
    ' *************************************************************************************
    ' End Error Related Properties
    ' *************************************************************************************

    ' *************************************************************************************
    ' Begin Calculated Properties
    ' *************************************************************************************
    Private Property ErrorMessageText As String
    ''' <summary>
    ''' Names the operation in logs and messages: failures raised by the DAL itself use
    ''' "RootName.Get" (e.g. RootName "Customer" gives "Customer.Get"), a raw select uses a fixed
    ''' label, and everything else uses the procedure name.
    ''' </summary>
    Public ReadOnly Property EventName As String
      Get
        If ErrorType = Enums.ErrorType.DALException OrElse ErrorType = Enums.ErrorType.DALValidation Then
          ' ErrorMessage was set by the DAL itself
          Return String.Format("{0}.Get", RootName)
        ElseIf SelectCommand IsNot Nothing Then
          Return "Execute SQL Select"
        Else
          Return ProcName
        End If
      End Get
    End Property
    ''' <summary>
    ''' The SQL text for a raw select, otherwise a rendering of the procedure call and its
    ''' parameters produced by ParameterHelper; this is what gets logged and shown after "SQL:".
    ''' </summary>
    Public ReadOnly Property ParameterText As String
      Get
        If SelectCommand IsNot Nothing Then
          Return SelectCommand
        Else
          Return ParameterHelper.ParameterText(ProcName, Parameters)
        End If
      End Get
    End Property
    ''' <summary>
    ''' Layout is the event name, a blank line, "TypeName: message", another blank line, then "SQL:
    ''' " with ParameterText.
    ''' </summary>
    Public ReadOnly Property ExtendedErrorMessage As String
      Get
        Return String.Format("Failed to execute '{0}'{1}{2}{3}: {4}{5}{6}SQL: {7}",
        EventName, vbCrLf, vbCrLf, ErrorTypeName, ErrorMessageText, vbCrLf, vbCrLf, ParameterText)
      End Get
    End Property
    Public ReadOnly Property UserErrorMessage As String
      Get
        ' Timeouts name ProcName and omit the server text; every other failure names EventName and
        ' appends ErrorMessageText on its own line.
        If ErrorType = Enums.ErrorType.SQLTimeout Then
          Return String.Format("An error occurred while getting data:{0}{1}* '{2}' timed out", vbCrLf, vbCrLf, ProcName)
        Else
          Return String.Format("An error occurred while getting data:{0}{1}* '{2}' failed to execute{3}{4}",
          vbCrLf, vbCrLf, EventName, vbCrLf, ErrorMessageText)
        End If
      End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when exactly one row is present, so a non-Nothing result means the
    ''' single-row expectation failed. A missing table counts as empty because RowCount reports 0.
    ''' </summary>
    Public ReadOnly Property DataErrorMessage As String
      Get
        If IsEmpty Then
          Return String.Format("An error occurred while getting data, {0} did not return any data", ProcName)
        ElseIf Not IsSingleRow Then
          Return String.Format("An error occurred while getting data, {0} did not return a single row", ProcName)
        Else
          Return Nothing
        End If
      End Get
    End Property
    ''' <summary>
    ''' Only the empty case gets the "deleted by another user" wording built from RootName; multiple
    ''' rows fall back to the technical DataErrorMessage text.
    ''' </summary>
    Public ReadOnly Property UserDataErrorMessage As String
      Get
        If IsEmpty Then
          Return String.Format("This {0} record could not be found. It may have been deleted by another user", RootName)
        ElseIf Not IsSingleRow Then
          Return DataErrorMessage
        Else
          Return Nothing
        End If
      End Get
    End Property
    ''' <summary>
    ''' Unlike DataErrorMessage, these two return their text whatever the row count, for callers
    ''' that have already decided which case applies.
    ''' </summary>
    Public ReadOnly Property EmptyDataErrorMessage As String
      Get
        Return String.Format("An error occurred while getting data, {0} did not return any data", ProcName)
      End Get
    End Property
    Public ReadOnly Property SingleRowDataErrorMessage As String
      Get
        Return String.Format("An error occurred while getting data, {0} did not return a single row", ProcName)
      End Get
    End Property
    ''' <summary>
    ''' The user's text for a result with no rows; recordName, or else RootName, names the record.
    ''' </summary>
    Public Function EmptyUserDataErrorMessage(recordName As String) As String
      Return String.Format("This {0} record could not be found. It may have been deleted by another user", If(recordName, RootName))
    End Function
    ''' <summary>
    ''' The user's text for a result that is not a single row; recordName, or else the procedure,
    ''' names what was read.
    ''' </summary>
    Public Function SingleRowUserDataErrorMessage(recordName As String) As String
      Return String.Format("An error occurred while getting data, {0} did not return a single row", If(recordName, ProcName))
    End Function
    ''' <summary>
    ''' Hands out a copy so callers can change or dispose the result without altering the table held
    ''' by this item; Nothing when no data is held.
    ''' </summary>
    Public ReadOnly Property Data As DataTable
      Get
        Return MasterData?.Copy()
      End Get
    End Property

    ''' <summary>
    ''' Depends only on ErrorNumber. Finalise sets -1 for DAL validation failures, so those also
    ''' count as unsuccessful.
    ''' </summary>
    Public ReadOnly Property Success As Boolean
      Get
        Return Not ErrorNumber.HasValue
      End Get
    End Property

    Public ReadOnly Property IsProcedureNotFound As Boolean
      Get
        ' Nullable Equals is False when ErrorNumber has no value, so only a recorded number of
        ' 2812 makes this True.
        Return ErrorNumber.Equals(2812)
      End Get
    End Property

    ''' <summary>
    ''' Never actually returns Nothing: with no table it yields 0, so items cleared by Finalise read
    ''' as empty.
    ''' </summary>
    Public ReadOnly Property RowCount As Integer?
      Get
        If MasterData IsNot Nothing AndAlso MasterData.Rows IsNot Nothing Then
          Return MasterData.Rows.Count
        Else
          Return 0
        End If
      End Get
    End Property

    Public ReadOnly Property IsSingleRow As Boolean
      Get
        Return RowCount.Equals(1)
      End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
      Get
        Return RowCount.Equals(0)
      End Get
    End Property

    Private _cacheExpiryMins As Integer? = Nothing
    Public Property CacheExpiryMins As Integer?
      Get
        Return _cacheExpiryMins
      End Get
      Set(value As Integer?)
        ' Assigning a value also stamps ExpiryDateTime from the current clock. Finalise assigns 0
        ' on failure, which makes the item expire at once; assigning Nothing leaves the previous
        ' expiry untouched.
        If value.HasValue Then
          ExpiryDateTime = Date.Now.AddMinutes(value.Value)
        End If
        _cacheExpiryMins = value
      End Set
    End Property

    ' *************************************************************************************
    ' End Calculated Properties
    ' *************************************************************************************

    Public Sub New()

    End Sub

    Public Sub New(data As DataTable)
      Me.MasterData = data
    End Sub

    ''' <summary>
    ''' Goes through the CacheExpiryMins property rather than the field, so ExpiryDateTime is
    ''' computed here as well.
    ''' </summary>
    Public Sub New(data As DataTable, id As Long, cacheExpiryMins As Integer?)
      Me.MasterData = data
      Me.CacheItemID = id
      Me.CacheExpiryMins = cacheExpiryMins
    End Sub

    ''' <summary>
    ''' Reads fieldName from the first row. A failed call or a non-single row (when validation is
    ''' on) raises ScreenDataException built from this item. Any other error, such as a missing
    ''' column or a null into a non-nullable T, is wrapped with the field name and ParameterText.
    ''' </summary>
    Public Function GetSingleValue(Of T)(fieldName As String, Optional isValidateSingleRow As Boolean = True) As T
      Try
        If Not Success Then
          Throw New ScreenDataException(Me, False)
        End If

        If isValidateSingleRow Then
          If Not IsSingleRow Then
            Throw New ScreenDataException(Me, True)
          End If
        Else
          ' With validation off, an empty table yields Nothing, which is the default of T (0 for
          ' numbers, Nothing for reference types). Extra rows are ignored.
          If MasterData.Rows.Count = 0 Then Return Nothing
        End If

        ' DataRow.Field converts DBNull to Nothing for reference and nullable types but throws for
        ' a non-nullable value type, which the general Catch below then wraps.
        Return MasterData.Rows(0).Field(Of T)(fieldName)
      Catch ex As ScreenDataException
        Throw ex
      Catch ex As Exception
        Throw New ScreenDataException(String.Format("An error occurred while getting the value of '{0}':{1}{2}{3}", fieldName, vbNewLine, vbNewLine, ex.Message), False, ex, ParameterText)
      End Try
    End Function

    ''' <summary>
    ''' Only one failure source is used, in this order of precedence: sqlException, then exception,
    ''' then errorMessage. Every failure path clears MasterData and sets CacheExpiryMins to 0, so a
    ''' failed result carries no data and expires immediately.
    ''' </summary>
    Friend Sub Finalise(Optional webUserName As String = Nothing, Optional startTimer As Long? = Nothing,
      Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlException = Nothing)
      If sqlException IsNot Nothing Then
        ' Mono's SqlException.Message repeats every server error after the composed text, so the
        ' text is built from the errors themselves, one per line, as .NET composes Message.
        ErrorMessageText = String.Join(vbCrLf, sqlException.Errors.Cast(Of SqlError)().Select(Function(e) e.Message))
        ErrorNumber = sqlException.Number
        CacheExpiryMins = 0
        MasterData = Nothing
        ' Error 50000 whose message starts with "*" is treated as a validation message raised by
        ' the procedure. Number -2 is classified as a timeout, and anything else as a general SQL
        ' exception.
        If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
          ErrorType = Enums.ErrorType.SQLValidation
          ErrorTypeName = "SQL Validation"
        ElseIf ErrorNumber = -2 Then
          ErrorType = Enums.ErrorType.SQLTimeout
          ErrorTypeName = "SQL Timeout"
        Else
          ErrorType = Enums.ErrorType.SQLException
          ErrorTypeName = "SQL Exception"
        End If
      ElseIf exception IsNot Nothing Then
        ErrorMessageText = exception.Message
        ErrorNumber = exception.HResult
        CacheExpiryMins = 0
        MasterData = Nothing
        ErrorTypeName = "DAL Exception"
        ErrorType = Enums.ErrorType.DALException
      ElseIf errorMessage IsNot Nothing Then
        ErrorMessageText = errorMessage
        ErrorNumber = -1
        CacheExpiryMins = 0
        MasterData = Nothing
        ErrorTypeName = "DAL Validation"
        ErrorType = Enums.ErrorType.DALValidation
      End If

      If startTimer.HasValue Then
        ' startTimer is expected in Date ticks (100 ns units). For example, a difference of
        ' 25,000,000 ticks gives 2500 ms.
        ExecutionTime = CInt(TimeSpan.FromTicks(Date.Now.Ticks - CType(startTimer, Long)).TotalMilliseconds)
      End If

      ' With no error and no start timer, ExecutionTime is Nothing, so the nullable comparison
      ' below yields Nothing, which If treats as False and no performance entry is written.
      If ErrorNumber IsNot Nothing Then
        ' Log the error to the DB to ensure it is not lost (raised by any method) - importantly, a connection is NOT required for this
        RennoNor.DataLayer.ErrorLog.Save(Nothing, ErrorNumber, ErrorMessageText, ErrorType, EventName, ExecutionTime, ParameterText, webUserName)
      ElseIf SelectCommand Is Nothing AndAlso (ExecutionTime / 1000 >= PerformanceLogThreshold) Then
        ' Log performance to the DB (only if no error) - only log if there isn't a SelectCommand as they aren't profiled
        RennoNor.DataLayer.ErrorLog.Save(Nothing, Nothing, String.Format("Row Count: {0}", RowCount), Enums.ErrorType.SQLPerformance, ProcName, ExecutionTime, ParameterText, webUserName)
      End If
    End Sub

  End Class
End Namespace
