Imports System.Linq
Imports Foxtable
Imports Xunit

' J2-J8: permissions, the permission editor, the ribbon, the navigation form 基础数据, users,
' registration. (J8's links and the ribbon's QQ button hand a URL to the system shell; see the report.)
Public Class SystemTests

    ''' <summary>
    ''' The form is looked up again on every call, so after 基础数据 is closed and reopened the asserts
    ''' read the fresh instance's controls.
    ''' </summary>
    Private Shared Function Nav(name As String) As WinForm.Control
        Return GlobalProperties.Forms("基础数据").Controls(name)
    End Function

    ''' <summary>
    ''' A null 用户 comes back as Nothing instead of going through CStr, so the tests can tell a
    ''' cleared cell from one that holds a name.
    ''' </summary>
    Private Shared Function Users(row As Foxtable.DataRow) As String
        Return If(row.IsNull("用户"), Nothing, CStr(row("用户")))
    End Function

    ' J2: 授权 rows naming the user or the group disable a module or hide a sub-module of 基础数据.
    <Fact>
    Public Sub PermissionsDisableModulesAndHideSubModules()
        ' The returned folder is passed to later OpenProject calls so they log in to the same
        ' saved project as a named user.
        Dim folder = OpenProject()
        ' 用户 may hold a comma-separated list. A later 财务管理 row naming only WH01 also disables that
        ' module for 仓管员, so a name in the list can match the user's group as well as the user.
        AddRow("授权", "模块", "入库管理", "用户", "财务,WH01", "可见", True)
        AddRow("授权", "模块", "基础数据", "子模块", "仓库设置", "用户", "仓管员", "可见", True)
        AddRow("授权", "模块", "出库管理", "用户", "管理员", "可见", True)
        ' This row has 可见 False, so it takes nothing away: 商品资料管理 stays visible below.
        AddRow("授权", "模块", "基础数据", "子模块", "商品资料管理", "用户", "仓管员", "可见", False)
        ' The rows were added before this login, so the restrictions must be applied while the
        ' project loads.
        OpenProject("仓管员", folder)
        Assert.False(Nav("入库管理").Enabled)
        Assert.False(Nav("仓库设置").Visible)
        ' The 出库管理 row names only 管理员, so it leaves 仓管员 untouched here and disables the module
        ' when 管理员 logs in below.
        Assert.True(Nav("出库管理").Enabled)
        Assert.True(Nav("商品资料管理").Visible)
        ' 005's LoadUserSetting and 基础数据's own AfterLoad each apply them from full access.
        AddRow("授权", "模块", "库存管理", "用户", "仓管员", "可见", True)
        ' Calling LoadUserSetting directly re-reads 授权 without reopening the project, so the row
        ' added just above takes effect.
        Host.Invoke("005_part.LoadUserSetting")
        Assert.False(Nav("库存管理").Enabled)
        AddRow("授权", "模块", "财务管理", "用户", "WH01", "可见", True)
        GlobalProperties.Forms("基础数据").Close()
        ' Reopening re-runs the form's AfterLoad. 仓库设置 is still hidden afterwards, which shows
        ' AfterLoad applies every matching row again and not only the new one.
        GlobalProperties.Forms("基础数据").Open()
        Assert.False(Nav("财务管理").Enabled)
        Assert.False(Nav("仓库设置").Visible)
        ' The same saved rows seen by another user: only the row naming 管理员 applies, and nothing
        ' carries over from the 仓管员 session.
        OpenProject("管理员", folder)
        Assert.False(Nav("出库管理").Enabled)
        Assert.True(Nav("入库管理").Enabled AndAlso Nav("仓库设置").Visible AndAlso Nav("财务管理").Enabled)
    End Sub

    ' J3: the 授权 form shows the modules the database ships and the users; ticking users writes
    ' the row's 用户; save.
    <Fact>
    Public Sub PermissionEditorTicksUsersAndSaves()
        Dim folder = OpenProject()
        Dim seeded = GlobalProperties.DataTables("授权").Find("子模块 = '仓库设置'")
        ' The seeded 仓库设置 row is given a user and saved before the editor opens, so the editor has
        ' ticks to load.
        seeded("用户") = "仓管员"
        seeded.Save()
        Host.Raise("Click_73249eaa")
        Dim form = GlobalProperties.Forms("授权")
        Dim tv1 As WinForm.TreeView = form.Controls("TreeView1"), tv2 As WinForm.TreeView = form.Controls("TreeView2")
        ' TreeView1's top level lists the modules in this fixed order.
        Assert.Equal({"系统提醒", "基础数据", "入库管理", "出库管理", "库存管理", "财务管理", "统计报表", "系统管理"}, tv1.Nodes.Select(Function(n) n.Text))
        ' There are 17 sub-module nodes, while 18 rows carry 模块 = '基础数据'. The extra row is the
        ' module's own row with a null 子模块, the same kind this test looks up for 入库管理.
        Assert.Equal(17, tv1.Nodes("基础数据").Nodes.Count)
        ' TreeView2 holds a group node with a user node of the same name under it. FullPath joins
        ' the two with a backslash.
        Assert.Equal({"仓管员", "仓管员\仓管员"}, tv2.AllNodes.Select(Function(n) n.FullPath))
        Dim subNode = tv1.Nodes("基础数据").Nodes("仓库设置")
        tv1.SelectedNode = subNode
        ' The test sets SelectedNode and then raises the select handler itself.
        Host.Raise("AfterSelectNode_ef18c5d1", node:=subNode)
        ' The row's 用户 names the only user, so the user node and its group node are both ticked.
        Assert.True(tv2.AllNodes.All(Function(n) n.Checked))
        tv1.SelectedNode = tv1.Nodes("入库管理")
        Host.Raise("AfterSelectNode_ef18c5d1", node:=tv1.SelectedNode)
        ' The 入库管理 module row has no 用户, so selecting it clears every tick left by the previous
        ' node.
        Assert.True(tv2.AllNodes.All(Function(n) Not n.Checked))
        ' A tick made while TreeView2 has no focus is not written.
        Dim userNode = tv2.Nodes("仓管员").Nodes("仓管员")
        userNode.Checked = True
        ' TreeView2 does not have focus here, so the handler ignores this tick and the row stays
        ' null. This keeps the ticks the select handler sets in code from being written back.
        Host.Raise("AfterCheckNode_1d2c75eb", node:=userNode)
        Dim row = GlobalProperties.DataTables("授权").Find("模块 = '入库管理' And 子模块 Is Null")
        Assert.Null(Users(row))
        tv2.Focused = True
        Host.Raise("AfterCheckNode_1d2c75eb", node:=userNode)
        ' With focus, the ticked user's name is written into the selected row's 用户.
        Assert.Equal("仓管员", Users(row))
        Host.Raise("Click_de1673eb")
        ' The save button also closes the form.
        Assert.False(form.Opened)
        ' Opened again, the form starts from its design: each user once.
        Host.Raise("Click_73249eaa")
        ' Two nodes means the group and the user appear once each, not again on top of the nodes
        ' from the first opening.
        Assert.Equal(2, CType(form.Controls("TreeView2"), WinForm.TreeView).AllNodes.Count)
        ' The shipped rows take effect for the user they name (issue 19).
        OpenProject("仓管员", folder)
        ' Reopening as 仓管员 shows both the row saved through the editor and the seeded row now
        ' restrict that user.
        Assert.False(Nav("入库管理").Enabled)
        Assert.False(Nav("仓库设置").Visible)
        OpenProject("管理员", folder)
        ' The value written through the editor survived saving and reopening.
        Assert.Equal("仓管员", Users(GlobalProperties.DataTables("授权").Find("模块 = '入库管理' And 子模块 Is Null")))
        ' Unticking every user clears 用户.
        Host.Raise("Click_73249eaa")
        ' The form was opened again, so the controls are fetched afresh instead of reusing the
        ' earlier references.
        tv1 = GlobalProperties.Forms("授权").Controls("TreeView1")
        tv2 = GlobalProperties.Forms("授权").Controls("TreeView2")
        tv1.SelectedNode = tv1.Nodes("基础数据").Nodes("仓库设置")
        Host.Raise("AfterSelectNode_ef18c5d1", node:=tv1.SelectedNode)
        tv2.Focused = True
        For Each n In tv2.AllNodes
            n.Checked = False
        Next
        ' The handler is raised once, for the group node, after every node has been unticked. It
        ' must then leave 用户 null, not empty.
        Host.Raise("AfterCheckNode_1d2c75eb", node:=tv2.Nodes("仓管员"))
        Assert.Null(Users(GlobalProperties.DataTables("授权").Find("子模块 = '仓库设置'")))
    End Sub

    ' J3: renaming a module or sub-module node renames its 授权 rows; a taken name is refused;
    ' cancel discards the edits.
    <Fact>
    Public Sub PermissionEditorRenamesNodesAndCancels()
        OpenProject()
        Host.Raise("Click_73249eaa")
        Dim tv1 As WinForm.TreeView = GlobalProperties.Forms("授权").Controls("TreeView1")
        Dim t = GlobalProperties.DataTables("授权")
        Dim node = tv1.Nodes("基础数据")
        ' Messages collects the message boxes shown during the action. Renaming a module to a name
        ' already in use shows exactly one warning and changes no rows, so 18 rows still carry
        ' 基础数据.
        Assert.Equal({"此模块已经存在!"}, Messages(Sub() Host.Raise("AfterEditNode_ef18c5d1", node:=node, newText:="入库管理")))
        Assert.Equal(18, t.Select("模块 = '基础数据'").Count)
        Host.Raise("AfterEditNode_ef18c5d1", node:=node, newText:="资料")
        ' A successful rename moves every row of the module, the module row and all 17 sub-module
        ' rows together.
        Assert.Equal(18, t.Select("模块 = '资料'").Count)
        ' The node's Name follows the new text, so later lookups by name find it.
        Assert.Equal("资料", node.Name)
        Dim subNode = node.Nodes("仓库设置")
        ' A sub-module name is refused when another sub-module of the same module already uses it.
        Assert.Equal({"此子模块已经存在!"}, Messages(Sub() Host.Raise("AfterEditNode_ef18c5d1", node:=subNode, newText:="商品资料管理")))
        Host.Raise("AfterEditNode_ef18c5d1", node:=subNode, newText:="仓库")
        ' A sub-module rename writes the module's new name and the sub-module's new name into the
        ' same row.
        Assert.NotNull(t.Find("模块 = '资料' And 子模块 = '仓库'"))
        ' The cancel button closes the form and rolls back the renames in the table held in
        ' memory.
        Host.Raise("Click_b001fe14")
        Assert.False(GlobalProperties.Forms("授权").Opened)
        Assert.Equal(18, t.Select("模块 = '基础数据'").Count)
        ' Both the module name and the sub-module name are back, so cancel undoes every edit made
        ' since the form opened.
        Assert.NotNull(t.Find("子模块 = '仓库设置'"))
    End Sub

    ' J4: the ribbon's save button writes unsaved rows of every table to the database.
    <Fact>
    Public Sub RibbonSaveWritesUnsavedRows()
        Dim folder = OpenProject()
        GlobalProperties.Tables("商品资料").AddNew()("商品编号") = "S1"
        GlobalProperties.Tables("仓库信息").AddNew()("仓库ID") = "WH09"
        ' Both tables hold unsaved new rows. One press of 快捷 must save every table, not only the
        ' current one.
        Host.RibbonClick("快捷")
        ' Only saved rows survive reopening the project, so finding the rows afterwards proves
        ' they reached the database.
        OpenProject("管理员", folder)
        Assert.NotNull(GlobalProperties.DataTables("商品资料").Find("商品编号 = 'S1'"))
        Assert.NotNull(GlobalProperties.DataTables("仓库信息").Find("仓库ID = 'WH09'"))
    End Sub

    ' J4: on idle the quick-access Undo/Redo follow the current table; undo takes an edit back,
    ' redo puts it back.
    <Fact>
    Public Sub IdleEnablesUndoRedoAsTheCurrentTableAllows()
        OpenProject()
        AddRow("商品资料", "商品编号", "A1", "商品名称", "旧")
        Host.RibbonClick("基础资料")
        Dim t = GlobalProperties.Tables("商品资料")
        Dim undo = GlobalProperties.QAT.Items("Undo"), redo = GlobalProperties.QAT.Items("Redo")
        ' Nothing has been edited yet, so on idle both buttons are off.
        Host.Idle()
        Assert.False(undo.Enabled OrElse redo.Enabled)
        t.Position = 0
        t.Current("商品名称") = "新"
        ' Undo/Redo are updated only on idle, so each state change is followed by Host.Idle before
        ' it is checked.
        Host.Idle()
        Assert.True(undo.Enabled)
        Assert.False(redo.Enabled)
        ' Undo runs once from the quick-access bar, and redo and undo then run once each from the
        ' ribbon (重做 and 撤销). Both entry points are covered.
        Host.QatClick("Undo")
        Assert.Equal("旧", t.Current("商品名称"))
        Host.Idle()
        Assert.False(undo.Enabled)
        Assert.True(redo.Enabled)
        Host.RibbonClick("重做")
        Assert.Equal("新", t.Current("商品名称"))
        Host.Idle()
        Assert.True(undo.Enabled)
        Assert.False(redo.Enabled)
        Host.RibbonClick("撤销")
        Assert.Equal("旧", t.Current("商品名称"))
    End Sub

    ' J4: the 筛选 check box toggles the current table's filter; 基础资料 closes every form, opens
    ' 基础数据 and shows 商品资料.
    <Fact>
    Public Sub RibbonTogglesFilterAndReturnsToBasicData()
        OpenProject()
        AddRow("商品资料", "商品编号", "A1")
        AddRow("商品资料", "商品编号", "A2")
        GlobalProperties.Forms("仓库设置").Open()
        ' 基础数据 is closed first, so the 基础资料 button must reopen it and not just bring it forward.
        GlobalProperties.Forms("基础数据").Close()
        Host.RibbonClick("基础资料")
        ' The unrelated 仓库设置 form is closed too, because the button closes every open form.
        Assert.False(GlobalProperties.Forms("仓库设置").Opened)
        Assert.True(GlobalProperties.Forms("基础数据").Opened)
        Dim t = GlobalProperties.Tables("商品资料")
        Assert.Same(t, GlobalProperties.MainTable)
        t.Filter = "商品编号 = 'A1'"
        ' With the filter 商品编号 = 'A1' set, the first press shows both rows. The second press
        ' brings the filter back, leaving one row, so the button remembers the filter it removed.
        Host.RibbonClick("筛选")
        Assert.Equal(2, t.Rows.Count)
        Host.RibbonClick("筛选")
        Assert.Equal(1, t.Rows.Count)
    End Sub

    ' J5: a section picture gets the raised border, the others none, and the tab follows.
    <Theory>
    <InlineData("Click_5da8b08b", "系统提醒", 0)>
    <InlineData("Click_9952b440", "基础数据", 1)>
    <InlineData("Click_bbb38844", "入库管理", 2)>
    <InlineData("Click_4211e2a0", "出库管理", 3)>
    <InlineData("Click_30e083e7", "库存管理", 4)>
    <InlineData("Click_3da0f18d", "财务管理", 5)>
    <InlineData("Click_78a2ce3c", "统计报表", 6)>
    <InlineData("Click_edee95a6", "系统管理", 7)>
    Public Sub SectionPictureSwitchesTab(handler As String, picture As String, tab As Integer)
        OpenProject()
        Dim pictures = {"系统提醒", "基础数据", "入库管理", "出库管理", "库存管理", "财务管理", "统计报表", "系统管理"}
        ' Every picture starts raised, so the handler must clear the other borders and not merely
        ' raise its own.
        For Each p In pictures
            CType(Nav(p), WinForm.PictureBox).BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        Next
        Host.Raise(handler)
        For Each p In pictures
            Assert.Equal(If(p = picture, Windows.Forms.BorderStyle.Fixed3D, Windows.Forms.BorderStyle.None), CType(Nav(p), WinForm.PictureBox).BorderStyle)
        Next
        ' The tab index equals the picture's place in the list: for example 入库管理 is third, so tab
        ' 2.
        Assert.Equal(tab, Nav("TabControl1").SelectedIndex)
    End Sub

    ' J5: the dashboard counts the documents not yet approved, settled, shipped, received, counted
    ' or adjusted, on load and on the refresh button.
    <Fact>
    Public Sub DashboardCountsPendingDocuments()
        Dim folder = OpenProject()
        ' 出库单信息 and 入库单信息 each get three rows: nothing done; approved and moved but unsettled; and
        ' fully done. That gives 1 unapproved, 2 unsettled and 1 not moved for each table.
        For Each t In {"出库单信息", "入库单信息"}
            Dim moved = If(t = "出库单信息", "是否出库", "是否入库")
            AddRow(t, "是否审核", False, "是否结账", False, moved, False)
            AddRow(t, "是否审核", True, "是否结账", False, moved, True)
            AddRow(t, "是否审核", True, "是否结账", True, moved, True)
        Next
        ' Each of these five tables gets one unapproved and one approved row, so each count is 1.
        For Each t In {"商品报损", "商品报溢", "商品拆分", "商品调拨", "商品整合"}
            AddRow(t, "是否审核", False)
            AddRow(t, "是否审核", True)
        Next
        ' 库存盘点 has one row not counted and two rows not adjusted, so 未盘点 is 1 and 未调库 is 2.
        AddRow("库存盘点", "是否盘点", False, "是否调库", False)
        AddRow("库存盘点", "是否盘点", True, "是否调库", False)
        ' Reopening makes the counts come from the form's load.
        OpenProject("管理员", folder)
        ' Each label name is followed by its expected count. The controls are named by the label,
        ' and their Value holds the count.
        Dim expected = {"订单未审核", 1, "订单未结账", 2, "采购未审核", 1, "采购未结账", 2, "报损未审核", 1, "报溢未审核", 1,
                        "拆分未审核", 1, "调拨未审核", 1, "整合未审核", 1, "未盘点", 1, "未调库", 2, "订单未出库", 1, "采购未入库", 1}
        ' On load the loop covers the first eleven pairs. The loop after the refresh click covers
        ' all thirteen.
        For i = 0 To 21 Step 2
            Assert.Equal(expected(i + 1), CInt(Nav(CStr(expected(i))).Value))
        Next
        ' The refresh button must give the same counts again.
        Host.Raise("Click_a450acce")
        For i = 0 To expected.Length - 1 Step 2
            Assert.Equal(expected(i + 1), CInt(Nav(CStr(expected(i))).Value))
        Next
    End Sub

    ' J5: a navigation button opens its form, adds a new row to the table the form edits, shows
    ' the main table, and lists only the documents whose flag is still False.
    <Theory>
    <InlineData("993da67f", "商品资料", "商品资料")>
    <InlineData("f592db0a", "商品资料", "商品资料")>
    <InlineData("461b720a", "商品资料", "商品资料")>
    <InlineData("57c0cf9a", "商品资料", "商品资料")>
    <InlineData("5c2e1c60", "窗口1", "商品资料")>
    <InlineData("2f0c6ae0", "商品汇总", "商品资料")>
    <InlineData("91ce2f78", "客户跟进", "客户基本资料")>
    <InlineData("9cede218", "客户跟进", "客户基本资料")>
    <InlineData("1d64616d", "客户信息", "客户基本资料")>
    <InlineData("36847584", "客户窗口1", "客户基本资料")>
    <InlineData("fbbefc01", "供应商设置", "供应商信息")>
    <InlineData("1b943af7", "供应商设置", "供应商信息")>
    <InlineData("6294a01f", "员工管理", "员工信息")>
    <InlineData("0f83574e", "仓库设置")>
    <InlineData("15694c8b", "仓库设置")>
    <InlineData("de1be135", "银行现金管理")>
    <InlineData("9b1831a1", "商品报溢", "商品报溢")>
    <InlineData("9bc789da", "库存盘点", "库存盘点")>
    <InlineData("c4d5d486", "商品整合", "商品整合")>
    <InlineData("c6527a7c", "商品报损", "商品报损")>
    <InlineData("2ba7bbbd", "商品拆分", "商品拆分")>
    <InlineData("d147f3a3", "入库单信息", "入库单信息")>
    <InlineData("3e572024", "出库单信息", "出库单信息")>
    <InlineData("71ad1ad4", "出库单信息", "出库单信息")>
    <InlineData("3eb34a05", "调拨信息", "商品调拨")>
    <InlineData("a6b615b5", "报损统计", "报损明细")>
    <InlineData("67334f3c", "报溢统计", "报溢明细")>
    <InlineData("e60f05c9", "盘点统计", "盘点明细")>
    <InlineData("46af3193", "调拨统计", "调拨明细")>
    <InlineData("3147c5f1", "入库明细统计", "入库单明细")>
    <InlineData("ff921837", "出库明细统计", "出库单明细")>
    <InlineData("69d3c1fd", "入库单统计", "入库单信息")>
    <InlineData("f563490b", "出库单统计", "出库单信息")>
    <InlineData("b1fd15b5", "收入统计", "销售收款")>
    <InlineData("528dd484", "支出统计", "采购付款")>
    <InlineData("43d3148a", "转账汇总", "转账信息")>
    <InlineData("923535ee", "添加商品", Nothing, "商品资料")>
    <InlineData("6c0d396b", "添加客户", Nothing, "客户基本资料")>
    <InlineData("4e560bdf", "新增供应商", Nothing, "供应商信息")>
    <InlineData("78ef2f22", "入库单管理", Nothing, "入库单信息")>
    <InlineData("4e8620d2", "入库单管理", Nothing, "入库单信息")>
    <InlineData("0d49bc26", "出库单管理", Nothing, "出库单信息")>
    <InlineData("7a158e6b", "出库单管理", Nothing, "出库单信息")>
    <InlineData("a8b7c0e2", "出库单管理", "出库单明细", "出库单信息")>
    <InlineData("8e6fc881", "拆分管理", Nothing, "商品拆分")>
    <InlineData("905fe24a", "整合管理", Nothing, "商品整合")>
    <InlineData("5281f5b2", "报损管理", Nothing, "商品报损")>
    <InlineData("5c464852", "报溢管理", Nothing, "商品报溢")>
    <InlineData("bf61c9e0", "调拨明细", Nothing, "商品调拨")>
    <InlineData("3565c288", "盘点管理", Nothing, "库存盘点")>
    <InlineData("be2cdfc4", "添加存取款", Nothing, "存取款信息")>
    <InlineData("63da68b9", "银行现金管理", Nothing, "银行账户信息")>
    <InlineData("66ed2666", "其他支出", Nothing, "采购付款")>
    <InlineData("1e4dbfac", "其他收入", Nothing, "销售收款")>
    <InlineData("00a47e6a", "出库单信息", "出库单信息", Nothing, "是否审核")>
    <InlineData("92a71a4d", "出库单信息", "出库单信息", Nothing, "是否结账")>
    <InlineData("7128946e", "入库单信息", "入库单信息", Nothing, "是否审核")>
    <InlineData("807539d2", "入库单信息", "入库单信息", Nothing, "是否结账")>
    <InlineData("5610f911", "入库单信息", "入库单信息", Nothing, "是否入库")>
    <InlineData("bb36b45c", "商品拆分", "商品拆分", Nothing, "是否审核")>
    <InlineData("e0654b15", "商品整合", "商品整合", Nothing, "是否审核")>
    <InlineData("e8eb6b2e", "商品报损", "商品报损", Nothing, "是否审核")>
    <InlineData("bc1fad8a", "商品报溢", "商品报溢", Nothing, "是否审核")>
    <InlineData("6ae6f561", "调拨信息", "商品调拨", Nothing, "是否审核")>
    <InlineData("3824ea5e", "库存盘点", "库存盘点", Nothing, "是否盘点")>
    <InlineData("bb762d20", "库存盘点", "库存盘点", Nothing, "是否调库")>
    Public Sub NavigationOpensModule(handler As String, form As String, Optional main As String = Nothing, Optional added As String = Nothing, Optional flag As String = Nothing)
        OpenProject()
        ' For the document lists, one row with the flag True and one with it False are added to
        ' the main table before the click.
        If flag IsNot Nothing Then
            AddRow(main, flag, True)
            AddRow(main, flag, False)
        End If
        ' The row count is taken before the click, so the check below can require exactly one new
        ' row.
        Dim count = If(added Is Nothing, 0, GlobalProperties.DataTables(added).DataRows.Count)
        Host.Raise("Click_" & handler)
        Assert.True(GlobalProperties.Forms(form).Opened)
        If main IsNot Nothing Then Assert.Same(GlobalProperties.Tables(main), GlobalProperties.MainTable)
        If added IsNot Nothing Then
            Assert.Equal(count + 1, GlobalProperties.DataTables(added).DataRows.Count)
            ' The table's current row must be the new, unsaved row, ready for input.
            Assert.Equal(DataRowState.Added, GlobalProperties.Tables(added).Current.DataRow.RowState)
        End If
        If flag IsNot Nothing Then
            ' Exactly one listed row with value False means the True row is filtered out and the
            ' False row is kept.
            Assert.Equal({False}, GlobalProperties.Tables(main).Rows.Select(Function(r) CBool(r(flag))))
        End If
    End Sub

    ' J5: a form that loads closes the other open forms on its table and keeps the rest.
    <Theory>
    <InlineData("收入统计", "其他收入")>
    <InlineData("入库管理", "入库单统计")>
    <InlineData("出库单统计", "出库单查询")>
    <InlineData("出库管理", "出库单查询")>
    <InlineData("转账汇总", "添加转账")>
    Public Sub LoadedFormClosesOthersOnItsTable(form As String, other As String)
        OpenProject()
        ' A 转账信息 row is added before any of the forms open.
        AddRow("转账信息", "金额", 1.0)
        GlobalProperties.Forms(other).Open()
        ' 仓库设置 is on a different table, so it must stay open when the later form loads, as must
        ' 基础数据.
        GlobalProperties.Forms("仓库设置").Open()
        GlobalProperties.Forms(form).Open()
        ' The form opened first shares a table with the form opened last, and that later form
        ' closes it when it loads.
        Assert.False(GlobalProperties.Forms(other).Opened)
        Assert.True(GlobalProperties.Forms(form).Opened AndAlso GlobalProperties.Forms("仓库设置").Opened AndAlso GlobalProperties.Forms("基础数据").Opened)
    End Sub

    ' J5: a click on a button of these forms runs the button's Click, then the form's Click, which
    ' gives the focus back to the main table; a click on the form itself does not.
    <Theory>
    <InlineData("Click_0fd15f51", "Click_a10a1e6c")>
    <InlineData("Click_dfd4786f", "Click_12da031d")>
    <InlineData("Click_9192eca0", "Click_f3800738")>
    <InlineData("Click_9d1bc1d9", "Click_6df27c0d")>
    <InlineData("Click_528169f1", "Click_bfbd2590")>
    <InlineData("Click_2cc3e225", "Click_8a4144c9")>
    <InlineData("Click_c3ca4216", "Click_94d65e33")>
    Public Sub ButtonClickFocusesMainTable(handler As String, button As String)
        OpenProject()
        GlobalProperties.MainTable = GlobalProperties.Tables("商品资料")
        Host.CurrentTable = GlobalProperties.Tables("仓库信息")
        ' The form's own Click, raised alone, must leave the current table where the test put it.
        Host.Raise(handler)
        Assert.Same(GlobalProperties.Tables("仓库信息"), GlobalProperties.CurrentTable)
        Host.Raise(button)
        ' The button's Click leads to the main table, 商品资料, becoming current.
        Assert.Same(GlobalProperties.Tables("商品资料"), GlobalProperties.CurrentTable)
    End Sub

    ' J5 quick merge, J6 users: the buttons run the host's own commands.
    <Theory>
    <InlineData("Click_884ee0c1", "Project.Users")>
    <InlineData("Click_dba4a2a7", "Project.Users")>
    <InlineData("Click_3b42bfb0", "Project.SwitchUser")>
    <InlineData("Click_9581c946", "Project.Initialize")>
    <InlineData("Click_95dda0de", "Table.QuickMerge")>
    <InlineData("Click_246655f6", "Table.QuickMerge")>
    <InlineData("Click_43a52ecc", "Table.QuickMerge")>
    <InlineData("Click_a059e546", "Table.QuickMerge")>
    <InlineData("Click_bdf17f66", "Table.QuickMerge")>
    Public Sub ButtonRunsHostCommand(handler As String, command As String)
        OpenProject()
        Host.Raise(handler)
        ' Host.Commands records the host commands that were run. Each button must run exactly one,
        ' the one named.
        Assert.Equal({command}, Host.Commands)
    End Sub

    ' J7: the registration form shows this computer's id and the code saved for it.
    <Fact>
    Public Sub RegistrationCodeIsShownAgainForThisComputer()
        Dim folder = OpenProject()
        Host.Raise("Click_22df346f")
        Dim form = GlobalProperties.Forms("系统注册")
        ' TextBox1 shows this computer's id, and TextBox2 starts empty because no code has been
        ' saved yet.
        Assert.Equal(GlobalProperties.ComputerId, form.Controls("TextBox1").Value)
        Assert.Equal("", form.Controls("TextBox2").Value)
        form.Controls("TextBox2").Value = "CODE-1"
        ' This overload names the form along with the handler, and the button saves the code and
        ' closes the form.
        Host.Raise("Click_7f05eed8", "系统注册")
        Assert.False(form.Opened)
        ' The code is stored against this computer, so a different user, opening the other
        ' registration form, sees it.
        OpenProject("仓管员", folder)
        GlobalProperties.Forms("软件注册").Open()
        Assert.Equal("CODE-1", GlobalProperties.Forms("软件注册").Controls("TextBox2").Value)
    End Sub

End Class
