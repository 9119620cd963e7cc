' Builds the controls for a quote selection screen: a white title label and a yellow subtitle
' label for the header, Clear and Cancel buttons, a labelled search box, and a grid of quote
' search results. The grid's column definitions are held as shared properties on the nested
' Grid_Columns structure. The constructor fills them before creating the Grid, which is given that
' structure's type rather than a list of columns. The filter state (HasFiltersChanged,
' Main_ClientIDFilter) and the selection values (QuoteID, QuoteNoText) are declared here, but the
' constructor gives them no values.
Imports ZALRONOR.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports IDataQuote = ZALRONOR.Common.DAL.Interfaces.IQuote_Search
Imports RalnoRo.WinForms
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Quote.Selector

    Public Class Fields : Implements IFields

        Sub New(configuration As ZALRONOR.Main.Screens.Quote.Selector.Configuration)

            ' The subtitle below is set up the same way except for a smaller font and yellow text,
            ' and it gets no caption here.
            HeaderPanelTitleLabel = New Label : With HeaderPanelTitleLabel
                .Font = StyleHelper.GetFont(14, False, False)
                .ForeColor = System.Drawing.Color.White
                .Caption = "Select Quote"
            End With

            HeaderPanelSubTitleLabel = New Label : With HeaderPanelSubTitleLabel
                .Font = StyleHelper.GetFont(12, False, False)
                .ForeColor = System.Drawing.Color.Yellow
            End With

            MainCancelButton = New Button : With MainCancelButton
                ' The ampersand marks the mnemonic letter, so Cancel takes C and Clear takes L,
                ' which keeps the two access keys distinct.
                .Caption = "&Cancel"
                .DefaultTabStop = False
            End With

            MainClearButton = New Button : With MainClearButton
                .Caption = "C&lear"
                .DefaultTabStop = False
            End With

            SearchTextBox_Label = New Labels.Label : With SearchTextBox_Label
                .Caption = "Search:"
                ' Only the design permission is set on this label; unlike the search box, it is
                ' given no security group.
                .ControlPermissions.DesignPermissionType = PermissionType.Read_Only_Access
            End With


            SearchTextBox = New NonMaskedTextBox : With SearchTextBox
                .Name = "SearchTextBox"
                .ControlPermissions.SecurityGroup = "Universal Full Access"
                .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Only_Access
            End With

            ' The first four columns have no caption and No_Access permission. The three text
            ' columns after them get captions, Full_Access and the Universal Full Access group.
            ' Each data column takes its field name from the quote search field list.
            Grid_Columns.ClientID = New GridColumn(DAL.Silos.Quote_Search.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.No_Access, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(DAL.Silos.Quote_Search.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.No_Access, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuoteID = New GridColumn(DAL.Silos.Quote_Search.Fields.QUOTEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.No_Access, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.Quote_Search.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.No_Access, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuoteNoText = New GridColumn(DAL.Silos.Quote_Search.Fields.QUOTENOTEXT, ColumnType.Text, "Quote No", Nothing, PinnedColumnPosition.None, PermissionType.Full_Access, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(DAL.Silos.Quote_Search.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Full_Access, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuoteStatusName = New GridColumn(DAL.Silos.Quote_Search.Fields.QUOTESTATUSNAME, ColumnType.Text, "Quote Status", Nothing, PinnedColumnPosition.None, PermissionType.Full_Access, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other columns, this one is not tied to a search field. It uses the fixed
            ' name GRID_SELECTBUTTON, is pinned to the right edge and has read-only permission.
            Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 54, PinnedColumnPosition.Right, PermissionType.Read_Only_Access, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Every Grid_Columns property is assigned before this call because the grid receives
            ' only the structure's type and the QUOTEID field name. Whatever it reads from that
            ' type holds values only once the assignments above have run.
            Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.Quote_Search.Fields.QUOTEID, PermissionType.Read_Only_Access, False, False, True, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
        End Sub

        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Property MainClearButton As Button Implements IFields.MainClearButton
        Property MainCancelButton As Button Implements IFields.MainCancelButton

        Property HasFiltersChanged As Boolean Implements IFields.HasFiltersChanged


        Property SearchTextBox_Label As Labels.Label
        Property SearchTextBox As NonMaskedTextBox
        ''' <summary>
        ''' Both start as Nothing, and the constructor leaves them that way.
        ''' </summary>
        Public Property QuoteID As Integer? = Nothing
        Public Property QuoteNoText As String = Nothing


        '----------------------------------------------------------------------------------------------------------------------------
        Property Main_ClientIDFilter As Integer?

        Property Grid As Grid

        ''' <summary>
        ''' The constructor does not create this label, so it stays Nothing until it is assigned.
        ''' </summary>
        Property Grid_Label As Label

        ''' <summary>
        ''' Because these properties are Shared, one set of columns exists for the whole
        ''' application. Each new Fields instance overwrites the definitions left by the previous
        ''' one.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property ClientID As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property QuoteID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property QuoteNoText As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property QuoteStatusName As GridColumn
            Public Shared Property SelectButton As GridColumn

        End Structure

    End Class
End Namespace
