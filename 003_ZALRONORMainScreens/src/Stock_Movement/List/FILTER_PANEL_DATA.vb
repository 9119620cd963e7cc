' Holds one shared cache item for each of the four filter combo boxes on the stock movement list,
' and checks whether those items can still be used. IsValid checks only the boxes whose current
' permission type is RunOnly. For each of those boxes the item must exist, must still be known to
' its data layer cache, and must not have expired. A stale item is set to Nothing before IsValid
' returns False, so the caller can store a fresh one. Checking stops at the first failure, so
' later items are left untouched in that call.
Imports ZALRONOR.Main.Screens.Button_Panels.Stock_Movement
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo
Imports ZALRONOR.Common.Models.RENNONOR
Imports RalnoRo.Core.Models
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Screen
Imports Telerik.WinControls.UI
Namespace Stock_Movement.List

    ''' <summary>
    ''' Module members are shared across the whole application, so every caller reads and writes
    ''' these same four cache items.
    ''' </summary>
    Module FILTER_PANEL_DATA

        Public Property StockLocationID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductID_CACHEITEM As CacheItem
        Public Property MovementTypeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True when every RunOnly box has a live item; boxes with any other permission
        ''' type are skipped, even when their item is Nothing.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.RunOnly Then
                If StockLocationID_CACHEITEM Is Nothing Then Return False
                ' The test uses <=, so an expiry time equal to the current time already counts as
                ' expired.
                If (Not Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID)) _
                    OrElse StockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    StockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.RunOnly Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If (Not Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) _
                    OrElse ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.RunOnly Then
                If ProductID_CACHEITEM Is Nothing Then Return False
                If (Not Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID)) _
                    OrElse ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.MovementTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.RunOnly Then
                If MovementTypeID_CACHEITEM Is Nothing Then Return False
                If (Not Common.Helpers.RENNONOR.DataLayer.MovementType.CacheExists(MovementTypeID_CACHEITEM.CacheItemID)) _
                    OrElse MovementTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    MovementTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

End Namespace
