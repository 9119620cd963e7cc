Imports RalnoRo.WinForms.Controls.Base

Namespace Menu
    ''' <summary>
    ''' The side menu: a tree of sections, sub-sections and options under their left captions,
    ''' leaving out entries marked IsExcludeLeftMenu. Clicking an option (or Enter on it) raises
    ''' MenuOptionSelected with the option's Name. Its permission (ControlPermissions) locks the
    ''' whole menu, e.g. while a screen has unsaved changes.
    ''' </summary>
    Public Class LeftMenu
        Inherits BaseControl

        Private ReadOnly _tree As TreeView

        Public Event MenuOptionSelected(optionName As String)

        ''' <summary>
        ''' A screen with unsaved changes locks the menu; a lock that would hide it disables it
        ''' instead, so the main window keeps its layout.
        ''' </summary>
        Public Overrides Sub ApplyPermissionType()
            MyBase.ApplyPermissionType()
            If ControlPermissions.CurrentPermissionType = Security.PermissionType.AccessDenied Then
                Me.Visible = True
                Me.Enabled = False
            End If
        End Sub

        Public Sub New()
            MyBase.New()

            _tree = New TreeView With {
                .Dock = DockStyle.Fill,
                .BorderStyle = BorderStyle.None,
                .ShowLines = False,
                .ShowPlusMinus = True,
                .FullRowSelect = True,
                .HideSelection = True,
                .ItemHeight = 22
            }
            AddHandler _tree.NodeMouseClick, AddressOf Tree_NodeMouseClick
            AddHandler _tree.KeyDown, AddressOf Tree_KeyDown

            Me.Controls.Add(_tree)
            Me.Dock = DockStyle.Fill
        End Sub

        ''' <summary>
        ''' The menu's tree: sections at the root, options as the leaves whose Name is the
        ''' option's Name.
        ''' </summary>
        Public ReadOnly Property MenuTree As TreeView
            Get
                Return _tree
            End Get
        End Property

        ''' <summary>
        ''' Replaces the menu's entries with the given sections, all expanded.
        ''' </summary>
        Public Sub Create(sections As MenuList(Of MenuSection))
            _tree.BeginUpdate()
            _tree.Nodes.Clear()

            For Each section As MenuSection In sections
                Dim entries = GetShownEntries(section, Function(e) Not e.IsExcludeLeftMenu)
                If entries.Count = 0 Then Continue For

                Dim sectionNode As TreeNode = _tree.Nodes.Add(section.Name, GetLeftCaption(section))
                sectionNode.NodeFont = New Font(_tree.Font, FontStyle.Bold)

                For Each entry In entries
                    If entry.Value Is Nothing Then
                        AddOptionNode(sectionNode, CType(entry.Key, MenuOption))
                    Else
                        Dim subSectionNode As TreeNode = sectionNode.Nodes.Add(entry.Key.Name, GetLeftCaption(entry.Key))
                        For Each menuOption As MenuOption In entry.Value
                            AddOptionNode(subSectionNode, menuOption)
                        Next
                    End If
                Next
            Next

            _tree.ExpandAll()
            If _tree.Nodes.Count > 0 Then _tree.Nodes(0).EnsureVisible()
            _tree.EndUpdate()
        End Sub

        Private Shared Sub AddOptionNode(parent As TreeNode, menuOption As MenuOption)
            Dim node As TreeNode = parent.Nodes.Add(menuOption.Name, GetLeftCaption(menuOption))
            node.Tag = menuOption
        End Sub

        Private Sub Tree_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs)
            If e.Button = MouseButtons.Left Then SelectOption(e.Node)
        End Sub

        Private Sub Tree_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter AndAlso _tree.SelectedNode IsNot Nothing Then
                SelectOption(_tree.SelectedNode)
                e.Handled = True
            End If
        End Sub

        Private Sub SelectOption(node As TreeNode)
            If node Is Nothing OrElse Not TypeOf node.Tag Is MenuOption Then Exit Sub
            RaiseEvent MenuOptionSelected(node.Name)
        End Sub
    End Class
End Namespace
