Namespace QuoteVersion.Editor
    ''' <summary>
    ''' Creates and configures the quote version editor's controls and exposes them through IFields
    ''' plus its own properties. The constructor builds a white 14-point title captioned "Create New
    ''' Version", a yellow 12-point subtitle with no caption, and Close and Save buttons, each 29
    ''' pixels high with DefaultTabStop off. It also builds a required quote-by combo and a required
    ''' quote date picker limited to 2000 through 2050 and shown as dd/MM/yyyy. Save, the combo, the
    ''' picker and their labels join the "Quotes" security group; the combo and picker are
    ''' design-time ReadOnly. AppScreenID starts at 866; QuoteID, IsNewQuoteNo and NewQuoteID start
    ''' as Nothing, and HeaderPanelUserInfoLabel is never assigned here.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 866 Implements IFields.AppScreenID
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton

        Public Property QuoteID As Integer? = Nothing
        Public Property IsNewQuoteNo As Boolean? = Nothing
        Public Property NewQuoteID As Integer? = Nothing

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()

            Me.HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False)
            Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
            Me.HeaderPanelTitleLabel.Caption = "Create New Version"

            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()

            Me.HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False)
            Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button()
            Me.MainCancelButton.Caption = "&Close"
            Me.MainCancelButton.Height = 29
            Me.MainCancelButton.DefaultTabStop = False

            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button()
            Me.MainSaveButton.IsDataAction = True
            Me.MainSaveButton.Caption = "&Save"
            Me.MainSaveButton.Height = 29
            Me.MainSaveButton.DefaultTabStop = False


            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Quotes"

            Me.QuoteByUIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
                              .Name = "QuoteByUIDComboBox",
                              .IsRequired = True,
                              .Height = 23}

            Me.QuoteByUIDComboBox.ControlPermissions.SecurityGroup = "Quotes"
            Me.QuoteByUIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            Me.QuoteByUIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                              .Caption = "Quote By: *"}

            Me.QuoteByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Quotes"

            Me.QuoteDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
                              .Name = "QuoteDateDatePicker",
                              .IsRequired = True}
            Me.QuoteDateDatePicker.MinValue = CDate("01/01/2000")
            Me.QuoteDateDatePicker.MaxValue = CDate("01/01/2050")
            Me.QuoteDateDatePicker.FormatString = "dd/MM/yyyy"
            Me.QuoteDateDatePicker.Height = 23

            Me.QuoteDateDatePicker.ControlPermissions.SecurityGroup = "Quotes"
            Me.QuoteDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            Me.QuoteDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                              .Caption = "Quote Date: *"}

            Me.QuoteDateDatePicker_Label.ControlPermissions.SecurityGroup = "Quotes"


        End Sub


        Public Property QuoteByUIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property QuoteByUIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property QuoteDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property QuoteDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    End Class
End Namespace
