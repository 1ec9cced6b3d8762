' Foxtable form event handlers that share one module and talk to each other through form controls,
' the DataTables tb_Bill, tb_CostItem, tb_HousGroup and tb_RoomCost, and the global values
' Vars.Var("addDate"), Vars.Var("Fd") and Vars.Var("build"). The largest handler rebuilds three
' summary tables and their pie and bar charts from tb_Bill. The other handlers load forms, edit a
' group tree, save fee standards and toggle layout. Option Compare Text makes every string = in
' the module case-insensitive, including the slice checks against 租金 and 现金.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode


    ''' <summary>
    ''' Rebuilds the form's Table1, its totals labels and three charts in a fixed order, because
    ''' each chart reads rows that the table step just before it filled. Vars.Var("addDate") is
    ''' pasted into the tb_Bill filters as raw text, so it must be empty or start with " and ".
    ''' </summary>
    Public Sub AMOtG9qnH2gjuWWoH(ByVal e As Foxtable.ControlEventArgs)
        'desc=分析地图
        Dim dtTable As Foxtable.Table = Tables(e.Form.Name & "_Table1")
        Dim costNameList As List(Of String) = DataTables("tb_CostItem").GetValues("CostName", "", "")

        ' Old rows are cleared first, so repeated clicks don't stack duplicate cost rows.
        dtTable.DataTable.DataRows.Clear(True)

        For Each costName As String In costNameList
            Dim row1 = dtTable.AddNew
            row1("费用名称") = costName
            ' Doubling single quotes keeps a cost name such as O'Neil from ending the filter
            ' literal early.
            row1("收入合计") = DataTables("tb_Bill").Compute("sum(Subtotal)", "CostName='" & costName.Replace("'", "''") & "' and BookType='收'" & Vars.Var("addDate") & " and IsHouston = 1 and State = '正常'")
            row1("支出合计") = DataTables("tb_Bill").Compute("sum(Subtotal)", "CostName='" & costName.Replace("'", "''") & "' and BookType='付'" & Vars.Var("addDate") & " and IsHouston = 1 and State = '正常'")
            ' Profit is the sum of the two computed columns, not income minus expense.
            row1("利润合计") = row1("收入合计") + row1("支出合计")
        Next

        dtTable.GrandTotal = True

        ' IIf evaluates both arguments, so Compute runs twice. The label shows the total only when
        ' its absolute value is above zero, otherwise it shows 0.
        e.Form.Controls("Lab_收入合计").Text = "收入合计 : " & IIf(Math.Abs(dtTable.Compute("sum(收入合计)")) > 0, dtTable.Compute("sum(收入合计)"), 0)
        e.Form.Controls("Lab_支出合计").Text = "支出合计 : " & IIf(Math.Abs(dtTable.Compute("sum(支出合计)")) > 0, dtTable.Compute("sum(支出合计)"), 0)
        e.Form.Controls("Lab_实收合计").Text = "利润合计 : " & IIf(Math.Abs(dtTable.Compute("sum(利润合计)")) > 0, dtTable.Compute("sum(利润合计)"), 0)
        Dim table = dtTable


        Dim chart As Foxtable.WinForm.Chart
        chart = e.Form.Controls("fk0")
        chart.AxisX.ClearValueLabel()
        chart.AxisY.ClearValueLabel()
        chart.SeriesList.Clear()
        chart.VisualEffect = True
        chart.ChartType = Foxtable.ChartTypeEnum.Pie


        Dim s As Foxtable.WinForm.ChartSeries
        ' Each row becomes its own single-value pie series. The 租金 slice is offset by 20 so it
        ' stands out from the rest.
        For Each row As Foxtable.Row In table.Rows
            s = chart.SeriesList.Add
            s.Length = 1
            s.Text = row("费用名称") & "(" & row("利润合计") & ")"
            s.Y(0) = row("利润合计")
            If row("费用名称") = "租金" Then
                s.Offset = 20
            End If
            s.DataLabelText = row("费用名称") & ":" & row("利润合计")
        Next


        Dim table1 = Tables(e.Form.Name & "_Tab_lx")
        table1.DataTable.DataRows.Clear(True)
        ' The payment filter has no BookType condition, so income and expense rows under the same
        ' payment type are summed together.
        For Each payment As String In DataTables("tb_Bill").GetValues("Payment", "", "")
            Dim row1 = table1.AddNew
            row1("收费方式") = payment
            row1("金额汇总") = DataTables("tb_Bill").Compute("sum(Subtotal)", " payment = '" & payment & "' and  IsHouston = 1 and State = '正常' " & Vars.Var("addDate"))
        Next
        With table1
            ' Both the column-level and the table-level GrandTotal are set, so the 金额汇总 total row
            ' appears.
            .Cols("金额汇总").GrandTotal = True
            .GrandTotal = True
        End With


        Dim chart1 As Foxtable.WinForm.Chart
        chart1 = e.Form.Controls("fk1")
        chart1.AxisX.ClearValueLabel()
        chart1.AxisY.ClearValueLabel()
        chart1.SeriesList.Clear()
        chart1.VisualEffect = True
        chart1.ChartType = Foxtable.ChartTypeEnum.Pie
        For Each row As Foxtable.Row In table1.Rows
            Dim s1 As Foxtable.WinForm.ChartSeries
            s1 = chart1.SeriesList.Add
            s1.Length = 1
            s1.Text = row("收费方式") & "(" & row("金额汇总") & ")"
            s1.Y(0) = row("金额汇总")
            If row("收费方式") = "现金" Then
                s1.Offset = 20
            End If
            s1.DataLabelText = row("收费方式") & ":" & row("金额汇总")
        Next



        ' Table2 is used as a fixed two-row grid with one column per day. Row 0 holds the
        ' month-day label and row 1 holds that day's income, starting from Vars.Var("Fd"). The
        ' table must already have both rows.
        Dim table2 = Tables(e.Form.Name & "_Tab_按天统计")
        Dim day1 As DateTime = Vars.Var("Fd")
        For Each col As Foxtable.Col In table2.Cols
            Dim day As Integer = day1.Day
            Dim mouth As Integer = day1.Month
            Dim year2 As Integer = day1.Year
            ' The label drops the year. Day 30 of month 3 gives 3-30, and the next columns give
            ' 3-31, then 4-1, because AddDays rolls into the next month.
            table2.Rows(0).item(col.Name) = mouth & "-" & day
            Dim vv As String = DataTables("tb_Bill").Compute("sum(Subtotal)", "AddDate=#" & year2 & "-" & mouth & "-" & day & "# and IsHouston=1 and BookType='收' and State='正常'")
            ' A day with no matching bills gives Nothing, and it is stored as 0 so the chart loop
            ' can convert it.
            table2.Rows(1).item(col.Name) = IIf(vv Is Nothing, 0, vv)
            day1 = day1.AddDays(1)
        Next

        Dim chart2 As Foxtable.WinForm.Chart
        chart2 = e.Form.Controls("Chart_按天")
        ' Visual effects are off while the series is rebuilt and are switched back on at the end.
        chart2.VisualEffect = False
        chart2.ChartType = Foxtable.ChartTypeEnum.Bar
        chart2.SeriesList.Clear()
        chart2.AxisX.ClearValueLabel()
        Dim s2 = chart2.SeriesList.Add
        ' The series is one longer than the column count. Slot 0 is left unused, so point i+1
        ' carries column i at X=i, matching the axis label set for i.
        s2.Length = table2.Cols.Count + 1
        For i As Integer = 0 To table2.Cols.Count - 1
            s2.X(i + 1) = i
            ' CInt rounds each day's total to a whole number before plotting.
            s2.Y(i + 1) = CInt(table2.Rows(1).item(i))
            chart2.AxisX.SetValueLabel(i, table2.Rows(0).item(i))
        Next
        s2.DataLabelText = "{#YVAL}"
        chart2.AxisX.AnnoWithLabels = True
        chart2.VisualEffect = True
    End Sub

    ''' <summary>
    ''' The two calendars default to a range from today to the same day next month.
    ''' </summary>
    Public Sub AKFP6tx53jjuYk4oj(ByVal e As Foxtable.FormEventArgs)
        'desc=窗体加载
        Dim cldr1 As Foxtable.WinForm.Calendar = e.Form.Controls("Calendar1")
        Dim cldr2 As Foxtable.WinForm.Calendar = e.Form.Controls("Calendar2")
        cldr1.Value = DateTime.Today
        cldr2.Value = DateTime.Today.AddMonths(1)
    End Sub

    ''' <summary>
    ''' The button's text is changed before the click, so its click handler sees 合同客户数据 when it
    ''' runs.
    ''' </summary>
    Public Sub AvGLuqsw8LGd8SJAi(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("执行").Text = "合同客户数据"
        e.Form.Controls("执行").PerformClick()
    End Sub

    Public Sub AI7kS3UDmG1zB2BtA(ByVal e As Foxtable.FormEventArgs)
        Dim btn1 As Foxtable.WinForm.Button
        btn1 = e.Form.Controls("生成表格")
        btn1.PerformClick()
    End Sub

    Public Sub Anx38Qq94sBrTrKrX(ByVal e As Foxtable.ControlEventArgs)
        e.Form.DropDownBox.CloseDropdown()
    End Sub

    ''' <summary>
    ''' Shows the right panel of the first splitter, hides the second splitter's right panel, and
    ''' recentres the form at width 888. On a 1920-pixel screen, Left becomes 516.
    ''' </summary>
    Public Sub ApmokhWKqaOTP2jr1(ByVal e As Foxtable.ControlEventArgs)
        Dim splitC As Foxtable.WinForm.SplitContainer
        splitC = e.Form.Controls("SplitContainer1")
        splitC.Panel2.Collapsed = False
        Dim splitC1 As Foxtable.WinForm.SplitContainer
        splitC1 = e.Form.Controls("SplitContainer2")
        splitC1.Panel2.Collapsed = True
        e.Form.BaseForm.Width = 888
        e.Form.BaseForm.Left = (Foxtable.SysInfo.ScreenWidth - 888) / 2
    End Sub

    Public Sub AtiOoWBMZzF11LIkP(ByVal e As Foxtable.ControlEventArgs)
        ' The remaining deposit is the required deposit minus the deposit already received. For
        ' example, 3000 − 1000 gives 2000.
        e.Form.Controls("需补押金").Value = e.Form.Controls("应收押金").Value - e.Form.Controls("已收定金").Value
    End Sub

    Public Sub ATze0v5ZycTXCVIhB(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("倍数_").Value = 100
    End Sub

    Public Sub AmhEtRbBfoRut5oDt(ByVal e As Foxtable.FormEventArgs)
        'desc=活字使用地楼房窗体加载
        Functions.Execute("BuildTree", e.Form.Controls("TreeView1"))
    End Sub

    ''' <summary>
    ''' Adds only the top-level groups (Level 区) to the tree. Each node's Name is the group ID,
    ''' which the rename and add-floor handlers later use to find the row.
    ''' </summary>
    Public Sub ASRlx1ZPihLenUY2l(ByVal e As Foxtable.FormEventArgs)
        'desc=活字使用地楼房
        Dim dt_group As Foxtable.DataTable = DataTables("tb_HousGroup")
        Dim dr_Group As New List(Of Foxtable.DataRow)
        dr_Group = dt_group.Select("Level='区'")
        Dim tre As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        For Each dr_Group1 As Foxtable.DataRow In dr_Group
            tre.Nodes.Add(dr_Group1("ID"), dr_Group1("GroupName"))
        Next
    End Sub

    Public Sub AHNxaCIeMxPKGIEor(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub ATNxJPUMw5kQ2h5vn(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("签字区面板").Visible = False
        e.Form.Controls("设置签字区").Checked = False
    End Sub

    Public Sub ADe7PWcQ55fgURnqZ(ByVal e As Foxtable.BeforeGetImageEventArgs)
    End Sub

    ''' <summary>
    ''' SelectedNode must not be Nothing. If the input dialog is cancelled, neither the node nor
    ''' tb_HousGroup changes.
    ''' </summary>
    Public Sub AfBu4WkwL4QmDdi0R(ByVal e As Foxtable.ControlEventArgs)
        '命名
        Dim node1 As Foxtable.WinForm.TreeNode
        Dim tv1 As Foxtable.WinForm.TreeView
        tv1 = e.Form.Controls("TreeView1")
        node1 = tv1.SelectedNode
        Dim name As String
        name = node1.Text
        If InputValue(name, "重命名", "请输入名称:") Then '如果输入了
            node1.Text = name  '更新节点的文本
            ' The new name is written to every tb_HousGroup row whose ID equals the node's Name.
            DataTables("tb_HousGroup").ReplaceFor("GroupName", name, "ID='" & node1.Name & "'")
        End If

    End Sub

    ''' <summary>
    ''' Adds a 层 row under the selected tree node. The node is added to the tree before the row is
    ''' saved.
    ''' </summary>
    Public Sub AURYG6ADskclCgBwy(ByVal e As Foxtable.ControlEventArgs)
        '楼层管理
        Dim groupname1 As String = ""
        Dim newRow As Foxtable.DataRow
        If InputValue(groupname1, "楼层管理", "请输入楼层名称:") Then
            Dim tv1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
            newRow = DataTables("tb_HousGroup").AddNew(1)
            newRow("ID") = Functions.Execute("GenerateID", "楼房ID")
            newRow("ParentID") = tv1.SelectedNode.Name
            newRow("GroupName") = groupname1
            ' The sort position follows the existing children, so a node with 3 floors gives the
            ' new one 4.
            newRow("GroupSort") = tv1.SelectedNode.Nodes.Count + 1
            newRow("IsUseing") = True
            newRow("Level") = "层"
            tv1.SelectedNode.Nodes.Add(newRow("ID"), newRow("GroupName"), "Column.ico")
            tv1.SelectedNode.ExpandAll()
            newRow.Save()
        End If
    End Sub

    ''' <summary>
    ''' Copies changed rows from the form's fee-standard table into tb_RoomCost. Rows are matched on
    ''' ItemID plus RoomID, and all edits are saved in one call at the end.
    ''' </summary>
    Public Sub AZKkIkMf6O8LnK1Kx(ByVal e As Foxtable.ControlEventArgs)
        '保存
        Dim dtf As Foxtable.DataTable = DataTables("tb_RoomCost")
        Dim dt As Foxtable.DataTable = DataTables(e.Form.Name & "_Table_收费标准")
        Dim newRow As Foxtable.DataRow
        Dim dr As New List(Of Foxtable.DataRow)
        dr = dt.Select("")
        For Each item As Foxtable.DataRow In dr
            ' Rows whose isChange flag is False are skipped entirely.
            If item("isChange") = False Then
                Continue For
            End If

            newRow = dtf.Find("ItemID='" & item("ItemID") & "' and RoomID='" & item("RoomID") & "'", "", 0)
            If newRow Is Nothing Then '如果没找到
                ' A missing record is created only when CostSelect is ticked. An existing record
                ' is still updated when the box is unticked, so it stays with CostSelect False
                ' instead of being deleted.
                If item("CostSelect") = True Then
                    newRow = dtf.AddNew(1)
                    newRow("ID") = item("ID")
                    newRow("roomID") = item("RoomID")
                    newRow("ItemID") = item("ItemID")
                Else
                    Continue For
                End If
            End If

            newRow("CostSelect") = item("CostSelect")
            newRow("CostName") = item("CostName")
            newRow("CostPrice") = item("CostPrice")
            newRow("CostType") = item("CostType")
            newRow("CostUnit") = item("CostUnit")
            newRow("CostCycle") = item("CostCycle")
            newRow("Precision") = item("Precision")
            newRow("FeeAging") = item("FeeAging")
            newRow("CalCost") = item("CalCost")
            newRow("Multiple") = item("Multiple")
            newRow("CostSort") = item("CostSort")
        Next
        dtf.Save()
        dtf.ResumeRedraw()
        MessageBox.Show("保存成功!")
    End Sub

    Public Sub Aj8yQ40nyr8Bh8BfN(ByVal e As Foxtable.ControlEventArgs)
        'desc=收费标准配置
        Functions.Execute("Config", e.Sender.Name, e.Sender.Value, 0)
    End Sub

    ''' <summary>
    ''' The new row is added first, then the editing panel is expanded.
    ''' </summary>
    Public Sub A2xMG8NRxcRH5VJSH(ByVal e As Foxtable.ControlEventArgs)
        'desc=添加
        Tables(e.Form.Name & "_Table1").AddNew()

        Dim splitC As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        splitC.Panel1.Collapsed = False
    End Sub


    ''' <summary>
    ''' Only second-level nodes are accepted. The box shows "parent - child", and the node Name is
    ''' kept in Vars.Var("build") for other handlers to read.
    ''' </summary>
    Public Sub A6UkMLkllWyCLPN0v(ByVal e As Foxtable.ControlEventArgs)
        'desc=组件
        If e.Sender.SelectedNode.Level = 1 Then
            e.Form.DropDownBox.Value = e.Sender.SelectedNode.ParentNode.Text & " - " & e.Sender.SelectedNode.Text
            Vars.Var("build") = e.Sender.SelectedNode.Name
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub


    Public Sub AFlivhGHM2HqVd7nQ(ByVal e As Foxtable.ControlEventArgs)
        Dim tnodeA As Foxtable.WinForm.TreeNode '定义节点
        Dim TreeView1 As Foxtable.WinForm.TreeView
        TreeView1 = e.Form.Controls("TreeView1")
        tnodeA = TreeView1.SelectedNode
        tnodeA.MoveLeft()
    End Sub

End Module
