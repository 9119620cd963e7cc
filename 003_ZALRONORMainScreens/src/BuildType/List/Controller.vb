' Connects the screen's controls to BusinessLogic when constructed. The Save and Cancel buttons'
' Click events, and the grid's ButtonClick, GridChanged, Leave and RowClick events, each go to the
' matching handler. It reads config's Fields and BusinessLogic immediately, so both must already
' exist; Configuration.Initialise ensures this by creating Controller after them.
Imports ZALRONOR.Common
Imports ZALRONOR.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Helpers

Namespace BuildType.List

Public Class Controller

  Public Sub New(ByVal config As Configuration)
    With config

      '****************************************************
      '* Grid Saving
      '****************************************************
      'Save and Cancel buttons
      AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
      AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      'Grid
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged

      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
    End With
  End Sub
End Class
End Namespace
