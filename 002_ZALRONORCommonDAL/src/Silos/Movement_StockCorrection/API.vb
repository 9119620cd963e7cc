' Runs the stock-correction movement procedure, sending an actual quantity with product, option,
' stock location and notes, and returns the movement ID it reports in a ProcResult. Each Execute
' gets its own connection and command, which are disposed in a Finally block. Server messages are
' buffered through Proc_InfoMessage into _infoMessage, and CacheExpiry is called whatever the
' outcome. CacheExists and CacheItemList expose this dataset's cached entries to the data layer.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Text
Imports ZALRONOR.Common.DAL.Constants
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers
Imports ZALRONOR.Common.DAL.Helpers.Extensions
Imports ZALRONOR.Common.Helpers

Namespace Silos.Movement_StockCorrection
    Public Class API

        ''' <summary>
        ''' Supplies server, database and login details each time Execute opens a connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Reset at the start of Execute and attached to the result in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' All arguments default to Nothing. ActualQty is sent as given; the code here does no
        ''' arithmetic on it. MovementID goes in and comes back out: if the procedure writes 88,
        ''' ReturnValue is 88, and a NULL output leaves ReturnValue as Nothing. Failures after the
        ''' hourglass appears are recorded in the result, while earlier ones propagate.
        ''' </summary>
        Public Function Execute(Optional ActualQty As Decimal? = Nothing, Optional MovementID As Integer? = Nothing, Optional Notes As String = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductOptionID As Integer? = Nothing, Optional StockLocationID As Integer? = Nothing) As ProcResult
            Dim myParams As New List(Of SQLParameter)
            Dim myData As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now()
            Try
                myParams.Add(ParameterHelper.CreateParameter("ActualQty", SqlDbType.Decimal, ParameterDirection.Input, ActualQty))
                myParams.Add(ParameterHelper.CreateParameter("MovementID", SqlDbType.Int, ParameterDirection.InputOutput, MovementID))
                myParams.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                myParams.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                myParams.Add(ParameterHelper.CreateParameter("ProductOptionID", SqlDbType.Int, ParameterDirection.Input, ProductOptionID))
                myParams.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                Dim myResult As New ProcResult With
                    {
                    .ProcName = "usp_ProcessMovement_StockCorrection",
                    .RootName = "Movement_StockCorrection",
                    .Parameters = myParams,
                    .ProcType = Enums.ProcType.PROCESS,
                    .PerformanceLogThreshold = RENNONOR.DataLayer.PerformanceLogThreshold
                    }
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim myDB As New Connection
                Dim myCMD As New SqlCommand
                ' Start time is taken before the connection opens, so slow connections count
                ' toward the logged duration.
                Dim myStartTicks As Long = Date.Now().Ticks
                Try
                    _infoMessage = New StringBuilder
                    myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    myCMD.Connection = myDB.Conn
                    myCMD.CommandType = CommandType.StoredProcedure
                    myCMD.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_StockCorrection)
                    myCMD.CommandText = myResult.ProcName
                    myCMD.Parameters.AddRange(myParams.ToArray)
                    ' Hooked before ExecuteNonQuery so messages the procedure prints are captured,
                    ' and unhooked in Finally.
                    AddHandler myCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    myCMD.ExecuteNonQuery()
                    'Retrieve value for MovementID parameter
                    If myCMD.Parameters("@MovementID").Value Is DBNull.Value Then
                        myResult.ReturnValue = Nothing
                    Else
                        myResult.ReturnValue = CType(myCMD.Parameters("@MovementID").Value, Integer?)
                    End If
                    myResult.Finalise(myData, myStartTicks)
                Catch ex As SqlException
                    ' The SqlException is passed in the fifth slot of Finalise and a general
                    ' exception in the fourth, leaving the slots between them at their defaults.
                    myResult.Finalise(myData, myStartTicks, , , ex)
                Catch ex As Exception
                    myResult.Finalise(myData, myStartTicks, , ex)
                Finally
                    myResult.Information = _infoMessage
                    If myCMD.Connection IsNot Nothing Then
                        RemoveHandler myCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' This dataset's ExpireProcessRelatedCache is empty, so a correction clears no
                    ' cached lists here.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If myDB IsNot Nothing Then myDB.CloseConn()
                    myDB.Dispose()
                    myCMD.Dispose()
                End Try
                Return myResult
            Finally
                ' Hides the hourglass on every path out of the outer Try, including an exception
                ' before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

        <SuppressMessage("Globalization", "CA1304:The behavior of 'System.Collections.Generic.IEnumerable<ZALRONOR.Common.DAL.Framework.CacheItem>.Where<ZALRONOR.Common.DAL.Framework.CacheItem>(System.Func<ZALRONOR.Common.DAL.Framework.CacheItem, bool>)' could vary based on the current user's locale settings. Replace this call in 'ZALRONOR.Common.DAL.Silos.Movement_StockCorrection.API.CacheExists(System.Int64)' with a call to 'System.Collections.Generic.IEnumerable<TSource>.Where<TSource>(System.Func<TSource, bool>)', specify CultureInfo.CurrentCulture or specify CultureInfo.InvariantCulture depending on the need for, respectively, culture-sensitive or linguistic string comparison inside the 'Where<TSource>' method.", MessageId:="ZALRONOR.Common.DAL.Framework.CacheItem.Where(Of ZALRONOR.Common.DAL.Framework.CacheItem)(System.Func(Of ZALRONOR.Common.DAL.Framework.CacheItem,System.Boolean))")>
        Default Public ReadOnly Property CacheExists(ID as Long) as Boolean
            Get
                ' Counts items whose CacheItemID equals ID; the result is True only for a count of
                ' exactly one.
                Return CacheItemList.Where(Function(item) item.CacheItemID = ID).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Friend, so the data layer can inspect and clear these items outside this class.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Cache container name for this dataset.
        ''' </summary>
        Friend Property CacheName As String = "Movement_StockCorrection"
    End Class

End Namespace
