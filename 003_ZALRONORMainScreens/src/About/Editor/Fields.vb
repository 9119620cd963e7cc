' Creates and configures, all in the constructor, the controls for the About editor screen and
' exposes them as properties for other code to place and fill. The header labels and the screen ID
' make up the IFields contract. The close button, the information text boxes, the logo picture box
' and their caption labels are reachable only through this class. Each value control follows one
' pattern: a Name, a height of 23, a security group and a design permission type, paired with a
' caption label that gets the same security group only.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Namespace About.Editor
'This is our declarative Controls enumeration. All the declarative initialization is done here.
Public Class Fields
    Implements IFields

    'configuration
    Private ReadOnly _cfg As Configuration

#Region "Header Panel Fields"
    ''' <summary>
    ''' Given a 14 point white font and the fixed caption About by the constructor.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Gets a 12 point yellow font but no caption, so its text is left for other code to set.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not assigned in the constructor, so it stays Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable screen identifier initialised to 3807 before the constructor body runs; callers
    ''' holding IFields may overwrite or clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 3807 Implements IFields.AppScreenID
#End Region

    ''' <summary>
    ''' None of the properties from here down belong to IFields, so code that holds only the
    ''' interface cannot reach them.
    ''' </summary>
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property RalnoRoLtd_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AppVersionTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AppVersionTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DatabaseNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DatabaseNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DLLVersionTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DLLVersionTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property EmailingTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property EmailingTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property LogoPictureBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LogoPictureBox As RalnoRo.WinForms.Controls.PictureBoxes.PictureBox
    Public Property ServerNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ServerNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Builds every control eagerly, so apart from HeaderPanelUserInfoLabel all properties are
    ''' non-null once construction finishes.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' Stored before any control is created; apart from the control properties it is the only
        ' state the instance holds.
        _cfg = configuration

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ HEADER PANEL FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        'main editor window title
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = (RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False)), .ForeColor = Color.White, .Caption = "About"}

        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = (RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False)), .ForeColor = Color.Yellow}

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ BUTTONS FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        'close button
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Close"}
        ' The button uses a height of 29, while each text box and the picture box below use 23.
        Me.MainCancelButton.Height = 29

        ' Only the close button changes DefaultTabStop; every other control keeps the value it had
        ' when created.
        Me.MainCancelButton.DefaultTabStop = False

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ AppVersionTextBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.AppVersionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "AppVersionTextBox"
                }
        ' The same height of 23 is repeated as a literal in each block below, so changing it means
        ' editing every block.
        Me.AppVersionTextBox.Height = 23

        ' The value control gets both a security group and DesignPermissionType NoAccess, while
        ' its caption label below gets only the group and keeps whatever design permission it was
        ' created with.
        Me.AppVersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.AppVersionTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' Caption labels are created without a Name, unlike the value controls they describe.
        Me.AppVersionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Version:"}


        Me.AppVersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ DatabaseNameTextBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.DatabaseNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "DatabaseNameTextBox"
                }
        Me.DatabaseNameTextBox.Height = 23

        ' Repeats the AppVersionTextBox pattern; a new field needs the same name, height, group
        ' and permission settings plus its caption label to match the others.
        Me.DatabaseNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.DatabaseNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        Me.DatabaseNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Database Name:"}

        Me.DatabaseNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ DLLVersionTextBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.DLLVersionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "DLLVersionTextBox"
                }
        Me.DLLVersionTextBox.Height = 23

        Me.DLLVersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.DLLVersionTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        Me.DLLVersionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "DLL Version:"}


        Me.DLLVersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ EmailingTextBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.EmailingTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "EmailingTextBox"
                }
        Me.EmailingTextBox.Height = 23

        Me.EmailingTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.EmailingTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        Me.EmailingTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Emailing:"}


        Me.EmailingTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ LogoPictureBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.LogoPictureBox = New RalnoRo.WinForms.Controls.PictureBoxes.PictureBox With {
                .Name = "LogoPictureBox"
                }
        ' The picture box uses the text box height of 23 rather than a size of its own.
        Me.LogoPictureBox.Height = 23

        Me.LogoPictureBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.LogoPictureBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        Me.LogoPictureBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "HTML:"}


        Me.LogoPictureBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        '------------------------------------------------------------------------------------------------------------------------
        '----- [ ServerNameTextBox FIELDS ]
        '------------------------------------------------------------------------------------------------------------------------
        Me.ServerNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ServerNameTextBox"
                }
        Me.ServerNameTextBox.Height = 23

        ' Each block repeats the group string as a literal, so changing it in one block leaves the
        ' others unchanged.
        Me.ServerNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        Me.ServerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        Me.ServerNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Server Name:"}


        Me.ServerNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        ' Built last, with no Name, no security group and the literal caption %.
        Me.RalnoRoLtd_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "%"
            }

    End Sub

End Class

End Namespace
