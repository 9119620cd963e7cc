' Connects the save and cancel buttons and the grid's button-click, change, leave and row-click
' events to the matching BusinessLogic handlers, all inside the constructor.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Namespace ProductType.List
	Public Class Controller
		
		'event hookups & navigation for the controls
        Public Sub New(config As Configuration)
            Dim cfg = config
            ' Fields and BusinessLogic must already exist here, because each handler is bound to
            ' that particular BusinessLogic instance.
            AddHandler cfg.Fields.GridSaveButton.Click, AddressOf cfg.BusinessLogic.GridSaveButton_Click
            AddHandler cfg.Fields.GridCancelButton.Click, AddressOf cfg.BusinessLogic.CancelButton_Click
            'events
            '
            AddHandler cfg.Fields.Grid.ButtonClick, AddressOf cfg.BusinessLogic.Grid_ButtonClick
            AddHandler cfg.Fields.Grid.GridChanged, AddressOf cfg.BusinessLogic.Grid_GridChanged
            AddHandler cfg.Fields.Grid.Leave, AddressOf cfg.BusinessLogic.Grid_Leave
            AddHandler cfg.Fields.Grid.RowClick, AddressOf cfg.BusinessLogic.Grid_RowClick
        End Sub
         
        End Class
End Namespace
