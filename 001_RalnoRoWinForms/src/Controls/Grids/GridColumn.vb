Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Controls.Grids
    ''' <summary>
    ''' One column of a Grid, bound to the data column of the same name. A column with neither a
    ''' header nor a width is a working column (ids, flags) and is never shown. Its own
    ''' permission (design) and security group decide whether it is shown and can be edited.
    ''' The later parameters are other names the screens use for the same settings.
    ''' </summary>
    Public Class GridColumn
        Implements IPermissionable

        ''' <summary>
        ''' Created in the constructor with this column as its owner, and exposed under two property
        ''' names. It holds the column's design permission and, when one is given, its security
        ''' group.
        ''' </summary>
        Private ReadOnly _controlPermissions As ControlPermissionHelper

        ''' <summary>
        ''' Set by the owning Grid. Until it is set, ApplyPermissionType does nothing.
        ''' </summary>
        Friend Grid As Grid

        ''' <summary>
        ''' Where a setting can come from several parameters, the later, alternative name wins
        ''' whenever it is not Nothing. The earlier parameter is only the fallback.
        ''' </summary>
        Public Sub New(ColumnName As String, ColumnType As ColumnType,
                       Optional HeaderText As String = Nothing,
                       Optional Width As Integer? = Nothing,
                       Optional PinnedColumnPosition As Telerik.WinControls.UI.PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition.None,
                       Optional IsReadOnly As PermissionType = PermissionType.FullAccess,
                       Optional IsButton As Boolean = False,
                       Optional IsDataAction As Boolean = False,
                       Optional IsUnique As Boolean = False,
                       Optional IsRequired As Boolean = False,
                       Optional MaxLength As Integer? = Nothing,
                       Optional MinimumValue As Object = Nothing,
                       Optional MaximumValue As Object = Nothing,
                       Optional SecurityGroup As String = Nothing,
                       Optional SummaryType As ColumnSummaryType = ColumnSummaryType.None,
                       Optional SummaryFormat As String = Nothing,
                       Optional IsMultiLine As Boolean = False,
                       Optional DefaultValue As Object = Nothing,
                       Optional Alignment As ContentAlignment = ContentAlignment.MiddleLeft,
                       Optional DropDownValueMember As String = Nothing,
                       Optional DropDownDisplayMember As String = Nothing,
                       Optional DropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
                       Optional NumericMask As String = Nothing,
                       Optional DisplayFormat As String = Nothing,
                       Optional EnabledColumn As GridColumn = Nothing,
                       Optional ColumnWidth As Integer? = Nothing,
                       Optional CellsFrozen As Telerik.WinControls.UI.PinnedColumnPosition? = Nothing,
                       Optional pinnedPosition As Telerik.WinControls.UI.PinnedColumnPosition? = Nothing,
                       Optional Permission As PermissionType? = Nothing,
                       Optional CellsPermissions As PermissionType? = Nothing,
                       Optional SecurityGroupCode As String = Nothing,
                       Optional CellsDefaultValue As Object = Nothing,
                       Optional EmptyValue As Object = Nothing,
                       Optional CellsAlignment As ContentAlignment? = Nothing,
                       Optional horizontalAlignment As ContentAlignment? = Nothing,
                       Optional referenceData_primaryKeyPropertyName As String = Nothing,
                       Optional referenceData_displayValuePropertyName As String = Nothing,
                       Optional Format As String = Nothing,
                       Optional FormatString As String = Nothing,
                       Optional EditFormat As String = Nothing,
                       Optional FooterFormatString As String = Nothing,
                       Optional AllowEdit As Boolean? = Nothing,
                       Optional AllowFreeze As Boolean? = Nothing,
                       Optional IsBrowsable As Boolean? = Nothing)

            _controlPermissions = New ControlPermissionHelper(Me)

            Me.ColumnName = ColumnName
            Me.ColumnType = ColumnType
            Me.HeaderText = HeaderText
            ' ColumnWidth wins when it has a value. For example, Width:=80 with ColumnWidth:=120
            ' gives 120. If both are Nothing and HeaderText is also Nothing, the column becomes a
            ' working column.
            Me.Width = If(ColumnWidth, Width)
            ' Precedence is CellsFrozen, then pinnedPosition, then PinnedColumnPosition, whose
            ' default is None. For example, pinnedPosition:=Left with CellsFrozen:=Right gives
            ' Right.
            Me.PinnedPosition = If(CellsFrozen, If(pinnedPosition, PinnedColumnPosition))
            Me.IsButton = IsButton
            Me.IsDataAction = IsDataAction
            Me.IsRequired = IsRequired
            Me.MaxLength = MaxLength
            Me.MinimumValue = MinimumValue
            Me.MaximumValue = MaximumValue
            Me.SummaryType = SummaryType
            ' FooterFormatString replaces SummaryFormat whenever it is supplied.
            Me.SummaryFormat = If(FooterFormatString, SummaryFormat)
            ' CellsDefaultValue wins, then EmptyValue, then DefaultValue. Any non-Nothing object
            ' counts as supplied, whatever its value.
            Me.DefaultValue = If(CellsDefaultValue, If(EmptyValue, DefaultValue))
            Me.Alignment = If(CellsAlignment, If(horizontalAlignment, Alignment))
            Me.DropDownValueMember = If(referenceData_primaryKeyPropertyName, DropDownValueMember)
            Me.DropDownDisplayMember = If(referenceData_displayValuePropertyName, DropDownDisplayMember)
            ' The menu list is never Nothing, so callers can add items or loop over it without
            ' checking for Nothing first.
            Me.DropDownButtonMenuItems = If(DropDownButtonMenuItems, New List(Of DropDownButtonMenuItem))
            ' Format wins, then FormatString, then NumericMask.
            Me.FormatString = If(Format, If(FormatString, NumericMask))
            ' EditFormat wins over DisplayFormat.
            Me.EditFormatString = If(EditFormat, DisplayFormat)
            Me.EnabledColumn = EnabledColumn
            ' AllowEdit:=False only rewrites IsReadOnly, which is the last fallback below. A
            ' supplied Permission or CellsPermissions still takes precedence. For example,
            ' AllowEdit:=False with Permission:=FullAccess leaves FullAccess.
            If AllowEdit.HasValue AndAlso Not AllowEdit.Value Then IsReadOnly = PermissionType.ReadOnly

            ' Precedence is CellsPermissions, then Permission, then IsReadOnly, which defaults to
            ' FullAccess. For example, Permission:=ReadOnly alone gives ReadOnly.
            _controlPermissions.DesignPermissionType = If(CellsPermissions, If(Permission, IsReadOnly))
            Dim group As String = If(SecurityGroupCode, SecurityGroup)
            ' A group that is Nothing or empty is not assigned, so the helper keeps whatever
            ' security group it started with.
            If Not String.IsNullOrEmpty(group) Then _controlPermissions.SecurityGroup = group
        End Sub

        Public Property ColumnName As String
        Public Property ColumnType As ColumnType
        Public Property HeaderText As String
        Public Property Width As Integer?
        Public Property PinnedPosition As Telerik.WinControls.UI.PinnedColumnPosition
        Public Property IsButton As Boolean
        Public Property IsDataAction As Boolean
        Public Property IsRequired As Boolean
        Public Property MaxLength As Integer?
        Public Property MinimumValue As Object
        Public Property MaximumValue As Object
        Public Property SummaryType As ColumnSummaryType
        Public Property SummaryFormat As String
        Public Property DefaultValue As Object
        Public Property Alignment As ContentAlignment
        Public Property DropDownValueMember As String
        Public Property DropDownDisplayMember As String
        Public Property DropDownButtonMenuItems As List(Of DropDownButtonMenuItem)
        Public Property FormatString As String
        Public Property EditFormatString As String
        Public Property EnabledColumn As GridColumn

        ''' <summary>
        ''' The rows of a combo box column's list, set by Grid.SetComboData.
        ''' </summary>
        Public Property ComboData As DataTable

        ''' <summary>
        ''' Read-only alias that always returns ColumnName, so renaming means setting ColumnName.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return ColumnName
            End Get
        End Property

        ''' <summary>
        ''' A working column has neither a header nor a width and is never shown.
        ''' </summary>
        Public ReadOnly Property IsWorkingColumn As Boolean
            Get
                ' Only a HeaderText of Nothing counts here. A column given any header string, or
                ' any width, is not a working column.
                Return HeaderText Is Nothing AndAlso Not Width.HasValue
            End Get
        End Property

        Public ReadOnly Property IsAnyButton As Boolean
            Get
                ' True only for these three column types. The separate IsButton flag set in the
                ' constructor is not consulted here.
                Return ColumnType = ColumnType.Button OrElse ColumnType = ColumnType.DeleteButton OrElse ColumnType = ColumnType.DropDownButton
            End Get
        End Property

        ''' <summary>
        ''' Returns the same helper instance as ControlPermissionHelper below, so changes through
        ''' either name affect the same permission state.
        ''' </summary>
        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        ''' <summary>
        ''' The IPermissionable view of the same helper that ControlPermissions returns.
        ''' </summary>
        Public ReadOnly Property ControlPermissionHelper As ControlPermissionHelper Implements IPermissionable.ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        Public Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
            ' The grid applies the permission to its own rendered column. A column not yet
            ' attached to a grid is left unchanged, so this call must follow the grid setting
            ' Grid.
            If Grid IsNot Nothing Then Grid.ApplyColumnPermission(Me)
        End Sub

        Public Overrides Function ToString() As String
            ' Returns the column name, so lists and debug views show the bound data column.
            Return ColumnName
        End Function
    End Class
End Namespace
