' Names the columns of the client-list result set, which CacheItem.ApplyLinq uses to read each
' row's account manager, client type and active flag.
Namespace Silos.Client_List
Public Module Fields


	Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"


	Public CLIENTID As String = "CLIENTID"


	Public CLIENTNAME As String = "CLIENTNAME"


	Public CLIENTTYPEID As String = "CLIENTTYPEID"


	Public CLIENTTYPENAME As String = "CLIENTTYPENAME"


	Public ISACTIVE As String = "ISACTIVE"


	Public KEYCONTACTEMAIL As String = "KEYCONTACTEMAIL"


	Public KEYCONTACTNAME As String = "KEYCONTACTNAME"


	Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"


End Module
End Namespace
