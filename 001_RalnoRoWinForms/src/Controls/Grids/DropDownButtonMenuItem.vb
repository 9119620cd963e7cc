Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace Controls.Grids
    Public Enum DropDownButtonMenuItemType
        Normal = 0
        Standard = Normal
    End Enum

    ''' <summary>
    ''' One choice of a drop-down button column's menu. Choosing it raises the grid's ButtonClick
    ''' with the item's name. An item shows only where its security group allows and, when
    ''' EnabledColumn is given, only on rows whose value there is True.
    ''' </summary>
    Public Class DropDownButtonMenuItem
        Implements IPermissionable

        Private ReadOnly _controlPermissions As ControlPermissionHelper

        Public Sub New(name As String, caption As String, Optional image As Object = Nothing, Optional parentName As String = Nothing, Optional securityGroup As String = Nothing,
                       Optional isDataAction As Boolean = False, Optional isSeparatorBefore As Boolean = False, Optional itemType As DropDownButtonMenuItemType = DropDownButtonMenuItemType.Normal,
                       Optional tag As Object = Nothing, Optional enabledColumn As GridColumn = Nothing)
            _controlPermissions = New ControlPermissionHelper(Me)
            Me.Name = name
            Me.Caption = caption
            Me.ParentName = parentName
            Me.IsDataAction = isDataAction
            Me.EnabledColumn = enabledColumn
            If securityGroup IsNot Nothing Then _controlPermissions.SecurityGroup = securityGroup
        End Sub

        Public Property Name As String
        Public Property Caption As String
        Public Property ParentName As String
        Public Property IsDataAction As Boolean
        Public Property EnabledColumn As GridColumn

        Public ReadOnly Property ControlPermissions As ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        Public ReadOnly Property ControlPermissionHelper As ControlPermissionHelper Implements IPermissionable.ControlPermissionHelper
            Get
                Return _controlPermissions
            End Get
        End Property

        ''' <summary>
        ''' The menu is built when it opens, from the permissions at that time.
        ''' </summary>
        Public Sub ApplyPermissionType() Implements IPermissionable.ApplyPermissionType
        End Sub

        Friend Function IsShownFor(row As GridRow, isGridReadOnly As Boolean) As Boolean
            Dim permissionType As PermissionType = _controlPermissions.CurrentPermissionType
            If permissionType = PermissionType.AccessDenied Then Return False
            If permissionType >= PermissionType.DisabledNoWhitewash Then Return False
            If IsDataAction AndAlso (isGridReadOnly OrElse permissionType = PermissionType.ReadOnly) Then Return False
            If EnabledColumn IsNot Nothing AndAlso row IsNot Nothing Then
                Dim enabled As Object = row.Value(EnabledColumn)
                If enabled Is Nothing OrElse Not CBool(enabled) Then Return False
            End If
            Return True
        End Function
    End Class
End Namespace
