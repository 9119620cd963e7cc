Namespace JobProductItem.Editor
    Public Class Controller

#Region "Constructors"
        ''' <summary>
        ''' Only connects field events to their BusinessLogic handlers. The handlers themselves live
        ''' in BusinessLogic.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' Fields and BusinessLogic both come from the same config, so both must be set before
            ' this constructor runs, or reading them here throws a NullReferenceException.
            With config
                ' Nothing here removes these handlers, so each Controller built on the same config
                ' adds another subscription and each click runs the handler once more.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' TextChanged fires on every edit, including text set from code, so the quantity
                ' handler runs for each change.
                AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
                AddHandler .Fields.ProductOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductOptionIDComboBox_SelectedValueChanged
            End With
        End Sub
#End Region

    End Class
End Namespace
