Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures


Namespace Client.Details

    ''' <summary>
    ''' Holds no state. All event wiring happens in the constructor.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Each AddHandler attaches a BusinessLogic method to a control event in Fields, and
        ''' nothing here removes them, so they stay attached as long as those controls live. Running
        ''' this constructor twice on the same config attaches every handler a second time, and each
        ''' event would then call its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' If config is Nothing, the first member access inside this block throws a
            ' NullReferenceException, so no handler gets attached.
            With config
                ' Fields and BusinessLogic must already exist on config, because both are
                ' dereferenced here.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Each tab has its own save handler, unlike cancel, so saving the main tab and
                ' saving the contact tab run different code.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The Main and Contact tabs share one cancel handler.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
                AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

                ' Visual Basic names are case-insensitive, so these upper-case handler names bind
                ' to the BusinessLogic methods whatever casing those methods are declared with.
                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
                AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
                AddHandler .Fields.ContactLog_AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON_Click

                'Grids
                AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
                ' ContactGrid is wired for edits, leaving focus and row clicks. ContactLogGrid
                ' below is wired only for button clicks and row double-clicks, so cell edits in
                ' the log grid reach no handler through this class.
                AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
                AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
                AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
                AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
                AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick
                AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
                AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick

                ' ShowScreen sets this combo's value with events suppressed, so clearing it there
                ' does not reach this handler.
                AddHandler .Fields.ContactLog_ContactIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactLog_ContactIDFilterComboBox_SelectedValueChanged

                'Entry for Main SaveResults


                AddHandler .Fields.AccountManagerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDComboBox_SelectedValueChanged
                ' Only these main-tab fields are wired for change events. The key contact and
                ' address text boxes are not wired here.
                AddHandler .Fields.AccountRefTextBox.TextChanged, AddressOf .BusinessLogic.AccountRefTextBox_TextChanged
                ' Every text box here reports each text change to its own handler, so those
                ' handlers fire on every keystroke as well as when the text is set in code.
                AddHandler .Fields.ClientNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientNameTextBox_TextChanged
                AddHandler .Fields.ClientShortNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientShortNameTextBox_TextChanged
                AddHandler .Fields.ClientTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDComboBox_SelectedValueChanged
                ' The check box is wired through ToggleStateChanged, so its handler runs on every
                ' change of state, whether the user clicks it or code sets it.
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.MainFaxTextBox.TextChanged, AddressOf .BusinessLogic.MainFaxTextBox_TextChanged
                AddHandler .Fields.MainPhoneTextBox.TextChanged, AddressOf .BusinessLogic.MainPhoneTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.VATNoTextBox.TextChanged, AddressOf .BusinessLogic.VATNoTextBox_TextChanged


            End With

        End Sub

    End Class


End Namespace
