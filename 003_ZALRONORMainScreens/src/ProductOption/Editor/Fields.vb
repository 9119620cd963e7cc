' Builds every control and value the product option editor uses: the header labels, the Close and
' Save buttons, and the required name text box with its label. It also holds the plain values
' IsActive, ProductFullName, ProductID and ProductOptionID. DataBinder fills these values on
' refresh and passes them to the save call. The Save button and the name controls all join the
' "Jobs" security group, whose permissions Configuration.ApplyInitialPermissions applies.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ProductOption.Editor
	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 2474 Implements IFields.AppScreenID

		Public Property MainSaveButton As Button Implements IFields.MainSaveButton
		Public Property MainCancelButton As Button Implements IFields.MainCancelButton

		''' <summary>
		''' These start as Nothing. A ProductOptionID of Nothing means a new option. On the first
		''' refresh, IsActive is then set to True and ProductID is copied from the spawn parameters.
		''' A successful save sets ProductOptionID to the returned value.
		''' </summary>
		Public Property IsActive As Boolean? = Nothing
		Public Property ProductFullName As String = Nothing
		Public Property ProductID As Integer? = Nothing
		Public Property ProductOptionID As Integer? = Nothing
		Public Property ProductOptionNameTextBox_Label As Label
		Public Property ProductOptionNameTextBox As NonMaskedTextBox

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Add Product Option"}
			Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}


			Dim btn As Button

			btn = New Button() With {.Caption = "&Close"}
			btn.Height = 29
			btn.DefaultTabStop = False
			Me.MainCancelButton = btn

			btn = New Button() With {.IsDataAction = True, .Caption = "&Save"}
			btn.Height = 29
			btn.DefaultTabStop = False
			Me.MainSaveButton = btn

			Me.MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

			Dim txt As NonMaskedTextBox

			txt = New NonMaskedTextBox() With {.Name = "ProductOptionNameTextBox", .IsRequired = True}
			' The name is limited to 100 characters. IsRequired, the Required design permission
			' and the asterisk in the label all mark it as mandatory.
			txt.MaxLength = 100
			txt.Height = 23
			Me.ProductOptionNameTextBox = txt
			Me.ProductOptionNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
			Me.ProductOptionNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
			Me.ProductOptionNameTextBox_Label = New Label() With {.Caption = "Product Option: " & "*"}
			Me.ProductOptionNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
		End Sub
	End Class
End Namespace
