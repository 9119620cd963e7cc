' Holds shared cache records for four filter lookups on the timesheet list (team member, client,
' job, item type) and says whether they are still usable. IsValid checks a lookup only when its
' combo box has OnlyAllow permission. Each such lookup needs a stored CacheItem whose ID its data
' layer still reports and whose expiry is later than now. A stale record is set to Nothing before
' False is returned, so later checks keep failing until a caller stores a fresh record. Lookups
' with any other permission type are skipped.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.DAL.DTO
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Modules.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Modules
Imports RalnoRo.WinForms.Security
Namespace Timesheet.List
Module FILTER_PANEL_DATA

#Region "Cachables"

    ''' <summary>
    ''' Module properties are shared across the whole process, so every filter panel reads and
    ''' writes these same four records.
    ''' </summary>
    Public Property TeamMemberUID_CACHEITEM As CacheItem
    Public Property ClientID_CACHEITEM As CacheItem
    Public Property JobID_CACHEITEM As CacheItem
    Public Property ItemTypeID_CACHEITEM As CacheItem

#End Region


#Region "Validation"

    Public Function IsValid(fields As Fields) As Boolean

        ' Checks run in a fixed order and stop at the first failure, so later records are not
        ' examined or cleared in that call. For example, if the team member record is missing and
        ' the client record has expired, the method returns False and the client record stays set.
        If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.OnlyAllow Then
            If TeamMemberUID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' Or evaluates both operands, so the expiry is compared even when the cache no
                ' longer exists. An expiry equal to DateTime.Now counts as expired.
                If Not RENNONOR.DataLayer.DBUser_List.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    TeamMemberUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.OnlyAllow Then
            If ClientID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.OnlyAllow Then
            If JobID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID) Or JobID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    JobID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        If fields.ItemTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.OnlyAllow Then
            If ItemTypeID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.ItemType.CacheExists(ItemTypeID_CACHEITEM.CacheItemID) Or ItemTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ItemTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If
        ' Reached when every OnlyAllow lookup passed, and also when no combo box has OnlyAllow.
        Return True
    End Function

#End Region

End Module
End Namespace
