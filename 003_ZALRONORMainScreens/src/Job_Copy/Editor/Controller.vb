Namespace Job_Copy.Editor

    ''' <summary>
    ''' Only routes control events to BusinessLogic and keeps no state.
    ''' </summary>
    Public Class Controller

#Region " Constructor "

        ''' <summary>
        ''' Wires the save and cancel button clicks and three combo boxes' selection changes from
        ''' Config.Fields to handlers on Config.BusinessLogic, so both must already be set when this
        ''' runs.
        ''' </summary>
        Public Sub New(ByVal Config As Configuration)
            With Config
                ' Nothing here detaches these handlers, so a second Controller built on the same
                ' Configuration makes each handler run twice per event.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
                AddHandler .Fields.JobByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.ClientContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientContactIDComboBox_SelectedValueChanged
            End With
        End Sub

#End Region

    End Class

End Namespace
