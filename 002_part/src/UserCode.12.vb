' Event handlers for a Foxtable application's forms. When the 基础数据 form loads, rows of the 授权
' table switch its controls on or off for the current user, and its counter controls show how many
' rows in each business table still lack a status flag. The other handlers add rows and filter
' detail tables, build subtotal groups, approve loss records and deduct their quantities from
' stock, and open or close helper forms. All of them reach shared data only through the global
' Tables, DataTables and Forms collections. Option Compare Text makes the user and group matching
' below case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode
    Sub AfterLoad_9ec48a42(ByVal e as Foxtable.FormEventArgs)

        ' Every control is first made visible and enabled, so the permission rules below always
        ' start from the same baseline on each load.
        For Each o As Foxtable.WinForm.Control In GlobalProperties.Forms("基础数据").Controls


            o.Visible = True
            o.Enabled = True

        Next

        Dim B As String()
        ' The 用户 column holds a comma-separated list of user names and group names. For example,
        ' "GroupA,UserB" matches a user in GroupA and also the user named UserB. Entries are not
        ' trimmed, so a space after a comma stays part of the name.
        For Each A As Foxtable.DataRow In GlobalProperties.DataTables("授权").DataRows
            If Not A.IsNull("用户") Then

                B = A("用户").Split(",")
                '遍历数组

                Dim str As String
                For Each str In B
                    If str = GlobalProperties.User.Group OrElse str = GlobalProperties.User.Name Then

                        ' When 子模块 is empty, the rule sets the Enabled state of the 模块 control.
                        ' Otherwise it sets the Visible state of the 子模块 control. Both are the
                        ' inverse of 可见, so a true 可见 disables or hides the control. If several
                        ' rows match the same control, the last one read decides.
                        If A.IsNull("子模块") Then

                            GlobalProperties.Forms("基础数据").Controls(A("模块")).Enabled = Not A("可见")
                        Else

                            GlobalProperties.Forms("基础数据").Controls(A("子模块")).Visible = Not A("可见")

                        End If


                    End If

                Next


            End If
        Next


        ' Each counter is first set to 0, then written with the running count of the matching rows.
        For Each n As String In {"订单未审核", "订单未结账", "订单未出库", "采购未审核", "采购未结账", "采购未入库", "报损未审核", "报溢未审核", "拆分未审核", "调拨未审核", "整合未审核", "未盘点", "未调库"}
            ' The loops below write a counter only inside their If blocks, so this reset is what
            ' makes a table with no matching rows show 0.
            GlobalProperties.Forms("基础数据").Controls(n).Value = 0
        Next
        Dim DingdanWeishenhe, DingdanWeijiezhang, DingdanWeichuku, CaigouWeishenhe, CaigouWeijiezhang, CaigouWeiruku, BaosunWeishenhe, BaoyiWeishenhe As Integer

        ' One pass over the outbound orders tests three independent flags, so one row can add to
        ' several counters. A row that is unaudited and not shipped but already settled adds 1 to
        ' 订单未审核 and 1 to 订单未出库.
        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("出库单信息").DataRows

            If c.Item("是否审核") = False Then
                DingdanWeishenhe += 1
                GlobalProperties.Forms("基础数据").Controls("订单未审核").Value = DingdanWeishenhe

            End If

            If c.Item("是否结账") = False Then
                DingdanWeijiezhang += 1
                GlobalProperties.Forms("基础数据").Controls("订单未结账").Value = DingdanWeijiezhang

            End If

            If c.Item("是否出库") = False Then
                DingdanWeichuku += 1
                GlobalProperties.Forms("基础数据").Controls("订单未出库").Value = DingdanWeichuku

            End If

        Next

        ' The inbound orders get the same three-flag count, with 是否入库 in place of 是否出库.
        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("入库单信息").DataRows

            If c.Item("是否审核") = False Then
                CaigouWeishenhe += 1
                GlobalProperties.Forms("基础数据").Controls("采购未审核").Value = CaigouWeishenhe

            End If

            If c.Item("是否结账") = False Then
                CaigouWeijiezhang += 1
                GlobalProperties.Forms("基础数据").Controls("采购未结账").Value = CaigouWeijiezhang

            End If

            If c.Item("是否入库") = False Then
                CaigouWeiruku += 1
                GlobalProperties.Forms("基础数据").Controls("采购未入库").Value = CaigouWeiruku

            End If

        Next

        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("商品报损").DataRows

            If c.Item("是否审核") = False Then


                BaosunWeishenhe += 1

                GlobalProperties.Forms("基础数据").Controls("报损未审核").Value = BaosunWeishenhe

            End If
           
        Next

        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("商品报溢").DataRows

            If c.Item("是否审核") = False Then


                BaoyiWeishenhe += 1

                GlobalProperties.Forms("基础数据").Controls("报溢未审核").Value = BaoyiWeishenhe

            End If
    
        Next

        ' Running count of unaudited rows in 商品拆分.
        Dim S As Integer


        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("商品拆分").DataRows

            If c.Item("是否审核") = False Then


                S += 1

                GlobalProperties.Forms("基础数据").Controls("拆分未审核").Value = S

            End If

        Next


        ' Running count of unaudited rows in 商品调拨.
        Dim D As Integer

        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("商品调拨").DataRows

            If c.Item("是否审核") = False Then


                D += 1

                GlobalProperties.Forms("基础数据").Controls("调拨未审核").Value = D

            End If

        Next

        ' Running count of unaudited rows in 商品整合.
        Dim I As Integer

        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("商品整合").DataRows

            If c.Item("是否审核") = False Then

                I += 1

                GlobalProperties.Forms("基础数据").Controls("整合未审核").Value = I

            End If

        Next


        Dim PandianWeipandian, TiaokuWeiTiaoku As Integer

        ' 库存盘点 is scanned twice, once for each of its two flags.
        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("库存盘点").DataRows

            If c.Item("是否盘点") = False Then

                PandianWeipandian += 1

                GlobalProperties.Forms("基础数据").Controls("未盘点").Value = PandianWeipandian

            End If

        Next

        For Each c As Foxtable.DataRow In GlobalProperties.DataTables("库存盘点").DataRows

            If c.Item("是否调库") = False Then

                TiaokuWeiTiaoku += 1

                GlobalProperties.Forms("基础数据").Controls("未调库").Value = TiaokuWeiTiaoku

            End If

        Next
      
    End Sub

    Sub Click_9f54e239(ByVal e as Foxtable.ControlEventArgs)


        ' The new row is stamped with the current time. The detail filter is then built from
        ' whichever row is current after the add.
        Dim Row As Foxtable.Row = GlobalProperties.Tables("商品整合").AddNew   '新增一行数据

        '给新行赋值


        Row("整合日期") = Now

        ' The filter concatenates 整合单号 without quotes, so it works as a numeric comparison. A
        ' current value of 12 gives "整合单号 = 12". The filter "False" shows no detail rows.
        Dim Mingxi As Foxtable.Table = GlobalProperties.Tables("整合明细")
        With GlobalProperties.Tables("商品整合")
            If .Current Is Nothing Then
                '如果当前行为Nothing，设置次表筛选为永久不成立
                Mingxi.Filter = "False"
            Else
                '否则，设置次表的筛选与当前行一致
                Mingxi.Filter = "整合单号 = " & .Current("整合单号")
            End If
        End With

        ' Buttons 4 and 5 are enabled and buttons 7 and 8 are disabled while the new record is
        ' being entered.
        e.Form.Controls("Button4").Enabled = True
        e.Form.Controls("Button5").Enabled = True
        e.Form.Controls("Button8").Enabled = False
        e.Form.Controls("Button7").Enabled = False


    End Sub

    Sub Click_a059e546(ByVal e as Foxtable.ControlEventArgs)


        ' Runs Foxtable's quick-merge command on the table that is currently active.
        Syscmd.Table.QuickMerge()


    End Sub

    Sub Click_a10a1e6c(ByVal e as Foxtable.ControlEventArgs)


        ' Clearing the groups first means that running this handler again rebuilds the subtotals
        ' instead of stacking a second set.
        With GlobalProperties.Tables("入库单信息")

            '重复执行脚本时，总是先清空原有的小计组
            .SubtotalGroups.Clear()
            '将小计行放在小计组上面
            .GroupAboveData = True
            '树型显示
            .TreeVisible = True
            '展开节点
            .SpillNode = True

            '按仓库分组后，每组小计求出指定列的合计
            Dim sg As New Foxtable.SubtotalGroup
            ' Sums both money columns within each 仓库ID group. {0} is replaced by the group value,
            ' so warehouse 3 gets the caption "3 小计".
            sg.Aggregate = Foxtable.AggregateEnum.Sum
            '指定分组列为仓库ID
            sg.GroupOn = "仓库ID"
            '指定需要小计的列
            sg.TotalOn = "实付总金额,欠款金额"
            sg.Caption = "{0} 小计"
            .SubtotalGroups.Add(sg)

            '对于总计同样也是求合计
            sg = New Foxtable.SubtotalGroup
            sg.Aggregate = Foxtable.AggregateEnum.Sum
            '指定分组列为通配符*，对总计的小计
            sg.GroupOn = "*"
            sg.TotalOn = "实付总金额,欠款金额"
            sg.Caption = "总计"
            .SubtotalGroups.Add(sg)

            '生成小计
            .Subtotal(False)
            ' Redraw is resumed, and the view then scrolls to the last row.
            .ResumeRedraw()
            .ShowCell(.Rows.Count - 1, 0)

        End With


    End Sub

    Sub Click_a2a376ed(ByVal e as Foxtable.ControlEventArgs)


        ' Discards the pending edits on the current deposit or withdrawal row before closing the
        ' entry form.
        GlobalProperties.Tables("存取款信息").Current.Reject()
        GlobalProperties.Forms("添加存取款").Close()


    End Sub

    Sub Click_a333a96a(ByVal e as Foxtable.ControlEventArgs)

        Dim Baosun As Foxtable.Row
        Dim BaosunNO As Integer

        ' Only users with the 审核 role may approve. Everyone else gets a message and nothing
        ' changes.
        If GlobalProperties.User.IsRole("审核") Then
            Baosun = GlobalProperties.Tables("商品报损").Current
            Baosun("是否审核") = True


            e.Form.Controls("Button7").Enabled = False
            ' TextBox1 is read as an integer, and the detail filter compares 报损单号 unquoted, as a
            ' number.
            BaosunNO = e.Form.Controls("TextBox1").value
            Dim Rowsa = GlobalProperties.DataTables("报损明细").Select("报损单号 =" & BaosunNO)
            Dim B As Foxtable.DataRow


            If Rowsa.Count > 0 Then

                For Each n As Foxtable.DataRow In Rowsa

                    ' The stock row is located by the loss record's warehouse and the detail's
                    ' goods code, both quoted as strings. Details with no matching stock row are
                    ' skipped.
                    B = GlobalProperties.DataTables("商品资料").Find("[仓库ID]  = '" & Baosun.Item("仓库ID") & "'And [商品编号] = '" & n.Item("货品编号") & "'")
                    If B Is Nothing = False Then

                        ' The lost quantity is deducted from stock. With 50 in stock and a detail
                        ' 数量 of 8, stock becomes 42.
                        B("库存数量") -= n.Item("数量")

                    End If

                Next

                ' The saves run only when at least one detail row matched the 报损单号. Stock is saved
                ' first, then the details, then the approved header row.
                GlobalProperties.DataTables("商品资料").Save()
                GlobalProperties.DataTables("报损明细").Save()
                GlobalProperties.Tables("商品报损").Current.Save()

            End If

        Else

            System.Windows.Forms.MessageBox.Show("你无审核权限!")

        End If

    End Sub

    Sub NodeMouseDoubleClick_a3463b5b(ByVal e as Foxtable.TreeViewEventArgs)


        Dim Row As Foxtable.Row = GlobalProperties.Tables("客户基本资料").Current

        Dim Name As String = e.Node.Text

        ' Both branches write the node's text, so a node at any level sets 客户分类 on the current
        ' customer.
        If e.Node.Level = 0 Then

            Row("客户分类") = Name

        Else
            Row("客户分类") = Name
        End If

        ' The dropdown closes once a category has been chosen.
        e.Form.DropDownBox.CloseDropdown()


    End Sub

    Sub Click_a35f94e8(ByVal e as Foxtable.ControlEventArgs)


        Dim Row As Foxtable.Row = GlobalProperties.Tables("商品整合").Current

        ' The editor opens only when the table has rows and the current row is unaudited. The row
        ' is unlocked first so it can be edited there.
        If GlobalProperties.Tables("商品整合").Rows.Count > 0 AndAlso Row.Item("是否审核") = False Then

            GlobalProperties.Tables("商品整合").Current.Locked = False
            GlobalProperties.Forms("整合管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If

    End Sub

    Sub Click_a3afd1dd(ByVal e as Foxtable.ControlEventArgs)

        ' A blank contact row is added before the form opens, so the form edits that new row.
        GlobalProperties.Tables("相关联系人").AddNew
        GlobalProperties.Forms("添加联系人").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub



End Module
