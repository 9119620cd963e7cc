' Backs an address editor dialog that loads one address record into text boxes, tracks unsaved
' edits and saves them back. Configuration builds Fields, DataBinder, BusinessLogic, Controller
' and View in that order, because the Controller hooks the Fields' events to BusinessLogic
' handlers. ShowScreen clears the cached record and calls Refresh, which uses DataBinder to fill
' the controls from the record chosen by the spawn parameters. Button clicks and text changes
' reach BusinessLogic through the Controller. DataBinder.Main_PreSave and Main_Save write the
' values back and record the returned id.
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers

Namespace Address.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields - Logic"

    Friend ReadOnly Property Screen
        Get
            Return DialogForm
        End Get
    End Property

    ''' <summary>
    ''' Each collaborator is created once by Initialise and kept for the life of this Configuration,
    ''' so repeated Initialise calls reuse them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Fields - Properties"
    ''' <summary>
    ''' Stays False until ShowScreen has finished its first Refresh, so the first load clears the
    ''' controls and takes the id from SpawnParameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Defaults are to close the dialog after a save and not reset its contents.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region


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
            Return _fields
        End Get
    End Property

#Region " Base Methods "
    ''' <summary>
    ''' Clearing the abort flag first means the Finally block reports only a failure raised during
    ''' this call. A ScreenDataException passes on its own error type and user message, while any
    ''' other exception becomes ScreenUnhandledError carrying its stack trace.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        IsInitialised = False

        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 400

        ScreenTitle = "Address"


        Try
            ' Order matters: the Controller constructor reads Fields and BusinessLogic, so both
            ' must exist before it runs.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,
                             ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Address\Address.Editor\Configuration.vb", "Initialise")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Covers every address text box with its label, the postcode map button and the Save and
    ''' Delete buttons; the Cancel button gets no permission call here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .Address1TextBox.ControlPermissions.ApplyPermissionType()
            .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
            .Address2TextBox.ControlPermissions.ApplyPermissionType()
            .Address2TextBox_Label.ControlPermissions.ApplyPermissionType()
            .Address3TextBox.ControlPermissions.ApplyPermissionType()
            .Address3TextBox_Label.ControlPermissions.ApplyPermissionType()
            .CountryTextBox.ControlPermissions.ApplyPermissionType()
            .CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CountyTextBox.ControlPermissions.ApplyPermissionType()
            .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TownTextBox.ControlPermissions.ApplyPermissionType()
            .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed around the cache reset so that clearing the record does not fire
        ' handlers on the controls.
        Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so this Refresh always reloads the controls from the
        ' record.
        Refresh()

        ' Enter triggers Save and Escape triggers Cancel on the dialog.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        'location to set the Delete form button caption.
        Fields.MainDeleteButton.Caption = "Clear"

        DataBinder.SetControlInitialValues()
        ' Set last, so later Refresh calls can keep what the user has typed.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try

            ' Controls are reloaded unless the screen is initialised, clean and SCREENDATA is
            ' valid. For example, with IsInitialised True, IsDirty False and IsValid True, both
            ' parts are False and the reload is skipped. If IsDirty is True, the first part
            ' becomes True and the controls are reloaded.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) _
                OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            IsContentShowing = True

            ' After any reload, permissions and state are applied for every interaction type
            ' before focus is set.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.All, Nothing)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError,
                             ex.Message, ex.StackTrace, Nothing)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Address\Address.Editor\Configuration.vb", "Refresh")
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' InitialControl comes from the base class. When it is not set, focus goes to the first tab
    ''' stop on the dialog.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Moves through tab stops only, including nested containers, and wraps from the last control
    ''' back to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class

#Region "State"
''' <summary>
''' Holds three read-only flags set once through the constructor; assigning the auto-property
''' backing fields is the only way to set read-only properties.
''' </summary>
Public Structure State
    Public ReadOnly Property Add() As Boolean

    Public ReadOnly Property Edit() As Boolean
    Public ReadOnly Property HasNoPostcode() As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, HasNoPostcode As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoPostcode = HasNoPostcode
    End Sub
End Structure

#End Region

#Region "Controller"
Public Class Controller
    ''' <summary>
    ''' Handlers are added and never removed. Because Initialise builds the Controller only once,
    ''' each event gets one handler per Configuration.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click
            AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
            AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
            AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
            AddHandler .Fields.CountryTextBox.TextChanged, AddressOf .BusinessLogic.CountryTextBox_TextChanged
            AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
            AddHandler .Fields.PostcodeTextBox.TextChanged, AddressOf .BusinessLogic.PostcodeTextBox_TextChanged
            AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
        End With
    End Sub
End Class

#End Region

#Region "DataBinder"
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after every reload and every successful save.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With no AddressID the cached record is cleared, which treats the screen as a new address. A
    ''' failed fetch throws with False as the second argument, and a result that is not exactly one
    ''' row throws with True.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .AddressID IsNot Nothing Then
                Dim cacheItem = RENNONOR.DataLayer.Address.Get(.AddressID)
                If Not (cacheItem.Success) Then Throw New Common.Structures.ScreenDataException(cacheItem, False)
                If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Events are suppressed while control values are set, so these assignments do not reach the
    ''' TextChanged handlers wired by the Controller.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields

            Settings.WFSV.IsSuppressEvents = True

            ' Only on the first load are all values cleared and the id taken from SpawnParameters;
            ' later reloads keep the current AddressID, which may be one returned by a save.
            If Not _cfg.IsInitialised Then

                .AddressID = Nothing

                .PostcodeUrl = Nothing

                .Address1TextBox.Value = Nothing
                .Address2TextBox.Value = Nothing
                .Address3TextBox.Value = Nothing
                .CountryTextBox.Value = Nothing
                .CountyTextBox.Value = Nothing
                .PostcodeTextBox.Value = Nothing
                .TownTextBox.Value = Nothing

                .AddressID = _cfg.SpawnParameters.AddressID

            End If
            Try
                LoadScreenData()
            Catch
                Settings.WFSV.IsSuppressEvents = False
                Throw
            End Try

            If _cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Each value is read from the cache only when an id exists. For a new address the
            ' controls keep the blanks set above.
            If .AddressID IsNot Nothing Then .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.POSTCODEURL, True)

            If .AddressID IsNot Nothing Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS1, True)
            If .AddressID IsNot Nothing Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS2, True)
            If .AddressID IsNot Nothing Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.ADDRESS3, True)
            If .AddressID IsNot Nothing Then .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.COUNTRY, True)
            If .AddressID IsNot Nothing Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.COUNTY, True)
            If .AddressID IsNot Nothing Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.POSTCODE, True)
            If .AddressID IsNot Nothing Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.TOWN, True)

            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False

        End With
    End Sub


    ''' <summary>
    ''' ShowScreen calls this after the first Refresh, so defaults set here would replace values
    ''' loaded from the record.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub
#Region "ToBeReviewed"
    ''' <summary>
    ''' Collects messages in a list; if there are any, they are shown together, one per line, in a
    ''' single box and the method returns False so the save can be stopped.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim invalids As New List(Of String)

            If invalids.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, invalids), False)
            Return (invalids.Count = 0)

        End With
    End Function


    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' Arguments are passed by position, with AddressID fourth, and must match the order of
            ' the Save parameters.
            Dim procResult = RENNONOR.DataLayer.Address.Save(
                .Address1TextBox.Value,
                .Address2TextBox.Value,
                .Address3TextBox.Value,
                .AddressID,
                .CountryTextBox.Value,
                .CountyTextBox.Value,
                .PostcodeTextBox.Value,
                .TownTextBox.Value)

            If procResult.Success Then
                ' Storing the returned id means later saves and reloads use the saved record,
                ' including one that was just created.
                .AddressID = procResult.ReturnValue
                IsDirty = False

            Else
                ' Only errors that are not validation failures are logged, but the user sees the
                ' message in both cases and IsDirty stays True.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\ZALRONOR\ZALRONOR.Main\Screens\Gen\Address\Address.Editor\DataBinder.vb", "Main_Save")
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
            End If

            ' Copied whether or not the save succeeded, so the base configuration always sees the
            ' latest result.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success
        End With
    End Function



#End Region


End Class

#End Region

End Namespace
