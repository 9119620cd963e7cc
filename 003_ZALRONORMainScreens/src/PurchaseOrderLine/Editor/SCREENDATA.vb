' Keeps cached data handles for a purchase order line screen and for three combo box lists, plus a
' parameter object used when opening that screen. IsValid checks the main cache first, then each
' combo cache that is set. It clears the first one found missing from its data layer or expired,
' and returns False. SpawnParameters uses HasSpawnCallValue to record whether any ID was ever
' supplied.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Modules
Imports ZALRONOR.Common.Modules.Shared
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces

Namespace PurchaseOrderLine.Editor
	Module SCREENDATA
		Public Property CacheItem As CacheItem
		
		Public Property ProductTypeIDComboBox_CACHEITEM As CacheItem
		
		Public Property SupplierProductIDComboBox_CACHEITEM As CacheItem
		
		Public Property ProductOptionIDComboBox_CACHEITEM As CacheItem
		
		Public Function IsValid() As Boolean
			' Without the main cache the data is invalid, while combo caches left at Nothing are
			' skipped rather than treated as failures.
			If CacheItem Is Nothing Then Return False
			' VB's Or does not short-circuit, so the CacheExists lookup and the expiry test both
			' run. An expiry exactly equal to Date.Now counts as expired.
			If Not DataLayer.PurchaseOrderLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			If Not ProductTypeIDComboBox_CACHEITEM Is Nothing Then
				If Not DataLayer.ProductType.CacheExists(ProductTypeIDComboBox_CACHEITEM.CacheItemID) Or ProductTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ProductTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If Not SupplierProductIDComboBox_CACHEITEM Is Nothing Then
				If Not DataLayer.SupplierProduct_SimpleList.CacheExists(SupplierProductIDComboBox_CACHEITEM.CacheItemID) Or SupplierProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					SupplierProductIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If Not ProductOptionIDComboBox_CACHEITEM Is Nothing Then
				If Not DataLayer.ProductOption.CacheExists(ProductOptionIDComboBox_CACHEITEM.CacheItemID) Or ProductOptionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ProductOptionIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			' Each check returns at its first failure, so if the ProductType cache is cleared, an
			' expired SupplierProduct or ProductOption cache stays set until a later call reaches
			' it.
			Return True
		End Function
		
	End Module
	
	Public Class SpawnParameters
		Implements ISpawnParameters
		
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		
		Private _PurchaseOrderID As System.Nullable(Of Integer) = Nothing
		Public Property PurchaseOrderID As System.Nullable(Of Integer)
			
			Get
				Return Me._PurchaseOrderID
			End Get
			Set
				
				Me._PurchaseOrderID = Value
				' Setters only ever raise the flag, so assigning Nothing afterwards leaves
				' HasSpawnCallValue True.
				If Value.HasValue Then HasSpawnCallValue = True
				
			End Set
			
		End Property
		
		Private _PurchaseOrderLineID As System.Nullable(Of Integer) = Nothing
		Public Property PurchaseOrderLineID As System.Nullable(Of Integer)
			
			Get
				Return Me._PurchaseOrderLineID
			End Get
			Set
				
				Me._PurchaseOrderLineID = Value
				If Value.HasValue Then HasSpawnCallValue = True
				
			End Set
			
		End Property
		
		Private _SupplierID As System.Nullable(Of Integer) = Nothing
		Public Property SupplierID As System.Nullable(Of Integer)
			
			Get
				Return Me._SupplierID
			End Get
			Set
				
				Me._SupplierID = Value
				If Value.HasValue Then HasSpawnCallValue = True
				
			End Set
			
		End Property
		
	End Class
	
End Namespace
