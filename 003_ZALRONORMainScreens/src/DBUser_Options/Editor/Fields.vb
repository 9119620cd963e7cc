' Creates and holds every control of the user-options editor: the header title and subtitle
' labels, the Close and Save buttons, and two checkboxes with their caption labels. The
' constructor builds them all up front, so that the layout code can read them through the
' configuration's Fields and place them. Security groups and permission types are set on the
' controls here, where each control is created.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUser_Options.Editor
'--------------------------------------------------------------------------------------------------------------------
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <inheritdoc />
    Public Sub New(config As Configuration)
        _cfg = config
        ' The title gets a fixed caption. The subtitle gets only a font and colour, so any text it
        ' shows must be assigned later.
        HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "User Options"}
        HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The Close button is given no security group. Save and every checkbox and its label are
        ' put in "Universal Full Access".
        MainCancelButton = New Buttons.Button() With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"
        ' Only the checkboxes get a Name. Only they also get a DesignPermissionType of Edit, while
        ' their labels receive just the security group.
        IsAutoCollapseFilterPanelCheckBox = New CheckBoxes.CheckBox() With {.Height = 23, .Name = "IsAutoCollapseFilterPanelCheckBox"}
        IsAutoCollapseFilterPanelCheckBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        IsAutoCollapseFilterPanelCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsAutoCollapseFilterPanelCheckBox_Label = New Labels.Label() With {.Caption = "Auto-Collapse Filter Panel?:"}
        IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
        IsAutoCollapseLeftMenuCheckBox = New CheckBoxes.CheckBox() With {.Height = 23, .Name = "IsAutoCollapseLeftMenuCheckBox"}
        IsAutoCollapseLeftMenuCheckBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        IsAutoCollapseLeftMenuCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        IsAutoCollapseLeftMenuCheckBox_Label = New Labels.Label() With {.Caption = "Auto-Collapse Menu?:"}
        IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
    End Sub

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel


    ''' <inheritdoc />
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' This default is the screen ID reported through IFields.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4147 Implements IFields.AppScreenID

    Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton

    ''' <summary>
    ''' Starts as Nothing. Unlike the members above, it is not part of IFields.
    ''' </summary>
    Public Property DBUserID As Integer? = Nothing


    Public Property IsAutoCollapseFilterPanelCheckBox_Label As Labels.Label
    Public Property IsAutoCollapseFilterPanelCheckBox As CheckBoxes.CheckBox
    Public Property IsAutoCollapseLeftMenuCheckBox_Label As Labels.Label
    Public Property IsAutoCollapseLeftMenuCheckBox As CheckBoxes.CheckBox

End Class
'--------------------------------------------------------------------------------------------------------------------
End Namespace
