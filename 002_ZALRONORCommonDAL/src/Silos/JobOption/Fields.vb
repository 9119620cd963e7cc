' Field names used both for creating parameters and for the '@'-prefixed output lookup.
Namespace Silos.JobOption
    Public Module Fields
        Public JOBID As String = "JOBID"
        Public JOBOPTIONID As String = "JOBOPTIONID"
        Public NOTES As String = "NOTES"
        Public OPTIONNO As String = "OPTIONNO"
        Public PRICEEXCVAT As String = "PRICEEXCVAT"
    End Module
End Namespace
