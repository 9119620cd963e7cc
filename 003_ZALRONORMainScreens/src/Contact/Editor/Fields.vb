' Builds and holds the controls of the contact editor screen: header labels, the Close, Save and
' Delete buttons, an address-edit button, and a caption label paired with each contact input. The
' constructor creates every control it sets up in one pass and puts each in the "Clients" security
' group. Input controls also get a design permission type, while labels get only the group. The
' controls are exposed as properties, partly through IFields, so other screen code can place and
' bind them. The class also carries nullable context values (address, client, contact, supplier)
' that start empty and are not set here.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

' This class contains the base definitions for all controls on the screen.
Namespace Contact.Editor
''' <summary>
''' Every control property is public and settable, so outside code can replace any control the
''' constructor made. Only the header labels, the screen ID and the three main buttons are reachable
''' through the IFields interface.
''' </summary>
Public Class Fields
		Implements IFields
    ''' <summary>
    ''' Configuration handed to the constructor. It is stored once and, being ReadOnly, cannot be
    ''' swapped after construction.
    ''' </summary>
    ReadOnly _cfg As Configuration
#Region "Base Header Fields"
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but not this one, so it stays Nothing
    ''' until other code assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Every instance starts at 796. The property is a settable nullable, so callers can change it
    ''' or clear it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Int32? = 796 Implements IFields.AppScreenID
#End Region

#Region "Base Button Fields"
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainDeleteButton
#End Region

#Region "Additional Button Fields"
		''' <summary>
		''' This button is not declared on IFields, so code that only holds the interface cannot
		''' reach it.
		''' </summary>
		Public Property Main_EditAddressButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region

#Region "Context Variables"
		''' <summary>
		''' All context values start as Nothing and the constructor never sets them, so any code
		''' reading them must handle the empty case until they are assigned.
		''' </summary>
		Public Property AddressID As Int32? = Nothing
		Public Property ClientID As Int32? = Nothing
		Public Property ContactID As Int32? = Nothing
    Public Property ContactName As String = Nothing
    Public Property SupplierID As Int32? = Nothing
#End Region

#Region "Format Customization Fields"

#End Region

#Region "Field Instantiation"

		''' <summary>
		''' Each input control is paired with a caption label property. The first and last name
		''' boxes are the only pairs whose labels the constructor does not create.
		''' </summary>
		Public Property DepartmentTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property DepartmentTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EmailAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property EmailAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property FaxNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FaxNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property FirstNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property FirstNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property HomePhoneTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property HomePhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

		Public Property IsKeyContactCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property IsKeyContactCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

		Public Property IsPurchaseOrderContactCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property IsPurchaseOrderContactCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

		Public Property LastNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property LastNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property MobilePhoneTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property MobilePhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property OfficePhoneTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property OfficePhoneTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property PositionTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property PositionTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

		Public Property TitleIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Property TitleIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property ShortAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ShortAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Contact"
            }

      ' The subtitle gets a smaller first font argument than the title (12 against 14), a yellow
      ' foreground instead of white, and no caption, so its text has to be supplied by other code.
      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

      ' Close is the only main button given neither IsDataAction nor a security group. All three
      ' main buttons share height 29 and DefaultTabStop False.
      MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

      ' Save and Delete are both flagged IsDataAction and put in the "Clients" group right after
      ' creation. Setting SecurityGroup this way needs ControlPermissions to already exist on a
      ' newly built button; if it were Nothing, these lines would throw.
      MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
      MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

      MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }

      MainDeleteButton.ControlPermissions.SecurityGroup = "Clients"


      ' This button uses height 23 to match the text boxes rather than the 29 of the main buttons.
      ' It sets no DefaultTabStop, and its Name "EditAddress" does not repeat its property name
      ' the way the input controls' names do.
      Main_EditAddressButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
          .Caption = ">>",
          .Name = "EditAddress",
          .Height = 23,
          .IsDataAction = True
         }
      Main_EditAddressButton.ControlPermissions.SecurityGroup = "Clients"


      ' Each input follows the same steps. First the control is created with Name, MaxLength and
      ' Height. Then it gets SecurityGroup "Clients" and DesignPermissionType Setup. Finally its
      ' label is created with a caption and given the same group but no permission type. The Name
      ' strings repeat the property names exactly.
      DepartmentTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "DepartmentTextBox",
          .MaxLength = 50,
          .Height = 23
        }
      DepartmentTextBox.ControlPermissions.SecurityGroup = "Clients"
      DepartmentTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
      DepartmentTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = "Department:"
      }
      DepartmentTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Email allows 100 characters, twice the 50 used by every other text box that sets a limit.
      EmailAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "EmailAddressTextBox",
          .MaxLength = 100,
          .Height = 23
      }
      EmailAddressTextBox.ControlPermissions.SecurityGroup = "Clients"
      EmailAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
      EmailAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = "Email Address:"
      }
      EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients"


      FaxNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "FaxNoTextBox",
          .MaxLength = 50,
          .Height = 23
        }
      FaxNoTextBox.ControlPermissions.SecurityGroup = "Clients"
      FaxNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
      FaxNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
        .Caption = "Fax No:"
      }
      FaxNoTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' No label is created for First Name. The only "Name:" caption in this class belongs to the
      ' title combo's label.
      FirstNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "FirstNameTextBox",
          .MaxLength = 50,
          .Height = 23
          }
      FirstNameTextBox.ControlPermissions.SecurityGroup = "Clients"
      FirstNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup

			HomePhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "HomePhoneTextBox",
          .MaxLength = 50,
          .Height = 23
          }
			HomePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
			HomePhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			HomePhoneTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Home Phone:"
		}
			HomePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			' The check boxes and the combo box get no MaxLength. Otherwise they share height 23,
			' the "Clients" group and the Setup permission type with the text boxes.
			IsActiveCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
				 .Name = "IsActiveCheckBox",
				 .Height = 23
					}
			IsActiveCheckBox.ControlPermissions.SecurityGroup = "Clients"
			IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			IsActiveCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Active?:"
		}
			IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

			IsKeyContactCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
				 .Name = "IsKeyContactCheckBox",
				 .Height = 23
					}
			IsKeyContactCheckBox.ControlPermissions.SecurityGroup = "Clients"
			IsKeyContactCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			IsKeyContactCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Key Contact?:"
		}
			IsKeyContactCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

			IsPurchaseOrderContactCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
				 .Name = "IsPurchaseOrderContactCheckBox",
				 .Height = 23
					}
			IsPurchaseOrderContactCheckBox.ControlPermissions.SecurityGroup = "Clients"
			IsPurchaseOrderContactCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			IsPurchaseOrderContactCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "PO Contact?:"
		}
			IsPurchaseOrderContactCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

			' As with First Name, no label is created here, so LastNameTextBox_Label stays Nothing
			' unless it is assigned elsewhere.
			LastNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "LastNameTextBox",
          .MaxLength = 50,
          .Height = 23
        }
			LastNameTextBox.ControlPermissions.SecurityGroup = "Clients"
			LastNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup

			MobilePhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "MobilePhoneTextBox",
          .MaxLength = 50,
          .Height = 23
          }
			MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
			MobilePhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			MobilePhoneTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Mobile Phone:"
		}
			MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			' Notes is multi-line yet keeps the same height 23 as the single-line boxes, and it is
			' the only Setup text box given no MaxLength here.
			NotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
				 .Name = "NotesTextBox",
				 .IsMultiLine = True,
				 .Height = 23
					}
			NotesTextBox.ControlPermissions.SecurityGroup = "Clients"
			NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			NotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Notes:"
		}
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			OfficePhoneTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "OfficePhoneTextBox",
          .MaxLength = 50,
          .Height = 23
          }
			OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
			OfficePhoneTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			OfficePhoneTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Office Phone:"
		}
			OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			PositionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "PositionTextBox",
          .MaxLength = 50,
          .Height = 23
          }
			PositionTextBox.ControlPermissions.SecurityGroup = "Clients"
			PositionTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			PositionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Position:"
		}
			PositionTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			TitleIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
				 .Name = "TitleIDComboBox",
				 .Height = 23
					}
			TitleIDComboBox.ControlPermissions.SecurityGroup = "Clients"
			TitleIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Setup
			' The caption reads "Name:" although the paired control is the title combo. It is the
			' only label in the class with that caption.
			TitleIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Name:"
		}
			TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Short address sets no MaxLength. Unlike every other input, which uses Setup, it uses
      ' DesignPermissionType System.
      ShortAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "ShortAddressTextBox",
          .Height = 23
      }
      ShortAddressTextBox.ControlPermissions.SecurityGroup = "Clients"
      ShortAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.System
      ShortAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
          .Caption = "Address:"
      }
      ShortAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

    End Sub

End Class
End Namespace
