' Coordinates the stocktake list screen by building and holding its Fields, DataBinder,
' BusinessLogic, Controller and View, and by driving the Initialise, ShowScreen and Refresh cycle.
' Initialise creates any missing parts and resets the abort state. ShowScreen then clears the grid
' and runs the first Refresh before it marks the screen initialised. Refresh reloads filters as
' needed and uses filter validity and IsFilterButtonClicked to decide whether the content panel
' shows. It then reloads the grid tab, sets focus and expands or collapses the filter panel.
' Failures set abort-and-close and pass the screen to MainForm.ScreenCriticalError.
Namespace Stocktake.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration


        '-*****************************************************************************-
        '/   Configuration   
        '-*****************************************************************************-
        Private _view As View
        ''' <summary>
        ''' These parts are created in Initialise only when missing, then kept across later
        ''' Initialise calls.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        '/--------------------------------------------------------------------------------/
        Public Sub New()
            ' IsInitialised stays False until ShowScreen's first Refresh finishes; the refresh
            ' checks use it to force a full load.
            IsInitialised = False
            ' Because this starts True, the first Refresh shows content straight away when the
            ' filters are valid, with no filter click needed.
            IsFilterButtonClicked = True
        End Sub


        '-*****************************************************************************-
        '/   Variables   
        '-*****************************************************************************-
        Public Property IsInitialised As Boolean


        ''' <summary>
        ''' Set by the filter button and cleared by filter edits and the clear button. Refresh
        ''' copies it into IsContentShowing only when the filters are valid.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean

        ''' <summary>
        ''' Holds the parameters given to Initialise; ClearFilterButton_Click replaces them with a
        ''' new instance.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters


        '-*****************************************************************************-
        '/   Objects   
        '-*****************************************************************************-
        ' Work around to have a generic return type in inherited classes.
        Friend ReadOnly Property Screen() As Object
            Get
                ' Returned as Object, so calls made on it, such as SelectNextControl below, are
                ' late-bound.
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property

        '/--------------------------------------------------------------------------------/
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        '/--------------------------------------------------------------------------------/
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        '/--------------------------------------------------------------------------------/
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                ' Casts the base class's _fields to this screen's Fields type. It is Nothing until
                ' Initialise creates it.
                Return CType(_fields, Fields)
            End Get
        End Property


        '-*****************************************************************************-
        '/   Screen Functions   
        '-*****************************************************************************-
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Parameters
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Reset on every Initialise, so the next ShowScreen again performs a full first load.
            IsInitialised = False
            'Same structure is being referenced across different screens so resetting in case of CacheItem = Nothing if Error due to Policy Error or RowValidationError
            ClearAbortAndClose()

            ScreenTitle = "Stocktakes"

            Try
                ' Each part is created only when missing, so calling Initialise again keeps the
                ' existing objects.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Select the Correct Tab
                Fields.Tabs.SelectDefaultTab(True)

                ' The view initialises after the default tab has been selected.
                _view.Initialise()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                ' Any failure sets abort-and-close, and the Finally block then raises the critical
                ' error for this screen.
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                ' Applies the initial permissions to the add button, the grid tab and the three
                ' filter inputs.
                .AddStockTakeButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

                .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .IsUnconfirmedFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub ShowScreen()
            ' Suspend drawing so grids don't flicker.
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed only while the cache and grid are cleared, and are switched
            ' back on before Refresh runs.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Runs while IsInitialised is still False, so both the filters and the grid load;
            ' IsInitialised becomes True only afterwards.
            Refresh()

            ' Finished
            IsInitialised = True
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub Refresh()
            Try
                ' Suspend drawing so grids don't flicker.
                Fields.Tabs.SuspendDrawing()

                ' Refresh Main Filters
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' The main filters reload unless the screen is initialised, the DataBinder is
                    ' clean and FILTER_PANEL_DATA is valid for these Fields.
                    _dataBinder.RefreshMainFilters()
                End If

                ' Filters are not valid
                If Not _dataBinder.Filters_IsValid() Then
                    ' Invalid filters hide the content and return to the default tab, whatever the
                    ' filter flag says.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else ' Filters are valid - set content panel visibility via filter button click.
                    ' Example: valid filters after a filter click give True. Valid filters after a
                    ' date edit, which leaves the flag False, give False, and the grid stays
                    ' hidden.
                    IsContentShowing = IsFilterButtonClicked
                End If

                ' If screen not initialised or not dirty, then refresh grids
                SetContentPanelVisibility(IsContentShowing)
                ' Only the Grid tab is refreshed, and only while content is showing.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                End Select

                ' Set Screen Focus
                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
                ' Focus goes to InitialControl if one is set, otherwise to the first filter.
                SelectInitialControl()

                ' Menu items are refreshed only when this helper flag is set.
                If ZALRONOR.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' Set the Filter Panel Visibility.
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    ' The filter panel auto-collapses only when content is showing and the
                    ' auto-collapse setting is on; in every other case it is expanded.
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                ' Allow drawing again
                Fields.Tabs.ResumeDrawing()

            Catch ex As ZALRONOR.Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace, Nothing)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The layout comes from the View that Initialise builds, so Initialise must run before
            ' this.
            Return _view.CreateScreen()
        End Function

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' All key handling goes to BusinessLogic.KeyDown.
            _businessLogic.KeyDown(key)
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub SelectNext()
            ' The checks let tab navigation be called before Initialise has built Fields and its
            ' tabs.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        '/--------------------------------------------------------------------------------/
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub

        '/--------------------------------------------------------------------------------/
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Moves between tab stops inside the content panel, including nested controls, and
            ' wraps at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        '/--------------------------------------------------------------------------------/
        Friend Sub SelectFirstFilter()
            ' The search starts from the collapse button in the expanded filter panel, so focus
            ' lands on the next tab stop after it, with wrapping.
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub


        '-*****************************************************************************-
        '/   Functions   
        '-*****************************************************************************-
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                Dim formView As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                ' When the content panel is not in the dock, nothing changes, including the
                ' collapse button's state.
                If formView Is Nothing Then
                    Exit Sub
                End If

                formView.Visible = isVisible
                ' The collapse button is enabled only while the content panel is visible, so the
                ' filter panel can be collapsed only while content shows.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
            End With
        End Sub

    End Class

End Namespace
