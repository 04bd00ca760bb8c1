' Builds the application's menu tree from the current user's permissions and hands the finished
' tree to both the left and top menus. CreateMenus tests each section, subsection and option with
' IsMenuItemVisible, which checks the user's permission type on one or more named security groups.
' Each parent is added before its children because later lines find it again by Name through Item
' lookups. Each parent's group list covers the groups of every child beneath it, so a child line
' only runs once its parent exists.
Imports MIRELIA.Main.Screens
Namespace Global.MIRELIA.Main.Menu
Public Class MenuManager
    ''' <summary>
    ''' Both menus receive the same MenuList after every entry has been decided, so a single pass
    ''' over the permissions drives both displays.
    ''' </summary>
    Public Shared Sub CreateMenus(ByVal leftMenu As CloudStreet.WinForms.Menu.LeftMenu, ByVal topMenu As CloudStreet.WinForms.Menu.TopMenu)
        ' Sections in this list, and subsections within a section, are found again by their Name,
        ' so the string keys used in the Item lookups below must match these Name values exactly.
        Dim topMenus As New CloudStreet.WinForms.Menu.MenuList(Of CloudStreet.WinForms.Menu.MenuSection)

        ' The section's list joins the groups of all four subsections below it. For example, a
        ' user whose only non-Hidden group is Timesheets gets this section, the Servicing
        ' subsection and just the Timesheets option; every other line under it is skipped.
        If IsMenuItemVisible(New List(Of String) From {"Actions", "Clients", "Issues", "Jobs", "Machines", "Sales", "Suppliers", "Timesheets"}) Then topMenus.Add(New CloudStreet.WinForms.Menu.MenuSection With {.Name = "SalesAndPurchasing", .TopCaption = "Sales & Purchasing", .LeftCaption = "Sales & Purchasing", .ShortCutKeyMapping = Keys.P, .ShortCutKeyModifier = Keys.Alt})

        ' The subsection and its only option share the Actions test, so the option is only added
        ' when the subsection it is looked up in has been created.
        If IsMenuItemVisible(New List(Of String) From {"Actions"}) Then topMenus.Item("SalesAndPurchasing").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "InternalTasks", .TopCaption = "&Internal Tasks", .LeftCaption = "Internal Tasks"})
        If IsMenuItemVisible(New List(Of String) From {"Actions"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("InternalTasks").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Action_List", .TopCaption = "In&ternal Tasks", .LeftCaption = "Internal Tasks"})

        ' Servicing is shown when any one of its three options would be, so a user with Jobs alone
        ' still gets the subsection holding only Service Calls.
        If IsMenuItemVisible(New List(Of String) From {"Issues", "Jobs", "Timesheets"}) Then topMenus.Item("SalesAndPurchasing").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "Servicing", .TopCaption = "Ser&vicing", .LeftCaption = "Servicing"})
        If IsMenuItemVisible(New List(Of String) From {"Issues"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("Servicing").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Issue_List", .TopCaption = "&Issues", .LeftCaption = "Issues"})
        If IsMenuItemVisible(New List(Of String) From {"Jobs"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("Servicing").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Job_List", .TopCaption = "S&ervice Calls", .LeftCaption = "Service Calls"})
        If IsMenuItemVisible(New List(Of String) From {"Timesheets"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("Servicing").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Timesheet_List", .TopCaption = "&Timesheets", .LeftCaption = "Timesheets"})

        ' In the TopCaption, the doubled ampersand is the WinForms escape for a literal ampersand,
        ' while the single one before "a" marks the access key.
        If IsMenuItemVisible(New List(Of String) From {"Clients", "Machines", "Sales"}) Then topMenus.Item("SalesAndPurchasing").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "SalesAndClients", .TopCaption = "S&ales && Clients", .LeftCaption = "Sales & Clients"})
        ' The Sales group gates three options here (Orders, Spare Parts and Ancillary Equipment),
        ' and Machines and Clients each gate one, all covered by the subsection's list.
        If IsMenuItemVisible(New List(Of String) From {"Sales"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("SalesAndClients").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "SalesOrder_List", .TopCaption = "&Orders", .LeftCaption = "Orders"})
        If IsMenuItemVisible(New List(Of String) From {"Machines"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("SalesAndClients").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Machine_List", .TopCaption = "&Machines", .LeftCaption = "Machines"})
        If IsMenuItemVisible(New List(Of String) From {"Sales"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("SalesAndClients").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "SparePart_List", .TopCaption = "S&pare Parts", .LeftCaption = "Spare Parts"})
        If IsMenuItemVisible(New List(Of String) From {"Sales"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("SalesAndClients").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "AncillaryEquipment_List", .TopCaption = "&Ancillary Equipment", .LeftCaption = "Ancillary Equipment"})
        If IsMenuItemVisible(New List(Of String) From {"Clients"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("SalesAndClients").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Client_List", .TopCaption = "C&lients", .LeftCaption = "Clients"})

        ' Purchasing and its single option share the Suppliers test, so the subsection is never
        ' left empty.
        If IsMenuItemVisible(New List(Of String) From {"Suppliers"}) Then topMenus.Item("SalesAndPurchasing").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "Purchasing", .TopCaption = "&Purchasing", .LeftCaption = "Purchasing"})
        If IsMenuItemVisible(New List(Of String) From {"Suppliers"}) Then topMenus.Item("SalesAndPurchasing").MenuSubSections.Item("Purchasing").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Supplier_List", .TopCaption = "S&uppliers", .LeftCaption = "Suppliers"})

        ' The section and the subsection on the next line use the same eight groups. The Security
        ' section below is tested separately on Admin.
        If IsMenuItemVisible(New List(Of String) From {"Delivery Options", "Machine Control Systems", "Machine Models", "Machine Ranges", "Parts", "Regions", "System", "Titles"}) Then topMenus.Add(New CloudStreet.WinForms.Menu.MenuSection With {.Name = "DataAdmin", .TopCaption = "Data Admin", .LeftCaption = "Data Admin", .ShortCutKeyMapping = Keys.M, .ShortCutKeyModifier = Keys.Alt})

        ' The subsection reuses the section's Name, which does not clash because subsections are
        ' looked up in the section's own MenuSubSections collection, not in topMenus.
        If IsMenuItemVisible(New List(Of String) From {"Delivery Options", "Machine Control Systems", "Machine Models", "Machine Ranges", "Parts", "Regions", "System", "Titles"}) Then topMenus.Item("DataAdmin").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "DataAdmin", .TopCaption = "D&ata Admin", .LeftCaption = "Data Admin"})
        ' This TopCaption has no ampersand, so the option gets no access key, unlike its
        ' neighbours.
        If IsMenuItemVisible(New List(Of String) From {"Machine Control Systems"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "MachineControlSystem_List", .TopCaption = "Control Systems", .LeftCaption = "Control Systems"})
        If IsMenuItemVisible(New List(Of String) From {"Delivery Options"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "DeliveryOption_List", .TopCaption = "&Delivery Options", .LeftCaption = "Delivery Options"})
        If IsMenuItemVisible(New List(Of String) From {"Machine Models"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "MachineModel_List", .TopCaption = "&Machine Models", .LeftCaption = "Machine Models"})
        If IsMenuItemVisible(New List(Of String) From {"Machine Ranges"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "MachineRange_List", .TopCaption = "Machine &Ranges", .LeftCaption = "Machine Ranges"})
        If IsMenuItemVisible(New List(Of String) From {"Regions"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Region_List", .TopCaption = "Re&gions", .LeftCaption = "Regions"})
        If IsMenuItemVisible(New List(Of String) From {"Titles"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Title_List", .TopCaption = "&Titles", .LeftCaption = "Titles"})
        If IsMenuItemVisible(New List(Of String) From {"Parts"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Part_List", .TopCaption = "&Parts", .LeftCaption = "Parts"})
        ' Remote Servers is gated by System, one of the groups that opens the Data Admin section
        ' and subsection.
        If IsMenuItemVisible(New List(Of String) From {"System"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("DataAdmin").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "RemoteServer_List", .TopCaption = "Rem&ote Servers", .LeftCaption = "Remote Servers"})

        ' Audit Trail is gated only by System, which is in the Data Admin section's list, so the
        ' section it is added to already exists.
        If IsMenuItemVisible(New List(Of String) From {"System"}) Then topMenus.Item("DataAdmin").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "AuditTrail", .TopCaption = "Audi&t Trail", .LeftCaption = "Audit Trail"})
        If IsMenuItemVisible(New List(Of String) From {"System"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("AuditTrail").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "ErrorLog_List", .TopCaption = "Error &Log", .LeftCaption = "Error Log"})
        If IsMenuItemVisible(New List(Of String) From {"System"}) Then topMenus.Item("DataAdmin").MenuSubSections.Item("AuditTrail").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "EventLog_List", .TopCaption = "&Event Log", .LeftCaption = "Event Log"})

        ' The whole Security section, its subsection and all three options hang on the single
        ' Admin group, so they appear or vanish together.
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Add(New CloudStreet.WinForms.Menu.MenuSection With {.Name = "Security", .TopCaption = "Security", .LeftCaption = "Security", .ShortCutKeyMapping = Keys.E, .ShortCutKeyModifier = Keys.Alt})
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Item("Security").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "UserPermissions", .TopCaption = "User &Permissions", .LeftCaption = "User Permissions"})
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Item("Security").MenuSubSections.Item("UserPermissions").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "DBUser_List", .TopCaption = "&Users", .LeftCaption = "Users"})
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Item("Security").MenuSubSections.Item("UserPermissions").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "DBUserRole_List", .TopCaption = "Use&r Roles", .LeftCaption = "User Roles"})
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Item("Security").MenuSubSections.Item("UserPermissions").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "DBUserRoleSecurity_List", .TopCaption = "Role &Permissions", .LeftCaption = "Role Permissions"})

        ' Tools is flagged to stay out of the left menu and has no LeftCaption. Its three groups
        ' cover every entry added under it below.
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access", "Admin", "System"}) Then topMenus.Add(New CloudStreet.WinForms.Menu.MenuSection With {.Name = "Tools", .TopCaption = "Tools", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.T, .ShortCutKeyModifier = Keys.Alt})
        ' Change Password is added straight to the section rather than to a subsection.
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Item("Tools").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "ChangePassword", .TopCaption = "Change &Password", .IsExcludeLeftMenu = True})

        ' Cache opens for either Universal Full Access or System, while its two options are each
        ' tested on just one of them. A System-only user therefore sees Cache holding only Redraw
        ' Next View.
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access", "System"}) Then topMenus.Item("Tools").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "Cache", .TopCaption = "&Cache", .LeftCaption = "Cache", .IsExcludeLeftMenu = True})
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Item("Tools").AddSubSection(New CloudStreet.WinForms.Menu.MenuSubSection With {.Name = "DataProcessing", .TopCaption = "&Data Processing", .LeftCaption = "Data Processing", .IsExcludeLeftMenu = True})
        ' Config_Editor and DBUser_Options_Editor are not flagged with IsExcludeLeftMenu
        ' themselves and carry a LeftCaption, although their section is flagged.
        If IsMenuItemVisible(New List(Of String) From {"Admin"}) Then topMenus.Item("Tools").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "Config_Editor", .TopCaption = "MIRELIA &Options", .LeftCaption = "MIRELIA Options"})
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Item("Tools").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "DBUser_Options_Editor", .TopCaption = "Use&r Options", .LeftCaption = "User Options"})
        ' The Cache options are added after the other Tools items but still depend on the Cache
        ' subsection from above. F5 is set with no modifier, unlike the Alt combinations on the
        ' sections.
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Item("Tools").MenuSubSections.Item("Cache").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "RefreshCache", .TopCaption = "Refresh Cache", .ShortCutKeyMapping = Keys.F5, .IsExcludeLeftMenu = True})
        If IsMenuItemVisible(New List(Of String) From {"System"}) Then topMenus.Item("Tools").MenuSubSections.Item("Cache").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "RedrawNextView", .TopCaption = "Redraw Next View", .IsExcludeLeftMenu = True})

        ' Help and its About option share the same single group, so the option's section is
        ' present whenever the option line runs.
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Add(New CloudStreet.WinForms.Menu.MenuSection With {.Name = "Help", .TopCaption = "Help", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.H, .ShortCutKeyModifier = Keys.Alt})
        If IsMenuItemVisible(New List(Of String) From {"Universal Full Access"}) Then topMenus.Item("Help").AddMenuOption(New CloudStreet.WinForms.Menu.MenuOption With {.Name = "About_Editor", .TopCaption = "&About", .LeftCaption = "About"})

        ' The same topMenus instance goes to both Create calls, so nothing may change the tree
        ' between them if both menus are to match.
        leftMenu.Create(topMenus)
        topMenu.Create(topMenus)
    End Sub

    ''' <summary>
    ''' A menu entry is shown when the current user holds any permission other than Hidden on at
    ''' least one of the listed groups, so read-only access is enough to see it. An empty list
    ''' always hides the entry.
    ''' </summary>
    Private Shared Function IsMenuItemVisible(ByVal securityGroups As IEnumerable(Of String), Optional ByVal databaseId As Integer? = Nothing) As Boolean
        ' When a databaseId is supplied, the entry is hidden unless it equals the current user's
        ' DatabaseID (3 against 3 carries on, 3 against 5 returns False). When it is Nothing, the
        ' test passes. None of the calls in CreateMenus supplies one, so here only the group check
        ' decides.
        If (If(databaseId IsNot Nothing, databaseId = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DatabaseID, True)) <> True Then
            Return False
        Else
            ' The loop returns at the first group that is not Hidden, so the order of the groups
            ' changes how many lookups are made but never the result.
            For Each securityGroup As String In securityGroups
                ' Each group is asked separately on the current user's security context, and any
                ' result other than Hidden counts, read-only included.
                If CloudStreet.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroup, False) <> CloudStreet.WinForms.Security.PermissionType.Hidden Then
                    Return True
                End If
            Next

            ' Reached only when every listed group came back Hidden.
            Return False
        End If
    End Function
End Class
End Namespace
