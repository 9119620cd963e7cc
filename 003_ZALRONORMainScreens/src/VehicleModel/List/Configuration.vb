' Sets up and drives the vehicle model list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View objects, each given this configuration, and then prepares the
' view. ShowScreen clears the cached grid data and the grid, then calls Refresh, which reloads the
' grid when the Grid tab is selected and refreshes its permissions. In Initialise and Refresh, any
' exception is turned into an abort-and-close state through SetAbortAndClose, and
' MainForm.ScreenCriticalError is then called. IsInitialised becomes True only at the end of
' ShowScreen.
Option Explicit On
Option Strict Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports ZALRONOR.Common.Helpers

Namespace VehicleModel.List

  Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Members "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


#End Region

#Region " Construction "

    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        ' The base class stores the field set untyped, so it is cast here to this screen's Fields
        ' type.
        Return CType(_fields, Fields)
      End Get
    End Property

#End Region

#Region " Overrides "

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Reset here and set again only by ShowScreen, so the flag stays False from the start of a
      ' re-initialise until the screen has been shown.
      IsInitialised = False

      ClearAbortAndClose()

      ScreenTitle = "Vehicle Model"

      Try
        ' The Is Nothing guards reuse existing objects when Initialise runs again. Because of
        ' this, the Controller constructor and its AddHandler calls run only once per
        ' configuration. The order matters: Controller reads Fields and BusinessLogic, so both
        ' must exist before it is built.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Fields.Tabs.SelectDefaultTab()

        _view.Initialise()

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        ' A ScreenDataException already carries its own error type, parameter text and user
        ' message, so these are passed on unchanged.
        SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' This is checked in Finally so that either catch path reports the critical error to the
        ' main form.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .GridTab.ControlPermissions.ApplyPermissionType()
        .GridSaveButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()

      ' The grid and manufacturer cache items are dropped and the grid is emptied while events are
      ' suppressed, before the Refresh below.
      WFSV.IsSuppressEvents = True : Grid_DATA.CacheItem = Nothing
      Grid_DATA.ManufacturerID_CACHEITEM = Nothing
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Refresh()

      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' This is set True just before it is tested, so on the Grid tab the grids are always
        ' reloaded.
        IsContentShowing = True

        ' Only the "Grid" tab is handled. For any other selected tab, no data is loaded, but
        ' focus, menu refresh and drawing still run.
        Select Case Fields.Tabs.SelectedTab

          Case "Grid"
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

        End Select

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Fields.Tabs.ResumeDrawing()

      Catch ex As ZALRONOR.Common.Structures.ScreenDataException
        SetAbortAndClose(CType(ex.ErrorType, Int32), ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
      Finally
        ' On abort, the dirty flags are cleared and the grid permissions are reapplied before the
        ' critical error is raised, so the screen is not left marked as having unsaved edits.
        If IsAbortAndClose Then
          DataBinder.IsDirty = False
          Fields.Grid.IsDirty = False
          BusinessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

      ' Tab navigation can be requested before Initialise has created the fields, so it does
      ' nothing until they exist.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If

    End Sub

    Public Overrides Sub SelectPrevious()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If

    End Sub

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
      End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

      ' With wrap and nested set, tabbing past the last tab-stop control in the content panel
      ' returns to the first, including controls inside child containers.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

#End Region

  End Class

End Namespace
