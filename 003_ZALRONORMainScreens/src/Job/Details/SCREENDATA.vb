' Keeps module-level cache handles for the job details screen and its item and option grids, and
' decides whether they can still be reused. Each module holds a main CacheItem, and the details
' screen also holds one handle per lookup combo box. IsValid checks the main handle against its
' data layer cache and expiry time, then checks each non-null combo handle the same way. A stale
' handle is set to Nothing before False is returned, so the caller has to rebuild that cache and
' store a new handle. SpawnParameters carries an optional job ID into the screen and records
' whether one was supplied.
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common
Imports ZALRONOR.Common.IO.FilePath
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Helpers.RENNONOR

Namespace Job.Details

    Friend Module SCREENDATA

#Region " CACHEITEM "

        ''' <summary>
        ''' Handle for the cached job data. Nothing means no cache has been built yet, or the last
        ''' one was found stale.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False on the first stale handle it finds and clears only that one, leaving the
        ''' main CacheItem in place. For example, if the client and end-client combo caches have
        ''' both expired, one call clears the client handle, a second call clears the end-client
        ''' handle, and a third returns True if the job cache is still live.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' An expiry equal to the current local time counts as expired. When the job cache
            ' fails this check, the combo handles are left untouched and unchecked.
            If Not DataLayer.Job.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
#Region " Sub Grid Caches "
            ' A combo handle that is Nothing is skipped, not treated as invalid, so a combo whose
            ' list was never cached does not block reuse.
            If BuildTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.BuildType.CacheExists(BuildTypeIDComboBox_CACHEITEM.CacheItemID) OrElse BuildTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                BuildTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If CabTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.CabType.CacheExists(CabTypeIDComboBox_CACHEITEM.CacheItemID) OrElse CabTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CabTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If ClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) OrElse ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If EndClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.EndClient.CacheExists(EndClientIDComboBox_CACHEITEM.CacheItemID) OrElse EndClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                EndClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            ' The height, length and width handles are all checked against the DimensionType
            ' cache, but each holds its own CacheItemID and expiry.
            If HeightDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(HeightDimensionTypeIDComboBox_CACHEITEM.CacheItemID) OrElse HeightDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                HeightDimensionTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            ' The user combo is validated against the DBUser_List cache, not a job-specific one.
            If JobByUIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DBUser_List.CacheExists(JobByUIDComboBox_CACHEITEM.CacheItemID) OrElse JobByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                JobByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If LengthDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(LengthDimensionTypeIDComboBox_CACHEITEM.CacheItemID) OrElse LengthDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                LengthDimensionTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If ManufacturerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Manufacturer.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) OrElse ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufacturerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If WidthDimensionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.DimensionType.CacheExists(WidthDimensionTypeIDComboBox_CACHEITEM.CacheItemID) OrElse WidthDimensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                WidthDimensionTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If ClientContactIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Contact_SimpleList.CacheExists(ClientContactIDComboBox_CACHEITEM.CacheItemID) OrElse ClientContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClientContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
            If VehicleModelIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.VehicleModel.CacheExists(VehicleModelIDComboBox_CACHEITEM.CacheItemID) OrElse VehicleModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                VehicleModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            
#End Region

            ' Reached only when the job cache and every non-null combo handle are present in their
            ' data layer caches and not expired.
            Return True
        End Function

#Region " Datagrid Combobox "
        
        ''' <summary>
        ''' Each combo handle below is read and cleared by IsValid, and each one is tied to the data
        ''' layer cache named in its check.
        ''' </summary>
        Public Property BuildTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property CabTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property ClientIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property EndClientIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property HeightDimensionTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property JobByUIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property LengthDimensionTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property ManufacturerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property WidthDimensionTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property ClientContactIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        Public Property VehicleModelIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        
        
#End Region

#End Region


    End Module
    
    ''' <summary>
    ''' Holds the cache state for the job item grid, along with one combo handle for the item type
    ''' column.
    ''' </summary>
    Friend Module JobItemGrid_DATA
        
#Region " Datagrid Combobox "
        Public Property ItemTypeID_CACHEITEM As DAL.Framework.CacheItem
#End Region
        
        Public Property CacheItem As DAL.Framework.CacheItem
        
        ''' <summary>
        ''' Uses the same order as the details check: the JobItem cache first, then the item type
        ''' handle only when it is set.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If Not DataLayer.JobItem.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            
#Region " Sub Grid Caches "
            If ItemTypeID_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.ItemType.CacheExists(ItemTypeID_CACHEITEM.CacheItemID) OrElse ItemTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ItemTypeID_CACHEITEM = Nothing
                Return False
            End If
            
#End Region

            Return True
        End Function
        
    End Module
    
    ''' <summary>
    ''' Holds the cache state for the job option grid, which has no combo handles, so only the main
    ''' handle decides validity.
    ''' </summary>
    Friend Module JobOptionGrid_DATA
        
        Public Property CacheItem As DAL.Framework.CacheItem
        
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' When the JobOption cache has been removed or has expired, the handle is cleared so
            ' the next call returns False at the Nothing check.
            If Not DataLayer.JobOption.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            
#Region " Sub Grid Caches "
            
#End Region

            Return True
        End Function
        
    End Module

    Public Class SpawnParameters : Implements ISpawnParameters

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Starts False and is set True by the JobID setter.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _JobID As Integer? = Nothing
        Public Property JobID As Integer?
            Get
                Return _JobID
            End Get
            Set(ByVal value As Integer?)
                _JobID = value
                ' Setting JobID back to Nothing does not reset the flag, so once a value has been
                ' supplied it stays True unless the flag is set directly.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
