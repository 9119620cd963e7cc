' Moves one supplier contact log record between the data layer and the editor screen's controls,
' with `_cfg.Fields` and `SCREENDATA` as the shared state. RefreshControls calls LoadScreenData to
' fetch the record into `SCREENDATA.CacheItem`. It then fills each combo's list and each control's
' value, either from that row or, for a new record, from spawn parameters and defaults.
' SetControlInitialValues snapshots the date pickers, and Main_PreSave uses those snapshots to
' decide which dates need range checks. Main_Save then sends every control value to the save
' procedure and keeps the returned ID, while Delete removes the record by that ID.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZALRONOR.Common
Imports ZALRONOR.Common.Helpers
Imports System.Linq
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ContactLog_Supplier.Editor

    Public Class DataBinder

#Region "Fields"

        ''' <summary>
        ''' Shared configuration that every method reads or writes through: Fields holds the
        ''' controls and key IDs, SpawnParameters the opening values, and flags such as
        ''' IsInitialised, IsAbortAndClose and HasRowVersionValidation.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set to False by the constructor, at the end of a completed RefreshControls and after a
        ''' successful save; nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#End Region

#Region "Load Data Methods"

        ''' <summary>
        ''' With an ID, the fetch must succeed and return exactly one row, otherwise a
        ''' ScreenDataException is thrown (the extra True marks the not-single-row case). Without an
        ''' ID the cache is cleared; every later read in RefreshControls is guarded by `ContactLogID
        ''' IsNot Nothing`, so a Nothing cache is never read.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ContactLogID IsNot Nothing Then
                    Dim cacheItem As ZALRONOR.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ContactLog.Get(Nothing, Nothing, .ContactLogID)
                    If Not cacheItem.Success Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem)
                    ElseIf Not cacheItem.IsSingleRow Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(cacheItem, True)
                    End If
                    ' Later steps of RefreshControls read every stored field value from this
                    ' cached row through GetSingleValue.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Order matters here: the ID must be set before LoadScreenData runs, and LoadScreenData
        ''' must run before any GetSingleValue read. Exceptions from the fetches propagate to the
        ''' caller after the Finally restores event handling.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Keeps change handlers from firing while controls are filled. The Finally below
                ' turns it back off on every exit.
                WFSV.IsSuppressEvents = True
                Try

                'Set value of variables/controls in the event that screen is refreshed by control values changing
                If Not _cfg.IsInitialised Then
                    .ContactLogID = Nothing
                    .SupplierID = Nothing
                    .ActionByUIDComboBox.SelectedValue = Nothing
                    .ActionDateDatePicker.Value = Nothing
                    .ActionPriorityIDComboBox.SelectedValue = Nothing
                    .AddedByUIDComboBox.SelectedValue = Nothing
                    .AddedDateTimeDateTimePicker.Value = Nothing
                    .CompletedByUIDComboBox.SelectedValue = Nothing
                    .CompletedDateTimeDateTimePicker.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .SubjectTextBox.Value = Nothing
                    .ContactIDComboBox.SelectedValue = Nothing
                    .SupplierNameTextBox.Value = Nothing

                    'Initialise Key IDs and Entered Values
                    .ContactLogID = _cfg.SpawnParameters.ContactLogID

                End If

                'Initialise Combos etc
                LoadScreenData()

                ' Returning here still runs the Finally, but it skips the IsDirty reset after the
                ' Try.
                If _cfg.IsAbortAndClose Then
                    Return
                End If

                ' For an existing record the supplier comes from the stored row. For a new record
                ' it comes from the spawn parameters on the first pass only, so a later refresh
                ' keeps the current SupplierID.
                If .ContactLogID IsNot Nothing Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.SUPPLIERID)
                If .ContactLogID Is Nothing Then If Not _cfg.IsInitialised Then .SupplierID = _cfg.SpawnParameters.SupplierID

                ' The list request gets True for a new record and False for an existing one; the
                ' same flag is passed to each user list and to the contact list.
                SCREENDATA.ActionByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, .ContactLogID Is Nothing, True)
                If Not SCREENDATA.ActionByUIDComboBox_CACHEITEM.Success Then
                    Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ActionByUIDComboBox_CACHEITEM)
                End If
                .ActionByUIDComboBox.Initialize(SCREENDATA.ActionByUIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
                If .ContactLogID IsNot Nothing Then .ActionByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUID)

                If .ContactLogID IsNot Nothing Then .ActionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE)
                ' Events are suppressed, so a new record whose action date already holds a value
                ' (possible only on a later refresh, since the first pass clears it) runs the
                ' business-logic handler directly instead of through ValueChanged.
                If .ContactLogID Is Nothing Then If .ActionDateDatePicker.Value IsNot Nothing Then _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()

                SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = RENNONOR.DataLayer.ActionPriority.Get()
                If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then
                    Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)
                End If
                .ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYID, ZALRONOR.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)
                If .ContactLogID IsNot Nothing Then .ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ACTIONPRIORITYID)

                SCREENDATA.AddedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, .ContactLogID Is Nothing, True)
                If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then
                    Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM)
                End If
                .AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
                If .ContactLogID IsNot Nothing Then .AddedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUID)
                ' New-record defaults are applied on the first pass only: Added By becomes the
                ' current user and the Added date/time below becomes RENNONOR.SysDateTime.
                If .ContactLogID Is Nothing Then If Not _cfg.IsInitialised Then .AddedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

                If .ContactLogID IsNot Nothing Then .AddedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME)
                If .ContactLogID Is Nothing Then If Not _cfg.IsInitialised Then .AddedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime

                SCREENDATA.CompletedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_List.Get(Nothing, .ContactLogID Is Nothing, True)
                If Not SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Success Then
                    Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.CompletedByUIDComboBox_CACHEITEM)
                End If
                .CompletedByUIDComboBox.Initialize(SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ZALRONOR.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME)
                If .ContactLogID IsNot Nothing Then .CompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.COMPLETEDBYUID)

                If .ContactLogID IsNot Nothing Then .CompletedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME)

                If .ContactLogID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.NOTES)

                If .ContactLogID IsNot Nothing Then .SubjectTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.SUBJECT)

                ' The contact list depends on the supplier. With a SupplierID the combo gets
                ' Initialise permission and a list filtered to that supplier. Without one it falls
                ' back to DefaultState and its list is not reloaded.
                If .SupplierID IsNot Nothing Then
                    .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Initialise
                    SCREENDATA.ContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(Nothing, Nothing, .ContactLogID Is Nothing, .SupplierID)
                    If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then
                        Throw New ZALRONOR.Common.Structures.ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM)
                    End If
                    .ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, ZALRONOR.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTID, ZALRONOR.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
                Else
                    .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DefaultState

                End If
                ' For an existing record SupplierID was read from the row at the top, so the
                ' supplier's contact list is already loaded when the stored contact is selected.
                If .ContactLogID IsNot Nothing Then .ContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.CONTACTID)

                If .ContactLogID IsNot Nothing Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.ContactLog.Fields.SUPPLIERNAME)
                ' A new record has no stored supplier name, so it is looked up from the supplier
                ' record by ID.
                If .ContactLogID Is Nothing Then If .SupplierID IsNot Nothing Then .SupplierNameTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(ZALRONOR.Common.DAL.Silos.Supplier.Fields.SUPPLIERNAME)

                Finally
                ' The flag is reset whether filling finished, returned early or threw, so later
                ' user edits raise change events again.
                WFSV.IsSuppressEvents = False
                End Try
                ' Values loaded by the refresh are not counted as user edits.
                Me.IsDirty = False
            End With

        End Sub

#End Region

#Region "Set Control Initial Values"

        ''' <summary>
        ''' Call after RefreshControls has filled the pickers. Main_PreSave skips range checks for a
        ''' date equal to its snapshot, so a stored date outside the current min/max range does not
        ''' block saving unrelated edits.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields

                .ActionDateDatePicker.InitialValue = .ActionDateDatePicker.Value
                .AddedDateTimeDateTimePicker.InitialValue = .AddedDateTimeDateTimePicker.Value
                .CompletedDateTimeDateTimePicker.InitialValue = .CompletedDateTimeDateTimePicker.Value

            End With

        End Sub

#End Region

#Region "Set Screen SubTitle"

        ''' <summary>
        ''' Reads the subject box's current value, which is Nothing for a new record until the user
        ''' types a subject.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SubjectTextBox.Value
        End Function

#End Region

#Region "Save To The DB"

        ''' <summary>
        ''' Each of the three dates is checked against its picker's MinValue and MaxValue only when
        ''' it is not Nothing and differs from its snapshot. Example: the action date is changed to
        ''' 05/03/2001 and MinValue is 01/01/2010. That adds "* Action Date is before the minimum
        ''' date (01/01/2010)", shows all messages in one box joined by new lines, and returns
        ''' False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                'Apply validation to ensure user doesnt have a date before or after the min or max date
                Dim validationMessages As New List(Of String)

                If .ActionDateDatePicker.Value IsNot Nothing AndAlso Not .ActionDateDatePicker.Value.Equals(.ActionDateDatePicker.InitialValue) AndAlso .ActionDateDatePicker.Value < .ActionDateDatePicker.MinValue Then validationMessages.Add($"* Action Date is before the minimum date ({ .ActionDateDatePicker.MinValue:dd/MM/yyyy})")
                If .ActionDateDatePicker.Value IsNot Nothing AndAlso Not .ActionDateDatePicker.Value.Equals(.ActionDateDatePicker.InitialValue) AndAlso .ActionDateDatePicker.Value > .ActionDateDatePicker.MaxValue Then validationMessages.Add($"* Action Date is after the maximum date ({ .ActionDateDatePicker.MaxValue:dd/MM/yyyy})")
                If .AddedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .AddedDateTimeDateTimePicker.Value.Equals(.AddedDateTimeDateTimePicker.InitialValue) AndAlso .AddedDateTimeDateTimePicker.Value < .AddedDateTimeDateTimePicker.MinValue Then validationMessages.Add($"* Log Date is before the minimum date ({ .AddedDateTimeDateTimePicker.MinValue:dd/MM/yyyy})")
                If .AddedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .AddedDateTimeDateTimePicker.Value.Equals(.AddedDateTimeDateTimePicker.InitialValue) AndAlso .AddedDateTimeDateTimePicker.Value > .AddedDateTimeDateTimePicker.MaxValue Then validationMessages.Add($"* Log Date is after the maximum date ({ .AddedDateTimeDateTimePicker.MaxValue:dd/MM/yyyy})")
                If .CompletedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .CompletedDateTimeDateTimePicker.Value.Equals(.CompletedDateTimeDateTimePicker.InitialValue) AndAlso .CompletedDateTimeDateTimePicker.Value < .CompletedDateTimeDateTimePicker.MinValue Then validationMessages.Add($"* Completed Date is before the minimum date ({ .CompletedDateTimeDateTimePicker.MinValue:dd/MM/yyyy})")
                If .CompletedDateTimeDateTimePicker.Value IsNot Nothing AndAlso Not .CompletedDateTimeDateTimePicker.Value.Equals(.CompletedDateTimeDateTimePicker.InitialValue) AndAlso .CompletedDateTimeDateTimePicker.Value > .CompletedDateTimeDateTimePicker.MaxValue Then validationMessages.Add($"* Completed Date is after the maximum date ({ .CompletedDateTimeDateTimePicker.MaxValue:dd/MM/yyyy})")

                If validationMessages.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages))

                Return validationMessages.Count = 0

            End With

        End Function


        ''' <summary>
        ''' ContactLogID is Nothing for a new record. On success the returned value becomes the ID,
        ''' so the next save targets that record and a refresh loads it from the database.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim result As ZALRONOR.Common.DAL.Framework.ProcResult
                result = RENNONOR.DataLayer.ContactLog_Supplier.Save(.ActionByUIDComboBox.SelectedValue, .ActionDateDatePicker.Value, _
                                                       .ActionPriorityIDComboBox.SelectedValue, .AddedByUIDComboBox.SelectedValue, _
                                                       .AddedDateTimeDateTimePicker.Value, .CompletedByUIDComboBox.SelectedValue, _
                                                       .CompletedDateTimeDateTimePicker.Value, .ContactIDComboBox.SelectedValue, _
                                                       .ContactLogID, .NotesTextBox.Value, .SubjectTextBox.Value, _
                                                       .SupplierID)
                If result.Success Then
                    .ContactLogID = result.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Non-validation failures are logged before the user sees the message;
                    ' validation failures are only shown.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' Copied on success and failure alike, so the caller can react to a row-version
                ' conflict after this returns.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With

        End Function

#End Region

#Region "Delete From The DB"

        ''' <summary>
        ''' Deletes by the current ContactLogID and follows the same error handling as Main_Save:
        ''' True on success, otherwise log non-validation errors, show the message and return False.
        ''' </summary>
        Public Function Delete() As Boolean

            Dim result As ZALRONOR.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.ContactLog.Delete(_cfg.Fields.ContactLogID)

            If result.Success Then
                Return True
            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                Return False
            End If

        End Function

#End Region

    End Class

End Namespace
