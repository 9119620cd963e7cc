' Builds and holds the editor's controls: header labels, close and save buttons, combo boxes for
' location, product type, stock location and product, and a decimal quantity box, each input
' paired with a caption label. Every input is marked required and given the "Stock" security group
' and Edit design permission. Each is exposed through a property that Controller subscribes to and
' DataBinder reads and writes. CurrentStockID is the state shared between refresh and save: it is
' Nothing until Main_Save stores the procedure's return value.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace Stock_Add.Editor
    ''' <summary>
    ''' Stock_Add
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The header user-info label is not created here and stays Nothing unless it is set after
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            'ctor
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Label()
            ' Title and subtitle fonts are 14 and 12 point from StyleHelper, and the subtitle gets
            ' no caption here.
            HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False)
            HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
            HeaderPanelTitleLabel.Caption = "Add Unlisted Stock"

            Me.HeaderPanelSubTitleLabel = New Label()
            HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False)
            HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow


            'Buttons
            Dim vCancelButton As New Button With {.Caption = "&Close"}
            vCancelButton.Height = 29
            vCancelButton.DefaultTabStop = False
            MainCancelButton = vCancelButton

            ' Only the save button is flagged as a data action and carries the "Stock" security
            ' group; the close button has neither.
            Dim vSaveButton As New Button With {.IsDataAction = True, .Caption = "&Save"}
            vSaveButton.Height = 29
            vSaveButton.DefaultTabStop = False
            MainSaveButton = vSaveButton
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock"

            '================================================================
            'Controls

            'Name can be anything made up but must be unique 

            'Combo Boxes-
            Dim vLocationIDComboBox As New ComboBox With {.Name = "LocationIDComboBox"} 'pass blank string or data field name  (unless public)
            ' IsRequired on each input matches the trailing asterisk in its label caption, so the
            ' two should change together if a field becomes optional.
            vLocationIDComboBox.IsRequired = True
            vLocationIDComboBox.Height = 23
            LocationIDComboBox = vLocationIDComboBox
            LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock"
            LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LocationIDComboBox_Label = New Label With {.Caption = "Location: *"}
            LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

            Dim vProductTypeIDComboBox As New ComboBox With {.Name = "ProductTypeIDComboBox"} 'pass blank string or data field name  (unless public)
            vProductTypeIDComboBox.IsRequired = True
            vProductTypeIDComboBox.Height = 23
            ProductTypeIDComboBox = vProductTypeIDComboBox
            ProductTypeIDComboBox.ControlPermissions.SecurityGroup = "Stock"
            ProductTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ProductTypeIDComboBox_Label = New Label With {.Caption = "Product Type: *"}
            ProductTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

            Dim vStockLocationIDComboBox As New ComboBox With {.Name = "StockLocationIDComboBox"} 'pass blank string or data field name  (unless public)
            vStockLocationIDComboBox.IsRequired = True
            vStockLocationIDComboBox.Height = 23
            StockLocationIDComboBox = vStockLocationIDComboBox
            StockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock"
            StockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            StockLocationIDComboBox_Label = New Label With {.Caption = "Stock Location: *"}
            StockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

            'Numeric Text Boxes-
            Dim vStockQtyTextBox As New MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox"}
            vStockQtyTextBox.IsRequired = True
            ' MinValue and MaxValue are the bounds Main_PreSave checks before saving, so 0 and
            ' 100000000000 are the quantity limits the editor reports. The "d0" format string
            ' governs how the value is formatted.
            vStockQtyTextBox.MinValue = 0
            vStockQtyTextBox.MaxValue = 100000000000D
            vStockQtyTextBox.FormatString = "d0"
            vStockQtyTextBox.Height = 23
            StockQtyTextBox = vStockQtyTextBox
            StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock"
            StockQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            StockQtyTextBox_Label = New Label With {.Caption = "Stock Qty: *"}
            StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock"

            Dim vProductIDComboBox As New ComboBox With {.Name = "ProductIDComboBox"} 'pass blank string or data field name  (unless public)
            vProductIDComboBox.IsRequired = True
            vProductIDComboBox.Height = 23
            ProductIDComboBox = vProductIDComboBox
            ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock"
            ' Like the other inputs, this combo gets Edit as its design permission, and DataBinder
            ' also sets its DependencyPermissionType to Hidden or Edit depending on the
            ' product-type selection.
            ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ProductIDComboBox_Label = New Label With {.Caption = "Product : *"}
            ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock"

        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Initialised inline, so every Fields instance reports the same screen ID through IFields.
        ''' </summary>
        Public Property AppScreenID As Nullable(Of Integer) = 2282 Implements IFields.AppScreenID

        Public Property MainSaveButton As Button Implements IFields.MainSaveButton
        Public Property MainCancelButton As Button Implements IFields.MainCancelButton
   
        'VGIMPORT-BEGINING
        Public Property CurrentStockID As Nullable(Of Integer) = Nothing '_cfg.Fields.CurrentStockID
  
        'VGIMPORT-BEGINING
        Public Property LocationIDComboBox_Label As Label '_cfg.Fields.LocationIDComboBox_Label
        Public Property LocationIDComboBox As ComboBox '_cfg.Fields.LocationIDComboBox
        'VGIMPORT-BEGINING
        Public Property ProductTypeIDComboBox_Label As Label '_cfg.Fields.ProductTypeIDComboBox_Label
        Public Property ProductTypeIDComboBox As ComboBox '_cfg.Fields.ProductTypeIDComboBox
        'VGIMPORT-BEGINING
        Public Property StockLocationIDComboBox_Label As Label '_cfg.Fields.StockLocationIDComboBox_Label
        Public Property StockLocationIDComboBox As ComboBox '_cfg.Fields.StockLocationIDComboBox
 
        'VGIMPORT-BEGINING
        Public Property StockQtyTextBox_Label As Label '_cfg.Fields.StockQtyTextBox_Label
        ''' <summary>
        ''' Typed as MaskedNumericTextBox(Of Decimal), whose Value can be Nothing. That value is
        ''' range-checked in Main_PreSave and passed directly to the stock-add procedure.
        ''' </summary>
        Public Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal) '_cfg.Fields.StockQtyTextBox

        'VGIMPORT-BEGINING
        Public Property ProductIDComboBox_Label As Label '_cfg.Fields.ProductIDComboBox_Label
        ''' <summary>
        ''' Filled only after a product type is chosen, because DataBinder loads its list filtered
        ''' by the product-type combo's value.
        ''' </summary>
        Public Property ProductIDComboBox As ComboBox '_cfg.Fields.ProductIDComboBox

    End Class
End Namespace
