' Declares an empty CacheExpiry class, placed in the Job_ByPurchaseOrder namespace unless
' APIEdition is defined.
Imports ZALRONOR.Common.DAL.Silos.Job_ByPurchaseOrder
Imports Newtonsoft.Json
Imports ZALRONOR.Common.DAL.Framework

#If Not APIEdition Then
Namespace Silos.Job_ByPurchaseOrder
#End If
    Public Class CacheExpiry
    End Class
#If Not APIEdition Then
End Namespace
#End If
