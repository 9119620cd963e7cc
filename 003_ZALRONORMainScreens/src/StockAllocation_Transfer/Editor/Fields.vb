' Builds every control of the stock allocation transfer screen and holds the plain ids that
' DataBinder fills. The constructor creates the header labels, the Close and Save buttons, a
' quantity box, two text boxes and a target-job combo box, with a caption label for each input. It
' puts everything except the header labels and the Close button into the "Stock Allocation"
' security group. The IFields members expose the header, screen id and buttons, and DataBinder
' reads and writes the rest.
Imports RalnoRo

Namespace StockAllocation_Transfer.Editor

	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
				.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Stock Allocation Transfer"
			}

			HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
				.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' Neither button is a default tab stop; only Save is marked as a data action and
			' placed in a security group.
			Dim MainCancelButton_t As New WinForms.Controls.Buttons.Button With {
				.Caption = "&Close"
			}
			MainCancelButton_t.Height = 29
			MainCancelButton_t.DefaultTabStop = False
			Me.MainCancelButton = MainCancelButton_t

			Dim MainSaveButton_t As New WinForms.Controls.Buttons.Button With {
				.IsDataAction = True,
				.Caption = "&Save"
			}
			MainSaveButton_t.Height = 29
			MainSaveButton_t.DefaultTabStop = False
			Me.MainSaveButton = MainSaveButton_t
			MainSaveButton.ControlPermissions.SecurityGroup = "Stock Allocation"

			' Decimal entry is limited to MinValue 0 and the MaxValue below, and Main_PreSave
			' reports values outside them. The "n0" format shows whole numbers with group
			' separators, e.g. 1500 as 1,500 in an English culture.
			Dim ItemQtyTextBox_t As New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ItemQtyTextBox",
				.MinValue = 0,
				.MaxValue = 100000000000000000D,
				.FormatString = "n0"}
			ItemQtyTextBox_t.Height = 23
			Me.ItemQtyTextBox = ItemQtyTextBox_t
			ItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock Allocation"
			' Required at design time; DataBinder fills it from the loaded row.
			ItemQtyTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Required

			Me.ItemQtyTextBox_Label = New WinForms.Controls.Labels.Label With {
				.Caption = "Transfer Qty:"
			}
			ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Allocation"


			Dim JobFullNameTextBox_t As New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "JobFullNameTextBox"}
			JobFullNameTextBox_t.Height = 23
			Me.JobFullNameTextBox = JobFullNameTextBox_t
			JobFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Allocation"
			' Design permission Disabled; DataBinder writes it only from the loaded row.
			JobFullNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled

			Me.JobFullNameTextBox_Label = New WinForms.Controls.Labels.Label With {
				.Caption = "Transfer From Job:"
			}
			JobFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Allocation"


			Dim PurchaseOrderLineNoTextTextBox_t As New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PurchaseOrderLineNoTextTextBox"}
			PurchaseOrderLineNoTextTextBox_t.Height = 23
			Me.PurchaseOrderLineNoTextTextBox = PurchaseOrderLineNoTextTextBox_t
			PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Stock Allocation"
			' Same pattern as the job name box: disabled at design time and written only from the
			' loaded row.
			PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled

			Me.PurchaseOrderLineNoTextTextBox_Label = New WinForms.Controls.Labels.Label With {
				.Caption = "Purchase Order Line No:"
			}
			PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Allocation"


			Dim ToJobIDComboBox_t As New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ToJobIDComboBox"}
			ToJobIDComboBox_t.Height = 23
			Me.ToJobIDComboBox = ToJobIDComboBox_t
			ToJobIDComboBox.ControlPermissions.SecurityGroup = "Stock Allocation"
			' Design permission Required; DataBinder also sets its dependency permission to
			' Required or Disabled, depending on whether the loaded row has a ProductID.
			ToJobIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Required

			Me.ToJobIDComboBox_Label = New WinForms.Controls.Labels.Label With {
				.Caption = "Transfer to Job:"
			}
			ToJobIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Allocation"

		End Sub

		Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 2394 Implements IFields.AppScreenID
		Public Property MainSaveButton As WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
		Public Property MainCancelButton As WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
		''' <summary>
		''' These values have no control; DataBinder reads them from the loaded row. RowID also
		''' comes from the spawn parameters and, after a successful save, from the returned value.
		''' </summary>
		Public Property JobID As Integer? = Nothing
		Public Property ProductID As Integer? = Nothing
		Public Property ProductOptionFullName As String = Nothing
		Public Property ProductOptionID As Integer? = Nothing
		Public Property PurchaseOrderLineID As Integer? = Nothing
		Public Property RowID As Integer? = Nothing

		Public Property ItemQtyTextBox_Label As WinForms.Controls.Labels.Label
		Public Property ItemQtyTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)


		Public Property JobFullNameTextBox_Label As WinForms.Controls.Labels.Label
		Public Property JobFullNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox


		Public Property PurchaseOrderLineNoTextTextBox_Label As WinForms.Controls.Labels.Label
		Public Property PurchaseOrderLineNoTextTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox


		Public Property ToJobIDComboBox_Label As WinForms.Controls.Labels.Label
		Public Property ToJobIDComboBox As WinForms.Controls.ComboBoxes.ComboBox

	End Class

End Namespace
