' Holds shared cache-item references for the stock-required list screen's grid and filter panel,
' and checks whether those cached entries can still be used. Grid_DATA.IsValid checks the main
' item against the Movement_CurrentStockReq cache and an optional child item against the
' JobProduct_StockRequiredList cache. FILTER_PANEL_DATA.IsValid checks each filter combo's item,
' but only for combos whose permission is Read. Both checks clear any item found missing or
' expired, so later calls return False until a caller assigns a fresh one.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.DAL

Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.Common.Extensions
Imports RalnoRo.WinForms.Interfaces

Namespace StockRequired.List

	Module Grid_DATA
        ''' <summary>
        ''' Module-level state, so every caller in the process sees and replaces the same pair of
        ''' items.
        ''' </summary>
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ChildCacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or does not short-circuit, so ExpiryDateTime is read even when the cache entry is
            ' gone. An expiry equal to now counts as expired: expiry 10:00 checked at 10:00 clears
            ' the item and returns False.
            If Not RENNONOR.DataLayer.Movement_CurrentStockReq.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' The child item is optional; when it is Nothing, the main item alone decides the
            ' result.
            If ChildCacheItem IsNot Nothing Then

                ' A stale child is cleared but the main item is kept, so a caller only needs to
                ' reload the child.
                If Not RENNONOR.DataLayer.JobProduct_StockRequiredList.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
                    ChildCacheItem = Nothing
                    Return False
                End If


            End If
            Return True
        End Function



	End Module


	Module FILTER_PANEL_DATA
        Public Property ProductTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ProductID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property SupplierID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property ClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Property JobID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks run in a fixed order and stop at the first failure, so items after the failing
        ''' one are neither checked nor cleared in that call.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            ' Combos with any permission other than Read are skipped, so their cache item may be
            ' Nothing without failing validation.
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                ' A missing item fails without clearing anything, since there is nothing to drop.
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProductIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ProductID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If SupplierID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) Or SupplierID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SupplierID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ClientID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If JobID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) Or JobID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    JobID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every Read-permission combo has a live, unexpired cache item.
            Return True
        End Function

	End Module


    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
            Me.HasSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    End Class
End Namespace
