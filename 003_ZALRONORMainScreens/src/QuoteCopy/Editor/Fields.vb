' Builds and holds the controls and values of the quote copy editor screen, and exposes the header
' labels and the main buttons through IFields. The constructor creates the labels, buttons and
' inputs once, setting captions, fonts, sizes, required flags, date limits and the Quotes security
' group. DataBinder reaches this object through the shared Configuration and loads lists into the
' combo boxes. When saving, it reads their selections together with QuoteID, IsNewQuoteNo and
' NewQuoteID. The labels of the three controls flagged IsRequired end with an asterisk.
Option Explicit On
Option Strict On
Option Infer Off

Imports ZALRONOR.Common
Imports ZALRONOR.Common.DAL.Silos
Imports ZALRONOR.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Containers.NavigationPanel
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.ListViews

Namespace QuoteCopy.Editor

  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration

                ' The title gets a fixed caption, while the subtitle below gets only a font and a
                ' yellow colour, with no caption set in this class.
                Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Copy Quote"
                }
                Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                  .Font = StyleHelper.GetFont(12, False, False),
                  .ForeColor = System.Drawing.Color.Yellow
                }
                ' Each button is built in a local variable, given height 29 and taken out of the
                ' default tab order before it is published through its IFields property.
                Dim buttonMainCancel As RalnoRo.WinForms.Controls.Buttons.Button = New RalnoRo.WinForms.Controls.Buttons.Button With {
                  .Caption = "&Close"
                }
                buttonMainCancel.Height = 29
                buttonMainCancel.DefaultTabStop = False
            MainCancelButton = buttonMainCancel
                ' Save is the only button flagged IsDataAction and the only one placed in the
                ' Quotes security group.
                Dim buttonMainSave As RalnoRo.WinForms.Controls.Buttons.Button = New RalnoRo.WinForms.Controls.Buttons.Button With {
                  .IsDataAction = True,
                  .Caption = "&Save"
                }
                buttonMainSave.Height = 29
                buttonMainSave.DefaultTabStop = False
            MainSaveButton = buttonMainSave
                Me.MainSaveButton.ControlPermissions.SecurityGroup = "Quotes"
                ' Each input follows the same steps: a named control, a required flag where
                ' needed, height 23, the Quotes security group with design permission Enabled,
                ' then a label in the same group.
                Dim ClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                  .Name = "ClientIDComboBox"
                }
                ClientIDComboBox.IsRequired = True
                ClientIDComboBox.Height = 23
                Me.ClientIDComboBox = ClientIDComboBox
                Me.ClientIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
                Me.ClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                Me.ClientIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                  .Caption = "Client: *"
                }
                Me.ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"
                Dim QuoteByUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                  .Name = "QuoteByUIDComboBox"
                }
                QuoteByUIDComboBox.IsRequired = True
                QuoteByUIDComboBox.Height = 23
                Me.QuoteByUIDComboBox = QuoteByUIDComboBox
                Me.QuoteByUIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
                Me.QuoteByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                Me.QuoteByUIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                  .Caption = "Quote By: *"
                }
                Me.QuoteByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"
                Dim QuoteDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                  .Name = "QuoteDateDatePicker"
                }
                QuoteDateDatePicker.IsRequired = True
                ' CDate parses with the current culture, and these strings give the same date in
                ' day-first and month-first order only because day and month are both 01.
                ' Main_PreSave reports a changed date outside this range and quotes the limits as
                ' dd/MM/yyyy.
                QuoteDateDatePicker.MinValue = CDate("01/01/2000")
                QuoteDateDatePicker.MaxValue = CDate("01/01/2050")
                ' Matches the dd/MM/yyyy pattern used in the range error messages of Main_PreSave.
                QuoteDateDatePicker.FormatString = "dd/MM/yyyy"
                QuoteDateDatePicker.Height = 23
                Me.QuoteDateDatePicker = QuoteDateDatePicker
                Me.QuoteDateDatePicker.ControlPermissions.SecurityGroup = "Quotes"
                Me.QuoteDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                Me.QuoteDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                  .Caption = "New Quote Date: *"
                }
                Me.QuoteDateDatePicker_Label.ControlPermissions.SecurityGroup = "Quotes"
                ' Not flagged IsRequired, which matches its label having no asterisk.
                Dim ClientContactIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                  .Name = "ClientContactIDComboBox"
                }
                ClientContactIDComboBox.Height = 23
                Me.ClientContactIDComboBox = ClientContactIDComboBox
                Me.ClientContactIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
                ' Design permission is fixed here, while DataBinder separately sets the dependency
                ' permission to Enabled or Disabled depending on whether a client is chosen.
                Me.ClientContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                Me.ClientContactIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                  .Caption = "Client Contact:"
                }
                Me.ClientContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

    End Sub

    Property AppScreenID As Integer? = 867

    '****************************************************************************************************************************************
    'PROPERTIES - START
    '****************************************************************************************************************************************

	    ''' <summary>
    ''' Original Quote ID
    ''' </summary>
    Property QuoteID As Integer? = Nothing

			''' <summary>
    ''' True if using a new Quote No, else false for original Quote No
    ''' </summary>
    Property IsNewQuoteNo As Boolean? = Nothing

	    ''' <summary>
    ''' New Quote ID
    ''' </summary>
    Property NewQuoteID As Integer? = Nothing


    '****************************************************************************************************************************************
    'PROPERTIES - END
    '****************************************************************************************************************************************

    '****************************************************************************************************************************************
    'SCREEN CONTROLS - START
    '****************************************************************************************************************************************

	Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The subtitle label is created in the constructor with font and colour only.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

	    ''' <summary>
    ''' Save button for the save dropdown
    ''' </summary>
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton

        ''' <summary>
    ''' Cancel button for closing edit screen
    ''' </summary>
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

        ''' <summary>
        ''' These are set once by the constructor. DataBinder binds lists and selections to the four
        ''' inputs, while the labels only carry captions and security groups.
        ''' </summary>
        Public Property ClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property QuoteByUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property QuoteByUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property QuoteDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its Value, InitialValue, MinValue and MaxValue together drive the range check in
    ''' Main_PreSave, and RefreshControls sets Value on the first pass.
    ''' </summary>
    Public Property QuoteDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property ClientContactIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its list is reloaded from the selected client on each refresh, and its selected value is
    ''' passed to the copy procedure as the client contact ID.
    ''' </summary>
    Public Property ClientContactIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox


    '****************************************************************************************************************************************
    'SCREEN CONTROLS - END
    '****************************************************************************************************************************************

  End Class

End Namespace
