Namespace QuoteCopy.Editor
''' <summary>
''' Connects control events to the BusinessLogic handlers. Each Controller adds each handler exactly
''' once.
''' </summary>
Public Class Controller

#Region " Constructors "
  ''' <summary>
  ''' Wiring happens only here, so config.Fields and config.BusinessLogic must already be set, or
  ''' the member access throws NullReferenceException; a second Controller on the same config
  ''' attaches every handler again, making each one run twice.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config

      ' QUOTE 
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      ' SelectedValueChanged also fires when code changes the selection, not only when the user
      ' does.
      AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
      AddHandler .Fields.QuoteByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuoteByUIDComboBox_SelectedValueChanged
      ' ValueChanged fires on every change of Value, including ones set in code.
      AddHandler .Fields.QuoteDateDatePicker.ValueChanged, AddressOf .BusinessLogic.QuoteDateDatePicker_ValueChanged

      ' QUOTECONTACT 
      AddHandler .Fields.ClientContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientContactIDComboBox_SelectedValueChanged


    End With
  End Sub
#End Region

End Class
End Namespace
