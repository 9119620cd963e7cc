' Shows one error log record in the editor's controls, chosen by the configured ErrorLogID.
' RefreshControls is the entry point. On a screen that is not yet initialised, it clears every
' control and takes the ID from the spawn parameters. It then calls LoadScreenData, which puts the
' fetched record into the shared SCREENDATA.CacheItem, or clears that when there is no ID. Each
' control is then filled from that cache item while WFSV.IsSuppressEvents is held true, and
' IsDirty is reset at the end.
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace ErrorLog.Editor

Public Class DataBinder

    ''' <summary>
    ''' Supplies the controls and ErrorLogID (Fields), plus the initialisation state, spawn
    ''' parameters and abort flag that RefreshControls checks.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set False at construction and after each RefreshControls that runs to its end.
    ''' </summary>
    Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Load the screen data
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            ' Only the ErrorLogID filter is passed, in the fourth argument; every other filter is
            ' Nothing.
            If .ErrorLogID.HasValue Then
                Dim cacheItem =
                        RENNONOR.DataLayer.ErrorLog.Get(Nothing, Nothing, Nothing, .ErrorLogID, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing)

                ' A failed call throws with False. A successful call returning anything but
                ' exactly one row throws with True.
                If not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
                If not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, true)

                SCREENDATA.CacheItem = cacheItem
            Else
                ' With no ID the cache is cleared, which is why every read in RefreshControls
                ' checks ErrorLogID.HasValue first.
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Set before the Try and reset in its Finally, so the flag goes back to false even if
            ' LoadScreenData throws.
            WFSV.IsSuppressEvents = true
            Try

            ' Set up default control values if necessary
            If not _cfg.IsInitialised then
                ' The ID is cleared along with the controls, then replaced from the spawn
                ' parameters before any data is loaded.
                .ErrorLogID = Nothing
                .ErrorDateTimeTextBox.Value = Nothing
                .ErrorNoTextBox.Value = Nothing
                .ErrorTextTextBox.Value = Nothing
                .ErrorTypeNameTextBox.Value = Nothing
                .EventNameTextBox.Value = Nothing
                .ExecutionTimeTextBox.Value = Nothing
                .FullUserNameTextBox.Value = Nothing
                .FullVersionNoTextBox.Value = Nothing
                .IsErrorCheckBox.IsChecked = False
                .ParameterTextTextBox.Value = Nothing

                .ErrorLogID = _cfg.SpawnParameters.ErrorLogID
            End If

            ' Load data from APIs as necessary
            LoadScreenData()

            ' Stop refresh if screen closing (to avoid errors)
            If _cfg.IsAbortAndClose
                ' Leaving here still runs the Finally, but skips the IsDirty reset, so IsDirty
                ' keeps its earlier value.
                Exit Sub
            End If

            ' Refresh screen controls with data
            If .ErrorLogID.HasValue
                ' CacheItem was set in this same call whenever the ID has a value, so these reads
                ' always use the record just fetched.
                .ErrorDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of system.nullable(Of system.datetime))(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ErrorDateTime, True)
            End If
            If .ErrorLogID.HasValue
                .ErrorNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of system.nullable(Of system.Int32))(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ErrorNo, True)
            End If
            If .ErrorLogID.HasValue
                .ErrorTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ErrorText, True)
            End If
            If .ErrorLogID.HasValue
                .ErrorTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ErrorTypeName, True)
            End If
            If .ErrorLogID.HasValue
                .EventNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.EventName, True)
            End If
            If .ErrorLogID.HasValue
                .ExecutionTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of system.nullable(Of system.Int32))(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ExecutionTime, True)
            End If
            If .ErrorLogID.HasValue
                .FullUserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.FullUserName, True)
            End If
            If .ErrorLogID.HasValue
                .FullVersionNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.FullVersionNo, True)
            End If
            If .ErrorLogID.HasValue
                .IsErrorCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue( _
                    Of system.Boolean)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.IsError, True)
            End If
            ' For a new screen with no ID, this repeats the False already set during the reset
            ' above.
            If not (.ErrorLogID.HasValue) 
                If not _cfg.IsInitialised 
                    .IsErrorCheckBox.IsChecked = False
                End If
            End If
            If .ErrorLogID.HasValue
                .ParameterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue( _
                    Of String)(ZALRONOR.Common.DAL.Silos.ErrorLog.Fields.ParameterText, True)
            End If

            Finally
            WFSV.IsSuppressEvents = false
            End Try
            ' Placed after the Finally, so an exception from loading leaves IsDirty unchanged.
            IsDirty = false
        End With
    End Sub

    ''' <summary>
    ''' Has no body, so calling it changes nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

End Class
End Namespace
