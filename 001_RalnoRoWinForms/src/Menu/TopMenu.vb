Imports RalnoRo.WinForms.Controls.Base

Namespace Menu
    ''' <summary>
    ''' The menu bar across the top of the main window: one menu per section, holding its
    ''' sub-sections and options under their top captions. A section's shortcut (Alt plus a key)
    ''' opens it; an option's shortcut chooses it. Choosing an option raises MenuOptionSelected
    ''' with the option's Name. Its permission (ControlPermissions) locks the whole menu, e.g.
    ''' while a screen has unsaved changes.
    ''' </summary>
    Public Class TopMenu
        Inherits BaseControl

        Private ReadOnly _menuStrip As MenuStrip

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
            _menuStrip = New MenuStrip With {.Dock = DockStyle.Fill}
            Me.Controls.Add(_menuStrip)
            Me.Height = _menuStrip.Height
        End Sub

        ''' <summary>
        ''' The section menus, in order.
        ''' </summary>
        Public ReadOnly Property Items As ToolStripItemCollection
            Get
                Return _menuStrip.Items
            End Get
        End Property

        ''' <summary>
        ''' Replaces the menu's items with the given sections.
        ''' </summary>
        Public Sub Create(sections As MenuList(Of MenuSection))
            _menuStrip.SuspendLayout()
            Me.Items.Clear()

            For Each section As MenuSection In sections
                Dim entries = GetShownEntries(section, Function(e) True)
                If entries.Count = 0 Then Continue For

                Dim sectionItem As New ToolStripMenuItem(GetAccessKeyCaption(section)) With {.Name = section.Name}

                For Each entry In entries
                    If entry.Value Is Nothing Then
                        sectionItem.DropDownItems.Add(CreateOptionItem(CType(entry.Key, MenuOption)))
                    Else
                        Dim subSectionItem As New ToolStripMenuItem(entry.Key.TopCaption) With {.Name = entry.Key.Name}
                        For Each menuOption As MenuOption In entry.Value
                            subSectionItem.DropDownItems.Add(CreateOptionItem(menuOption))
                        Next
                        sectionItem.DropDownItems.Add(subSectionItem)
                    End If
                Next

                Me.Items.Add(sectionItem)
            Next

            _menuStrip.ResumeLayout()
        End Sub

        Private Function CreateOptionItem(menuOption As MenuOption) As ToolStripMenuItem
            Dim item As New ToolStripMenuItem(menuOption.TopCaption) With {.Name = menuOption.Name, .Tag = menuOption.Name}

            If menuOption.ShortCutKeys <> Keys.None AndAlso ToolStripManager.IsValidShortcut(menuOption.ShortCutKeys) Then
                item.ShortcutKeys = menuOption.ShortCutKeys
            End If

            AddHandler item.Click, AddressOf OptionItem_Click
            Return item
        End Function

        ''' <summary>
        ''' A section opens with Alt plus its shortcut key: the first letter of the caption that
        ''' matches the key becomes the access key, unless the caption marks one itself.
        ''' </summary>
        Private Shared Function GetAccessKeyCaption(section As MenuSection) As String
            Dim caption As String = If(section.TopCaption, section.Name)
            If caption.Replace("&&", "").Contains("&") Then Return caption
            If section.ShortCutKeyModifier <> Keys.Alt OrElse section.ShortCutKeyMapping < Keys.A OrElse section.ShortCutKeyMapping > Keys.Z Then Return caption

            Dim letter As Char = ChrW(section.ShortCutKeyMapping)
            Dim index As Integer = caption.IndexOf(letter.ToString(), StringComparison.OrdinalIgnoreCase)
            If index < 0 Then Return caption
            Return caption.Insert(index, "&")
        End Function

        Private Sub OptionItem_Click(sender As Object, e As EventArgs)
            RaiseEvent MenuOptionSelected(CStr(CType(sender, ToolStripItem).Tag))
        End Sub
    End Class
End Namespace
