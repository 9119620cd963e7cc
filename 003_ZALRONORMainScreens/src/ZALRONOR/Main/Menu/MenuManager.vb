' Builds the application's navigation tree from the current user's permissions and gives the same
' tree to both the left-hand menu and the top menu. CreateMenus goes through a fixed sequence of
' sections, subsections and options. It adds each one only when IsMenuItemVisible finds at least
' one of the listed security groups not hidden for the current user. Parents are fetched by name
' straight after they are added, so a section has to be added before its subsections, and a
' subsection before its options. The finished MenuList is passed to leftMenu.Create and then to
' topMenu.Create.
Imports ZALRONOR.Main.Screens
Imports RalnoRo.WinForms.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Global.ZALRONOR.Main.Menu
    ''' <summary>
    ''' Keeps no fields; every member is Shared and visibility is read from WFSV.CurrentUser at call
    ''' time, so each call to CreateMenus works from a fresh MenuList built for whoever is the
    ''' current user then.
    ''' </summary>
    Public Class MenuManager

        ''' <summary>
        ''' Expects WFSV.CurrentUser and its SecurityContext to be available, and both menu
        ''' arguments to be non-null, because every guard reads the user and both Create calls run
        ''' unconditionally. Sections are keyed by Name, and later lines use that name to fetch
        ''' them. Renaming a section or subsection means changing every sections(...) or
        ''' MenuSubSections(...) lookup that uses the old name.
        ''' </summary>
        Public Shared Sub CreateMenus(ByVal leftMenu As RalnoRo.WinForms.Menu.LeftMenu, ByVal topMenu As RalnoRo.WinForms.Menu.TopMenu)

            '! Create Main Menu
            Dim sections As New MenuList(Of MenuSection)

            '! *************** MAIN MENU SECTION ***************
            If (IsMenuItemVisible(New List(Of String) From {
                "Bill of Materials",
                "Clients",
                "Job Costs",
                "Jobs",
                "Production List",
                "Quotes",
                "Timesheets"})) Then
                ' The guard for the section lists every group name that its children test. Because
                ' IsMenuItemVisible passes when any single group passes, a visible child here
                ' always implies this section exists. Alt+U is the shortcut for the section.
                sections.Add(New MenuSection() With {.Name = "MainMenu", .TopCaption = "Main Menu", .LeftCaption = "Main Menu", .ShortCutKeyMapping = Keys.U, .ShortCutKeyModifier = Keys.Alt})
            End If


            ' The Actions subsection and its single option use the same "Clients" guard, so the
            ' subsection never appears empty. Changing one guard without the other would either
            ' leave an empty subsection or try to add to a subsection that was never created.
            If (IsMenuItemVisible(New List(Of String) From {"Clients"})) Then
                sections("MainMenu").AddSubSection(New MenuSubSection() With {.Name = "Actions", .TopCaption = "&Actions", .LeftCaption = "Actions"})
            End If
            ' Looks up the subsection added just above by its Name, "Actions"; the caption text
            ' plays no part in the lookup.
            If (IsMenuItemVisible(New List(Of String) From {"Clients"})) Then
                sections("MainMenu").MenuSubSections("Actions").AddMenuOption(New MenuOption() With {.Name = "Action_List", .TopCaption = "&Actions", .LeftCaption = "Actions"})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Clients",
                                                            "Quotes"})) Then
                ' TopCaption marks the access key with a single & and doubles it to && to show a
                ' literal ampersand, while LeftCaption carries plain text. Example: a user with
                ' "Quotes" visible but "Clients" hidden gets this subsection containing only
                ' Quote_List.
                sections("MainMenu").AddSubSection(New MenuSubSection() With {.Name = "ClientsQuotes", .TopCaption = "Clients && &Quotes", .LeftCaption = "Clients & Quotes"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Clients"})) Then
                sections("MainMenu").MenuSubSections("ClientsQuotes").AddMenuOption(New MenuOption() With {.Name = "Client_List", .TopCaption = "Clien&ts", .LeftCaption = "Clients"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Quotes"})) Then
                sections("MainMenu").MenuSubSections("ClientsQuotes").AddMenuOption(New MenuOption() With {.Name = "Quote_List", .TopCaption = "&Quotes", .LeftCaption = "Quotes"})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Bill of Materials",
                                                            "Job Costs",
                                                            "Jobs",
                                                            "Production List"})) Then
                ' The subsection is named "JobsSection" rather than "Jobs", and the options below
                ' must look it up under that exact name. Its guard is the union of the four groups
                ' tested by its options.
                sections("MainMenu").AddSubSection(New MenuSubSection() With {.Name = "JobsSection", .TopCaption = "&Jobs", .LeftCaption = "Jobs"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Jobs"})) Then
                sections("MainMenu").MenuSubSections("JobsSection").AddMenuOption(New MenuOption() With {.Name = "Job_List", .TopCaption = "&Jobs", .LeftCaption = "Jobs"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Bill of Materials"})) Then
                ' The option name JobProduct_Details differs from its Bill of Materials caption;
                ' only the Name is used for identity here.
                sections("MainMenu").MenuSubSections("JobsSection").AddMenuOption(New MenuOption() With {.Name = "JobProduct_Details", .TopCaption = "&Bill of Materials", .LeftCaption = "Bill of Materials"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Production List"})) Then
                sections("MainMenu").MenuSubSections("JobsSection").AddMenuOption(New MenuOption() With {.Name = "ProductionList_List", .TopCaption = "&Production Pick Lists", .LeftCaption = "Production Pick Lists"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Job Costs"})) Then
                ' Job_Cost_List and Job_CostSummary_List both depend on "Job Costs", so the two
                ' always appear or disappear together.
                sections("MainMenu").MenuSubSections("JobsSection").AddMenuOption(New MenuOption() With {.Name = "Job_Cost_List", .TopCaption = "J&ob Costs", .LeftCaption = "Job Costs"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Job Costs"})) Then
                sections("MainMenu").MenuSubSections("JobsSection").AddMenuOption(New MenuOption() With {.Name = "Job_CostSummary_List", .TopCaption = "Job Costs Su&mmary", .LeftCaption = "Job Costs Summary"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Timesheets"})) Then
                sections("MainMenu").AddSubSection(New MenuSubSection() With {.Name = "Timesheets", .TopCaption = "&Timesheets", .LeftCaption = "Timesheets"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Timesheets"})) Then
                sections("MainMenu").MenuSubSections("Timesheets").AddMenuOption(New MenuOption() With {.Name = "Timesheet_List", .TopCaption = "&Timesheets", .LeftCaption = "Timesheets"})
            End If


            If (IsMenuItemVisible(New List(Of String) From {"Product Prices",
                                                            "Products",
                                                            "Purchasing",
                                                            "Stock",
                                                            "Stock Allocation",
                                                            "Stocktakes",
                                                            "Suppliers"})) Then
                ' Second top-level section, Alt+K. Its guard is the union of all groups tested by
                ' the Stock, Supplier, StockManagement and Purchasing children below.
                sections.Add(New MenuSection() With {.Name = "Stock", .TopCaption = "Stock Management", .LeftCaption = "Stock Management", .ShortCutKeyMapping = Keys.K, .ShortCutKeyModifier = Keys.Alt})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Products"})) Then
                ' The Products subsection and both of its options share the "Products" guard, so
                ' this subsection is never empty.
                sections("Stock").AddSubSection(New MenuSubSection() With {.Name = "Products", .TopCaption = "&Products", .LeftCaption = "Products"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Products"})) Then
                sections("Stock").MenuSubSections("Products").AddMenuOption(New MenuOption() With {.Name = "Product_List", .TopCaption = "&Products", .LeftCaption = "Products"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Products"})) Then
                sections("Stock").MenuSubSections("Products").AddMenuOption(New MenuOption() With {.Name = "ProductSelection_List", .TopCaption = "Product &Kits", .LeftCaption = "Product Kits"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Product Prices",
                                                            "Suppliers"})) Then
                ' The subsection Name is the singular "Supplier" while its captions are plural.
                ' The two lookups below depend on the singular name.
                sections("Stock").AddSubSection(New MenuSubSection() With {.Name = "Supplier", .TopCaption = "Suppl&iers", .LeftCaption = "Suppliers"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Suppliers"})) Then
                sections("Stock").MenuSubSections("Supplier").AddMenuOption(New MenuOption() With {.Name = "Supplier_List", .TopCaption = "Suppliers", .LeftCaption = "Suppliers"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Product Prices"})) Then
                sections("Stock").MenuSubSections("Supplier").AddMenuOption(New MenuOption() With {.Name = "SupplierProduct_List", .TopCaption = "Supplie&r Prices", .LeftCaption = "Supplier Prices"})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Stock",
                                                            "Stock Allocation",
                                                            "Stocktakes"})) Then
                ' Guard is the union of "Stock", "Stock Allocation" and "Stocktakes", which are
                ' the groups its five options test. Example: a user with only "Stocktakes" visible
                ' gets this subsection holding just Stocktake_List.
                sections("Stock").AddSubSection(New MenuSubSection() With {.Name = "StockManagement", .TopCaption = "S&tock Management", .LeftCaption = "Stock Management"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stock"})) Then
                ' Three options in this subsection, Total Stock, Manage Stock and Stock History,
                ' share the "Stock" guard.
                sections("Stock").MenuSubSections("StockManagement").AddMenuOption(New MenuOption() With {.Name = "Stock_Total_List", .TopCaption = "T&otal Stock", .LeftCaption = "Total Stock"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stock"})) Then
                sections("Stock").MenuSubSections("StockManagement").AddMenuOption(New MenuOption() With {.Name = "Stock_Manage_List", .TopCaption = "Mana&ge Stock", .LeftCaption = "Manage Stock"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stocktakes"})) Then
                sections("Stock").MenuSubSections("StockManagement").AddMenuOption(New MenuOption() With {.Name = "Stocktake_List", .TopCaption = "Stockt&akes", .LeftCaption = "Stocktakes"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stock"})) Then
                sections("Stock").MenuSubSections("StockManagement").AddMenuOption(New MenuOption() With {.Name = "Stock_Movement_List", .TopCaption = "Stock &History", .LeftCaption = "Stock History"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stock Allocation"})) Then
                ' This TopCaption has no & marker, so the top menu gets no access key for this
                ' option.
                sections("Stock").MenuSubSections("StockManagement").AddMenuOption(New MenuOption() With {.Name = "StockAllocation_Available_List", .TopCaption = "Stock Allocation", .LeftCaption = "Stock Allocation"})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Purchasing",
                                                            "Stock"})) Then
                ' "Stock" is part of the guard because Delivery Check-In below is gated by
                ' "Stock". Example: a user with "Stock" visible and "Purchasing" hidden gets this
                ' subsection showing only Delivery Check-In.
                sections("Stock").AddSubSection(New MenuSubSection() With {.Name = "Purchasing", .TopCaption = "P&urchasing", .LeftCaption = "Purchasing"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Purchasing"})) Then
                sections("Stock").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {.Name = "PurchaseOrder_List", .TopCaption = "P&urchase Orders", .LeftCaption = "Purchase Orders"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Purchasing"})) Then
                sections("Stock").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {.Name = "PurchaseOrderAnalysis_List", .TopCaption = "PO &Analysis", .LeftCaption = "PO Analysis"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Stock"})) Then
                ' This is the only option in the Purchasing subsection that depends on "Stock"
                ' rather than "Purchasing".
                sections("Stock").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {.Name = "PurchaseOrder_Delivery_List", .TopCaption = "&Delivery Check-In", .LeftCaption = "Delivery Check-In"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Purchasing"})) Then
                sections("Stock").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {.Name = "StockRequired_List", .TopCaption = "S&tock Requirements", .LeftCaption = "Stock Requirements"})
            End If

            '! *************** DATA ADMIN SECTION ***************
            If (IsMenuItemVisible(New List(Of String) From {"Admin",
                                                            "System",
                                                            "Team Role"})) Then
                ' Alt+D. The three groups cover the two Admin/System subsections and the Team
                ' subsection added further down.
                sections.Add(New MenuSection() With {.Name = "DataAdmin", .TopCaption = "Data Admin", .LeftCaption = "Data Admin", .ShortCutKeyMapping = Keys.D, .ShortCutKeyModifier = Keys.Alt})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Admin",
                                                            "System"})) Then
                ' This subsection has the same Name, "DataAdmin", as its parent section. Sections
                ' and subsections sit in separate collections, so the two lookups do not clash. A
                ' user with only "Team Role" visible gets the section without this subsection.
                sections("DataAdmin").AddSubSection(New MenuSubSection() With {.Name = "DataAdmin", .TopCaption = "&Data Admin", .LeftCaption = "Data Admin"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                ' Each Admin option below is added to the same subsection in turn. The order of
                ' these calls is the order in which they are added.
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "BuildType_List", .TopCaption = "&Build Types", .LeftCaption = "Build Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "ClientType_List", .TopCaption = "Client Ty&pes", .LeftCaption = "Client Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "CabType_List", .TopCaption = "Cab T&ypes", .LeftCaption = "Cab Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "DimensionType_List", .TopCaption = "&Dimension Types", .LeftCaption = "Dimension Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                ' The option Name EndClient_List stands as written, while the captions read End
                ' Users.
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "EndClient_List", .TopCaption = "End Users", .LeftCaption = "End Users"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "ItemType_List", .TopCaption = "&Item Types", .LeftCaption = "Item Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "Manufacturer_List", .TopCaption = "&Manufacturer", .LeftCaption = "Manufacturer"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "SupplierType_List", .TopCaption = "S&upplier Types", .LeftCaption = "Supplier Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "Title_List", .TopCaption = "&Titles", .LeftCaption = "Titles"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "VATRate_List", .TopCaption = "VAT &Rates", .LeftCaption = "VAT Rates"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "VATType_List", .TopCaption = "&VAT Types", .LeftCaption = "VAT Types"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "VehicleModel_List", .TopCaption = "V&ehicle Model", .LeftCaption = "Vehicle Model"})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"System"})) Then
                ' Remote Servers is the only "System" option inside a subsection that otherwise
                ' holds "Admin" options. The subsection's Admin-or-System guard covers both.
                sections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {.Name = "RemoteServer_List", .TopCaption = "Rem&ote Servers", .LeftCaption = "Remote Servers"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"System"})) Then
                ' The Audit Trail subsection and both of its log options use the same "System"
                ' guard.
                sections("DataAdmin").AddSubSection(New MenuSubSection() With {.Name = "AuditTrail", .TopCaption = "&Audit Trail", .LeftCaption = "Audit Trail"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"System"})) Then
                sections("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption() With {.Name = "ErrorLog_List", .TopCaption = "Error Log", .LeftCaption = "Error Log"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"System"})) Then
                sections("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption() With {.Name = "EventLog_List", .TopCaption = "&Event Log", .LeftCaption = "Event Log"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                ' The subsection Name "StockSS" keeps it separate from the top-level "Stock"
                ' section. The three lookups below use this name.
                sections("DataAdmin").AddSubSection(New MenuSubSection() With {.Name = "StockSS", .TopCaption = "St&ock", .LeftCaption = "Stock"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("StockSS").AddMenuOption(New MenuOption() With {.Name = "Location_List", .TopCaption = "&Depots", .LeftCaption = "Depots"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("StockSS").AddMenuOption(New MenuOption() With {.Name = "StockLocation_List", .TopCaption = "Depot Stoc&k Location", .LeftCaption = "Depot Stock Location"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("DataAdmin").MenuSubSections("StockSS").AddMenuOption(New MenuOption() With {.Name = "ProductType_List", .TopCaption = "&Product Types", .LeftCaption = "Product Types"})
            End If

            '! *************** TEAM ROLE SECTION ***************
            If (IsMenuItemVisible(New List(Of String) From {"Team Role"})) Then
                ' Sits under the DataAdmin section, whose guard includes "Team Role", so this
                ' lookup finds the section even for a user with no Admin or System access.
                sections("DataAdmin").AddSubSection(New MenuSubSection() With {.Name = "Team", .TopCaption = "&Team", .LeftCaption = "Team"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Team Role"})) Then
                sections("DataAdmin").MenuSubSections("Team").AddMenuOption(New MenuOption() With {.Name = "TeamRole_List", .TopCaption = "Te&am Roles", .LeftCaption = "Team Roles"})
            End If

            '! *************** SECURITY ***************
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                ' Alt+Y. The section, its subsection and all three options share the "Admin"
                ' guard, so the shown tree is either complete or absent.
                sections.Add(New MenuSection() With {.Name = "Security", .TopCaption = "Security", .LeftCaption = "Security", .ShortCutKeyMapping = Keys.Y, .ShortCutKeyModifier = Keys.Alt})
            End If

            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("Security").AddSubSection(New MenuSubSection() With {.Name = "UserPermissions", .TopCaption = "&User Permissions", .LeftCaption = "User Permissions"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {.Name = "DBUser_List", .TopCaption = "&Users", .LeftCaption = "Users"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {.Name = "DBUserRole_List", .TopCaption = "Use&r Roles", .LeftCaption = "User Roles"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {.Name = "DBUserRoleSecurity_List", .TopCaption = "R&ole Permissions", .LeftCaption = "Role Permissions"})
            End If

            '! *************** TOOLS ***************
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Has no LeftCaption and sets IsExcludeLeftMenu, which separates it from the
                ' sections above, which set both captions. Alt+T is the shortcut.
                sections.Add(New MenuSection() With {.Name = "Tools", .TopCaption = "Tools", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.T, .ShortCutKeyModifier = Keys.Alt})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Added straight to the section instead of to a subsection, so it sits beside the
                ' Cache and Data Processing subsections.
                sections("Tools").AddMenuOption(New MenuOption() With {.Name = "ChangePassword", .TopCaption = "Change &Password", .IsExcludeLeftMenu = True})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Created here so that the Refresh Cache lookup further down finds it. Moving that
                ' option above this call would mean looking up a subsection that does not exist
                ' yet.
                sections("Tools").AddSubSection(New MenuSubSection() With {.Name = "Cache", .TopCaption = "&Cache", .LeftCaption = "Cache", .IsExcludeLeftMenu = True})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Data Processing is added with no options in the shown code.
                sections("Tools").AddSubSection(New MenuSubSection() With {.Name = "DataProcessing", .TopCaption = "&Data Processing", .LeftCaption = "Data Processing", .IsExcludeLeftMenu = True})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Admin"})) Then
                sections("Tools").AddMenuOption(New MenuOption() With {.Name = "Config_Editor", .TopCaption = "Redwood C&oachbuilders Options", .LeftCaption = "Redwood Coachbuilders Options"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Sets a LeftCaption but, unlike Change Password, does not set IsExcludeLeftMenu.
                sections("Tools").AddMenuOption(New MenuOption() With {.Name = "DBUser_Options_Editor", .TopCaption = "Use&r Options", .LeftCaption = "User Options"})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' F5 is set without a ShortCutKeyModifier, unlike the Alt-based section shortcuts.
                sections("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption() With {.Name = "RefreshCache", .TopCaption = "Refresh Cache", .ShortCutKeyMapping = Keys.F5, .IsExcludeLeftMenu = True})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"System"})) Then
                sections("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption() With {.Name = "RedrawNextView", .TopCaption = "Redraw Next View", .IsExcludeLeftMenu = True})
            End If

            '! *************** HELP MENU ***************
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' Alt+H. Like Tools, it has no LeftCaption and is flagged IsExcludeLeftMenu.
                sections.Add(New MenuSection() With {.Name = "Help", .TopCaption = "Help", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.H, .ShortCutKeyModifier = Keys.Alt})
            End If
            If (IsMenuItemVisible(New List(Of String) From {"Universal Full Access"})) Then
                ' About_Editor sets both captions but does not set the exclude flag on the option
                ' itself.
                sections("Help").AddMenuOption(New MenuOption() With {.Name = "About_Editor", .TopCaption = "&About", .LeftCaption = "About"})
            End If


            '*****************APPLY MENU************************
            leftMenu.Create(sections)
            ' Both menus are built from the one sections list after every Add has finished, so
            ' they see the same tree. Adding entries after this point has no effect on either
            ' Create call made here.
            topMenu.Create(sections)

        End Sub

        ''' <summary>
        ''' Decides visibility for one menu entry by checking a list of security group names against
        ''' the current user's security context. Every call in this file leaves databaseId at its
        ''' default of Nothing.
        ''' </summary>
        Private Shared Function IsMenuItemVisible(ByVal securityGroups As IEnumerable(Of String), Optional ByVal databaseId As Integer? = Nothing) As Boolean

            ' When databaseId is Nothing, the If operator yields True, the Not makes the test
            ' False, and checking continues. When it has a value, the entry is hidden unless it
            ' equals WFSV.CurrentUser.DatabaseID. Example: passing 3 while the user's DatabaseID
            ' is 5 gives False, and the function returns False straight away.
            If (Not If(databaseId.HasValue, databaseId = WFSV.CurrentUser.DatabaseID, New Boolean?(True))) Then
                Return False
            End If

            ' Works as an any-of test: the first group whose permission is not HIDDEN ends the
            ' loop with True. Example: for {"Admin", "System"}, a user with Admin hidden but
            ' System not hidden returns True on the second item. Group order only affects how many
            ' lookups run.
            For Each securityGroup As String In securityGroups
                ' Every permission type other than HIDDEN counts as visible. The second argument
                ' is passed as False on every call.
                If (WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroup, False) <> PermissionType.HIDDEN) Then
                    Return True
                End If
            Next

            ' Reached when every group is HIDDEN or the list is empty, so an empty list always
            ' hides the entry.
            Return False
        End Function

    End Class
End Namespace
