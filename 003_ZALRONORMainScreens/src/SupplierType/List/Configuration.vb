' Owns one supplier-type list screen and its parts, creating Fields, DataBinder, BusinessLogic,
' Controller and View once in Initialise, in an order that lets the Controller wire handlers onto
' existing fields and logic. ShowScreen clears the grid cache with events suppressed and then
' calls Refresh, which reloads the selected tab through BusinessLogic and recomputes control
' permissions. IsInitialised stays False until the first Refresh from ShowScreen finishes, which
' forces that first grid load. Errors in Initialise or Refresh go to SetAbortAndClose and are then
' reported to the main form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace SupplierType.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Configuration Members"

    ' *** These are the four main objects that make up the screen.
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Configuration Methods"

    Public Sub New()
        ' Starts False so the first call to RefreshGrids_GridTab cannot take its early exit and
        ' always loads the grid.
        Me.IsInitialised = False
    End Sub

    Public Property IsInitialised() As Boolean

    Public Property SpawnParameters() As SpawnParameters

    ''' <summary>
    ''' View retrieval
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields() As Fields
        Get
            Return DirectCast(MyBase._fields, Fields)
        End Get
    End Property


#Region "Initialise"

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' Initialize the screen by creating each of its sections, selecting the default tab
        ' and laying out the screen view.

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Reset on every Initialise, so a re-initialised screen reloads its grid on the next
        ' Refresh.
        Me.IsInitialised = False
        MyBase.ClearAbortAndClose()

        Me.ScreenTitle = "Supplier Types"

        Try
            ' Load Fields + BusinessLogic etc...
            If MyBase._fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Controller must come after Fields and BusinessLogic, because its constructor reads
            ' both to attach event handlers; each part is created only while still Nothing, so a
            ' repeat Initialise keeps the existing instances.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' Open the main tab first
            Fields.Tabs.SelectDefaultTab(True)

            ' Create the screen layout
            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

        Finally
            ' Runs after either catch, handing the abort to the main form with this method's name.
            If MyBase.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierType\SupplierType.List\Configuration.vb", "Initialise")

        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Drawing is resumed near the end of Refresh, which is called below.
        Fields.Tabs.SuspendDrawing()

        ' Suppress events while the grid is cleared
        WFSV.IsSuppressEvents = True

        ' Clear the grid cache so it is forced to refresh
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Set only after Refresh, so the refresh above reloads the grid instead of trusting the
        ' cache.
        IsInitialised = True

    End Sub

#End Region

#Region "Refresh"

    ''' <summary>
    ''' BusinessLogic also calls this after a successful save and on Cancel, so it is the single
    ''' path that reloads the grid tab and recomputes permissions.
    ''' </summary>
    Public Overrides Sub Refresh()
        ' Refresh the selected tab

        Try
            Fields.Tabs.SuspendDrawing()

            MyBase.IsContentShowing = True

            Select Case Fields.Tabs.SelectedTab
                Case Fields.Tabs_Tab.Grid
                    If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                    ' Recomputed after the reload so the modal lock and the Save and Cancel
                    ' buttons follow the grid's new dirty state.
                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.ControlFocusChanged)

            End Select

            ' Select the appropriate control
            SelectInitialControl()



            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            Fields.Tabs.ResumeDrawing()


        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)

        Finally
            If MyBase.IsAbortAndClose Then
                ' Something has gone wrong so ensure everything disabled.
                Me.DataBinder.IsDirty = False
                Me.Fields.Grid.IsDirty = False
                ' Both dirty flags are now False, so this call sees isModal False, which releases
                ' the main form's modal lock and sets Save and Cancel to NoAccess.
                Me.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.ControlFocusChanged)
                My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\SupplierType\SupplierType.List\Configuration.vb", "Refresh")
            End If
        End Try

    End Sub

#End Region

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        ' Shortcut keys are handled by BusinessLogic, which acts only while the grid tab is
        ' selected.
        _businessLogic.KeyDown(key)
    End Sub


#Region "Select and Focus Controls"

    Public Overrides Sub SelectNext()

        ' Guarded because Fields and its tabs exist only after Initialise has run.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Screen is typed Object, so this call binds at run time to the content panel; it moves
        ' only between tab-stop controls and wraps at the ends.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

#End Region

End Class
End Namespace
