Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports RalnoRo.WinForms.Mixins
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.ScreenControllers
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Interfaces

Imports ZALRONOR.Common

Namespace Product.List

  ''' <summary>
  ''' Module members are shared, so this one cache serves every product list screen in the process.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      'TO PREVENT RE-SELECTING FROM THE DB WHEN THE DATA IS STILL VALID
      '1. Check to see if the cache is empty
      If CacheItem Is Nothing Then
        Return False
      End If

      '2. Check to see if the cache id is still valid
      If Common.Helpers.RENNONOR.DataLayer.Product_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime < DateTime.Now Then
        CacheItem = Nothing   'NB: We need to set CacheItem to nothing so we ensure any further Data requests pull from the Database
        Return False
      End If

      Return True
    End Function

  End Module


  Module FILTER_PANEL_DATA

    Public Property ProductTypeID_CACHEITEM() As CacheItem
    Public Property SupplierID_CACHEITEM() As CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean

      ' Only a combo with Select permission needs cached list data. A combo with any other
      ' permission is skipped, so its cache item may be Nothing and this still returns True.
      If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Select Then
        If ProductTypeID_CACHEITEM Is Nothing Then Return False
        ' Or evaluates both sides, so ExpiryDateTime is read even when CacheExists is False; the
        ' Nothing check above keeps that read valid.
        If (Common.Helpers.RENNONOR.DataLayer.ProductType.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False Or ProductTypeID_CACHEITEM.ExpiryDateTime < DateTime.Now) Then
          ProductTypeID_CACHEITEM = Nothing
          ' Returning early leaves the supplier cache unchecked and untouched.
          Return False
        End If
      End If

      If fields.SupplierIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Select Then
        If SupplierID_CACHEITEM Is Nothing Then Return False
        If (Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) = False Or SupplierID_CACHEITEM.ExpiryDateTime < DateTime.Now) Then
          SupplierID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

  Public Class SpawnParameters

    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Starts False until a caller sets a spawn value.
    ''' </summary>
    Public Sub New()
      HasSpawnCallValue = False
    End Sub

  End Class


End Namespace
