Imports ZALRONOR.Common.JobProduct
Imports ZALRONOR.Common.Reports

Namespace JobProduct.Details
Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' ReadOnly, so only a constructor of Fields can assign it, and it cannot be swapped once the
    ''' instance exists. It has no initializer, so it holds Nothing until a constructor sets it, and
    ''' any use before that fails with a null reference.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Interface Properties"
    ''' <summary>Header Panel Title Label - Should be accessible.</summary> 
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>Header Panel SubTitle Label - Should be accessible.</summary> 
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>Header Panel UserInfo Label - Should be accessible.</summary> 
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>Filter Panel Clear Button - Should be accessible.</summary> 
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelClearButton
    ''' <summary>Filter Panel Filter Button - Should be accessible.</summary> 
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelFilterButton
    ''' <summary>Filter Panel Expanded Filter Label - Should be accessible for any screen level validation.</summary> 
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelExpandedFilterLabel
    ''' <summary>Filter Panel Collapsed Filter Label - Should be accessible for any screen level validation.</summary> 
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.FilterPanelCollapsedFilterLabel
    ''' <summary>Filter Panel Collapse Button - Should be accessible.</summary> 
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelCollapseButton
    ''' <summary>Filter Panel Expand Button - Should be accessible.</summary> 
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.FilterPanelExpandButton
    ''' <summary>Filter_ValidationLabel. Can be used to report validation or other non-exception based messaging - Should be accessible for any screen level validation.</summary> 
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.Filter_ValidationLabel
    ''' <summary>The ID of the Screen.</summary> 
    Public Property AppScreenID As Int32? Implements IFields.AppScreenID

    ''' <summary>Tabs - Should be accessible for any screen level validation.</summary> 
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip Implements IFields.Tabs
    ''' <summary>MainTab - Should be accessible for any screen level validation.</summary> 
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.MainTab
    ''' <summary>JobProduct_TotalTab - Should be accessible for any screen level validation.</summary> 
    Public Property JobProduct_TotalTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.JobProduct_TotalTab
    ''' <summary>StockAllocationTab - Should be accessible for any screen level validation.</summary> 
    Public Property StockAllocationTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.StockAllocationTab
    ''' <summary>BOMCostingReportTab - Should be accessible for any screen level validation.</summary> 
    Public Property BOMCostingReportTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.BOMCostingReportTab
    ''' <summary>BOMSignOutSheetTab - Should be accessible for any screen level validation.</summary> 
    Public Property BOMSignOutSheetTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.BOMSignOutSheetTab
    ''' <summary>BOMCostingTab - Should be accessible for any screen level validation.</summary> 
    Public Property BOMCostingTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.BOMCostingTab
    ''' <summary>BOMSignOutTab - Should be accessible for any screen level validation.</summary> 
    Public Property BOMSignOutTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.BOMSignOutTab

    ''' <summary>MainSaveButton - Should be accessible.</summary> 
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainSaveButton
    ''' <summary>MainCancelButton - Should be accessible.</summary> 
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements IFields.MainCancelButton
    ''' <summary>BOMCostingReport_TabReport - Should be accessible.</summary> 
    Public Property BOMCostingReport_TabReport As BOMCosting.PDF.Report
    ''' <summary>BOMSignOutSheet_TabReport - Should be accessible.</summary> 
    Public Property BOMSignOutSheet_TabReport As BOMSignOut.PDF.Report

    ''' <summary>EditJobButton - Should be accessible.</summary> 
    Public Property EditJobButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>ViewProductionListButton - Should be accessible.</summary> 
    Public Property ViewProductionListButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>EditProductionListButton - Should be accessible.</summary> 
    Public Property EditProductionListButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>Main_AddJobProductButton - Should be accessible.</summary> 
    Public Property Main_AddJobProductButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>Main_AddProductSelection_CreateFromJobButton - Should be accessible.</summary> 
    Public Property Main_AddProductSelection_CreateFromJobButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>Main_AddProductButton - Should be accessible.</summary> 
    Public Property Main_AddProductButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>JobProduct_Total_EditReturnToStockListButton - Should be accessible.</summary> 
    Public Property JobProduct_Total_EditReturnToStockListButton As RalnoRo.WinForms.Controls.Buttons.Button


    ''' <summary>ClientIDFilterComboBox - Should be accessible for any screen level validation.</summary> 
    Public Property ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>ClientIDFilterComboBox_Label - Should be accessible.</summary>
    Public Property ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>JobIDFilterComboBox - Should be accessible for any screen level validation.</summary> 
    Public Property JobIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>JobIDFilterComboBox_Label - Should be accessible.</summary>
    Public Property JobIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>ProductTypeIDFilterComboBox - Should be accessible for any screen level validation.</summary> 
    Public Property ProductTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>ProductTypeIDFilterComboBox_Label - Should be accessible.</summary>
    Public Property ProductTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>DBSearchTextFilterTextBox - Should be accessible.</summary> 
    Public Property DBSearchTextFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>DBSearchTextFilterTextBox_Label - Should be accessible.</summary>
    Public Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>IsNotConsumableFilterCheckBox - Should be accessible.</summary>
    Public Property IsNotConsumableFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    ''' <summary>IsNotConsumableFilterCheckBox.Label - Should be accessible.</summary>
    Public Property IsNotConsumableFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>IsCurrentFilter - Should be accessible.</summary>
    Public Property IsCurrentFilter As Boolean

    ''' <summary>JobProduct_Total_IsPurchaseReqFilterCheckBox - Should be accessible.</summary> 
    Public Property JobProduct_Total_IsPurchaseReqFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    ''' <summary>JobProduct_Total_IsPurchaseReqFilterCheckBox_Label - Should be accessible.</summary>
    Public Property JobProduct_Total_IsPurchaseReqFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>JobProduct_Total_IsOnOrderFilterCheckBox - Should be accessible.</summary>
    Public Property JobProduct_Total_IsOnOrderFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    ''' <summary>JobProduct_Total_IsOnOrderFilterCheckBox_Label - Should be accessible.</summary>
    Public Property JobProduct_Total_IsOnOrderFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>JobProduct_Total_IsInstockFilterCheckBox - Should be accessible.</summary>
    Public Property JobProduct_Total_IsInstockFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    ''' <summary>JobProduct_Total_IsInstockFilterCheckBox_Label - Should be accessible.</summary>
    Public Property JobProduct_Total_IsInstockFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>StockAllocation_PurchaseOrderIDFilterComboBox - Should be accessible.</summary> 
    Public Property StockAllocation_PurchaseOrderIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>StockAllocation_PurchaseOrderIDFilterComboBox_Label - Should be accessible.</summary>
    Public Property StockAllocation_PurchaseOrderIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label


    ''' <summary>NewProductionListID - Should be accessible.</summary> 
    Public Property NewProductionListID As Int32?

    ''' <summary>Grid - The base grid on the form. (MainGrid.)</summary> 
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid Implements IFields.Grid
    ''' <summary>JobProduct_TotalGrid - Must be accessible for setting the data source(s.)</summary> 
    Public Property JobProduct_TotalGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>StockAllocationGrid - Must be accessible for setting the data source(s.)</summary> 
    Public Property StockAllocationGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>BOMCostingGrid - Must be accessible for setting the data source(s.)</summary> 
    Public Property BOMCostingGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>BOMCostingGrid_Label (Label) - Must be accessible.</summary> 
    Public Property BOMCostingGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>BOMSignOutGrid - Must be accessible for setting the data source(s.)</summary> 
    Public Property BOMSignOutGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>BOMSignOutGrid_Label (Label) - Must be accessible.</summary> 
    Public Property BOMSignOutGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
#End Region

End Class
End Namespace
