' Loads the selector's state and grid. RefreshControls seeds the line ID from the spawn
' parameters, and RefreshTabFilters_MainTab seeds the purchase order and supplier filters.
' Refresh_Grid then runs the search with those values and the search text. On the first load with
' a preset line ID, it selects that row and shows its number in the search box.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace PurchaseOrderLine.Selector
    Public Class DataBinder
        Public Property IsDirty As Boolean = False
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub
        Public Sub Refresh_Grid()

            With _cfg.Fields
                .[Grid].[ControlPermissions].[ResetState]()

                ' Hides the grid only when there is no line ID, no search text and IsDisplayOnLoad
                ' is False. Filters_IsSelected returns False, so filters never keep the grid
                ' visible.
                If .PurchaseOrderLineID Is Nothing And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Hidden
                Else
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    ' Queries when a line ID or search text exists, once initialised, or always
                    ' when IsDisplayOnLoad is True, which is its default.
                    If Not (.PurchaseOrderLineID Is Nothing AndAlso .SearchTextBox.Value Is Nothing AndAlso Not _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then
                        Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.Get(.SearchTextBox.Value, .Main_PurchaseOrderIDFilter, .PurchaseOrderLineID, .Main_SupplierIDFilter)
                        ' A failed result is thrown and caught by the calling handler, which
                        ' aborts the screen.
                        If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
                        ' First load with a preset ID: select that row and put its number text in
                        ' the search box. With no current row, the box is cleared and the
                        ' validation handler runs; if it sees the text as changed, it drops the ID
                        ' and searches again.
                        If (.PurchaseOrderLineID IsNot Nothing) AndAlso Not _cfg.IsInitialised Then
                            If .Grid.[CurrentRow] IsNot Nothing Then
                                .Grid.SelectRow(.PurchaseOrderLineID)
                                .SearchTextBox.Value = .Grid.[CurrentRow].Value(Fields.Grid_Columns.PurchaseOrderLineNoText)
                            Else
                                .SearchTextBox.Value = Nothing
                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If

                .Grid.ApplyPermissionType()

                ' Cleared after every refresh, so the next validation requeries only on a new
                ' filter change.
                .HasFiltersChanged = False
            End With
        End Sub

        Public Sub RefreshTabFilters_MainTab()

            Try
                With _cfg.Fields

                    If Not _cfg.IsInitialised Then
                        .Main_PurchaseOrderIDFilter = Nothing
                        .Main_SupplierIDFilter = Nothing
                    End If

                    ' Spawn values are applied only until the main tab is marked initialised.
                    If _cfg.SpawnParameters.Main_PurchaseOrderID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then .Main_PurchaseOrderIDFilter = _cfg.SpawnParameters.Main_PurchaseOrderID

                    If _cfg.SpawnParameters.Main_SupplierID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then .Main_SupplierIDFilter = _cfg.SpawnParameters.Main_SupplierID

                End With

            Catch ex1 As Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex1.ErrorType, Integer), ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed so that setting values here does not trigger the search
                ' handlers.
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .PurchaseOrderLineID = Nothing
                    .PurchaseOrderLineNoText = Nothing
                    .SearchTextBox.Value = Nothing
                End If

                ' Always taken from the spawn parameters, even after initialisation.
                .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields
                Return False

            End With
        End Function
    End Class
End Namespace
