' Builds and holds the controls of the address editor screen, and keeps a shared handle to its
' cached data. The Fields class creates the header labels, buttons, text boxes and caption labels
' once in its constructor and exposes them through IFields so the screen code can place and bind
' them. The Save, Delete and Map buttons and every address field and caption are given the
' "Clients" security group. The SCREENDATA module holds one CacheItem for the whole program.
' IsValid checks that item against the address data layer and its expiry time, and drops it when
' either check fails.
Imports ZALRONOR.Common
Imports System.Drawing
Imports ZALRONOR.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.UserControls

Namespace Address.Editor

    ''' <summary>
    ''' Constructing an instance is the only setup step: New creates every IFields member shown here
    ''' except HeaderPanelUserInfoLabel, which stays Nothing until something assigns it.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "DO NOT MODIFY: Common Header Fields"
#Region "     HeaderPanelTitleLabel"
        Private ReadOnly _cfg As Configuration
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Set to 799 before the constructor body runs; because it is nullable, a caller can also
        ''' set it to Nothing.
        ''' </summary>
        Property AppScreenID As Integer? = 799 Implements IFields.AppScreenID
#End Region

#End Region

#Region "apsAddress Main Editor: Fields"
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' Only the title gets a fixed caption; the subtitle is styled here, but its caption is
            ' not set.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Address"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            ' Close sets no security group and no IsDataAction flag. Save and Delete, by contrast,
            ' are both marked as data actions and restricted to the Clients group.
            MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Clients"
            MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Clients"
            ' Map is the only button given a Name and a height of 23, which matches the text
            ' boxes. It is explicitly not a data action, even though it shares the Clients group.
            Main_ExtPostcodeMapButton = New Button With {.Caption = "Ma&p", .Name = "ExtPostcodeMap", .Height = 23, .IsDataAction = False}
            Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Clients"

            Address1TextBox = New NonMaskedTextBox With {.Name = "Address1TextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
            Address1TextBox.ControlPermissions.SecurityGroup = "Clients"
            ' Each text box gets both a security group and an Edit design permission, while each
            ' caption label gets only the group. The same pattern repeats for every field below.
            Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            Address1TextBox_Label = New Label With {.Caption = "Address Line 1: *"}
            Address1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            Address2TextBox = New NonMaskedTextBox With {.Name = "Address2TextBox", .MaxLength = 100, .Height = 23}
            Address2TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            Address2TextBox_Label = New Label With {.Caption = "Address Line 2:"}
            Address2TextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            Address3TextBox = New NonMaskedTextBox With {.Name = "Address3TextBox", .MaxLength = 100, .Height = 23}
            Address3TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            Address3TextBox_Label = New Label With {.Caption = "Address Line 3:"}
            Address3TextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            CountryTextBox = New NonMaskedTextBox With {.Name = "CountryTextBox", .MaxLength = 50, .Height = 23}
            CountryTextBox.ControlPermissions.SecurityGroup = "Clients"
            CountryTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            CountryTextBox_Label = New Label With {.Caption = "Country:"}
            CountryTextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            CountyTextBox = New NonMaskedTextBox With {.Name = "CountyTextBox", .MaxLength = 50, .Height = 23}
            CountyTextBox.ControlPermissions.SecurityGroup = "Clients"
            CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            CountyTextBox_Label = New Label With {.Caption = "County / State:"}
            CountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            PostcodeTextBox = New NonMaskedTextBox With {.Name = "PostcodeTextBox", .MaxLength = 50, .Height = 23}
            PostcodeTextBox.ControlPermissions.SecurityGroup = "Clients"
            PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            PostcodeTextBox_Label = New Label With {.Caption = "Postcode:"}
            PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"
            TownTextBox = New NonMaskedTextBox With {.Name = "TownTextBox", .MaxLength = 50, .Height = 23}
            TownTextBox.ControlPermissions.SecurityGroup = "Clients"
            TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            TownTextBox_Label = New Label With {.Caption = "Town / City:"}
            TownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        End Sub

        'Unbound controls
        Public Property AddressID As Integer? = Nothing

        ''' <summary>
        ''' This property is not part of IFields, so it can only be reached through the concrete
        ''' Fields type. Like AddressID, it starts as Nothing and is bound to no control.
        ''' </summary>
        Public Property PostcodeUrl As String = Nothing

        Public Property Address1TextBox_Label As Label Implements IFields.Address1TextBox_Label

        Public Property Address1TextBox As NonMaskedTextBox Implements IFields.Address1TextBox

        Public Property Address2TextBox_Label As Label Implements IFields.Address2TextBox_Label

        Public Property Address2TextBox As NonMaskedTextBox Implements IFields.Address2TextBox

        Public Property Address3TextBox_Label As Label Implements IFields.Address3TextBox_Label

        Public Property Address3TextBox As NonMaskedTextBox Implements IFields.Address3TextBox

        Public Property CountryTextBox_Label As Label Implements IFields.CountryTextBox_Label

        Public Property CountryTextBox As NonMaskedTextBox Implements IFields.CountryTextBox

        Public Property CountyTextBox_Label As Label Implements IFields.CountyTextBox_Label

        Public Property CountyTextBox As NonMaskedTextBox Implements IFields.CountyTextBox

        Public Property PostcodeTextBox_Label As Label Implements IFields.PostcodeTextBox_Label

        Public Property PostcodeTextBox As NonMaskedTextBox Implements IFields.PostcodeTextBox

        Public Property TownTextBox_Label As Label Implements IFields.TownTextBox_Label

        Public Property TownTextBox As NonMaskedTextBox Implements IFields.TownTextBox

        Public Property MainDeleteButton As Button Implements IFields.MainDeleteButton

        Public Property Main_ExtPostcodeMapButton As Button Implements IFields.Main_ExtPostcodeMapButton

        Public Property MainCancelButton As Button Implements IFields.MainCancelButton

        Public Property MainSaveButton As Button Implements IFields.MainSaveButton

#End Region
    End Class

    ''' <summary>
    ''' Module members are shared across the whole program, so a single CacheItem serves every
    ''' Fields instance rather than one per screen.
    ''' </summary>
    Module SCREENDATA

        ''' <summary>
        ''' Stays Nothing until code outside this module assigns it; IsValid both reads it and
        ''' resets it.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when an item is held, still exists in the address cache and has not
        ''' expired. As a side effect, it discards an item that fails either of the last two checks.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or evaluates both operands, so CacheExists is queried even for an expired item.
            ' Expiry is inclusive: because the comparison is <=, an ExpiryDateTime equal to
            ' DateTime.Now already counts as expired.
            If Not DataLayer.Address.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the item makes later calls fail at the Nothing check without asking the
                ' data layer again, until a new CacheItem is assigned.
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
