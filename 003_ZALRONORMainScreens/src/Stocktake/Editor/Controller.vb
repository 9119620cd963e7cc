' Connects the stocktake editor's controls to BusinessLogic: the Save and Cancel buttons' Click
' events and both combos' SelectedValueChanged events. It is built during Configuration.Initialise
' after Fields and BusinessLogic exist, because it reads both. It is built only once, so each
' handler is attached once.
Option Explicit On
Option Strict On

Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Wrappers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security

Namespace Stocktake.Editor

    Public Class Controller

        'Constructor'
        Public Sub New(ByVal config As Configuration)
            With config
                With .Fields
                    AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click

                    AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click

                    'DropDown ComboBox/ListBoxes'
                    AddHandler .LocationIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDComboBox_SelectedValueChanged
                    AddHandler .StocktakeTypeIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StocktakeTypeIDComboBox_SelectedValueChanged

                End With
            End With
        End Sub

    End Class
End Namespace
