' Builds nested TableLayoutPanel grids from view definitions and can host them in a scrollable
' panel. The ViewSection constructor turns each level into a child LayoutPanel through AddPanel.
' Sections stack as rows of the root, view columns sit side by side in a section, and view rows
' stack in a column. Cells become columns of a row panel and hold either a control or a report
' viewer. Panel wraps such a tree with optional vertical scrolling and reports scrollbar errors.
' FindPanelById later finds any of these panels by the Id that AddPanel copied from its view item.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ReportViewers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Layout.Panels
    Public Class LayoutPanel
        Inherits TableLayoutPanel
        ''' <summary>
        ''' Set by AddPanel only when the view item's Id is non-empty; FindPanelById matches on it.
        ''' </summary>
        Public Property Id As String

        Public ReadOnly Property ActiveControl As Control
            Get
                ' Walks three levels of ActiveControl down from the main form's current form. The
                ' typed locals require the first two levels to be ContainerControls.
                Dim outerContainer As ContainerControl = App.MainForm.CurrentForm.ActiveControl
                Dim innerContainer As ContainerControl = outerContainer.ActiveControl

                Return innerContainer.ActiveControl
            End Get
        End Property

        Public Sub New()
            MyBase.New()

            Me.Padding = New Padding(0)
            Me.Margin = New Padding(0)
            Me.TabStop = False
            Me.DoubleBuffered = True
            Me.AutoScroll = False

            Me.Dock = DockStyle.Fill
            Me.AutoSize = False
            Me.AutoSizeMode = AutoSizeMode.GrowAndShrink
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub New(tabs As TabStrip, Optional padding As Padding? = Nothing)
            Me.New()

            Me.ColumnCount = 1
            Me.RowCount = 1

            If padding IsNot Nothing Then
                Me.Padding = padding
            End If

            ' The result is a single cell holding the tab strip's dock control. The default zero
            ' padding is replaced only when a padding is given.
            Me.Controls.Add(tabs.TabDock)
        End Sub

        Public Sub New(viewSections As List(Of ViewSection), Optional padding As Padding? = Nothing)
            Me.New()
            Me.ColumnCount = 1
            ' The root has one row per section, and each section panel goes into row r.
            Me.RowCount = viewSections.Count
            If padding IsNot Nothing Then
                Me.Padding = padding
            End If

            For r As Integer = 0 To viewSections.Count - 1
                Dim viewSection As ViewSection = viewSections(r)
                ' Each section panel gets one column per view column it contains.
                Dim viewSectionPanel As LayoutPanel = Me.AddPanel(viewSection, Me, r, 0, 1, viewSection.ViewColumns.Count)

                For c As Integer = 0 To viewSection.ViewColumns.Count - 1
                    Dim viewColumn As ViewColumn = viewSection.ViewColumns(c)
                    ' Each view column goes into column c of its section panel and gets one more
                    ' row than it has view rows.
                    Dim viewColumnPanel As LayoutPanel = Me.AddPanel(viewColumn, viewSectionPanel, 0, c, viewColumn.ViewRows.Count + 1, 1)

                    For vr As Integer = 0 To viewColumn.ViewRows.Count - 1
                        Dim viewRow As ViewRow = viewColumn.ViewRows(vr)
                        ' A row with 3 cells gets 3 columns. A row with no cells still gets 1, so
                        ' ColumnCount is never set to 0.
                        Dim viewRowPanel As LayoutPanel = Me.AddPanel(viewRow, viewColumnPanel, vr, 0, 1, IIf(viewRow.ViewCells.Count() <> 0, viewRow.ViewCells.Count(), 1))

                        For vcell As Integer = 0 To viewRow.ViewCells.Count - 1
                            Dim viewCell As ViewCell = viewRow.ViewCells(vcell)
                            ' Column styles are added in cell order, so the style at index vcell
                            ' matches the cell placed at column vcell below.
                            viewRowPanel.ColumnStyles.Add(New ColumnStyle(viewCell.WidthSizeType, viewCell.Width))

                            If Not viewCell.Control Is Nothing Then
                                If viewCell.Padding IsNot Nothing Then
                                    ' The cell's padding overrides the control's own padding only
                                    ' when the cell defines one.
                                    viewCell.Control.Padding = viewCell.Padding
                                End If

                                viewRowPanel.Controls.Add(viewCell.Control, vcell, 0)

                                If TypeOf viewCell.Control Is BaseControl Then
                                    If CType(viewCell.Control, BaseControl).IsStretchy Then
                                        If TypeOf viewCell.Control Is IManualResize Then
                                            ' The handler is the same method on Me, so removing it
                                            ' before adding keeps exactly one subscription per row
                                            ' panel, even when several stretchy cells share the
                                            ' row.
                                            RemoveHandler viewRowPanel.Resize, AddressOf Control_Resized
                                            AddHandler viewRowPanel.Resize, AddressOf Control_Resized
                                        End If

                                        ' An absolute row height is copied onto the stretchy
                                        ' control; in a percent row it fills the row, as a grid
                                        ' does. AutoSize rows leave its height alone.
                                        If viewRow.HeightSizeType = SizeType.Absolute Then
                                            viewCell.Control.Height = viewRow.Height
                                        ElseIf viewRow.HeightSizeType = SizeType.Percent Then
                                            viewCell.Control.Dock = DockStyle.Fill
                                        End If
                                    End If
                                End If
                            ElseIf Not viewCell.Report Is Nothing Then
                                ' A cell with no control but a report gets a new viewer built from
                                ' a ReportHelper over that report. A cell with neither leaves its
                                ' column empty.
                                Dim cellReportHelper As ReportHelper = New ReportHelper(viewCell.Report)
                                Dim cellReportViewer As New ReportViewer(cellReportHelper)
                                viewRowPanel.Controls.Add(cellReportViewer.Control, vcell, 0)
                            End If
                        Next
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' Depth-first search that starts at rootControl (Me if omitted) and checks that control
        ''' itself first. It returns the first match found, so when Ids repeat, the earliest panel
        ''' in child order wins.
        ''' </summary>
        Public Function FindPanelById(id As String, Optional rootControl As Control = Nothing) As LayoutPanel
            If rootControl Is Nothing Then
                rootControl = Me
            End If

            If id = String.Empty Then
                ' An empty id returns Nothing at once, so panels whose view items had no Id can
                ' never be found.
                Return Nothing
            ElseIf TypeOf rootControl Is LayoutPanel AndAlso CType(rootControl, LayoutPanel).Id = id Then
                Return rootControl
            Else
                For Each c As Control In rootControl.Controls
                    Dim desc As Control = FindPanelById(id, c)

                    If Not desc Is Nothing Then
                        Return desc
                    End If
                Next

                Return Nothing
            End If
        End Function

        Public Sub ResetScrollbars()
            ' The loop variable is typed as Panel, so every direct child must be a Panel. Only
            ' children with AutoScroll on are moved back to the top-left.
            For Each c As Panels.Panel In Me.Controls
                If c.AutoScroll Then
                    c.AutoScrollPosition = New Point(0, 0)
                End If
            Next
        End Sub

        Private Sub Control_Resized(sender As Object, e As EventArgs)
            ' The sender is a row panel. Only the first IManualResize child found gets Resized,
            ' because the loop exits there.
            For Each c In CType(sender, TableLayoutPanel).Controls
                If TypeOf c Is IManualResize Then
                    DirectCast(c, IManualResize).Resized()
                    Exit For
                End If
            Next
        End Sub

        Private Function AddPanel(viewItem As BaseViewItem, parentViewPanel As LayoutPanel, Optional parentRowIndex As Integer? = 0, Optional parentColumnIndex As Integer? = 0, Optional panelRowCount As Integer? = 1, Optional panelColumnCount As Integer? = 1) As LayoutPanel
            ' Each call appends one ColumnStyle and one RowStyle to the parent, so the parent's
            ' style lists grow by one entry per child, in the order the children are added.
            parentViewPanel.ColumnStyles.Add(New ColumnStyle(viewItem.WidthSizeType, viewItem.Width))
            parentViewPanel.RowStyles.Add(New RowStyle(viewItem.HeightSizeType, viewItem.Height))

            Dim viewPanel As New LayoutPanel
            viewPanel.RowCount = panelRowCount
            viewPanel.ColumnCount = panelColumnCount
            viewPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            If Not viewItem.ForeColor Is Nothing Then
                viewPanel.ForeColor = viewItem.ForeColor
            End If

            If Not viewItem.BackColor Is Nothing Then
                viewPanel.BackColor = viewItem.BackColor
            End If

            If Not viewItem.Padding Is Nothing Then
                viewPanel.Padding = viewItem.Padding
            End If

            If viewItem.Id <> "" Then
                viewPanel.Id = viewItem.Id
            End If

            ' TableLayoutPanel's Controls.Add takes the column before the row, hence this argument
            ' order.
            parentViewPanel.Controls.Add(viewPanel, parentColumnIndex, parentRowIndex)

            Return viewPanel
        End Function
    End Class

    Public Class Panel
        Inherits RadScrollablePanel
        Public Sub New()
            MyBase.New()

            Me.Padding = New Padding(0)
            Me.Margin = New Padding(0)
            Me.TabStop = False
            Me.DoubleBuffered = True
            Me.AutoScroll = False
            Me.PanelElement.Border.Width = 0

            Me.Dock = DockStyle.Fill
            Me.MaximumSize = New Size(0, 0)
            Me.AutoSize = False
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub New(viewSections As List(Of ViewSection), Optional scrollBarHeight As Integer? = Nothing, Optional padding As Padding = Nothing)
            Me.New()

            If Not scrollBarHeight Is Nothing Then
                AutoScroll = True
                ' When a height is given, vertical scrolling appears once the panel is shorter
                ' than it. For example, 600 in a 400-pixel-high panel lets the user scroll through
                ' the extra 200 pixels.
                AutoScrollMinSize = New Size(0, scrollBarHeight)

                Me.VerticalScrollbar.ScrollBarElement.Margin = New Padding(0, 0, 2, 0)

                ' The scrollbar is widened by the same 2 pixels that its new right margin takes.
                Me.VerticalScrollbar.Width += 2
            End If

            ' padding is a non-nullable Padding here, so when it is omitted it reaches LayoutPanel
            ' as a zero Padding rather than Nothing, and it is always applied.
            Me.Controls.Add(New LayoutPanel(viewSections, padding))
        End Sub

        Protected Overrides Sub SynchronizeScrollbars(scrollPoint As Point)
            Try
                MyBase.SynchronizeScrollbars(scrollPoint)
            Catch ex As Exception
                ' Out-of-range errors from synchronizing the scrollbars are recognised by their
                ' message text and ignored. Any other error is logged and shown to the user, but
                ' never rethrown.
                If Not ex.Message.Contains("'Value' must be between 'Minimum' and 'Maximum'") Then
                    Dim helpText As String = String.Format("An error occurred while resizing the Layout Panel '{0}'", Me.Name)

                    App.MainForm.LogHandledWindowsException("Panel.Resize", helpText, Me.Name, ex)
                    Helpers.MessageBoxHelper.ShowOK(helpText, False)
                End If
            End Try
        End Sub

    End Class
End Namespace
