Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace DBUser_Options.Editor
''' <summary>
''' Moves the DBUser record into the controls and back, and tracks unsaved changes in IsDirty.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub
#Region "LoadScreenData"
    ''' <summary>
    ''' With an ID, the fetch must succeed and return exactly one row or a ScreenDataException is
    ''' thrown. Without an ID the cache is cleared.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            '' Load the screen data
            '' Single Record Select
            If .DBUserID.HasValue Then
                Dim ci As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(.DBUserID)
                If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci)
                If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True)
                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
#End Region
#Region "RefreshControls"
    Public Sub RefreshControls()
        ' IsDirty is forced False at the end, so check box changes made while loading never leave
        ' the screen dirty.
        With _cfg.Fields
            '' Suppress Events
            WFSV.IsSuppressEvents = True
            Try
            '' Load the screen data
            If Not _cfg.IsInitialised Then
                '' Set any starting values
                .DBUserID = Nothing
                .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
                .IsAutoCollapseLeftMenuCheckBox.IsChecked = False
                ' On first load the fields are reset and DBUserID comes from the spawn parameters.
                ' Later refreshes keep the current DBUserID, for example the ID returned by a
                ' save.
                .DBUserID = _cfg.SpawnParameters.DBUserID
            End If
            LoadScreenData()
            '' Check for abort and close after load (exit sub without setting dirty to false)
            If _cfg.IsAbortAndClose Then
                '' Exit
                Exit Sub
            End If
            '' Set initial screen values
            If .DBUserID.HasValue Then .IsAutoCollapseFilterPanelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)
            ' With no ID, the check boxes are reset to False only on first load; later refreshes
            ' keep what the user set.
            If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then
                '' Set any initial control state or values
                .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
            End If
            If .DBUserID.HasValue Then .IsAutoCollapseLeftMenuCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser.Fields.ISAUTOCOLLAPSELEFTMENU)
            If Not .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then
                '' Set any initial control state or values
                .IsAutoCollapseLeftMenuCheckBox.IsChecked = False
            End If
            Finally
            '' Turn off suppress events
            WFSV.IsSuppressEvents = False
            End Try
            '' Set dirty to false
            Me.IsDirty = False
        End With
    End Sub
#End Region
#Region "SetControlInitialValues"
    Public Sub SetControlInitialValues()
    End Sub
#End Region
    ''' <summary>
    ''' If any validation message is collected, the messages are shown together and False is
    ''' returned, which skips the save.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim failedValidation As List(Of String) = New List(Of String)()

            '' Check for any failed validation
            If failedValidation.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, failedValidation))
            End If
            Return failedValidation.Count = 0
        End With
    End Function
#Region "Main_Save"
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' .Value throws InvalidOperationException if either check box's IsChecked is Nothing.
            Dim result = RENNONOR.DataLayer.DBUser_Options.Save(.DBUserID, .IsAutoCollapseFilterPanelCheckBox.IsChecked.Value, .IsAutoCollapseLeftMenuCheckBox.IsChecked.Value)
            '' Screen or business logic specific post save activites
            If result.Success Then
                '' Set the ID parameter
                .DBUserID = result.ReturnValue
                '' Set dirty to false
                Me.IsDirty = False
            Else
                '' Log any error that is not a validation failure
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                '' Show a message box
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If
            '' Return the result
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            ' HasRowVersionValidation is recorded whether the save succeeded or failed.
            Return result.Success
        End With
    End Function
#End Region
End Class
End Namespace
