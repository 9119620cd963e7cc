' Names the columns of the JobProduct_Required result set, each string equal to its field name.
Option Explicit On
Option Strict On

Namespace Silos.JobProduct_Required

    Public Module Fields
        Public JOBID As String = "JOBID"
        Public JOBTEXT As String = "JOBTEXT"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTOPTIONID As String = "PRODUCTOPTIONID"
    End Module

End Namespace
