' Runs the current-stock population procedure as a job. For a manual run, each filter and the
' overnight flag come from the job's parameters. For a scheduled run, every filter is Nothing and
' the overnight flag is True. The chosen values are logged in EXEC form before the call. The
' procedure result is then turned into an error result, or a completion result that carries any
' information text.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Jobs.Models

Namespace Global.ZALRONOR.Common.Jobs
Public Class Movement_PopulateCurrentStock
    Inherits BaseJob
#Region "Constructors"
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

#End Region

#Region "Public Methods"
    Public Overrides Function Execute() As JobExecutionResult
        Dim LocationID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            LocationID = GetParameter(Of Integer?)("LocationID")
        End If
        Dim ProductID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            ProductID = GetParameter(Of Integer?)("ProductID")
        End If
        Dim PurchaseOrderID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            PurchaseOrderID = GetParameter(Of Integer?)("PurchaseOrderID")
        End If
        Dim StockLocationID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            StockLocationID = GetParameter(Of Integer?)("StockLocationID")
        End If
        ' Nothing assigned to a Boolean gives False. A manual run replaces it with the parameter
        ' value, and a schedule replaces it with True below.
        Dim IsOvernight As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsOvernight = GetParameter(Of Boolean)("IsOvernight")
        End If


        ' The parameter reads above were already skipped for schedules, so these lines only
        ' restate the filters as Nothing. Their real effect is forcing IsOvernight to True.
        If _jobExecution.IsSchedule Then LocationID = Nothing
        If _jobExecution.IsSchedule Then ProductID = Nothing
        If _jobExecution.IsSchedule Then PurchaseOrderID = Nothing
        If _jobExecution.IsSchedule Then StockLocationID = Nothing
        If _jobExecution.IsSchedule Then IsOvernight = True


        AddInfo("EXEC usp_ProcessMovement_PopulateCurrentStock", False)
        ' A missing filter is logged as the word NULL, for example "@ProductID = NULL", and a set
        ' one is logged as its number. Each line is indented by GeneralHelpers.Space(3).
        AddInfo($"{GeneralHelpers.Space(3)}@LocationID = {If(LocationID Is Nothing, "NULL", LocationID.ToString())}", False)
        AddInfo($"{GeneralHelpers.Space(3)}@ProductID = {If(ProductID Is Nothing, "NULL", ProductID.ToString())}", False)
        AddInfo($"{GeneralHelpers.Space(3)}@PurchaseOrderID = {If(PurchaseOrderID Is Nothing, "NULL", PurchaseOrderID.ToString())}", False)
        AddInfo($"{GeneralHelpers.Space(3)}@StockLocationID = {If(StockLocationID Is Nothing, "NULL", StockLocationID.ToString())}", False)
        ' The overnight flag is logged as True or False, never NULL.
        AddInfo($"{GeneralHelpers.Space(3)}@IsOvernight = {IsOvernight}", False)
        ' The values passed here are exactly the ones just logged, so the log matches the call.
        Dim result As ProcResult = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(LocationID, ProductID, PurchaseOrderID, StockLocationID, IsOvernight)
        If Not result.Success Then
            Return [Error](result)
        Else
            If result.HasInformation Then
                AddInfo(result.InformationString, True)
            End If
            Return JobCompletionResult
        End If
    End Function
#End Region

#Region "Private Methods"

#End Region

End Class

End Namespace
