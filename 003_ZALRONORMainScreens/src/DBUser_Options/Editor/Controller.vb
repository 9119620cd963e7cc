' Connects the Save and Cancel button clicks and both checkbox toggle events to the matching
' BusinessLogic handlers. It relies on Fields and BusinessLogic already existing, as
' Configuration.Initialise arranges.
Namespace DBUser_Options.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        Dim _cfg = config
        With _cfg
            '' Buttons
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            '' Check boxes
            AddHandler .Fields.IsAutoCollapseFilterPanelCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged
            AddHandler .Fields.IsAutoCollapseLeftMenuCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged
        End With
    End Sub
End Class
End Namespace
