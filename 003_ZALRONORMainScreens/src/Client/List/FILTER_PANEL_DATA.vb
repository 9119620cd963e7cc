' Holds the cached lookup lists behind the client list's two filter combo boxes and checks whether
' they are still usable. For each combo box whose current permission is List, IsValid needs its
' cache item to be set, still present in the data layer cache and not expired. A failing item is
' cleared and False is returned. Combo boxes with other permissions are skipped, and the
' module-level items are shared by every caller.
Namespace Client.List
Module FILTER_PANEL_DATA

#Region " Variables ( Control Fields ) "

    'ClientTypeIDFilterComboBox
    Property ClientTypeID_CACHEITEM As Common.DAL.Framework.CacheItem

    'AccountManagerUIDFilterComboBox
    Property AccountManagerUID_CACHEITEM As Common.DAL.Framework.CacheItem

#End Region

#Region " CheckData "

    Public Function IsValid(ByVal fields As Screens.Client.List.Fields) As Boolean


        'ClientTypeIDFilterComboBox
        Dim ClientTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = fields.ClientTypeIDFilterComboBox
        If ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.List Then
            If ClientTypeID_CACHEITEM Is Nothing Then Return False
            ' An expiry equal to the current time already counts as expired.
            If Not Common.Helpers.RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) Or _
                 ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                ClientTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'AccountManagerUIDFilterComboBox
        Dim AccountManagerUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = fields.AccountManagerUIDFilterComboBox
        If AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.List Then
            If AccountManagerUID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) Or _
                 AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                AccountManagerUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Also reached when neither combo box has List permission, even if both items are Nothing.
        Return True

    End Function

#End Region

End Module
End Namespace
