Imports RalnoRo.WinForms.Menu
Imports Xunit

Namespace Framework
    <Collection("WinForms")>
    Public Class MenuTests

        ''' <summary>
        ''' Builds the menu both tests use. Stock holds a Products sub-section with one option and
        ''' an Empty sub-section with none. Tools is left out of the left menu and holds one option
        ''' with an F5 shortcut.
        ''' </summary>
        Private Shared Function GetSections() As MenuList(Of MenuSection)
            Dim sections As New MenuList(Of MenuSection)
            sections.Add(New MenuSection With {.Name = "Stock", .TopCaption = "Stock Management", .LeftCaption = "Stock Management", .ShortCutKeyMapping = Keys.K, .ShortCutKeyModifier = Keys.Alt})
            ' MenuList and MenuSubSections are indexed by Name, so the entries just added are
            ' reached by their names.
            sections("Stock").AddSubSection(New MenuSubSection With {.Name = "Products", .TopCaption = "&Products", .LeftCaption = "Products"})
            sections("Stock").MenuSubSections("Products").AddMenuOption(New MenuOption With {.Name = "Product_List", .TopCaption = "&Products", .LeftCaption = "Products"})
            ' Empty has no options, so the left menu is expected to drop it.
            sections("Stock").AddSubSection(New MenuSubSection With {.Name = "Empty", .TopCaption = "&Empty", .LeftCaption = "Empty"})
            ' IsExcludeLeftMenu keeps Tools off the tree, but the top menu still shows it.
            sections.Add(New MenuSection With {.Name = "Tools", .TopCaption = "Tools", .IsExcludeLeftMenu = True})
            sections("Tools").AddMenuOption(New MenuOption With {.Name = "RefreshCache", .TopCaption = "Refresh Cache", .ShortCutKeyMapping = Keys.F5, .IsExcludeLeftMenu = True})
            Return sections
        End Function

        <Fact>
        Public Sub LeftMenuLeavesOutExcludedAndEmptyEntries()
            Dim leftMenu As New LeftMenu
            leftMenu.Create(GetSections())

            ' The tree's root nodes are named after the sections. Only Stock remains.
            Assert.Equal({"Stock"}, leftMenu.MenuTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray())
            Assert.Equal({"Products"}, leftMenu.MenuTree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray())
            ' The option is the third level of the tree: section, sub-section, option.
            Assert.Equal("Product_List", leftMenu.MenuTree.Nodes(0).Nodes(0).Nodes(0).Name)
        End Sub

        <Fact>
        Public Sub TopMenuShowsEverySectionAndRaisesTheChosenOption()
            Dim topMenu As New TopMenu
            Dim chosen As String = Nothing
            AddHandler topMenu.MenuOptionSelected, Sub(name) chosen = name
            topMenu.Create(GetSections())

            ' The top menu has both sections, including Tools, which the left menu leaves out.
            Assert.Equal(2, topMenu.Items.Count)
            ' The Alt+K mapping puts & before the first k in the caption. In "Stock Management"
            ' that is the k ending "Stock", which gives "Stoc&k Management".
            Assert.Equal("Stoc&k Management", topMenu.Items(0).Text)
            ' Items(1) is Tools. Its first drop-down item is the RefreshCache option, which
            ' carries the F5 shortcut.
            Dim refreshItem = CType(CType(topMenu.Items(1), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem)
            Assert.Equal(Keys.F5, refreshItem.ShortcutKeys)

            ' Clicking the item raises MenuOptionSelected with the option's Name, which the
            ' handler above stores in chosen.
            refreshItem.PerformClick()
            Assert.Equal("RefreshCache", chosen)
        End Sub

    End Class
End Namespace
