' Builds and holds the controls and keys the scrap-stock editor uses, shared with DataBinder
' through the Configuration passed to both. The constructor creates the header labels, the Close
' and Save buttons, and a text box with a caption label for each shown column. Every text box, its
' label and the Save button go in the Stock security group. Only the notes and quantity boxes are
' editable and required. The location, product, option and stock-location names are view-only and
' are filled from the loaded stock row, while the plain Integer? properties carry that row's keys
' from loading to saving.
Namespace Stock_Scrap.Editor
    Public Class Fields
        Implements IFields

#Region "Constructor"

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Scrap Stock"}

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False}

            ' Unlike Close, Save is flagged IsDataAction and carries the Stock security group.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock"

            ' View permission and no IsRequired make this a display-only field. The product,
            ' product option and stock location name boxes repeat the same pattern.
            LocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "LocationNameTextBox",
                .Height = 23}
            LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            LocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            LocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Location:"}
            LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' The reason text is required and editable, limited to 500 characters and allowed to
            ' span several lines. Main_Save passes its value as the scrap notes.
            NotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .IsRequired = True,
                .MaxLength = 500,
                .IsMultiLine = True,
                .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Stock"
            NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            ' The trailing asterisk in the caption marks the required fields, Reason and Qty.
            NotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Reason: *"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ProductNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ProductNameTextBox",
                .Height = 23}
            ProductNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            ProductNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            ProductNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Product:"}
            ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ProductOptionNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ProductOptionNameTextBox",
                .Height = 23}
            ProductOptionNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            ProductOptionNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            ProductOptionNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Product Option:"}
            ProductOptionNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            StockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "StockLocationNameTextBox",
                .Height = 23}
            StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock"
            StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            StockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stock Location:"}
            StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            ' The quantity is a Decimal box bounded from 0 to 100000000000. Main_PreSave reads
            ' MinValue and MaxValue from here, so changing them changes both its checks and the
            ' numbers shown in its error text.
            StockQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "StockQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .FormatString = "d0",
                .Height = 23}
            StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            StockQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            StockQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Qty: *"}
            StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

        End Sub

#End Region

#Region "Default Style Fields"

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing here.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Fixed value exposed through IFields.
        ''' </summary>
        Public Property AppScreenID As New Integer?(2285) _
            Implements IFields.AppScreenID
        ''' <summary>
        ''' The buttons are not part of IFields, unlike the header labels above.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#Region "Screen Fields"

        ''' <summary>
        ''' Set from the spawn parameters on the first refresh and from the save result after a
        ''' successful save; DataBinder loads a row only while this has a value.
        ''' </summary>
        Public Property CurrentStockID As Integer? = Nothing
        ''' <summary>
        ''' These four keys are copied from the loaded row. ProductID, ProductOptionID and
        ''' StockLocationID are the ones sent to the scrap save.
        ''' </summary>
        Public Property LocationID As Integer? = Nothing
        Public Property ProductID As Integer? = Nothing
        Public Property ProductOptionID As Integer? = Nothing
        Public Property StockLocationID As Integer? = Nothing
#Region "LocationName"
        Public Property LocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region
#Region "Notes"
        Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region
#Region "ProductName"
        Public Property ProductNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProductNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region
#Region "ProductOptionName"
        Public Property ProductOptionNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProductOptionNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region
#Region "StockLocationName"
        Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region
#Region "StockQty"
        Public Property StockQtyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockQtyTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
#End Region

#End Region

    End Class

End Namespace
