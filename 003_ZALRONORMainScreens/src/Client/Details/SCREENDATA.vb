' Keeps the cache items behind the client details data, its contact and contact log grids, and the
' contact log filter, one module each, and lets callers ask whether those items are still usable.
' Each IsValid runs a single-pass Do block: any failed check exits it with False, and reaching the
' end returns True. An item is stale when the data layer no longer reports its CacheItemID or its
' ExpiryDateTime has passed. A stale item is set to Nothing, so later calls fail at the null
' check.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers

Namespace Client.Details

    Friend Module SCREENDATA

#Region "Cache Item Declarations"

        Public Property CacheItem As CacheItem
        Public Property AccountManagerUIDComboBox_CACHEITEM As CacheItem
        Public Property ClientTypeIDComboBox_CACHEITEM As CacheItem

#End Region

        Public Function IsValid() As Boolean

            Dim __returnValue As Boolean = False

            Do

                If CacheItem Is Nothing Then Exit Do
                ' Or evaluates both sides, so CacheExists is queried even when the expiry test
                ' already failed. The colon puts both the reset and Exit Do inside the Then
                ' clause.
                If RENNONOR.DataLayer.Client.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then CacheItem = Nothing : Exit Do
                ' A combo box item that was never set is skipped. One that has gone stale is
                ' cleared and makes the whole check return False, even when CacheItem itself is
                ' current.
                If AccountManagerUIDComboBox_CACHEITEM IsNot Nothing Then If RENNONOR.DataLayer.DBUser_List.CacheExists(AccountManagerUIDComboBox_CACHEITEM.CacheItemID) = False Or AccountManagerUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then AccountManagerUIDComboBox_CACHEITEM = Nothing : Exit Do
                If ClientTypeIDComboBox_CACHEITEM IsNot Nothing Then If RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeIDComboBox_CACHEITEM.CacheItemID) = False Or ClientTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then ClientTypeIDComboBox_CACHEITEM = Nothing : Exit Do
                __returnValue = True

                Exit Do

            Loop

            Return __returnValue

        End Function

    End Module

    Friend Module ContactGrid_DATA

#Region "Cache Item Declarations"

        Public Property CacheItem As CacheItem

#End Region

        Public Function IsValid() As Boolean

            Dim __returnValue As Boolean = False

            Do

                If CacheItem Is Nothing Then Exit Do
                If RENNONOR.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then CacheItem = Nothing : Exit Do
                __returnValue = True

                Exit Do

            Loop

            Return __returnValue

        End Function

    End Module

    Friend Module ContactLogGrid_DATA

#Region "Cache Item Declarations"

        Public Property CacheItem As CacheItem

#End Region

        Public Function IsValid() As Boolean

            Dim __returnValue As Boolean = False

            Do

                If CacheItem Is Nothing Then Exit Do
                If RENNONOR.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then CacheItem = Nothing : Exit Do
                __returnValue = True

                Exit Do

            Loop

            Return __returnValue

        End Function

    End Module

    Friend Module TAB_CONTACTLOG_FILTER_DATA

#Region "Cache Item Declarations"

        Public Property ContactID_CACHEITEM As CacheItem

#End Region

        Public Function IsValid(fields As Fields) As Boolean

            Dim __returnValue As Boolean = False

            Do

                ' The filter cache is checked only when the contact filter combo box has the Valid
                ' permission. For any other permission state the function returns True, even if
                ' ContactID_CACHEITEM is Nothing.
                If fields.ContactLog_ContactIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Valid Then
                    If ContactID_CACHEITEM Is Nothing Then Exit Do
                    If RENNONOR.DataLayer.Contact_SimpleList.CacheExists(ContactID_CACHEITEM.CacheItemID) = False Or ContactID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then ContactID_CACHEITEM = Nothing : Exit Do
                End If

                __returnValue = True

                Exit Do

            Loop

            Return __returnValue

        End Function

    End Module

End Namespace
