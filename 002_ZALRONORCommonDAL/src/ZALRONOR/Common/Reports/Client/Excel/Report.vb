' Builds a landscape client list report with a single grid and no header, footer or filter
' sections. The constructor stores the filters and fetches the client list at once, throwing a
' CacheItemException if the fetch is not successful. GenerateReport creates the report object and
' then adds the grid, which relies on that object already existing.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Namespace Global.ZALRONOR.Common.Reports.Client.Excel
Public Class Report : Implements IReport

    '------------------------------------------------------------
    'report variables
    '------------------------------------------------------------
    Private _report As RalnoRoReport
    ''' <summary>
    ''' The two nullable IDs, the active flag and the search text go only to the data call, and
    ''' nothing in this report prints them.
    ''' </summary>
    Private ReadOnly _clientTypeID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Get receives these in a different order from the constructor: search, account manager,
    ''' client type, then active. Both IDs are Integer?, so swapping them would still compile.
    ''' </summary>
    Private ReadOnly _accountManagerUID As System.Nullable(Of Integer)
    Private ReadOnly _isActive As Boolean
    Private ReadOnly _dBSearchText As String

    '------------------------------------------------------------
    'cache items
    '------------------------------------------------------------
    Private ReadOnly _client_ListCacheItem As DAL.Framework.CacheItem

    '------------------------------------------------------------
    'report properties.  send filters to caller for use in naming the reports
    '------------------------------------------------------------
    Public ReadOnly Property DocumentFileName As String = "Clients Report" Implements IReport.DocumentFileName

    '''' <summary>
    '''' Instantiate the report and make the necessary data calls
    '''' </summary>
    Public Sub New(ByVal ClientTypeID As System.Nullable(Of Integer), ByVal AccountManagerUID As System.Nullable(Of Integer), ByVal IsActive As Boolean, ByVal DBSearchText As String)

        _clientTypeID = ClientTypeID
        _accountManagerUID = AccountManagerUID
        _isActive = IsActive
        _dBSearchText = DBSearchText

        'make the necessary data calls for the report
        _client_ListCacheItem = Helpers.RENNONOR.DataLayer.Client_List.Get(_dBSearchText, _accountManagerUID, _clientTypeID, _isActive)

        'see if data calls are successful
        If Not _client_ListCacheItem.Success Then Throw New ZALRONOR.Common.Structures.CacheItemException(_client_ListCacheItem, False)

    End Sub

    '''' <summary>
    '''' Generate the report
    '''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        'create the report object
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _client_ListCacheItem.Data)

        ' The grid is the only section added, so the output has no title, filter list or footer.
        Client_ListGrid()

        Return _report

    End Function

    ''' <summary>
    ''' Five text columns with no width given (Nothing), bordered with AbstractBorderType.All,
    ''' unlike the RowOver borders used by the PDF grids.
    ''' </summary>
    Private Sub Client_ListGrid()

        'client grid
        Dim client_ListGrid As New GridSection(_report.PageType, _client_ListCacheItem.Data, AbstractBorderType.All, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        client_ListGrid.AddColumn(DAL.Silos.Client_List.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        client_ListGrid.AddColumn(DAL.Silos.Client_List.Fields.CLIENTTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client Type", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        client_ListGrid.AddColumn(DAL.Silos.Client_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Account Manager", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        client_ListGrid.AddColumn(DAL.Silos.Client_List.Fields.KEYCONTACTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Key Contact", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)
        client_ListGrid.AddColumn(DAL.Silos.Client_List.Fields.KEYCONTACTEMAIL, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Key Contact Email", "", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False)

        ' Adds the grid followed by a spacer; GenerateReport returns the report once this is done.
        _report.AddSection(client_ListGrid, SpacerType.Spacer)

    End Sub


End Class

End Namespace
