Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports Ralnoro.WinForms.Controls.Labels
Imports Ralnoro.WinForms.Controls
Imports Ralnoro.WinForms.Helpers
Imports Ralnoro.WinForms.Controls.Buttons
Imports Ralnoro.WinForms.Controls.ComboBoxes

Namespace Login_TwoFactor.Editor
''' <summary>
''' Creates the dialog's controls. Configuration builds this before any other part, because the
''' others read it.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored from the constructor argument; nothing in the constructor reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not assigned in the constructor, so it stays Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Not declared on IFields, so only code holding a Fields reference sees it. It is the only
    ''' property here that starts with a value rather than Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5946
    Public Property MainSaveButton As Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Button Implements IFields.MainCancelButton

    Public Property TopText_Label As Label
    Public Property TwoFactorTypeIDComboBox_Label As Label
    Public Property TwoFactorTypeIDComboBox As ComboBox

    Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Two Factor Authentication"}
        ' Only font and colour are set. Unlike the title, the subtitle gets no Caption here.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Configuration.IsCancelButtonActive matches this Name. Both button captions set here are
        ' replaced in ShowScreen.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' IsDataAction is set on the save button only; the cancel button has no security group.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The same security group is given to the save button, the combo box and the combo box's
        ' label.
        MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"


        ' The "n0" format shows values as whole numbers with group separators and no decimals.
        TwoFactorTypeIDComboBox = New ComboBox With {.Name = "TwoFactorTypeIDComboBox", .FormatString = "n0", .Height = 23}
        TwoFactorTypeIDComboBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        ' EditEnabled at design level lets the user change the choice.
        ' Main_RefreshControlPermissions only sets the buttons' modal permissions.
        TwoFactorTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnabled

        TwoFactorTypeIDComboBox_Label = New Label With {.Caption = "Please select the type of authentication you would like to use:"}
        TwoFactorTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        ' The top text label is the only one of the body controls with no security group.
        TopText_Label = New Label With {.Caption = "Two Factor Authentication is required to log in."}

    End Sub

End Class
End Namespace
