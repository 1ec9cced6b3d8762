' Event handlers for a Foxtable rental-management application. Some copy fee items from a form
' grid into tb_CostItem or into the 记账管理_ChTable billing grid. One settles bills, one creates a
' region/building/floor/room hierarchy, and one sets a grand-total row on the received-bills grid;
' the rest close forms or persist settings. Many handlers reuse a form's "刷新" button through
' PerformClick, and several call shared functions: "BuildTree" to redraw tree views, "Config" to
' store settings and "GenerateID" for new keys. Option Compare Text makes every string comparison
' here case-insensitive.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub AQbB7GwcNm6GR8L0P(ByVal e As Foxtable.ControlEventArgs)

        Dim objFormParent As WinForm.SplitContainer = e.Form.Controls.Item("SplitContainer1")  'splitcontainer中的容器
        ' Clearing Collapsed makes Panel1 of SplitContainer1 visible again.
        objFormParent.Panel1.Collapsed = False
    End Sub

    Public Sub AXjjLDJ7Ye6QGmGS6(ByVal e As Foxtable.ControlEventArgs)
        ' Rebuilds TreeView1 on 出租管理, then clicks btn_生成图标 so that button's own handler runs
        ' against the fresh tree.
        Functions.Execute("BuildTree", Forms("出租管理").Controls("TreeView1"), True)
        Dim btn As WinForm.Button = Forms("出租管理").Controls("btn_生成图标")
        btn.PerformClick()

    End Sub

    Public Sub Aw9W5gjNLe58ISbmc(ByVal e As Foxtable.ControlEventArgs)
        Dim newrow As Foxtable.DataRow

        ' The grid is found by form name plus a fixed suffix, so this handler only works on forms
        ' that own a "_Table_收费项目" table.
        Dim table As Table = Tables(e.Form.Name + "_Table_收费项目")
        Dim Table_CostItem As Foxtable.DataTable = DataTables("tb_CostItem")

        For Each row As Row In table.Rows

            ' The first row with an empty CostName ends the whole handler, so Save and the message
            ' are skipped and earlier rows changed in memory stay unsaved.
            If row("CostName") = "" Then
                Exit Sub
            End If
            ' Upsert keyed on ID: an existing tb_CostItem row is overwritten, otherwise a new one
            ' is added with the grid row's ID.
            newrow = Table_CostItem.Find("ID='" & row("ID") & "'")
            If newrow Is Nothing Then
                newrow = Table_CostItem.AddNew(1)
                newrow("ID") = row("ID")
            End If

            '其他字段
            newrow("CostName") = row("CostName")

            newrow("CostPrice") = row("CostPrice")               '费用单价
            newrow("CostType") = row("CostType")                 '费用类型  
            newrow("CostUnit") = row("CostUnit")                 '费用单位 
            ' Cycle, aging, multiple and sort get fixed values, and BookType "临时" marks these rows
            ' apart from the "常规" rows saved by ANQiylEuAWozaHbfg.
            newrow("CostCycle") = 1                                          '计费周期 
            newrow("Precision") = row("Precision")                       '精度 
            newrow("FeeAging") = "先收费"                           '费用时效
            newrow("Multiple") = 1                                           '用量系数 
            newrow("CostSort") = 1                                           '排序               
            newrow("BookType") = "临时"


        Next

        Table_CostItem.Save()

        MessageBox.Show("保存成功!")

    End Sub

    Public Sub ALN9b8GNusBaEyDkO(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As WinForm.Button = e.Form.Controls("刷新")
        btn.PerformClick()
    End Sub

    Public Sub AAmwN9gK5lTqGH6pr(ByVal e As Foxtable.ControlEventArgs)
        ' Persists the control's name and value through Config, and also caches the value in
        ' Vars("合同逾期") for other code in the session.
        Functions.Execute("Config", e.Sender.Name, e.Sender.Value, 0)


        Vars("合同逾期") = e.Sender.Value
    End Sub

    Public Sub AleVNtbPWOyZEFK8S(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("倍数_").Value = 1000
    End Sub

    Public Sub AWvbrA3srfMkUAQkK(ByVal e As Foxtable.ControlEventArgs)
        ' Same persistence as the value handler above, but stores the checkbox's Checked state.
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
    End Sub

    Public Sub AuoG9Dn0Ae4LYXeJ9(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub


    Public Sub ARRJoKYOFZY8srXaq(ByVal e As Foxtable.ControlEventArgs)
        Dim Rows As List(Of Foxtable.DataRow)
        Dim newrow As Foxtable.Row

        Dim chTable As Table = Tables("记账管理_ChTable")

        Dim itemGrid As Table = Tables(e.Form.Name + "_Table_收费项目")
        ' Select("") returns every row of the underlying DataTable, including rows the grid view
        ' may be filtering out.
        Rows = itemGrid.DataTable.Select("")

        For Each row As Foxtable.DataRow In Rows

            ' Any existing billing row for the item is removed first, whatever its selection.
            ' Unticking an item drops it, and re-ticking recreates it with defaults, discarding
            ' earlier edits.
            Dim rowIndex As Integer = chTable.FindRow("ItemID='" & row("ID") & "'")
            If rowIndex >= 0 Then
                chTable.Rows(rowIndex).Remove()
            End If

            If row("select") Then
                newrow = chTable.AddNew()

                newrow("ItemID") = row("ID")
                newrow("CostName") = row("CostName")
                newrow("Price") = row("CostPrice")
                newrow("CostType") = row("CostType")
                newrow("CostUnit") = row("CostUnit")
                ' The subtotal starts equal to the unit price because the quantity is set to 1.
                newrow("xiaoji") = row("CostPrice")
                newrow("shuliang") = 1

                ' Start and end dates both default to today.
                newrow("StartDate") = Date.Today
                newrow("EndDate") = Date.Today
                newrow("costID") = row("ID")
            End If


        Next

        e.Form.Close()

    End Sub

    Public Sub AzgIEnY2TchZk9qpP(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub AIXVSiGJ8BG7Ls1uG(ByVal e As Foxtable.ControlEventArgs)
        Dim isjiezhang As System.Windows.Forms.DialogResult
        Dim btn As WinForm.Button

        ' Settlement requires 入账 to be ticked first; otherwise the sender's check state is flipped
        ' back and the handler stops.
        If e.Form.Controls("入账").Checked = False Then

            e.Sender.Checked = Not e.Sender.Checked
            MessageBox.Show("请先入账,再结账")
            Exit Sub
        End If

        isjiezhang = MessageBox.Show("您确认该收费结账吗?" & vbCrLf & "确认结账后,该费用将不可修改!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If isjiezhang = DialogResult.Yes Then
            '更新数据库表
            e.Form.Controls("入账").Checked = True
            ' Marks every tb_Bill row whose Serial equals Vars("Serial") as settled, then saves.
            ' The refresh click reloads the form.
            DataTables("tb_Bill").ReplaceFor("IsOK", True, "Serial='" & Vars("Serial") & "'")
            DataTables("tb_Bill").Save()

            btn = e.Form.Controls("刷新")
            btn.PerformClick()

        Else
            ' Answering No leaves the bill unsettled and clears the box.
            e.Sender.Checked = False
        End If

    End Sub

    Public Sub A6F5OLeXPfh1b2KWn(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row

        Dim roomRow As Row
        Dim sbQu As WinForm.ComboBox = e.Form.Controls("Com_quyu")
        Dim txtLouName As WinForm.TextBox = e.Form.Controls("Txt_lfName")
        Dim sbFloor As WinForm.NumericComboBox = e.Form.Controls("Num_lcNum")
        Dim sbRoom As WinForm.NumericComboBox = e.Form.Controls("Num_fjNum")
        Dim tabCtrl As WinForm.TabControl = e.Form.Controls("TabControl")
        Dim table As Table = Tables("tb_HousGroup")
        Dim table1 As Table = Tables("tb_RoomInfo")


        If sbQu.Value Is Nothing Then
            MessageBox.Show("区域名称不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf txtLouName.Value Is Nothing Then
            MessageBox.Show("楼房名称不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf table.DataTable.Find("[GroupName] = '" & txtLouName.Value & " ' and IsUseing = 1", "", 0) IsNot Nothing Then
            MessageBox.Show("已经存在相同名称的楼房,请使用其它名称!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf sbFloor.Value Is Nothing Then
            MessageBox.Show("楼层数量不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf sbFloor.Value > 30 OrElse sbFloor.Value < 1 OrElse sbFloor.Value <> Int(sbFloor.Value) Then
            MessageBox.Show("楼层数量须为1~30的整数!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        ElseIf tabCtrl.SelectedIndex = 1 Then
            If sbRoom.Value Is Nothing Then
                MessageBox.Show("房间数量不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            ElseIf sbRoom.Value > 30 OrElse sbRoom.Value < 1 OrElse sbRoom.Value <> Int(sbRoom.Value) Then
                MessageBox.Show("房间数量须为1~30的整数!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        Dim table_temp As Table = Tables(e.Form.Name & "_Table1")

        Dim Rowncount As New List(Of Integer)

        If tabCtrl.SelectedIndex = 1 Then

            ' Example: 3 floors with 5 rooms gives Rowncount {5, 5, 5}.
            For a As Integer = 1 To sbFloor.Value
                Rowncount.Add(sbRoom.Value)
            Next
        ElseIf tabCtrl.SelectedIndex = 0 Then
            For l As Integer = 0 To sbFloor.Value - 1
                ' Tab 0 reads 房间数量 from the first sbFloor rows of the form's _Table1, which
                ' therefore needs at least that many rows.
                Rowncount.Add(table_temp.Rows(l)("房间数量"))
            Next


        End If

        Dim totalRoom As Integer

        Dim arr2 As New List(Of Foxtable.DataRow)
        arr2 = table1.DataTable.Select("IsUseing = 1")

        For Each kk In Rowncount
            totalRoom = totalRoom + kk
        Next
        totalRoom = totalRoom + arr2.Count

        Dim qurow As Foxtable.DataRow
        ' A region with the same name at level 区 is reused; otherwise one is created as a root
        ' (ParentID 0) and sorted after the existing 区/默 rows.
        qurow = table.DataTable.Find("GroupName='" & sbQu.Value & "'" & " and Level='区'", "", 0)
        If qurow Is Nothing Then
            qurow = table.DataTable.AddNew(1)
            qurow("ParentID") = 0
            qurow("ID") = Functions.Execute("GenerateID", "楼房ID")
            qurow("GroupName") = sbQu.Value
            qurow("Level") = "区"
            qurow("GroupSort") = table.Compute("count(ID)", "Level='区' or Level='默'")
        End If


        ' The building row is a child of the region and sorted by the current count of 楼 rows.
        Dim louRow As Row = table.AddNew()
        louRow("ParentID") = qurow("ID")
        louRow("ID") = Functions.Execute("GenerateID", "楼房ID")
        louRow("GroupName") = txtLouName.Value
        louRow("Level") = "楼"
        louRow("GroupSort") = table.Compute("count(ID)", "Level='楼'")

        Dim pro As WinForm.ProgressBar = e.Form.Controls("ProgressBar1")

        pro.Minimum = 0
        ' Each floor adds 10, so the bar reaches Maximum exactly when the last floor is created.
        pro.Maximum = Rowncount.Count * 10
        Dim arr As New List(Of Foxtable.Row)
        ' Floor sort numbers start at the count of rows already under the new building and
        ' increase by one per floor.
        Dim floorSort As Integer = table.Compute("count(ID)", "ParentID='" & louRow("ID") & "'")
        ' Painting of both grids is suspended during the bulk inserts and resumed before saving.
        table.StopRedraw()
        table1.StopRedraw()
        For i = 0 To Rowncount.Count - 1

            row = table.AddNew
            row("ID") = Functions.Execute("GenerateID", "楼房ID")
            row("GroupSort") = floorSort
            floorSort = floorSort + 1
            row("ParentID") = louRow("ID")
            row("GroupName") = "第" & i + 1 & "层"
            row("Level") = "层"

            pro.Value = pro.Value + 10
            For k = 1 To Rowncount(i)

                roomRow = table1.AddNew
                arr.Add(roomRow)

                roomRow("ID") = Functions.Execute("GenerateID", "房间ID")
                roomRow("GroupID") = row("ID")

                ' Room numbers are the floor number followed by a two-digit room index. For
                ' example, floor 3 room 7 gives "307", floor 3 room 12 gives "312", and floor 12
                ' room 5 gives "1205".
                If k < 10 Then
                    roomRow("RoomName") = i + 1 & "0" & k
                Else
                    roomRow("RoomName") = i + 1 & k
                End If

            Next
        Next

        table.ResumeRedraw()
        table1.ResumeRedraw()

        ' Both tables are saved only after the whole hierarchy is built, so a validation exit
        ' above leaves nothing saved.
        table.DataTable.Save()
        table1.DataTable.Save()

        ' Trees are rebuilt only on forms that are currently open.
        If Forms("房屋设置").Opened Then
            Functions.Execute("BuildTree", Forms("房屋设置").Controls("TreeView2"))
        End If
        If Forms("出租管理").Opened Then
            Functions.Execute("BuildTree", Forms("出租管理").Controls("TreeView1"))
        End If

        MessageBox.Show("添加楼房成功!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Close()
    End Sub


    Public Sub Aep3CZEgWigUGuWUN(ByVal e As Foxtable.FormEventArgs)
        Dim btn As WinForm.Button = e.Form.Controls("刷新")
        btn.PerformClick()
    End Sub


    Public Sub AoO4L0tFvLOCyeJPm(ByVal e As Foxtable.ControlEventArgs)
        ' Runs only when Vars("stol") is non-empty; that value names the columns to sum.
        If Vars("stol") > "" Then
            Dim table As Table = Tables("账单管理_Table_已收账单")
            table.SubtotalGroups.Clear()
            table.GroupAboveData = False
            table.TreeVisible = False
            table.SpillNode = True
            Dim group As New SubtotalGroup()
            group.Aggregate = AggregateEnum.Sum
            ' GroupOn "*" produces a single grand-total row captioned 总计 instead of per-group
            ' subtotals.
            group.GroupOn = "*"
            group.TotalOn = Vars("stol")
            group.Caption = "总计"
            table.SubtotalGroups.Add(group)
            table.Subtotal(False)
        End If
    End Sub

    Public Sub ANQiylEuAWozaHbfg(ByVal e As Foxtable.ControlEventArgs)
        Dim newrow As Foxtable.DataRow

        Dim table As Table = Tables(e.Form.Name + "_Table_收费项目")
        Dim Table_CostItem As Foxtable.DataTable = DataTables("tb_CostItem")

        For Each row As Row In table.Rows

            ' The placeholder text "请选择或输入" counts as unset. As in the temporary-item save, the
            ' handler exits before saving any row.
            If row("CostName") = "" Or row("CostName") = "请选择或输入" Then
                MessageBox.Show("未设置费用名称的费用将不会保持!")
                Exit Sub
            End If
            newrow = Table_CostItem.Find("ID='" & row("ID") & "'")
            If newrow Is Nothing Then
                newrow = Table_CostItem.AddNew(1)
                newrow("ID") = row("ID")
            End If

            '其他字段
            newrow("CostName") = row("CostName")      '费用名称

            newrow("CostPrice") = row("CostPrice")       '费用单价
            newrow("CostType") = row("CostType")         '费用类型   
            newrow("CostUnit") = row("CostUnit")            '费用单位
            newrow("CostCycle") = row("CostCycle")          '计费周期
            newrow("Precision") = row("Precision")            '精度
            newrow("FeeAging") = row("FeeAging")           '费用时效
            newrow("Multiple") = row("Multiple")              '用量系数 
            newrow("CostSort") = row("CostSort")             '排序 
            ' Unlike the temporary-item save, every field is copied from the grid, and BookType is
            ' "常规".
            newrow("BookType") = "常规"

        Next

        Table_CostItem.Save()

        ' Clicks 初始化 on 基础设置 after saving so that form reloads the catalogue.
        Dim btn As WinForm.Button = Forms("基础设置").Controls("初始化")
        btn.PerformClick()

        MessageBox.Show("保存成功!")

    End Sub

End Module
