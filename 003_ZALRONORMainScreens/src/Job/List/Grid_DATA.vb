' Holds module-wide cache handles for a job list grid and its filter panel, and checks whether
' each handle can still be reused. A handle counts as invalid when it is Nothing, when the
' matching data layer no longer reports its cache ID, or when its expiry time is at or before now.
' A stale handle is cleared so that later checks fail at once. SpawnParameters carries optional
' job status and quote values and raises a flag once either is given.
Imports RalnoRo.WinForms.Interfaces
Imports ZALRONOR.Common.Helpers

Namespace Job.List

#Region "DATA CLASSES"

    ''' <summary>
    ''' Module members are shared, so every caller reads and writes this one CacheItem.
    ''' </summary>
    Module Grid_DATA
        ''' <summary>
        ''' Cache handle for the grid's job list. IsValid resets it to Nothing once it goes stale.
        ''' </summary>
        Public Property CacheItem As ZALRONOR.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                ' The check is against Job_List's cache. Because the expiry test uses <=, an item
                ' expiring at 10:00 and checked at exactly 10:00 is already treated as expired.
                If Not RENNONOR.DataLayer.Job_List.CacheExists(CacheItem.CacheItemID) Or
                  CacheItem.ExpiryDateTime <= DateTime.Now Then
                    ' Dropping the handle means the next call returns False from the Nothing
                    ' branch without asking the data layer again.
                    CacheItem = Nothing
                    Return False
                Else
                    Return True
                End If
            End If
        End Function
    End Module

    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each handle below pairs with one filter combo box and is checked against its own
        ''' data-layer list.
        ''' </summary>
        Public Property ClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property ClientContactID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property JobByUID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property JobStatusID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property CabTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property BuildTypeID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem
        Public Property EndClientID_CACHEITEM As ZALRONOR.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only combo boxes whose permission is ReadOnly are checked. If no filter is read-only,
        ''' the result is True even when every handle is Nothing. The checks run in the order
        ''' client, contact, job-by user, status, cab type, build type, end client, and stop at the
        ''' first failure. So on that call, handles later in the order are not cleared even if they
        ''' are stale.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If ClientID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' A client handle is valid only if Client_SimpleList still has its cache ID
                    ' and its expiry is after now.
                    If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or
                      ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ClientID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ClientContactIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If ClientContactID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.Contact_SimpleList.CacheExists(ClientContactID_CACHEITEM.CacheItemID) Or
                      ClientContactID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ClientContactID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.JobByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If JobByUID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.DBUser_List.CacheExists(JobByUID_CACHEITEM.CacheItemID) Or
                      JobByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        JobByUID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.JobStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If JobStatusID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.JobStatus.CacheExists(JobStatusID_CACHEITEM.CacheItemID) Or
                      JobStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        JobStatusID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.CabTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If CabTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.CabType.CacheExists(CabTypeID_CACHEITEM.CacheItemID) Or
                      CabTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        CabTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.BuildTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If BuildTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.BuildType.CacheExists(BuildTypeID_CACHEITEM.CacheItemID) Or
                      BuildTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        BuildTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.EndClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
                If EndClientID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not RENNONOR.DataLayer.EndClient.CacheExists(EndClientID_CACHEITEM.CacheItemID) Or
                      EndClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        EndClientID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            ' Reached only when every read-only filter has a live, unexpired cache entry.
            Return True
        End Function
    End Module

#End Region

    ''' <summary>
    ''' Parameters for opening the job list from another screen. The consumer can test
    ''' HasSpawnCallValue to see if any value was passed.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False. The setters below only ever set it True. Assigning a value and then
        ''' Nothing therefore leaves the flag True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Private _JobStatusID As Integer? = Nothing

        Public Property JobStatusID As Integer?
            Get
                Return _JobStatusID
            End Get
            Set(ByVal Value As Integer?)

                ' The value is stored whether or not it has one. Only a non-Nothing value marks
                ' the spawn as carrying data.
                _JobStatusID = Value
                If Value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _QuoteID As Integer? = Nothing

        Public Property QuoteID As Integer?
            Get
                Return _QuoteID
            End Get
            Set(ByVal Value As Integer?)

                ' Same rule as JobStatusID. A quote ID alone is enough to set HasSpawnCallValue.
                _QuoteID = Value
                If Value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
