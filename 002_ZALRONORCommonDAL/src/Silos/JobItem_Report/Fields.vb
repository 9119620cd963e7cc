' Column names of the report's result set, used to read MasterData rows.
Namespace Silos.JobItem_Report

Public Module Fields


    Public ITEMTYPENAME As String = "ITEMTYPENAME"

    Public JOBID As String = "JOBID"

    Public NOTES As String = "NOTES"

End Module

End Namespace
