Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Xunit

Namespace Framework
    <Collection("WinForms")>
    Public Class TabTests

        <Fact>
        Public Sub ReadOnlyTabCannotBeChosenAndDefaultTabRaisesTabChanged()
            Dim mainTab As New Tab With {.Name = "Main", .Caption = "Main"}
            Dim logTab As New Tab With {.Name = "Log", .Caption = "Log"}
            ' "Main" is the default tab that SelectDefaultTab returns to later.
            Dim tabs As New TabStrip(New List(Of Tab) From {mainTab, logTab}, "Main")
            Dim changes As Integer = 0
            AddHandler tabs.TabChanged, Sub(s, e) changes += 1
            tabs.TabDock.CreateControl()

            ' Choosing Log by index raises TabChanged once (changes 0 to 1).
            tabs.TabDock.SelectedIndex = 1
            Assert.Equal("Log", tabs.SelectedTab)
            Assert.Equal(1, changes)

            ' Going back to the default tab raises it again (changes 1 to 2).
            tabs.SelectDefaultTab(False)
            Assert.Equal("Main", tabs.SelectedTab)
            Assert.Equal(2, changes)

            ' Once Log is read-only, selecting it is refused. The selection stays on Main and no
            ' TabChanged is raised, so the count stays at 2.
            logTab.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            tabs.TabDock.SelectedIndex = 1
            Assert.Equal("Main", tabs.SelectedTab)
            Assert.Equal(2, changes)
        End Sub

    End Class
End Namespace
