Namespace PurchaseOrder_Process.Editor
''' <summary>
''' Builds the purchase order processing editor's screen layout by placing controls that already
''' live in Configuration.Fields; it creates only two Separator controls of its own. CreateScreen
''' returns the root LayoutPanel with two sections: an 88-pixel header holding the title and
''' subtitle label rows, and a content section whose single cell holds the panel from GetMainPanel.
''' GetMainPanel builds a 600-pixel-wide field column with five 29-pixel rows: the send and confirm
''' checkboxes, a separator, the communication type combo and the supplier contact email box. Below
''' them is a 55-pixel section with a separator row and the Cancel and Save buttons. Rows are added
''' with AddViewRow and then reached by index (ViewRows(0), ViewRows(1) and so on). Inserting or
''' reordering a row therefore shifts the index that every later ViewCells.Add call must use. Fields
''' reaches further controls through Configuration.Fields beyond those declared on this namespace's
''' IFields.
''' </summary>
Public Class View

	''' <summary>
	''' Set once in the constructor and only read afterwards; every control placed on screen comes
	''' from _cfg.Fields, so Fields must hold its controls before CreateScreen runs.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Assembles the whole screen and tags the returned panel SCREEN_PANEL; GetMainPanel runs once
	''' per call, so each call builds a fresh inner panel and new separators.
	''' </summary>
	Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		' The header section is fixed at 88 pixels regardless of window size.
		Dim layoutViews = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) _
		From {
			New RalnoRo.WinForms.Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 88
			}
		}

		' The header column carries the HEADER_PANEL id and takes its back and fore colours from
		' MAINFORMSV, so the header matches the application colour.
		layoutViews(0).AddViewColumn(
			New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
			})

		' Title row is index 0 and subtitle row index 1 because they are added in that order; each
		' is 32 pixels high with its label filling the full width.
		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			})
		layoutViews(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})

		' The HeaderPanelUserInfoLabel on the interface is not placed anywhere in this layout;
		' only title and subtitle get rows.
		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32
			})
		layoutViews(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			})

		' The content section is added with no height settings, unlike the fixed header above it.
		layoutViews.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

		layoutViews(1).AddViewColumn(
			New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
				.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
			})

		' One row with one cell holding the whole main panel, inset 5 pixels left and right.
		layoutViews(1).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.ViewCells =
					New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) _
					From {
						New RalnoRo.WinForms.Layout.Views.ViewCell() With {
							.Control = GetMainPanel(),
							.Padding = New Padding(5, 0, 5, 0)
						}
					}
			})

		Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(layoutViews) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds the inner panel: a fixed-height field section followed by a fixed-height button
	''' section.
	''' </summary>
	Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
		' 165 = five 29-pixel rows (145) + the column's 10 top and 10 bottom padding.
		Dim layoutViews = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) _
		From {
			New RalnoRo.WinForms.Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 165
			}
		}

		' The field column is fixed at 600 pixels wide with 10 pixels of padding on every side.
		layoutViews(0).AddViewColumn(
			New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
				.WidthSizeType = SizeType.Absolute,
				.Width = 600,
				.Padding = New Padding(10, 10, 10, 10)
			})

		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
		' Each field row pairs a 220-pixel caption cell with an input cell at 100 percent of the
		' remaining width; both cells leave 6 pixels at the bottom.
		layoutViews(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.Send_Purchase_OrderCheckBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 220,
				.Padding = New Padding(0, 0, 0, 6)
			})
		layoutViews(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.Send_Purchase_OrderCheckBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
		layoutViews(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.Confirm_Purchase_OrderCheckBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 220,
				.Padding = New Padding(0, 0, 0, 6)
			})
		layoutViews(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.Confirm_Purchase_OrderCheckBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
		' Row index 2 holds only a full-width separator, dividing the two checkboxes from the
		' communication type and email rows.
		layoutViews(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = New RalnoRo.WinForms.Controls.Separators.Separator(),
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
		layoutViews(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.CommTypeIDComboBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 220,
				.Padding = New Padding(0, 0, 0, 6)
			})
		layoutViews(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.CommTypeIDComboBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

		layoutViews(0).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29
			})
		layoutViews(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.SupplierContactEmailTextBox_Label,
				.WidthSizeType = SizeType.Absolute,
				.Width = 220,
				.Padding = New Padding(0, 0, 0, 6)
			})
		layoutViews(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.SupplierContactEmailTextBox,
				.WidthSizeType = SizeType.Percent,
				.Width = 100,
				.Padding = New Padding(0, 0, 0, 6)
			})

		' 55 = separator row 5 + button row 40 + the column's 10 bottom padding.
		layoutViews.Add(
			New RalnoRo.WinForms.Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 55
			})

		layoutViews(1).AddViewColumn(
			New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
				.Padding = New Padding(5, 0, 5, 10)
			})

		layoutViews(1).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 5
			})
		' The separator cell sets no width, unlike the field cells.
		layoutViews(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = New RalnoRo.WinForms.Controls.Separators.Separator()
			})

		layoutViews(1).ViewColumns(0).AddViewRow(
			New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 40
			})
		' This control-less cell is added before the two buttons, so Cancel and Save are the last
		' two cells in the row.
		layoutViews(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
		' Cancel comes before Save, and its 10-pixel right padding is the gap between the two
		' 100-pixel buttons.
		layoutViews(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.MainCancelButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 10, 10, 0)
			})
		layoutViews(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New RalnoRo.WinForms.Layout.Views.ViewCell() With {
				.Control = _cfg.Fields.MainSaveButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 100,
				.Padding = New Padding(0, 10, 0, 0)
			})

		' Returns a plain Panel rather than a LayoutPanel; CreateScreen places it inside the
		' content cell.
		Return New RalnoRo.WinForms.Layout.Panels.Panel(layoutViews)
	End Function
End Class
End Namespace
