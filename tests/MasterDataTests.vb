Imports System.Linq
Imports Foxtable
Imports Xunit

' J9-J14: master data (products, customers with follow-ups and contacts, suppliers, warehouses,
' employees) and the category trees, through the part-002 handlers as the project file binds them.
Public Class MasterDataTests
    ''' <summary>
    ''' In an entry such as "所属仓库=仓库ID", the text before "=" is the search box's choice and the text
    ''' after it is the column. Entries without "=" use one name for both, because the search test
    ''' always takes the last piece as the column.
    ''' </summary>
    Const Goods = "商品编号,商品名称,所属仓库=仓库ID,条形码,拼音码"
    Const Clients = "客户名称,联系电话,所属区域,客户类型,客户阶段,客户来源,折扣等级"
    Const Suppliers = "供应商名称,联系人,手机号"
    ''' <summary>
    ''' This is the message expected when a form is closed while its new row is still unsaved.
    ''' </summary>
    Const Unsaved = "还有信息未保存,请先保存信息或取消!!"

    ''' <summary>
    ''' Returns TreeView1 of the named form. CType throws if that control is not a tree.
    ''' </summary>
    Private Shared Function Tree(form As String) As WinForm.TreeView
        Return CType(Forms(form).Controls("TreeView1"), WinForm.TreeView)
    End Function

    ' A tree as text: A(A1,A2),B.
    Private Shared Function Shape(nodes As WinForm.TreeNodeCollection) As String
        ' Builds the string recursively. A node with children gets its children in parentheses,
        ' and a leaf gets nothing, so the tree from MakeTree prints as "A(A1,A2),B" and an empty
        ' collection prints as "".
        Return String.Join(",", nodes.Select(Function(n) n.Text & If(n.Nodes.Count > 0, "(" & Shape(n.Nodes) & ")", "")))
    End Function

    ' The form whose event or control the project file binds the handler to, and the grid it shows.
    Private Shared Function FormOf(handler As String) As WinForm.Form
        ' Searches both events bound on the form and events bound on its controls. Last picks the
        ' final match when several forms bind the same handler, and it throws when none does.
        Return Forms.Last(Function(f) f.Handlers.ContainsValue(handler) OrElse f.Controls.Any(Function(c) c.Handlers.ContainsValue(handler)))
    End Function

    Private Shared Function GridOf(f As WinForm.Form) As Table
        ' A form without a TableName shows its own grid, named after the form plus "_Table1". If
        ' only falls through on Nothing, not on an empty name.
        Return Tables(If(f.TableName, f.Name & "_Table1"))
    End Function

    ''' <summary>
    ''' Clearing first keeps nodes from the project or an earlier load out of the result, so every
    ''' caller starts from A(A1,A2),B.
    ''' </summary>
    Private Shared Function MakeTree(form As String) As WinForm.TreeView
        Dim tv = Tree(form)
        tv.Nodes.Clear()
        Dim a = tv.Nodes.Add("A")
        a.Nodes.Add("A1")
        a.Nodes.Add("A2")
        tv.Nodes.Add("B")
        Return tv
    End Function

    <Theory>
    <InlineData("Click_993da67f,Click_f592db0a,Click_57c0cf9a,Click_461b720a", "商品资料", True)>
    <InlineData("Click_5c2e1c60", "窗口1", True)>
    <InlineData("Click_2f0c6ae0", "商品汇总", True)>
    <InlineData("Click_1d64616d", "客户信息", True)>
    <InlineData("Click_36847584", "客户窗口1", True)>
    <InlineData("Click_91ce2f78,Click_9cede218", "客户跟进", True)>
    <InlineData("Click_1b943af7,Click_fbbefc01", "供应商设置", True)>
    <InlineData("Click_6294a01f", "员工管理", True)>
    <InlineData("Click_0f83574e,Click_15694c8b", "仓库设置", False)>
    <InlineData("Click_830d00df", "供应商选择", False)>
    Public Sub OpenListOpensFormOnItsTable(handlers As String, form As String, setsMain As Boolean)
        ' Each handler gets a fresh project, so a form left open by one handler cannot satisfy the
        ' check for the next.
        For Each handler In handlers.Split(","c)
            OpenProject()
            Host.Raise(handler)
            Assert.True(Forms(form).Opened)
            ' 仓库设置 and 供应商选择 are not checked here, so their handlers are tested only for opening
            ' the form.
            If setsMain Then Assert.Equal(Forms(form).TableName, MainTable.Name)
        Next
    End Sub

    <Theory>
    <InlineData("Click_19050ee1,Click_40509dd4,Click_44a4372e,Click_4f69bf9b,Click_5dcb2b18,Click_62e48cfb,Click_cfc7aa8d,Click_e59cd5a4,Click_e92fb149,Click_923535ee", "添加商品")>
    <InlineData("Click_f4f41886,Click_6c0d396b", "添加客户")>
    <InlineData("Click_a3afd1dd", "添加联系人")>
    <InlineData("Click_1c486ef6", "添加跟单")>
    <InlineData("Click_1de5ac01,Click_4e560bdf", "新增供应商")>
    <InlineData("Click_a80afe9e", "新增仓库")>
    <InlineData("Click_bbac1e63", "添加员工")>
    Public Sub AddOpensFormOnNewRow(handlers As String, form As String)
        ' One existing row is added first, so a count of 2 shows that exactly one row was added
        ' and the existing row was kept.
        For Each handler In handlers.Split(","c)
            OpenProject()
            Dim table = Forms(form).TableName
            AddRow(table)
            Host.Raise(handler)
            Assert.Equal(2, DataTables(table).DataRows.Count)
            Assert.Equal(DataRowState.Added, Tables(table).Current.DataRow.RowState)
            Assert.True(Forms(form).Opened)
            ' A new follow-up record is expected to arrive with 跟单日期 already filled in.
            If table = "跟单记录" Then Assert.False(Tables(table).Current.IsNull("跟单日期"))
        Next
    End Sub

    <Theory>
    <InlineData("Click_aa929170", "修改商品")>
    <InlineData("Click_c056762f", "添加客户")>
    <InlineData("Click_7c5625c2", "添加联系人")>
    <InlineData("Click_0cf1cc76", "添加跟单")>
    <InlineData("Click_2e813d9d", "新增供应商")>
    <InlineData("Click_78356d29", "新增仓库")>
    <InlineData("Click_c1111e0c", "添加员工")>
    Public Sub EditUnlocksCurrentRowAndOpensForm(handler As String, form As String)
        ' With an empty table, the edit handler must leave the form closed.
        OpenProject()
        Dim table = Forms(form).TableName
        Host.Raise(handler)
        Assert.False(Forms(form).Opened)
        AddRow(table)
        Tables(table).Position = 0
        Tables(table).Current.Locked = True
        Host.Raise(handler)
        Assert.False(Tables(table).Current.Locked)
        Assert.True(Forms(form).Opened)
    End Sub

    <Theory>
    <InlineData("Click_74d7a7cd", "商品资料")>
    <InlineData("Click_2964a1a9", "客户基本资料")>
    <InlineData("Click_cb0f4b85", "相关联系人")>
    <InlineData("Click_f9a24cd9", "跟单记录")>
    <InlineData("Click_17616e2d", "供应商信息")>
    <InlineData("Click_7ab95e5c", "仓库信息")>
    <InlineData("Click_e61c8a70", "员工信息")>
    Public Sub DeleteRemovesCurrentRow(handler As String, table As String)
        ' The handler is raised on an empty table first and must not fail. Then the second of two
        ' rows is made current.
        OpenProject()
        Host.Raise(handler)
        AddRow(table)
        AddRow(table)
        Tables(table).Position = 1
        Dim doomed = Tables(table).Current.DataRow
        ' Saved rows are locked, and a locked row is not deleted until it is unlocked.
        doomed.Locked = True
        Host.Raise(handler)
        Assert.Equal(1, DataTables(table).DataRows.Count)
        Assert.DoesNotContain(doomed, DataTables(table).DataRows)
    End Sub

    <Theory>
    <InlineData("Click_008c427e")>
    <InlineData("Click_cab5321b")>
    <InlineData("Click_7a5082af")>
    <InlineData("Click_6f703b6f")>
    <InlineData("Click_1da2eb14")>
    <InlineData("Click_5e604528")>
    <InlineData("Click_2a225205")>
    <InlineData("Click_e9bae73e")>
    Public Sub CancelDiscardsRowAndClosesForm(handler As String)
        ' One saved row plus one new row. Cancel must drop only the new row, leaving a single row,
        ' and close the form.
        OpenProject()
        Dim f = FormOf(handler)
        AddRow(f.TableName)
        Tables(f.TableName).AddNew()
        f.Open()
        Host.Raise(handler)
        Assert.Equal(1, DataTables(f.TableName).DataRows.Count)
        Assert.False(f.Opened)
    End Sub

    ' Steps "name=value:message": saving while the field is still empty shows the message and saves
    ' nothing; then the user fills it (a column of the row, or a control of the form).
    <Theory>
    <InlineData("Click_267aca41", "商品编号=P:商品编号不能为空!;商品类型=T:商品类型不能为空!;商品名称=N:商品名称不能为空!;ComboBox6=WH01:存放仓库不能为空!;NumericComboBox3=5", "仓库ID=WH01;库存数量=5", False)>
    <InlineData("Click_250c0f86", "商品编号=P:商品编号不能为空!;商品类型=T:商品类型不能为空!;商品名称=N:商品名称不能为空!;ComboBox6=WH01:存放仓库不能为空!;NumericComboBox3=5", "仓库ID=WH01;库存数量=5", True)>
    <InlineData("Click_73d0eaad", "客户名称=C:客户名称不能为空!;客户分类=K:客户分类不能为空!", "业务员=管理员", True)>
    <InlineData("Click_57645e37", "联系人=L:联系人不能为空!", "客户ID=7", True)>
    <InlineData("Click_7d57a121", "跟单结果=R:跟单结果不能为空!", "客户ID=7", True)>
    <InlineData("Click_166f8f7a", "供应商名称=S:供应商名称不能为空!", "", True)>
    <InlineData("Click_219dd7d1", "仓库ID=W9:仓库ID不能为空!;仓库名称=N:名称不能为空!", "", True)>
    <InlineData("Click_31a319cd", "姓名=Z:姓名不能为空!", "", True)>
    Public Sub SaveChecksRequiredFieldsThenSavesLocksAndCloses(handler As String, steps As String, written As String, closes As Boolean)
        ' Worked step: "商品编号=P:商品编号不能为空!" clicks save, expects that message with the row still
        ' Added, then writes P. "NumericComboBox3=5" has no ":" and is only written. The written
        ' argument lists columns the save fills itself, such as 仓库ID from ComboBox6 or 业务员 as 管理员.
        Dim folder = OpenProject()
        Dim f = FormOf(handler), table = f.TableName
        ' The customer current in the follow-up window owns new contacts and follow-ups.
        If table <> "客户基本资料" Then AddRow("客户基本资料", "客户ID", 7)
        ' Customer 7 becomes the current row of the follow-up window's grid. That is where 客户ID=7
        ' in the expected values comes from.
        Tables("客户跟进_Table1").Position = 0
        MainTable = Tables(table)
        Dim r = Tables(table).AddNew()
        f.Open()
        For Each s In steps.Split(";"c)
            ' The name is everything before "=". Splitting on either "=" or ":" makes piece 1 the
            ' value alone, for example P from "商品编号=P:商品编号不能为空!".
            Dim name = s.Split("="c)(0), value = s.Split("="c, ":"c)(1)
            If s.Contains(":") Then
                ' Piece 1 of a split on ":" is the message, which must be the only one the save
                ' shows.
                Assert.Equal({s.Split(":"c)(1)}, Messages(Sub() Host.Raise(handler)))
                Assert.Equal(DataRowState.Added, r.DataRow.RowState)
            End If
            If f.Controls.Contains(name) Then f.Controls(name).Value = value Else r(name) = value
            ' Only column writes are added to the expected values. Values typed into controls must
            ' reach the row through the save, and the written argument checks that.
            If Not f.Controls.Contains(name) Then written &= ";" & name & "=" & value
        Next
        Assert.Empty(Messages(Sub() Host.Raise(handler)))
        Assert.True(r.Locked)
        ' The product add form keeps its form open after saving, so the same product can go into
        ' another warehouse. Every other save closes its form.
        Assert.Equal(Not closes, f.Opened)
        OpenProject("管理员", folder)
        ' Single requires exactly one stored row, which shows that the refused saves left nothing
        ' behind.
        Dim saved = DataTables(table).DataRows.Single()
        For Each p In written.Split(";"c).Where(Function(x) x <> "")
            ' Values are compared as text, so a number such as 库存数量 5 matches "5".
            Assert.Equal(p.Split("="c)(1), CStr(saved(p.Split("="c)(0))))
        Next
    End Sub

    <Theory>
    <InlineData("Click_8db55bf5,Click_45e824b2,Click_fb0ed64e,Click_25c8b84d,Click_391fd7be,Click_4ddc23df,Click_6fb9bc0b,Click_73bb6629,Click_ecc3ebd6,Click_15f2fce6", Goods)>
    <InlineData("Click_d5a65878,Click_64289d06", Clients)>
    <InlineData("Click_6ea335b1", Clients & ",客户分类")>
    <InlineData("Click_48e1da1b,Click_b7e150c9", Suppliers)>
    <InlineData("Click_25b0424a", "姓名,学历,所属区域,身份证号")>
    Public Sub SearchByEachFieldAndShowAllWhenEmpty(handlers As String, choices As String)
        For Each handler In handlers.Split(","c)
            OpenProject()
            Dim f = FormOf(handler), t = GridOf(f)
            For i = 1 To 2
                ' Two saved rows hold the column's name plus 1 or 2 in every searchable column, so
                ' each search should match exactly the second row.
                Dim r = t.DataTable.AddNew()
                For Each c In choices.Split(","c)
                    r(c.Split("="c).Last()) = c.Split("="c).Last() & i
                Next
                r.Save()
            Next
            For Each choice In choices.Split(","c)
                Dim col = choice.Split("="c).Last()
                ' The box gets the choice's label, while the text to find uses the column name.
                ' For example, 所属仓库 is chosen and 仓库ID2 is searched.
                f.Controls("ComboBox1").Value = choice.Split("="c)(0)
                f.Controls("TextBox1").Value = col & 2
                Host.Raise(handler)
                Assert.Equal({col & 2}, t.Rows.Select(Function(x) CStr(x(col))))
            Next
            ' An empty text after a search must show both rows again.
            f.Controls("TextBox1").Value = Nothing
            Host.Raise(handler)
            Assert.Equal(2, t.Rows.Count)
        Next
    End Sub

    <Theory>
    <InlineData("Enter_7141ec79,TextChanged_d5f0b47b,Enter_d5f0b47b,Enter_4dcddb3d", "ComboBox2", "单位")>
    <InlineData("Enter_603c3ed2,Enter_6b634598", "ComboBox3", "规格")>
    <InlineData("Enter_988577fd,Enter_c4ebf004", "ComboBox4", "颜色")>
    <InlineData("Enter_334574d9", "ComboBox5", "生产厂家")>
    <InlineData("Enter_86f8149f", "ComboBox1", "客户类型")>
    <InlineData("Enter_4ca0f2c2", "ComboBox2", "所属区域")>
    <InlineData("Enter_efa98b2e", "ComboBox3", "客户阶段")>
    <InlineData("Enter_2de047ef", "ComboBox4", "客户来源")>
    <InlineData("Enter_d3e7c61f", "ComboBox2", "职位")>
    <InlineData("Enter_60467ada", "ComboBox1", "跟单方式")>
    <InlineData("Enter_18add086", "ComboBox1", "所属区域")>
    <InlineData("Click_c10ba20c", "ComboBox4", "学历")>
    Public Sub DropDownListsTheColumnsValues(handlers As String, control As String, column As String)
        For Each handler In handlers.Split(","c)
            OpenProject()
            Dim f = FormOf(handler)
            ' The values b, a, b collapse to the sorted, distinct list "a|b", which is the form
            ' the list must take.
            For Each v In {"b", "a", "b"}
                AddRow(f.TableName, column, v)
            Next
            Host.Raise(handler)
            Assert.Equal("a|b", CType(f.Controls(control), WinForm.ComboBox).ComboList)
        Next
    End Sub

    ' The add form's drop-down shows the saved category tree; a double-clicked node fills the column
    ' and closes the drop-down.
    <Theory>
    <InlineData("客户信息", "Click_d78d7b0b", "Click_6c0d396b", "添加客户", "NodeMouseDoubleClick_a3463b5b", "客户分类")>
    <InlineData("商品分类", "Click_4adbb441", "Click_923535ee", "添加商品", "NodeMouseDoubleClick_aefef250", "商品类型")>
    Public Sub TreeDropDownPicksCategoryIntoRow(editor As String, save As String, opener As String, form As String, handler As String, column As String)
        ' The tree is built in the editor form and saved by its button. Then the add form is
        ' opened and its drop-down box is opened.
        OpenProject()
        MakeTree(editor)
        Host.Raise(save)
        Host.Raise(opener)
        Dim box As WinForm.DropDownBox = Forms(form).Controls("DropDownBox1")
        Host.DropDown(form, box.Name)
        ' A2 is double-clicked inside the tree on the box's drop form. The row and the box both
        ' get the node's own text "A2", not its path "A\A2".
        Host.Raise(handler, node:=Tree(box.DropForm).Nodes("A").Nodes("A2"))
        Assert.Equal({"A2", "A2"}, {Tables(Forms(form).TableName).Current(column), box.Text})
        Assert.False(box.DroppedDown OrElse Forms(box.DropForm).Opened)
    End Sub

    <Theory>
    <InlineData("新增仓库", Unsaved)>
    <InlineData("新增供应商", Unsaved)>
    <InlineData("修改商品", "")>
    Public Sub UnsavedRowKeepsFormOpen(form As String, message As String)
        ' One saved row plus a new unsaved one. Closing must be refused for all three forms, with
        ' the Unsaved message for two of them and no message for 修改商品.
        OpenProject()
        Dim f = Forms(form)
        AddRow(f.TableName)
        Tables(f.TableName).AddNew()
        f.Open()
        Assert.Equal(message, String.Join("|", Messages(Sub() f.Close())))
        Assert.True(f.Opened)
        ' After rejecting the new row, nothing is left unsaved and the close goes through.
        Tables(f.TableName).Current.Reject()
        f.Close()
        Assert.False(f.Opened)
    End Sub

    <Theory>
    <InlineData("Click_02d68236,Click_ea11cfb2", "A\A1", "A(A2),B", False)>
    <InlineData("Click_02d68236,Click_f578de9d", Nothing, "A(A1,A2),B", False)>
    <InlineData("Click_7926c1e6,Click_16e1a522", "A\A2", "A(A1,新节点,A2),B", True)>
    <InlineData("Click_7926c1e6,Click_16e1a522", Nothing, "A(A1,A2),B", False)>
    <InlineData("Click_7b1819e9", "A\A1", "A(A1(新节点),A2),B", True)>
    <InlineData("Click_3a7c26fb", "A\A1", "A(A1,A2),B,新节点", True)>
    <InlineData("Click_8d619ce2,Click_f578de9d", "B", "A(A1,A2),B(新节点)", True)>
    <InlineData("Click_9e4e179b,Click_29cda550", "B", "A(A1,A2),B", True)>
    <InlineData("Click_d57c6ab7,Click_f8fee90b", "A\A2", "A(A2,A1),B", False)>
    <InlineData("Click_928dccee,Click_6104d14e", "A", "B,A(A1,A2)", False)>
    <InlineData("Click_9c892fe9,Click_642303a3", "A\A2", "A(A1(A2)),B", False)>
    <InlineData("Click_1352889b,Click_e2680b3c", "A\A1", "A(A2),A1,B", False)>
    Public Sub TreeButtonsEditTheCategoryTree(handlers As String, selected As String, shape As String, editing As Boolean)
        For Each handler In handlers.Split(","c)
            OpenProject()
            Dim tv = MakeTree(FormOf(handler).Name)
            ' Paths use "\", as in "A\A1". A Nothing path matches no node, so no node is selected
            ' and the tree must stay as built.
            tv.SelectedNode = tv.AllNodes.FirstOrDefault(Function(n) n.FullPath = selected)
            ' Worked shapes from A(A1,A2),B: A2 moved up gives A(A2,A1),B; A moved down gives
            ' B,A(A1,A2); A2 indented under A1 gives A(A1(A2)),B; A1 moved out after its parent
            ' gives A(A2),A1,B.
            Host.Raise(handler)
            Assert.Equal(shape, MasterDataTests.Shape(tv.Nodes))
            Assert.Equal(editing, tv.Editing)
            ' When a new node is being edited, it must also be the selected node.
            If editing AndAlso shape.Contains("新节点") Then Assert.Equal("新节点", tv.SelectedNode.Text)
        Next
    End Sub

    <Theory>
    <InlineData("Product.foxtr", "商品分类,商品资料,窗口1,出入库商品,出库商品,被拆分商品,拆分商品,整合商品,被整合商品,调拨商品,报溢商品,报损商品")>
    <InlineData("Product1.foxtr", "客户信息,客户窗口1,客户选择,客户分类")>
    Public Sub TreeSavedToFileLoadsOnFormLoad(file As String, loadForms As String)
        ' Saving must write the file into the project folder. The folder path is joined directly
        ' to the name, so it must end with a separator.
        Dim folder = OpenProject()
        Dim form = If(file = "Product.foxtr", "商品分类", "客户信息")
        MakeTree(form)
        Host.Raise(If(file = "Product.foxtr", "Click_4adbb441", "Click_d78d7b0b"))
        Assert.True(IO.File.Exists(folder & file))
        ' Once the editor's tree is cleared, a matching tree in each listed form can only have
        ' come from the file when that form opened.
        Tree(form).Nodes.Clear()
        For Each f In loadForms.Split(","c)
            Forms(f).Open()
            Assert.Equal("A(A1,A2),B", Shape(Tree(f).Nodes))
        Next
    End Sub

    <Theory>
    <InlineData("f1532378,7d2110de,bb1f5998,2c880dbc,670538a3", Nothing)>
    <InlineData("e456155e,dfea800e", "拆分管理")>
    <InlineData("24395e27,25926840", "整合管理")>
    <InlineData("6fae94af", "调拨明细")>
    <InlineData("3780be2d", "报溢管理")>
    <InlineData("65fbde8d", "报损管理")>
    Public Sub NodeDoubleClickFiltersGrid(handlers As String, warehouseForm As String)
        ' Three rows: T1 in WH01, T2 in WH01, T1 in WH02. Double-clicking T1 shows 2 rows, or 1
        ' when the form also filters by WH01. The root 全部 shows 3 rows, or 2.
        For Each handler In handlers.Split(","c).Select(Function(h) "NodeMouseDoubleClick_" & h)
            OpenProject()
            Dim form = FormOf(handler).Name, t = GridOf(FormOf(handler))
            Dim col = If(t.DataTable.Name = "商品资料", "商品类型", "客户分类")
            For Each v In {"T1|WH01", "T2|WH01", "T1|WH02"}
                ' Product grids read 商品资料, whose rows also need a warehouse. Customer grids only
                ' need a 客户分类.
                If col = "商品类型" Then AddRow("商品资料", col, v.Split("|"c)(0), "仓库ID", v.Split("|"c)(1)) Else AddRow(t.DataTable.Name, col, v.Split("|"c)(0))
            Next
            If warehouseForm IsNot Nothing Then
                ' A warehouse box bound to the document's header needs a document first.
                Dim box = Forms(warehouseForm).Controls("ComboBox1")
                ' BindingField is "table.column", and its table part receives the new row the box
                ' is bound to.
                If box.BindingField <> "" Then Tables(box.BindingField.Split("."c)(0)).AddNew()
                box.Value = "WH01"
            End If
            Dim root = Tree(form).Nodes.Add("全部")
            ' n is the WH02 row that the warehouse filter removes from each count.
            Dim n = If(warehouseForm Is Nothing, 0, 1)
            Host.Raise(handler, node:=root.Nodes.Add("T1"))
            Assert.Equal(2 - n, t.Rows.Count)
            Assert.All(t.Rows, Sub(r) Assert.Equal("T1", r(col)))
            Host.Raise(handler, node:=root)
            Assert.Equal(3 - n, t.Rows.Count)
        Next
    End Sub

    <Theory>
    <InlineData("Click_7a00e5af", "WH01 小计|WH02 小计|总计")>
    <InlineData("Click_8a4144c9", "P1 小计|P2 小计|总计")>
    <InlineData("Click_9b3e598b", "WH01 小计|WH02 小计|P1 小计|P2 小计|P1 小计|总计")>
    Public Sub ProductSummarySubtotalsStock(handler As String, captions As String)
        ' Stock totals 2+3+4=9. 库存总价 totals 库存数量 times 最新进价, 20+30+40=90. The last subtotal row
        ' must carry both totals.
        OpenProject()
        AddRow("商品资料", "仓库ID", "WH01", "商品编号", "P1", "库存数量", 2, "最新进价", 10)
        AddRow("商品资料", "仓库ID", "WH01", "商品编号", "P2", "库存数量", 3, "最新进价", 10)
        AddRow("商品资料", "仓库ID", "WH02", "商品编号", "P1", "库存数量", 4, "最新进价", 10)
        Forms("商品资料").Open()
        ' Opening the summary must close the product list that was opened just before.
        Host.Raise("Click_2f0c6ae0")
        Assert.False(Forms("商品资料").Opened)
        Host.Raise(handler)
        Dim subs = Tables("商品资料").Subtotals
        Assert.Equal(captions, String.Join("|", subs.Select(Function(s) s.Caption)))
        Assert.Equal(9.0, subs.Last().Values("库存数量"))
        Assert.Equal(90.0, subs.Last().Values("库存总价"))
    End Sub

    ' 添加商品: the boxes show the row's columns; saved, the same product goes into another
    ' warehouse once. 修改商品 opens on the product's warehouse and stock, so a rename keeps them.
    <Fact>
    Public Sub AddProductIntoTwoWarehousesThenRenameIt()
        Dim folder = OpenProject()
        ' Starting the add sets TextBox1 and ComboBox2, which must land in 商品编号 and 单位 (checked
        ' after the reload).
        Host.Raise("Click_923535ee")
        Dim c = Forms("添加商品").Controls
        c("TextBox1").Value = "P1"
        c("ComboBox2").Value = "个"
        Tables("商品资料").Current("商品名称") = "水"
        Tables("商品资料").Current("商品类型") = "饮料"
        ' Saving with every field filled except the warehouse stops at 存放仓库不能为空!.
        Assert.Equal({"存放仓库不能为空!"}, Messages(Sub() Host.Raise("Click_d216cb91")))
        c("ComboBox6").Value = "WH01"
        c("NumericComboBox3").Value = 2
        ' This save stores WH01 with 2 and keeps the form open. Switching to WH02 with 7 then
        ' saves a second row.
        Host.Raise("Click_267aca41")
        c("ComboBox6").Value = "WH02"
        c("NumericComboBox3").Value = 7
        Assert.Empty(Messages(Sub() Host.Raise("Click_d216cb91")))
        ' Saving WH02 again is refused, because that warehouse already has the product.
        Assert.Equal({"此仓库已经有此种商品!"}, Messages(Sub() Host.Raise("Click_d216cb91")))
        OpenProject("管理员", folder)
        Assert.Equal({"WH01 P1 2 个", "WH02 P1 7 个"}, DataTables("商品资料").DataRows.Select(Function(r) r("仓库ID") & " " & r("商品编号") & " " & r("库存数量") & " " & r("单位")))
        Host.Raise("Click_993da67f")
        Host.Raise("Click_aa929170")
        ' The edit form shows the product's own warehouse and stock, so saving a rename leaves
        ' 库存数量 at 2.
        Assert.Equal({"WH01", "2"}, {Forms("修改商品").Controls("ComboBox6").Text, Forms("修改商品").Controls("NumericComboBox3").Text})
        Tables("商品资料").Current("商品名称") = "纯净水"
        Host.Raise("Click_250c0f86")
        OpenProject("管理员", folder)
        Assert.Equal("纯净水 2", DataTables("商品资料").DataRows.Select(Function(r) r("商品名称") & " " & r("库存数量")).First())
    End Sub

    <Fact>
    Public Sub FollowUpWindowShowsCurrentCustomersRecords()
        OpenProject()
        ' Two customers, each with one follow-up, one contact and one outbound order. The window
        ' must show only the current customer's records.
        For id = 1 To 2
            AddRow("客户基本资料", "客户名称", "C" & id)
            AddRow("跟单记录", "客户ID", id, "跟单结果", "R" & id)
            AddRow("相关联系人", "客户ID", id, "联系人", "L" & id)
            AddRow("出库单信息", "客户ID", id)
        Next
        Host.Raise("Click_91ce2f78")
        Assert.Equal({"R1"}, Tables("跟单记录").Rows.Select(Function(r) CStr(r("跟单结果"))))
        Assert.Equal({"L1"}, Tables("相关联系人").Rows.Select(Function(r) CStr(r("联系人"))))
        Assert.Equal({1}, Tables("客户跟进_Table4").Rows.Select(Function(r) CInt(r("客户ID"))))
        ' Another customer picked in the window's grid (part 026) shows its records; its contact,
        ' edited, keeps its customer, and a contact added there gets that customer's ID.
        Tables("客户跟进_Table1").Position = 1
        Assert.Equal("C2", Forms("客户跟进").Controls("TextBox1").Value)
        Assert.Equal({"R2"}, Tables("跟单记录").Rows.Select(Function(r) CStr(r("跟单结果"))))
        Assert.Equal({"L2"}, Tables("相关联系人").Rows.Select(Function(r) CStr(r("联系人"))))
        Assert.Equal({2}, Tables("客户跟进_Table4").Rows.Select(Function(r) CInt(r("客户ID"))))
        ' Editing customer 2's contact and saving must keep 客户ID 2 while the name changes to L9.
        ' Sorting by 客户ID puts customer 1's untouched L1 first.
        Host.Raise("Click_7c5625c2")
        Tables("相关联系人").Current("联系人") = "L9"
        Host.Raise("Click_57645e37")
        Assert.Equal({"1:L1", "2:L9"}, DataTables("相关联系人").Select("", "客户ID").Select(Function(r) r("客户ID") & ":" & r("联系人")))
        Host.Raise("Click_a3afd1dd")
        Tables("相关联系人").Current("联系人") = "L3"
        Host.Raise("Click_57645e37")
        ' A contact added while customer 2 is current gets 客户ID 2.
        Assert.Equal(2, DataTables("相关联系人").Find("联系人 = 'L3'")("客户ID"))
    End Sub

    <Fact>
    Public Sub SupplierPickerFillsTheReceipt()
        OpenProject()
        AddRow("供应商信息", "供应商ID", 3, "供应商名称", "S3")
        ' The picker writes into the current receipt, so a new 入库单信息 row must exist before it
        ' opens.
        Tables("入库单信息").AddNew()
        Host.Raise("Click_830d00df")
        Tables("供应商选择_Table1").Position = 0
        ' Double-clicking the chosen supplier row copies its name and ID into the receipt and
        ' closes the picker.
        Host.DoubleClick("供应商选择_Table1")
        Assert.Equal("S3", Tables("入库单信息").Current("供应商"))
        Assert.Equal(3, Tables("入库单信息").Current("供应商ID"))
        Assert.False(Forms("供应商选择").Opened)
    End Sub

End Class
