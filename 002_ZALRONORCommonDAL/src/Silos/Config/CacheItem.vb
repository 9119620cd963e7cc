' Clears a fixed set of in-memory data-layer caches, and defines the cache entry for Config rows
' together with the column-name strings used to read them. ExpireSaveRelatedCache empties every
' listed CacheItemList in one pass. CacheItem holds a cached DataTable in MasterData plus the
' procedure metadata inherited from Framework.CacheItem. ApplyLinq returns a separate item whose
' table holds only the rows for one ConfigID, or all rows when no ConfigID is given. The Fields
' module supplies the CONFIGID column name that the filter reads.
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL.Helpers

Namespace Silos.Config

    Public Class CacheExpiry
        ''' <summary>
        ''' Clears the CacheItemList of each data-layer object named below, so the next request for
        ''' any of them has nothing cached to return; the Config list itself is among them.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Sets the shared flag on every call with no condition, in the middle of the clears;
            ' nothing here reads it back.
            Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Analysis.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Delivery.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_GridList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Quote.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Quote_Editor.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Quote_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Quote_Report.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Quote_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotTwoFactorSent.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBUser_IsNotVerified.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBUser_IsPasswordResetRequired.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SQLUser_Inactive.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SQLUser_IsMissing.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        End Sub
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Builds a new empty list on each read, so it adds nothing to LinqParameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim lParams As New List(Of SqlClient.SqlParameter)
                Return lParams
            End Get
        End Property

        ''' <summary>
        ''' Nothing means no ConfigID filter is wanted.
        ''' </summary>
        Public Property ConfigID As Integer?

        ''' <summary>
        ''' Built fresh on each read: one ConfigID parameter taken from Me.ConfigID, then whatever
        ''' SQLParameters returns, so Count is always at least 1.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim lParams As New List(Of SqlClient.SqlParameter)

                lParams.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.Input, Me.ConfigID))

                lParams.AddRange(Me.SQLParameters)
                Return lParams
            End Get
        End Property

        ''' <summary>
        ''' Returns a new CacheItem and leaves this one unchanged; the filter uses the ConfigID
        ''' argument, not Me.ConfigID. Example: MasterData rows with CONFIGID 1, 2 and 3 give one
        ''' row for ApplyLinq(2), an empty table with the same columns for ApplyLinq(5), and all
        ''' three rows for ApplyLinq(Nothing).
        ''' </summary>
        Public Function ApplyLinq(ByVal ConfigID As Integer?) As CacheItem
            Dim cloneItem As New CacheItem
            cloneItem.ConfigID = ConfigID

            ' Carries over the identity, expiry and procedure metadata so the clone describes the
            ' same cached call as this item.
            cloneItem.CacheItemID = Me.CacheItemID
            cloneItem.CacheExpiryMins = Me.CacheExpiryMins
            cloneItem.ExpiryDateTime = Me.ExpiryDateTime
            cloneItem.ProcName = Me.ProcName
            cloneItem.RootName = Me.RootName

            ' Each use of LinqParameters runs the getter again and builds a new list.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' When the argument is Nothing the condition is True for every row, so no row
                    ' is dropped; otherwise only rows whose CONFIGID equals the argument are kept.
                    filteredRows = From row As DataRow In MasterData
                                   Where (If(cloneItem.ConfigID IsNot Nothing, cloneItem.ConfigID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONFIGID) = cloneItem.ConfigID, True))
                                   Select row

                Catch ex As Exception
                    ' The new message names Config, and the original error is kept as the inner
                    ' exception.
                    Throw New Exception("Linq filtering exception for " & "Config", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result goes to the
                ' Clone branch instead of being copied.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    cloneItem.MasterData = filteredRows.CopyToDataTable
                Else
                    ' DataTable.Clone copies the columns and no rows, so callers still get the
                    ' expected schema when nothing matches.
                    cloneItem.MasterData = MasterData.Clone
                End If
            Else
                'If no parameters provided, just return entire cache item.
                cloneItem.MasterData = Me.MasterData.Copy
            End If

            ' The clone owns a new DataTable, so callers can change its rows without touching the
            ' cached MasterData.
            Return cloneItem
        End Function

    End Class

    ''' <summary>
    ''' Column names for the Config table; each value equals its field name, and CONFIGID is the one
    ''' the ApplyLinq filter reads.
    ''' </summary>
    Public Module Fields

        Public ADDITIONALREPORTIMAGE As String = "ADDITIONALREPORTIMAGE"
        Public ALERTEMAILADDRESS As String = "ALERTEMAILADDRESS"
        Public APPID As String = "APPID"
        Public APPLICATIONCOLOR As String = "APPLICATIONCOLOR"
        Public APPLICATIONIMAGE As String = "APPLICATIONIMAGE"
        Public BACKUPDATETIME As String = "BACKUPDATETIME"
        Public BACKUPFILEFOLDER As String = "BACKUPFILEFOLDER"
        Public BACKUPMAXNOOFUPLOAD As String = "BACKUPMAXNOOFUPLOAD"
        Public BCPROOT As String = "BCPROOT"
        Public BLOBSTORAGEREMOTESERVERID As String = "BLOBSTORAGEREMOTESERVERID"
        Public CCEMAILADDRESS As String = "CCEMAILADDRESS"
        Public COMPANYADDRESSDETAILS As String = "COMPANYADDRESSDETAILS"
        Public COMPANYCONTACTDETAILS As String = "COMPANYCONTACTDETAILS"
        Public COMPANYFOOTER As String = "COMPANYFOOTER"
        ''' <summary>
        ''' Read by ApplyLinq through row.Field(Of Integer?), so the column may hold nulls.
        ''' </summary>
        Public CONFIGID As String = "CONFIGID"
        Public CURRENTDATETIME As String = "CURRENTDATETIME"
        Public DATABASEID As String = "DATABASEID"
        Public DEFAULTSIGNATURE As String = "DEFAULTSIGNATURE"
        Public DEPLOYMENTDATETIME As String = "DEPLOYMENTDATETIME"
        Public INITIALJOBNO As String = "INITIALJOBNO"
        Public INITIALPURCHASEORDERNO As String = "INITIALPURCHASEORDERNO"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public ISSECURITYREFRESH As String = "ISSECURITYREFRESH"
        Public JOBFOOTERTEXT As String = "JOBFOOTERTEXT"
        Public PASSWORDEXPIRYDAYS As String = "PASSWORDEXPIRYDAYS"
        Public PASSWORDEXPIRYNOTIFYDAYS As String = "PASSWORDEXPIRYNOTIFYDAYS"
        Public PASSWORDMAXCHANGESPERDAY As String = "PASSWORDMAXCHANGESPERDAY"
        Public PASSWORDMAXLENGTH As String = "PASSWORDMAXLENGTH"
        Public PASSWORDMINLENGTH As String = "PASSWORDMINLENGTH"
        Public PASSWORDREQLOWER As String = "PASSWORDREQLOWER"
        Public PASSWORDREQNUMBER As String = "PASSWORDREQNUMBER"
        Public PASSWORDREQSYMBOL As String = "PASSWORDREQSYMBOL"
        Public PASSWORDREQUPPER As String = "PASSWORDREQUPPER"
        Public QUOTEFOOTERTEXT As String = "QUOTEFOOTERTEXT"
        Public REPORTIMAGE As String = "REPORTIMAGE"
        Public SECURITYREMOTESERVERID As String = "SECURITYREMOTESERVERID"
        Public TESTEMAILADDRESS As String = "TESTEMAILADDRESS"
        Public APPNAMESPACE As String = "APPNAMESPACE"
        Public DOWNLOADURL As String = "DOWNLOADURL"
        Public ELEVATEDAZURELEVELNAME As String = "ELEVATEDAZURELEVELNAME"
        Public WEBAPPLICATIONHEADERBACKCOLOR As String = "WEBAPPLICATIONHEADERBACKCOLOR"
        Public WEBAPPLICATIONHEADERFORECOLOR As String = "WEBAPPLICATIONHEADERFORECOLOR"
        Public WEBREMOTESERVERID As String = "WEBREMOTESERVERID"
        Public ISAUTOLOGOUT As String = "ISAUTOLOGOUT"
        Public MAXINACTIVITYMINS As String = "MAXINACTIVITYMINS"
        Public WEBAPPLICATIONBACKCOLOR As String = "WEBAPPLICATIONBACKCOLOR"
        Public WEBAPPLICATIONBUTTONBACKCOLOR As String = "WEBAPPLICATIONBUTTONBACKCOLOR"
        Public WEBAPPLICATIONBUTTONFORECOLOR As String = "WEBAPPLICATIONBUTTONFORECOLOR"
        Public WEBAPPLICATIONFILTERBACKCOLOR As String = "WEBAPPLICATIONFILTERBACKCOLOR"
        Public WEBAPPLICATIONFILTERFORECOLOR As String = "WEBAPPLICATIONFILTERFORECOLOR"
        Public WEBAPPLICATIONFORECOLOR As String = "WEBAPPLICATIONFORECOLOR"
        Public WEBAPPLICATIONREADONLYCOLOR As String = "WEBAPPLICATIONREADONLYCOLOR"
        Public WEBIMAGE As String = "WEBIMAGE"
        Public WEBIMAGESMALL As String = "WEBIMAGESMALL"
        Public TWOFACTOREXPIRYDAYS As String = "TWOFACTOREXPIRYDAYS"
        Public WEBICON As String = "WEBICON"
        Public WEBAPPLICATIONMENUBACKCOLOR As String = "WEBAPPLICATIONMENUBACKCOLOR"
        Public WEBAPPLICATIONMENUFORECOLOR As String = "WEBAPPLICATIONMENUFORECOLOR"
        Public ISWEBSITEACTIONNOTIFICATION As String = "ISWEBSITEACTIONNOTIFICATION"
        Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
    End Module

End Namespace
