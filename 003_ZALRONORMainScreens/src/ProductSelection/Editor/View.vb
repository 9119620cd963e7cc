' Builds the product-selection editor screen as a nested layout of sections, columns, rows and
' cells, placing controls that already exist on the configuration's Fields object. CreateScreen
' stacks a fixed-height header, holding a title row and a subtitle row, above a content section.
' The content section's single cell holds the panel that GetMainPanel builds. GetMainPanel lays
' out three label/input rows (product name, client, end client) and then a footer with a separator
' and the Cancel and Save buttons. Fields must be populated before CreateScreen runs, because
' every cell takes its control from it.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ProductSelection.Editor
Public Class View

	''' <summary>
	''' Supplied at construction; only its Fields member is read here.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub


	'This method returns a fully laid out screen. It defines the View for the screen. The view is aligned to the previously created fields. 
	Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

		'setup header
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

		' The header height is 88: two 32-pixel rows plus 10 pixels each of top and bottom column
		' padding make 84, which leaves 4 pixels of slack.
		sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection _
		 With {.HeightSizeType = SizeType.Absolute _
				   , .Height = 88})

		'add header panel and set back color to match the rest of the form
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL _
														 , .BackColor = MAINFORMSV.ApplicationColor _
														 , .ForeColor = MAINFORMSV.ForeColor _
														 , .Padding = New Padding(10, 10, 10, 10)})
		' Rows are reached by index right after they are added, so ViewRows(0) here and
		' ViewRows(1) below rely on this exact add order.
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 32})
		' A percent width of 100 lets the title fill the header column.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel _
																											   , .WidthSizeType = SizeType.Percent _
																											   , .Width = 100})

		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel _
																											   , .WidthSizeType = SizeType.Percent _
																											   , .Width = 100})


		'setup the main screen content area
		sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
		' The content-panel Id tags this column so the screen code can later locate it by id.
		sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
		' The row and its cell are built inline through the ViewCells initializer. GetMainPanel is
		' called here, so the inner panel is rebuilt each time CreateScreen runs.
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From _
																										  {New RalnoRo.WinForms.Layout.Views.ViewCell _
																											  With {.Control = GetMainPanel(), _
																													.Padding = New Padding(5, 0, 5, 0)}}})

		' The outer panel carries the screen-panel Id, which identifies it as the screen's root.
		Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) _
	 With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds the editing form placed inside the content cell, reading its input controls from the
	''' same Fields object.
	''' </summary>
	Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

		'setup header
		Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

		' The height is exactly 107: three 29-pixel rows make 87, plus 10 top and 10 bottom
		' padding.
		sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection _
		 With {.HeightSizeType = SizeType.Absolute _
				   , .Height = 107})

		' The column is fixed at 600 pixels. After 20 pixels of horizontal padding, 580 remain:
		' 150 go to each label and the input cell takes the rest.
		sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute _
														 , .Width = 600 _
														 , .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 29})
		' Each label and input gets 6 pixels of bottom padding, which keeps the rows visually
		' apart inside their 29-pixel height.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewProductNameTextBox_Label _
																											   , .WidthSizeType = SizeType.Absolute _
																											   , .Width = 150 _
																											   , .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewProductNameTextBox _
																											   , .WidthSizeType = SizeType.Percent _
																											   , .Width = 100 _
																											   , .Padding = New Padding(0, 0, 0, 6)})

		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label _
																											   , .WidthSizeType = SizeType.Absolute _
																											   , .Width = 150 _
																											   , .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox _
																											   , .WidthSizeType = SizeType.Percent _
																											   , .Width = 100 _
																											   , .Padding = New Padding(0, 0, 0, 6)})

		sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox_Label _
																											   , .WidthSizeType = SizeType.Absolute _
																											   , .Width = 150 _
																											   , .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EndClientIDComboBox _
																											   , .WidthSizeType = SizeType.Percent _
																											   , .Width = 100 _
																											   , .Padding = New Padding(0, 0, 0, 6)})


		' The footer height is 55: a 5-pixel separator row, a 40-pixel button row and 10 pixels of
		' bottom padding.
		sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection _
		 With {.HeightSizeType = SizeType.Absolute _
				   , .Height = 55})

		sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})
		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 5})
		' A separator control is placed in the thin row to draw the divider above the buttons.
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell _
															 With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

		sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute _
																										, .Height = 40})
		' A cell with no control is added first as a spacer, so the two fixed 100-pixel buttons
		' sit after it in the row.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
		' Cancel comes before Save. Its right padding of 10 sets the gap between the two buttons,
		' and the top padding of 10 lowers both within the 40-pixel row.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton _
																											   , .WidthSizeType = SizeType.Absolute _
																											   , .Width = 100 _
																											   , .Padding = New Padding(0, 10, 10, 0)})
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton _
																											   , .WidthSizeType = SizeType.Absolute _
																											   , .Width = 100 _
																											   , .Padding = New Padding(0, 10, 0, 0)})
		' Returns a plain Panel rather than a LayoutPanel because it is nested inside a cell of
		' the screen layout.
		Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
	End Function
End Class

End Namespace
