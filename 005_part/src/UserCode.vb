' Handles Foxtable project events: it supplies the connection string for one named outer data
' source, narrows the load query of several outer tables to the current user's rows unless the
' user is in the "总部" group, and sets the state of controls on the "基础数据" form from rows of the
' "授权" table. Option Compare Text makes every = string comparison below ignore case, including the
' group, user and data-source name checks.
Option Compare Text

Imports Foxtable

Public Module UserCode

	'说明：本模块提供对用户日常维护工作中所使用的自定义代码进行通用管理的框架
	'用户应在此编写遇到的特殊需求的处理代码
	'特别注意不要轻易改动模块和方法的名字

	'在连接一个外部数据源前触发
	Public Sub BeforeConnectOuterDataSource(ByVal e As Foxtable.BeforeConnectOuterDataSourceEventArgs)
		If e.Name = "进销存管理" Then
			' No separator is inserted, so the database file is looked for at exactly ProjectPath
			' followed by JXC.mdb.
			e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "JXC.mdb;Persist Security Info=False"
		End If
	End Sub

	'在装载内部表格前触发
	Public Sub BeforeLoadInnerTable(ByVal e As Foxtable.BeforeLoadInnerTableEventArgs)
	End Sub

	'在装载外部数据表前触发
	Public Sub BeforeLoadOuterTable(ByVal e As Foxtable.BeforeLoadOuterTableEventArgs)
		' Tables not named here keep their default SelectString; "总部" users load every row whose
		' _Identify is not null.
		Select Case e.DataTableName

			Case "客户基本资料"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {客户基本资料} Where [_Identify] Is Not Null"
				Else
					' Customers are filtered by user name rather than group; doubling quotes turns
					' a name like O'Neil into 'O''Neil' so it stays one SQL literal.
					e.SelectString = "Select * From {客户基本资料} Where [业务员] = '" & e.User.Name.Replace("'", "''") & "'"
				End If
			Case "员工信息"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {员工信息} Where [_Identify] Is Not Null"
				Else
					' Employees are matched on region, using the group name as the region value.
					e.SelectString = "Select * From {员工信息} Where [所属区域] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "商品资料"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {商品资料} Where [_Identify] Is Not Null"
				Else
					' The warehouse tables compare 仓库ID with the group name, so a non-HQ group
					' only sees rows whose ID text equals its name.
					e.SelectString = "Select * From {商品资料} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "入库单信息"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {入库单信息} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {入库单信息} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "出库单信息"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {出库单信息} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {出库单信息} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "商品拆分"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {商品拆分} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {商品拆分} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "商品整合"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {商品整合} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {商品整合} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "商品报损"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {商品报损} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {商品报损} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "商品报溢"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {商品报溢} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {商品报溢} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
			Case "库存盘点"
				If e.User.Group = "总部" Then
					e.SelectString = "Select * From {库存盘点} Where [_Identify] Is Not Null"
				Else
					e.SelectString = "Select * From {库存盘点} Where [仓库ID] = '" & e.User.Group.Replace("'", "''") & "'"
				End If
		End Select


	End Sub

	'在装载默认报表之后，具有显示所有用户设置之前触发
	Public Sub LoadUserSetting()
		If GlobalProperties.Forms("基础数据").Opened = True Then
			' Every control is first made visible and enabled, so settings from an earlier run do
			' not carry over.
			For Each ctl As WinForm.Control In GlobalProperties.Forms("基础数据").Controls
				ctl.Visible = True
				ctl.Enabled = True
			Next
			For Each dr As Foxtable.DataRow In GlobalProperties.DataTables("授权").DataRows
				If Not dr.IsNull("用户") Then
					' Entries are not trimmed, so "A, B" yields " B", which does not match B.
					For Each entry As String In dr("用户").Split(",")
						If entry = GlobalProperties.User.Group OrElse entry = GlobalProperties.User.Name Then
							' A true 可见 turns the control off: the module control is disabled, or
							' the named sub-module control is hidden; when several rows match the
							' same control, the last one read wins.
							If dr.IsNull("子模块") Then
								GlobalProperties.Forms("基础数据").Controls(dr("模块")).Enabled = Not dr("可见")
							Else
								GlobalProperties.Forms("基础数据").Controls(dr("子模块")).Visible = Not dr("可见")
							End If
						End If
					Next

				End If
			Next
		End If

	End Sub


End Module
