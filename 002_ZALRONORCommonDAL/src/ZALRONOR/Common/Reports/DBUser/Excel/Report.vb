' Builds a landscape A4 grid report listing database users from the DBUser_List query. The
' constructor stores the role, active, search-text and system filters, runs the query once and
' throws if it fails. GenerateReport then wraps the cached data in a new RalnoRoReport and calls
' DBUser_ListGrid. That method reads the report's page type and adds one grid of eight user
' columns as its only section.
Imports ZALRONOR.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering

Imports ZALRONOR.Common.DAL.Framework
Imports ZALRONOR.Common.Helpers
Imports ZALRONOR.Common.Structures

Namespace Global.ZALRONOR.Common.Reports.DBUser.Excel
    ''' <summary>
    ''' RalnoRo Report <<Users>>in Excel
    ''' </summary>
    Public Class Report
        Implements Interfaces.IReport

#Region "Fields And Properties"

        'Passed in as contructor parametere
        Private ReadOnly _userRoleID As Integer?
        ''' <summary>
        ''' Plain Boolean, not nullable, so the active filter, like the not-system filter, is always
        ''' sent to the query with a definite value, while the role filter may be Nothing.
        ''' </summary>
        Private ReadOnly _isActive As Boolean
        ''' <summary>Case Insensitive text to be used in a search for the 'name' field in the dataset</summary>
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _isNotSystem As Boolean

        Private _report As RalnoRoReport
        ''' <summary>
        ''' Fixed file name returned through IReport; it does not vary with the filters used.
        ''' </summary>
        ReadOnly Property DocumentFileName As String = "Users Report" Implements Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' Result of the query run in the constructor. A failed item makes the constructor throw,
        ''' so no usable instance ever holds one.
        ''' </summary>
        Private ReadOnly _dBUser_ListCacheItem As CacheItem

#End Region

#Region "Constructor"
        Public Sub New(UserRoleID As Integer?, IsActive As Boolean, DBSearchText As String, IsNotSystem As Boolean)
            _userRoleID = UserRoleID
            _isActive = IsActive
            _dBSearchText = DBSearchText
            _isNotSystem = IsNotSystem
            ' Positional arguments follow Get's order: search text, active, not-system, role, then
            ' two literal False values.
            _dBUser_ListCacheItem = RENNONOR.DataLayer.DBUser_List.Get(_dBSearchText, _isActive, _isNotSystem, _userRoleID, False, False)

            ' Throwing here keeps GenerateReport from ever reading the Data of a failed query.
            If Not _dBUser_ListCacheItem.Success Then
                Throw New CacheItemException(_dBUser_ListCacheItem, False)
            End If
        End Sub
#End Region

#Region "PDF Functions"

        ''' <summary>Returns an initialised and formatted RalnoRoReport object</summary>
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport

            ' A fresh report per call, built over the same cached data each time, so repeated
            ' calls do not stack sections on one object.
            _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _dBUser_ListCacheItem.Data)

            DBUser_ListGrid()

            Return _report

        End Function

        Private Sub DBUser_ListGrid()

            ' Built from _report.PageType, so DBUser_ListGrid may run only after GenerateReport
            ' has assigned _report; otherwise it fails on Nothing.
            Dim grid As New Sections.GridSection(_report.PageType, _dBUser_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.None,
                                                          countHeader:=False,
                                                          headerFontSize:=8,
                                                          hideColumnHeaders:=False,
                                                          rowStripeShading:=Nothing,
                                                          showGridLines:=False,
                                                          showGridHeaders:=False,
                                                          totalTextHeader:="Total",
                                                          totalRowHeight:=Nothing,
                                                          totalRowShadingColour:=Nothing)
            ' Most columns set an explicit width; Team Role and Email Address set none and take
            ' the grid's default.
            grid.AddColumn(DAL.Silos.DBUser_List.Fields.USERNAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Username", defaultWidth:=60)

            grid.AddColumn(DAL.Silos.DBUser_List.Fields.DISPLAYNAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Display Name", defaultWidth:=130)

            grid.AddColumn(DAL.Silos.DBUser_List.Fields.USERINITIALS,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Initials", defaultWidth:=60)

            grid.AddColumn(DAL.Silos.DBUser_List.Fields.USERROLENAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="User Role", defaultWidth:=100)

            grid.AddColumn(DAL.Silos.DBUser_List.Fields.TEAMROLENAME,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Team Role")

            grid.AddColumn(DAL.Silos.DBUser_List.Fields.EMAILADDRESS,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Email Address")


            grid.AddColumn(DAL.Silos.DBUser_List.Fields.OFFICEPHONE,
                                                            RalnoRo.Reporting.Constants.ColumnType.Text, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left,
                                                            headerText:="Office Phone", defaultWidth:=100)

            ' Centred Bool column. No column in this grid carries a summary type, so nothing here
            ' is summed.
            grid.AddColumn(DAL.Silos.DBUser_List.Fields.ISACTIVE,
                                                            RalnoRo.Reporting.Constants.ColumnType.Bool, Nothing, RalnoRo.Reporting.Constants.AlignmentH.Centre,
                                                            headerText:="Active?", defaultWidth:=60)

            ' Adds the grid as the report's only section, with a fixed-amount spacer.
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.FixedAmount)

        End Sub

#End Region

    End Class
End Namespace
