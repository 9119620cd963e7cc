' Builds and holds the controls for the copy-job editor screen and exposes them through properties
' that satisfy IFields. The constructor creates the header labels, the Close and Save toolbar
' buttons, and the client, job-by and contact combo boxes with their caption labels. Save, the
' combos and their labels are all put in the "Jobs" security group, and the three combo boxes also
' get a Write design permission type. JobID and NewJobID sit outside the interface and start as
' Nothing.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports ZALRONOR.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers

Namespace Job_Copy.Editor

Public Class Fields : Implements IFields

    ''' <summary>
    ''' Configuration passed to the constructor; being ReadOnly, it cannot be replaced after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Header
        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Copy Job"
        }
        ' The subtitle gets a font and colour but no caption here, so it shows nothing until a
        ' caption is assigned.
        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Toolbar
        Me.MainCancelButton = New Button With {.Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Only Save is flagged as a data action and placed in the Jobs security group; Close has
        ' neither setting.
        Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"

        ' Tab Page: Job

        Me.ClientIDComboBox = New ComboBox With {.Name = "ClientIDComboBox", .IsRequired = True, .Height = 23}
        With Me.ClientIDComboBox
            .ControlPermissions.SecurityGroup = "Jobs"
            ' Each of the three combo boxes gets this same Write design permission type along with
            ' the Jobs group.
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        End With
        ' Caption labels share their combo's security group but are given no design permission
        ' type.
        Me.ClientIDComboBox_Label = New Label With {.Caption = "Client: *"}
        Me.ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
        Me.JobByUIDComboBox = New ComboBox With {.Name = "JobByUIDComboBox", .IsRequired = True, .Height = 23}
        With Me.JobByUIDComboBox
            .ControlPermissions.SecurityGroup = "Jobs"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        End With
        Me.JobByUIDComboBox_Label = New Label With {.Caption = "Job By: *"}
        Me.JobByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
        ' Unlike the client and job-by combos, contact is not marked IsRequired, matching its
        ' caption with no asterisk.
        Me.ClientContactIDComboBox = New ComboBox With {.Name = "ClientContactIDComboBox", .Height = 23}
        With Me.ClientContactIDComboBox
            .ControlPermissions.SecurityGroup = "Jobs"
            .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        End With
        Me.ClientContactIDComboBox_Label = New Label With {.Caption = "Contact:"}
        Me.ClientContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not created in the constructor, so it stays Nothing until something outside this class
    ''' assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Defaults to a fixed screen ID that is handed out through IFields.
    ''' </summary>
    Public Property AppScreenID As Integer? = 3815 Implements IFields.AppScreenID
    Public Property MainSaveButton As Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Button Implements IFields.MainCancelButton

    ''' <summary>
    ''' Neither of these two IDs is set anywhere in this class; both stay Nothing until assigned
    ''' from outside.
    ''' </summary>
    Public Property JobID As Integer? = Nothing
    Public Property NewJobID As Integer? = Nothing
    Public Property ClientIDComboBox_Label As Label Implements IFields.ClientIDComboBox_Label
    Public Property ClientIDComboBox As ComboBox Implements IFields.ClientIDComboBox
    Public Property JobByUIDComboBox_Label As Label Implements IFields.JobByUIDComboBox_Label
    Public Property JobByUIDComboBox As ComboBox Implements IFields.JobByUIDComboBox
    Public Property ClientContactIDComboBox_Label As Label Implements IFields.ClientContactIDComboBox_Label
    Public Property ClientContactIDComboBox As ComboBox Implements IFields.ClientContactIDComboBox

End Class

End Namespace
