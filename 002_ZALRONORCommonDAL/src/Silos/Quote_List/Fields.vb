' Defines upper-case column-name strings for quote-list results, where each string's value is
' spelled exactly like its member name. Code can then look up columns by name without typing the
' literal each time.
Namespace Silos.Quote_List

    Public Module Fields
        Public BUILDTYPEID As String = "BUILDTYPEID"
        Public CABTYPEID As String = "CABTYPEID"
        Public CLIENTCONTACTNAME As String = "CLIENTCONTACTNAME"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public ENDCLIENTID As String = "ENDCLIENTID"
        Public ISACTIVE As String = "ISACTIVE"
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public PRODUCTIONYEAR As String = "PRODUCTIONYEAR"
        Public QUOTEBYUID As String = "QUOTEBYUID"
        Public QUOTEDATE As String = "QUOTEDATE"
        Public QUOTEID As String = "QUOTEID"
        Public QUOTENO As String = "QUOTENO"
        Public QUOTESTATUSID As String = "QUOTESTATUSID"
        Public QUOTESTATUSNAME As String = "QUOTESTATUSNAME"
        Public TOTALEXCVAT As String = "TOTALEXCVAT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public VEHICLEMODELID As String = "VEHICLEMODELID"
        Public VERSIONNO As String = "VERSIONNO"
        ''' <summary>
        ''' Member order has no effect on lookups, because every column is found by its name and not
        ''' by position.
        ''' </summary>
        Public QUOTEBYUSERDISPLAYNAME As String = "QUOTEBYUSERDISPLAYNAME"
    End Module

End Namespace
