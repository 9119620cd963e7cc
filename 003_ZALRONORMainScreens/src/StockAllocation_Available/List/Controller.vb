' Connects this screen's controls to their BusinessLogic handlers: grid button and double-click
' events, the four filter panel buttons, selection changes on the four filter combo boxes and text
' changes in the search box. Pressing Enter in any filter control calls the same
' FilterButton_Click handler as the filter button. Every subscription is made once, in the
' constructor, and none is removed here.
Namespace StockAllocation_Available.List
    Public Class Controller
#Region " Declarations "

#End Region

#Region " Code "

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to exist already, which
        ''' Configuration.Initialise ensures by creating both before this object.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            'Grid
            AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
            AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
            'Filters
            AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
            AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
            AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
            AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
            ' Product Type
            AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            ' Enter in each filter control runs the filter action directly, without the user
            ' having to click the filter button.
            AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
            ' Product
            AddHandler config.Fields.ProductIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductIDFilterComboBox_SelectedValueChanged
            AddHandler config.Fields.ProductIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
            ' Client
            AddHandler config.Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            AddHandler config.Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
            ' Job Information
            AddHandler config.Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
            AddHandler config.Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
            'Search
            AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf config.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
        End Sub

#End Region
    End Class
End Namespace
