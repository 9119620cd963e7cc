' Decides whether the cached supplier-type data behind the filter panel's type combo box can still
' be used. The check applies only when that combo box has full permission; any other permission
' level returns True without looking at the cache.
Imports ZALRONOR.Common.DAL
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Entities.BusinessObjects
Imports ZALRONOR.Common.Helpers

Namespace Supplier.List

    Friend Module FILTER_PANEL_DATA
        Public Property SupplierTypeID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            If fields.SupplierTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

                If SupplierTypeID_CACHEITEM Is Nothing Then Return False

                If Not ZALRONOR.Common.Helpers.RENNONOR.DataLayer.SupplierType.CacheExists(SupplierTypeID_CACHEITEM.CacheItemID) Or _
                    Not SupplierTypeID_CACHEITEM.ExpiryDateTime > DateTime.Now Then
                    ' Clearing the shared reference makes every later call fail at the Nothing
                    ' check until a new cache item is assigned.
                    SupplierTypeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True

        End Function

    End Module

End Namespace
