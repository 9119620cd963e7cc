' Names the columns of the stock-take list result as strings, so code that reads rows uses one
' spelling; ApplyLinq reads ISUNCONFIRMED and LOCATIONID by these names when it filters cached
' tables.
Imports System.Data.SqlClient
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Silos.StockTake_List
    Public Module Fields

        Public ADDEDDATETIME As String = "ADDEDDATETIME"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
        Public LOCATIONID As String = "LOCATIONID"
        Public STOCKTAKEID As String = "STOCKTAKEID"
        Public STOCKTAKENO As String = "STOCKTAKENO"
        Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
        Public CONFIRMEDBYUSERDISPLAYNAME As String = "CONFIRMEDBYUSERDISPLAYNAME"

    End Module
End Namespace
