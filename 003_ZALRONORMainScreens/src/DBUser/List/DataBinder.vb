' Reloads and binds data for a user list screen: the grid is refilled from a user list query
' filtered by the filter panel, with any rows held in the grid's error data merged back in. The
' filter panel is filled with the role list and default filter values. All state is reached
' through the configuration passed to the constructor, whose Fields hold the controls and filter
' values. Refresh_Grid and ReportTab_BindReport both read the filter values that
' RefreshMainFilters sets up.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Extensions
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Namespace DBUser.List

    Public Class DataBinder
        ''' <summary>
        ''' Shared by every method; Fields, IsInitialised, SpawnParameters and DataBinder are all
        ''' reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


#Region " Load Data D.A.T.A Organisation - Grid"

        Public Sub Refresh_Grid()
            With _cfg.Fields

                'GET DB CALL
                Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUser_List.Get(.DBSearchTextFilterTextBox.Value,
                                .IsActiveFilterCheckBox.IsChecked.Value, .IsNotSystemFilter, .UserRoleIDFilterComboBox.SelectedValue, False, False)
                ' A failed query stops the refresh before the grid is touched, and the exception
                ' carries the failed cache item.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                Dim DATA_CORRECTION As DataTable = Grid_DATA.CacheItem.Data
                ' The five bookkeeping columns get defaults, so every freshly loaded row starts
                ' valid, not deleted, unchanged, with no error flag and empty error text. Error
                ' rows are later copied in by ItemArray, which is positional, so their column
                ' order must match this layout.
                DATA_CORRECTION.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DATA_CORRECTION.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DATA_CORRECTION.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DATA_CORRECTION.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DATA_CORRECTION.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'GRID ERROR CORRECTION
                If .Grid.ErrorData IsNot Nothing Then
                    Dim AFFECTED_ROWS As New List(Of String)
                    ' Each leftover error row either replaces the reloaded row with the same
                    ' DBUserID, or is inserted as a new row when it has no ID yet.
                    For Each sourceRow As DataRow In .Grid.ErrorData.Rows

                        Dim DBUserID As Int32? = sourceRow.Field(Of Int32?)(Fields.Grid_Columns.DBUserID.ColumnName)
                        If DBUserID.HasValue Then

                            Dim FILTER As IEnumerable(Of DataRow) = From row As DataRow In DATA_CORRECTION.AsEnumerable()
                                                                    Where row.Field(Of Int32?)(Fields.Grid_Columns.DBUserID.ColumnName) = DBUserID
                                                                    Select row
                            ' The user is no longer in the reloaded data, so it is reported
                            ' instead. For example, ID 7 with error text "Name required" gives
                            ' "DBUserID: 7", a newline, then "Name required".
                            If Not FILTER.Any Then
                                AFFECTED_ROWS.Add(String.Format("{0}: {1}{2}", Fields.Grid_Columns.DBUserID.ColumnName, DBUserID, ControlChars.NewLine & sourceRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)))
                            Else
                                ' The whole row is overwritten, error columns included, so the
                                ' failed edit and its error text stay visible in place of the
                                ' database values.
                                DATA_CORRECTION.Rows(DATA_CORRECTION.Rows.IndexOf(FILTER(0))).ItemArray = sourceRow.ItemArray
                            End If
                        Else
                            Dim ADD_NEW As DataRow = DATA_CORRECTION.NewRow
                            ADD_NEW.ItemArray = sourceRow.ItemArray
                            ' Unsaved new rows are placed at the top of the grid.
                            DATA_CORRECTION.Rows.InsertAt(ADD_NEW, 0)
                        End If
                    Next
                    If AFFECTED_ROWS.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, AFFECTED_ROWS.ToArray)), False)
                    End If
                    ' Rows without an ID are never added to AFFECTED_ROWS, so they count as
                    ' placed. For example, with 3 error rows and 1 missing, 3 > 1, so the error
                    ' column is shown but disabled. It is hidden only when none of the error rows
                    ' could be placed.
                    If .Grid.ErrorData.Rows.Count > AFFECTED_ROWS.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' The grid now holds unsaved rows carried over from a failed save.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If

                ' Cleared so that a later refresh does not merge the same errors again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(DATA_CORRECTION, Nothing)


                'Fix GRID PREMISSIONS
                .Grid.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

#End Region


#Region " Load Data D.A.T.A Filters Panel"


        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Filter values are set while events are suppressed, so their change handlers do
                ' not fire; Finally restores events even when the role query throws.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' Filters are reset only on first load; later calls keep the user's choices.
                If Not _cfg.IsInitialised Then
                    .UserRoleIDFilterComboBox.SelectedValue = Nothing
                    .IsActiveFilterCheckBox.IsChecked = False
                    .DBSearchTextFilterTextBox.Value = Nothing
                    .IsNotSystemFilter = False
                End If
                '******************** Per Line LoadData - Extra Changed Filter Reset Settings Here ********************


                'DB CALL
                FILTER_PANEL_DATA.UserRoleID_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(False, False, False)
                If Not FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM, False)
                '******************** Per Line LoadData - Changed Filter Data ********************
                .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, DAL.Silos.DBUserRole.Fields.USERROLEID, DAL.Silos.DBUserRole.Fields.USERROLENAME)


                '******************** Per Line LoadData - Extra Changed Filter Settings Here  ********************
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .UserRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.UserRoleID
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotSystemFilter = True

                Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                'Enable Button if Filters Valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If
            End With
        End Sub

        'Population of required values
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

#End Region


#Region " Report Tab "

        Public Sub ReportTab_BindReport()
            With _cfg.Fields
                Try
                    ' The report uses the same four filter values as the grid; on a
                    ' CacheItemException, the report is cleared and the user sees the exception's
                    ' message.
                    .Report_TabReport = New ZALRONOR.Common.Reports.DBUser.Excel.Report(.UserRoleIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked.Value, .DBSearchTextFilterTextBox.Value, .IsNotSystemFilter)
                Catch ex As CacheItemException
                    .Report_TabReport = Nothing
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                End Try
            End With
        End Sub

#End Region

    End Class

End Namespace
