Namespace Silos.Client
''' <summary>
''' Column names of the usp_GetClient result.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is its own field name, all in capitals, and names a column of the usp_GetClient
    ''' result. DataTable column lookup by name falls back to a case-insensitive match, so these
    ''' values also find columns returned in other casing.
    ''' </summary>
    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    Public ACCOUNTREF As String = "ACCOUNTREF"
    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    ''' <summary>
    ''' CLIENTID names a result column. The key of a cached Client entry is the CacheItem property
    ''' ClientID, which is sent to the procedure as the ClientID parameter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTSHORTNAME As String = "CLIENTSHORTNAME"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CONTACTCOUNT As String = "CONTACTCOUNT"
    Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
    Public COUNTY As String = "COUNTY"
    Public ISACTIVE As String = "ISACTIVE"
    Public KEYCONTACTEMAIL As String = "KEYCONTACTEMAIL"
    Public KEYCONTACTNAME As String = "KEYCONTACTNAME"
    Public KEYCONTACTPHONE As String = "KEYCONTACTPHONE"
    Public MAINADDRESSID As String = "MAINADDRESSID"
    Public MAINFAX As String = "MAINFAX"
    Public MAINPHONE As String = "MAINPHONE"
    Public NOTES As String = "NOTES"
    Public POSTCODE As String = "POSTCODE"
    Public TOWN As String = "TOWN"
    Public VATNO As String = "VATNO"
End Module
End Namespace
