' Builds the controls for a configuration options screen: header labels, a Close and a Save
' button, and a text box with its caption label for each setting. The constructor stores the
' Configuration it is given and creates every control with its starting properties, so they exist
' as soon as the object does. The one exception is HeaderPanelUserInfoLabel, which stays Nothing
' until something assigns it. The properties then hand these controls to whatever lays out and
' binds the screen. Save and every setting control carry the "Admin" security group, while Close
' carries none.
Imports ZALRONOR.Common.ExtensionMethods
Imports ZALRONOR.Common.DataLayer.Data.MainDS.AppScreensTableAdapters
Imports System.Data.SqlClient
Imports ZALRONOR.Common.Helpers.RENNONOR.DataLayer.Config
Imports RalnoRo.WinForms.Helpers
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.Reporting

Namespace Config.Editor

''' <summary>
''' Only the header labels, the two buttons, AppScreenID and the ID are reached through IFields. The
''' setting text boxes and labels are plain public properties, so code that needs them must hold a
''' Fields rather than an IFields.
''' </summary>
Public Class Fields : Implements IFields : Private ReadOnly _cfg As Configuration
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    ' The title gets a size 14 white font and a fixed caption. The subtitle gets a size 12 yellow
    ' font but no caption here, so it shows nothing until one is assigned.
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .Caption = "Northwind Bodyworks Options"}
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow}
    ' Both buttons are 29 high with DefaultTabStop off. Only Save is marked IsDataAction and given
    ' the Admin group, so permission rules applied to Save do not touch Close.
    MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
    MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Admin"
    ' Each setting follows the same pattern: create the text box with a Name equal to its property
    ' name, set its SecurityGroup to Admin and its DesignPermissionType to None, then create its
    ' label with only the Admin group. A new setting needs all of these steps plus a matching
    ' property pair below. The Name string must be changed by hand if the property is renamed.
    CCEmailAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
    CCEmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
    CCEmailAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    CCEmailAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "PO CC Email Address:"}
    CCEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    ' Address and Contact are the only settings with IsRequired set, and their captions are the
    ' only ones ending in " *". Change the flag and the caption together so the marker keeps
    ' matching the rule.
    CompanyAddressDetailsTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CompanyAddressDetailsTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
    CompanyAddressDetailsTextBox.ControlPermissions.SecurityGroup = "Admin"
    CompanyAddressDetailsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    CompanyAddressDetailsTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Company Address: *"}
    CompanyAddressDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    CompanyContactDetailsTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CompanyContactDetailsTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
    CompanyContactDetailsTextBox.ControlPermissions.SecurityGroup = "Admin"
    CompanyContactDetailsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    CompanyContactDetailsTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Company Contact: *"}
    CompanyContactDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    CompanyFooterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CompanyFooterTextBox", .IsMultiLine = True, .Height = 23}
    CompanyFooterTextBox.ControlPermissions.SecurityGroup = "Admin"
    CompanyFooterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    CompanyFooterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Company Footer:"}
    CompanyFooterTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    DefaultSignatureTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DefaultSignatureTextBox", .IsMultiLine = True, .Height = 23}
    DefaultSignatureTextBox.ControlPermissions.SecurityGroup = "Admin"
    DefaultSignatureTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    DefaultSignatureTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Default Signature:"}
    DefaultSignatureTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    JobFooterTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "JobFooterTextTextBox", .IsMultiLine = True, .Height = 23}
    JobFooterTextTextBox.ControlPermissions.SecurityGroup = "Admin"
    JobFooterTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    JobFooterTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Job Footer Text:"}
    JobFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    QuoteFooterTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "QuoteFooterTextTextBox", .IsMultiLine = True, .Height = 23}
    QuoteFooterTextTextBox.ControlPermissions.SecurityGroup = "Admin"
    QuoteFooterTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    QuoteFooterTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Quote Footer Text:"}
    QuoteFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
    ' The two email boxes are the only single-line boxes and the only ones capped, at 100
    ' characters by MaxLength. The multi-line boxes have no length limit set here.
    TestEmailAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "TestEmailAddressTextBox", .MaxLength = 100, .Height = 23}
    TestEmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
    TestEmailAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
    TestEmailAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Test Email Address:"}
    TestEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
  End Sub
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Int32? = 754 Implements IFields.AppScreenID
  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
  ''' <summary>
  ''' Exposed to IFields as ID. It starts Nothing and nothing in this class sets it, so callers read
  ''' Nothing until another part assigns it.
  ''' </summary>
  Public Property ConfigID As Int32? = Nothing Implements IFields.ID
  ''' <summary>
  ''' Not part of IFields and also left Nothing here.
  ''' </summary>
  Public Property CurrentDateTime As DateTime? = Nothing
  Public Property CCEmailAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CCEmailAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property CompanyAddressDetailsTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CompanyAddressDetailsTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property CompanyContactDetailsTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CompanyContactDetailsTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property CompanyFooterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CompanyFooterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property DefaultSignatureTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property DefaultSignatureTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property JobFooterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property JobFooterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property QuoteFooterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property QuoteFooterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property TestEmailAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property TestEmailAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
End Class

End Namespace
