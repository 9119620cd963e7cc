' Connects the job product details screen's controls to their handlers. The constructor takes one
' configuration object that supplies both the controls (Fields) and the handler methods
' (BusinessLogic), and subscribes each handler to the matching control event. Buttons, tabs, three
' grids, filter combo boxes, a search text box and filter check boxes are all routed this way. The
' controller holds no state of its own: once constructed, all behaviour flows from control events
' into BusinessLogic.
Imports ZALRONOR.Main.Screens.JobProduct.Details

Namespace JobProduct.Details
Public Class Controller


   ''' <summary>
   ''' Fields and BusinessLogic must already be populated when this runs, because the first
   ''' AddHandler reads both. Nothing here removes a subscription, so building two controllers on
   ''' the same configuration makes every handler run twice per event.
   ''' </summary>
   Sub New(ByVal config As Configuration)

       With config

           '==============================================================================================================
           '   Designer Events
           '==============================================================================================================
           AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged 'SELECTED TAB CHANGED

           ' Each button gets exactly one handler, so the order of these lines does not change
           ' behaviour.
           AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
           AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
           AddHandler .Fields.EditJobButton.Click, AddressOf .BusinessLogic.EDITJOBBUTTON_Click
           AddHandler .Fields.ViewProductionListButton.Click, AddressOf .BusinessLogic.ViewProductionListButton_Click
           AddHandler .Fields.EditProductionListButton.Click, AddressOf .BusinessLogic.EDITPRODUCTIONLISTBUTTON_Click


           ''In Command Centre
           AddHandler .Fields.Main_AddJobProductButton.Click, AddressOf .BusinessLogic.MAIN_ADDJOBPRODUCTBUTTON_Click
           ' Creating a product from an existing job has its own handler, separate from the plain
           ' add-product button below.
           AddHandler .Fields.Main_AddProductSelection_CreateFromJobButton.Click, AddressOf .BusinessLogic.MAIN_ADDPRODUCTSELECTION_CREATEFROMJOBBUTTON_Click
           AddHandler .Fields.Main_AddProductButton.Click, AddressOf .BusinessLogic.MAIN_ADDPRODUCTBUTTON_Click

           ''In Edit Return To Stock List OVerlay 
           AddHandler .Fields.JobProduct_Total_EditReturnToStockListButton.Click, AddressOf .BusinessLogic.JOBPRODUCT_TOTAL_EDITRETURNTOSTOCKLISTBUTTON_Click

           ' The main grid routes six of its events to BusinessLogic, including Leave, which fires
           ' when focus moves off the grid.
           AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
           AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
           AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
           AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
           AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
           AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

           ' The total grid and the stock allocation grid have their own handler sets. The total
           ' grid handles double-clicks on both parent and child rows.
           AddHandler .Fields.JobProduct_TotalGrid.ButtonClick, AddressOf .BusinessLogic.JobProduct_TotalGrid_ButtonClick
           AddHandler .Fields.JobProduct_TotalGrid.RowDoubleClick, AddressOf .BusinessLogic.JobProduct_TotalGrid_RowDoubleClick
           AddHandler .Fields.JobProduct_TotalGrid.ChildRowDoubleClick, AddressOf .BusinessLogic.JobProduct_TotalGrid_ChildRowDoubleClick
           AddHandler .Fields.StockAllocationGrid.ButtonClick, AddressOf .BusinessLogic.StockAllocationGrid_ButtonClick
           AddHandler .Fields.StockAllocationGrid.RowDoubleClick, AddressOf .BusinessLogic.StockAllocationGrid_RowDoubleClick

           ' The four filter panel buttons are wired independently; collapse and expand have
           ' separate handlers rather than one toggle.
           AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
           AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
           AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
           AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

           AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
           ' Pressing Enter in a filter input calls FilterButton_Click, the same handler as the
           ' filter button. That handler must therefore accept the EnterKeyPressed event's
           ' arguments as well as a click's.
           AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
           AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
           AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
           AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
           AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
           ' TextChanged fires on every edit of the search text, while the filter itself runs on
           ' Enter or the filter button.
           AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
           AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

           ' Each check box's ToggleStateChanged has its own dedicated handler.
           AddHandler .Fields.IsNotConsumableFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotConsumableFilterCheckBox_ToggleStateChanged
           AddHandler .Fields.JobProduct_Total_IsPurchaseReqFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.JobProduct_Total_IsPurchaseReqFilterCheckBox_ToggleStateChanged
           AddHandler .Fields.JobProduct_Total_IsOnOrderFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.JobProduct_Total_IsOnOrderFilterCheckBox_ToggleStateChanged
           AddHandler .Fields.JobProduct_Total_IsInstockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.JobProduct_Total_IsInstockFilterCheckBox_ToggleStateChanged


           ' This purchase order combo box gets only a selection handler; Enter in it is not
           ' routed to the filter handler.
           AddHandler .Fields.StockAllocation_PurchaseOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockAllocation_PurchaseOrderIDFilterComboBox_SelectedValueChanged

       End With

   End Sub

End Class
End Namespace
