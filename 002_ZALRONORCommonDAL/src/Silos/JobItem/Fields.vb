' Upper-case column-name constants for job item data, each equal to its name.
Namespace Silos.JobItem
  Public Module Fields
    Public ITEMTYPEID As String = "ITEMTYPEID"
    Public JOBID As String = "JOBID"
    Public JOBITEMID As String = "JOBITEMID"
    Public NOTES As String = "NOTES"
  End Module
End Namespace
