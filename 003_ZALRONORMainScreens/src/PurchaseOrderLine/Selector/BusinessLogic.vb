' Handles the purchase order line selector's user events. It reruns the grid search when the
' search text or filters change, and turns a Select button click or a qualifying row double-click
' into a chosen line. It also ends the dialog with OK or Cancel. Choices are written into the
' shared Fields object and the dialog result, which is how the caller receives them. Guarded
' handlers route exceptions into the configuration's abort state and raise a critical screen error
' afterwards.
Imports ZALRONOR.Common
Imports Telerik.WinControls.UI
Imports Helpers = ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Checks
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.SubPanels
Imports RalnoRo.WinForms.Security

Namespace PurchaseOrderLine.Selector
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' This also runs when Enter is pressed in the search box. Clearing PurchaseOrderLineID
        ''' before the refresh stops the search staying narrowed to a previously chosen line.
        ''' Refresh_Grid resets HasFiltersChanged and ResetPrevText resets the text baseline, so
        ''' revalidating without edits queries nothing.
        ''' </summary>
        Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If .SearchTextBox.HasTextChanged Or .HasFiltersChanged Then
                        .PurchaseOrderLineID = Nothing
                        _cfg.DataBinder.Refresh_Grid()
                        .SearchTextBox.ResetPrevText()
                    End If
                End With

            Catch ex1 As Structures.ScreenDataException
                ' Data errors keep their own error type and user message; any other exception is
                ' reported as an unhandled screen error with its stack trace.
                _cfg.SetAbortAndClose(CType(ex1.ErrorType, Integer), ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex2 As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex2.Message, ex2.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Try

                With _cfg.Fields

                    ' Only the Select button column acts. The chosen ID and number text are copied
                    ' from the row into Fields before OK is set, so the caller reads them once the
                    ' dialog ends.
                    If buttonName = "GRID_SELECTBUTTON" Then
                        .PurchaseOrderLineID = row.Value(Fields.Grid_Columns.PurchaseOrderLineID)
                        .PurchaseOrderLineNoText = row.Value(Fields.Grid_Columns.PurchaseOrderLineNoText)
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End With

            Catch ex1 As Structures.ScreenDataException
                _cfg.SetAbortAndClose(CType(ex1.ErrorType, Integer), ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ZALRONOR.Common.DAL.Constants.Enums.ErrorType.ScreenUnhandledError, ex.Message, ex.StackTrace)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns OK with both values cleared, so the caller sees an empty selection rather than a
        ''' cancellation.
        ''' </summary>
        Public Sub ClearButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                .PurchaseOrderLineID = Nothing
                .PurchaseOrderLineNoText = Nothing
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub
        Friend Sub Grid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click counts as selecting only if the Select button is enabled, or is
                ' read-only yet neither a data action nor modal.
                If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
                End If

            End With
        End Sub
        ''' <summary>
        ''' F4 and F11 highlight the Clear and Cancel buttons.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F4 Then
                    _cfg.Fields.MainClearButton.Highlight()
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                End If
            End With
        End Sub
    End Class
End Namespace
