' Handles keyboard shortcuts, the validity check and the cancel action for the error-log editor
' dialog, reaching its controls and dialog form through the shared configuration.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports Telerik.WinControls

Namespace ErrorLog.Editor

	Public Class BusinessLogic
	'' Standard Editor BusinessLogic Class
	
		Private ReadOnly _cfg As Configuration
		
		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub
	
	#Region "Editor Main Events"
	
		''' <summary>Calls default business logic checks</summary>
		Friend Sub KeyDown(ByVal e As KeyEventArgs)
		
			With _cfg.Fields
				' F11 only highlights Cancel; Alt+C runs the cancel handler, but only when the
				' button's current permission is Enabled.
				If (e.KeyCode = Keys.F11) Then
					.MainCancelButton.Highlight()
				ElseIf (e.Alt And e.KeyCode = Keys.C) Then
					If .MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
			
		End Sub

		''' <summary>Checks User Interface</summary>
		Friend Function Main_IsValid() As Boolean
			
			With _cfg.Fields
				' Only a missing event name value fails the check; no other field is tested.
				If .EventNameTextBox.Value Is Nothing Then
					Return False
				End If
			End With
			
			Return True
			
		End Function
		
		Friend Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		
			With _cfg.Fields
				' Setting Cancel as the dialog result ends the modal dialog.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
			End With
			
		End Sub


	#End Region
	
	End Class

End Namespace
