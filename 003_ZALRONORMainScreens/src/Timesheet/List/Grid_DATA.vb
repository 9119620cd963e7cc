' Tracks the cache record for the timesheet grid data and four lookup records, and reports whether
' they are all still current. The grid record is required. The lookup records are optional and are
' checked only when set, each against its own data layer cache and its expiry time. The first
' stale record found is set to Nothing and False is returned, so False tells the caller to reload
' and store new records.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.DTO
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Modules.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Modules
Imports RalnoRo.WinForms.Security

Namespace Timesheet.List
Module Grid_DATA

#Region "Cache"

    ''' <summary>
    ''' These are separate from the properties with the same names in FILTER_PANEL_DATA. Each module
    ''' keeps its own records.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property TeamMemberUID_CACHEITEM As CacheItem
    Public Property ClientID_CACHEITEM As CacheItem
    Public Property JobID_CACHEITEM As CacheItem
    Public Property ItemTypeID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        Else
            If Not RENNONOR.DataLayer.Timesheet.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
        End If

        ' A lookup record that is Nothing passes. Only a record that is set but stale fails.
        If TeamMemberUID_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.DBUser_List.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                TeamMemberUID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ClientID_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If JobID_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) Or JobID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                JobID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ItemTypeID_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.ItemType.CacheExists(ItemTypeID_CACHEITEM.CacheItemID) Or ItemTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ItemTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True

    End Function

#End Region


#Region "Getters"

#End Region

End Module
End Namespace
