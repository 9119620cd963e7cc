' Loads the edited record and the permission-type lookup into SCREENDATA, then copies their values
' into the Fields controls, and saves the chosen permission type. RefreshControls blanks the
' controls and takes the ID from SpawnParameters only on the first load. LoadScreenData fetches
' the record only when an ID exists; with none, the controls stay empty for a new entry. Main_Save
' stores the returned ID in Fields, so later saves pass that ID. IsDirty goes back to False after
' each completed refresh and each successful save, and Configuration.Refresh reads it.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Helpers

Namespace DBUserRoleSecurity.Editor
Public Class DataBinder

#Region " Class Variables and Properties "
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

#End Region '-- Class Variables and Properties


    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False

    End Sub

    '-- Screen Data Loading... ----------------------------------------------------------------
    Private Sub LoadScreenData()

        With _cfg.Fields

            '-- Load all of the screen's static read data here... -----------------------------------------------------

            If .UserRoleSecurityID.HasValue Then
                ' A failed read, or any result other than exactly one row, throws a
                ' ScreenDataException, which Configuration turns into abort-and-close.
                Dim ci = RENNONOR.DataLayer.DBUserRoleSecurity.Get(.UserRoleSecurityID)
                If Not ci.Success Then Throw New ScreenDataException(ci, False)
                If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True)
                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Sub RefreshControls()

        With _cfg.Fields
            ' The Finally switches event suppression back off even when a ScreenDataException
            ' escapes from the loads below.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            If Not _cfg.IsInitialised Then
                ' Blanking the controls before assigning the spawn ID means a new record (an ID of
                ' Nothing) opens with empty fields.
                .UserRoleSecurityID = Nothing
                .PermissionTypeIDComboBox.SelectedValue = Nothing
                .SecurityGroupNameTextBox.Value = Nothing
                .UserRoleNameTextBox.Value = Nothing
                .UserRoleSecurityID = _cfg.SpawnParameters.UserRoleSecurityID
            End If

            LoadScreenData()

            If _cfg.IsAbortAndClose Then
                ' Exit Sub inside the Try still runs the Finally, but it skips the IsDirty reset.
                Exit Sub
            End If

            '-- Add ComboBox datasource initializations here... --
            SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PermissionType.Get(False, Nothing)
            If Not SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM, False)
            .PermissionTypeIDComboBox.Initialize(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPEID, ZALRONOR.Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPENAME)


            ' Each line checks HasValue because CacheItem is Nothing when there is no ID.
            If .UserRoleSecurityID.HasValue Then .PermissionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DBUserRoleSecurity.Fields.PERMISSIONTYPEID, True)
            If .UserRoleSecurityID.HasValue Then .SecurityGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPNAME, True)
            If .UserRoleSecurityID.HasValue Then .UserRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.DBUserRoleSecurity.Fields.USERROLENAME, True)
            '-- Here is a good place to assign monitor the Control Change Events...
            Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            ' This sits outside the Try, so it runs only when the load completes without an
            ' exception.
            Me.IsDirty = False

        End With

    End Sub

    '-- Set the initial values for all of the controls on the screen based on the value or DBNull the BO field value... --
    Public Sub SetControlInitialValues()


    End Sub

#Region " Screen Event Handlers "
    ''' <summary>
    ''' Gathers validation messages and shows them in a single message box, one per line. Returns
    ''' True only when the list is empty.
    ''' </summary>
    Function Main_PreSave() As Boolean

        With _cfg.Fields

            '-- Declare Error messages in an array... --
            Dim errors As New List(Of String)

            '-- Check for errors and display if found... --
            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
            End If

            Return errors.Count = 0

        End With

    End Function

    Function Main_Save() As Boolean

        With _cfg.Fields

            ' Only the permission type and the ID are sent; the two name boxes are for display
            ' only.
            Dim pr = RENNONOR.DataLayer.DBUserRoleSecurity.Save(.PermissionTypeIDComboBox.SelectedValue, .UserRoleSecurityID)

            If pr.Success Then
                '-- BCP.DBUserRoleSecurity was written back to the database. --
                .UserRoleSecurityID = pr.ReturnValue

                Me.IsDirty = False

            Else

                ' Only non-validation failures are logged, but every failure shows its user
                ' message.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage, False)

            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            Return pr.Success

        End With

    End Function

#End Region '-- Screen Event Handlers

End Class
End Namespace
