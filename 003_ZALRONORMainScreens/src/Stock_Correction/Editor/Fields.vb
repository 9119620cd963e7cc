Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace Stock_Correction.Editor

	''' <summary>
	''' Holds the controls and record keys for the stock correction screen. DataBinder fills these
	''' and reads them back.
	''' </summary>
	Public Class Fields: Implements IFields

		Private ReadOnly _cfg As Configuration

#Region " Constants "

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' == Header Panel - Common ==================================================================================================================================

			Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Stock Correction"}
			Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}

			' == Buttons ================================================================================================================================================

			Me.MainCancelButton = New Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			Me.MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			' Saving is governed by the "Stock" security group, the same group as every field
			' below.
			MainSaveButton.ControlPermissions.SecurityGroup = "Stock"

			' == Controls ===============================================================================================================================================

			' .Location
			Me.LocationNameTextBox = New NonMaskedTextBox() With {.Name = NameOf(LocationNameTextBox), .IsRequired = True, .Height = 23}
			LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			' Location, product, product option, stock location and expected quantity are
			' read-only and come from the loaded record. Only Actual Qty and Notes are ReadWrite.
			LocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
			Me.LocationNameTextBox_Label = New Label() With {.Caption = "Location: *"} ' label for reference
			LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' .Product
			Me.ProductNameTextBox = New NonMaskedTextBox() With {.Name = NameOf(ProductNameTextBox), .IsRequired = True, .Height = 23}
			ProductNameTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			ProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
			Me.ProductNameTextBox_Label = New Label() With {.Caption = "Product: *"} ' label for reference
			ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' .Product Option
			Me.ProductOptionNameTextBox = New NonMaskedTextBox() With {.Name = NameOf(ProductOptionNameTextBox), .Height = 23}
			ProductOptionNameTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			ProductOptionNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
			Me.ProductOptionNameTextBox_Label = New Label() With {.Caption = "Product Option:"} ' label for reference
			ProductOptionNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' .Stock Location
			Me.StockLocationNameTextBox = New NonMaskedTextBox() With {.Name = NameOf(StockLocationNameTextBox), .IsRequired = True, .Height = 23}
			StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
			Me.StockLocationNameTextBox_Label = New Label() With {.Caption = "Stock Location: *"} ' label for reference
			StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' .Stock Qty
			Me.StockQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = NameOf(StockQtyTextBox), .IsRequired = True, .FormatString = "g", .Height = 23}
			StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			StockQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
			Me.StockQtyTextBox_Label = New Label() With {.Caption = "Expected Qty: *"} ' label for reference
			StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' .Actual Qty
			Me.ActualQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = NameOf(ActualQtyTextBox), .IsRequired = True, .MinValue = 0, .FormatString = "d0", .Height = 23}
			ActualQtyTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			ActualQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
			Me.ActualQtyTextBox_Label = New Label() With {.Caption = "Actual Qty: *"} ' label for reference
			ActualQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

			' Notes are required and hold at most 500 characters. They are passed to the save as a
			' string.
			Me.NotesTextBox = New NonMaskedTextBox() With {.Name = NameOf(NotesTextBox), .IsRequired = True, .MaxLength = 500, .IsMultiLine = True, .Height = 23}
			NotesTextBox.ControlPermissions.SecurityGroup = "Stock"  ' provided as an example. If screen has no perms this will have to be deleted.
			NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
			Me.NotesTextBox_Label = New Label() With {.Caption = "Notes: *"} ' label for reference
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock" ' provided as an example. If screen has no perms this will have to be deleted.

		End Sub


#End Region  ' Constants

#Region " Properties "

		' header panel
		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Integer? = 2283 Implements IFields.AppScreenID

		' buttons
		Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

		' data entity primary keys
		Public Property CurrentStockID As Integer? = Nothing
		''' <summary>
		''' This is set from the loaded record only. Unlike the other keys below, it is not passed
		''' to the stock correction save.
		''' </summary>
		Public Property LocationID As Integer? = Nothing
		Public Property ProductID As Integer? = Nothing
		Public Property ProductOptionID As Integer? = Nothing
		Public Property StockLocationID As Integer? = Nothing

		' data entity controls
		Public Property LocationNameTextBox_Label As Label
		Public Property LocationNameTextBox As NonMaskedTextBox
		Public Property ProductNameTextBox_Label As Label
		Public Property ProductNameTextBox As NonMaskedTextBox
		Public Property ProductOptionNameTextBox_Label As Label
		Public Property ProductOptionNameTextBox As NonMaskedTextBox
		Public Property StockLocationNameTextBox_Label As Label
		Public Property StockLocationNameTextBox As NonMaskedTextBox
		Public Property StockQtyTextBox_Label As Label
		Public Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property ActualQtyTextBox_Label As Label
		Public Property ActualQtyTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property NotesTextBox_Label As Label
		Public Property NotesTextBox As NonMaskedTextBox

#End Region 'Properties

End Class

End Namespace
