' Event handlers for several Foxtable forms, sharing state only through the global Vars collection
' and form controls. Two statistics handlers rebuild an in-memory table from tb_Bill by summing
' Subtotal per cost name, split by the IsHouston flag and a date window, then add per-type and
' grand-total subtotal rows. The dictionary combo and the 字典管理 form hand off through
' Vars("OldValue") and Vars("zdName"), so DropDown must run before SelectedIndexChanged, and that
' must run before the form's Opened handler. Other handlers set default dates and trigger queries,
' write Config entries, or click buttons programmatically. Option Compare Text makes string
' comparisons here case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode
    '事件应用代码

#Region "待办提醒"

#Region "Tab_收支统计"

    ''' <summary>
    ''' Rebuilds the income grid from scratch each time it runs: a fresh six-column source replaces
    ''' whatever the table showed before.
    ''' </summary>
    Public Sub AwRTNOz04nfB71cmb(ByVal e As Foxtable.ControlEventArgs)
        Dim dtgd As Foxtable.DataTableBuilder = New Foxtable.DataTableBuilder("gt")
        With dtgd
            .AddDef("类型", GetType(String))
            .AddDef("费用名称", GetType(String))
            .AddDef("今天", GetType(Double))
            .AddDef("本月", GetType(Double))
            .AddDef("本季度", GetType(Double))
            .AddDef("本年", GetType(Double))
        End With
        Dim dt As Foxtable.Table = Tables(e.Form.Name + "_Table1")
        With dt
            .DataSource = dtgd.BuildDataSource()
            Functions.Execute("DrowTable", .Name)
            .ExtendLastCol = False
            .SetColVisibleWidth("类型|120|费用名称|200|今天|220|本月|220|本季度|220|本年|220")
            .Theme = "VS2013Green"
            .AllowClickSort = True
        End With

        ' The new list is only a placeholder, because Select replaces it; each cost item yields
        ' one output row per type, so N items give 2×N rows.
        Dim rows As List(Of Foxtable.DataRow) = New List(Of Foxtable.DataRow)
        rows = DataTables("tb_CostItem").Select("")
        Dim dblx As String() = {"实收", "应收"}
        Dim yy, jd, mth As Integer
        yy = Date.Today.Year
        mth = Date.Today.Month
        Dim db, dd As Date
        db = New Date(yy, mth, 1)
        dd = New Date(yy, mth, Date.DaysInMonth(yy, mth))
        Dim bym As String = "AddDate >= #" & db & "# And AddDate <= #" & dd & "#"
        yy = Date.Today.Year
        ' Quarter number from the month, e.g. month 8 gives (8-1)\3+1 = 3, so lines below span 1
        ' July to 30 September.
        jd = (Date.Today.Month - 1) \ 3 + 1
        db = New Date(yy, 3 * (jd - 1) + 1, 1)
        dd = New Date(yy, 3 * jd, Date.DaysInMonth(yy, 3 * jd))
        Dim bjd As String = "AddDate >= #" & db & "# And AddDate <= #" & dd & "#"
        yy = Date.Today.Year
        db = New Date(yy, 1, 1)
        dd = New Date(yy, 12, 31)
        Dim bn As String = "AddDate >= #" & db & "# And AddDate <= #" & dd & "#"
        ' Type is the outer loop, so all 实收 rows are added before any 应收 row; the merge on 类型 and
        ' the per-type subtotals rely on each type's rows being contiguous.
        For Each lx As String In dblx
            For Each ro As Foxtable.DataRow In rows
                Dim r As Foxtable.Row = dt.AddNew
                r("类型") = lx
                r("费用名称") = ro("CostName")
                Dim dtb As Foxtable.DataTable = DataTables("tb_Bill")
                ' Single quotes in the cost name are doubled so the filter literal stays intact,
                ' e.g. A'B becomes 'A''B'.
                Dim costFilter As String = " and CostName ='" & ro("CostName").Replace("'", "''") & "'"
                ' 实收 sums only bills with IsHouston = 1, the other type only IsHouston = 0; the
                ' four columns use the same cost filter over today, month, quarter and year.
                If lx = "实收" Then
                    r("今天") = dtb.Compute("sum(Subtotal)", "AddDate= #" & Date.Today & "#" & costFilter & " and IsHouston =1")
                    r("本月") = dtb.Compute("sum(Subtotal)", bym & costFilter & " and IsHouston =1")
                    r("本季度") = dtb.Compute("sum(Subtotal)", bjd & costFilter & " and IsHouston =1")
                    r("本年") = dtb.Compute("sum(Subtotal)", bn & costFilter & " and IsHouston =1")
                Else
                    r("今天") = dtb.Compute("sum(Subtotal)", "AddDate= #" & Date.Today & "#" & costFilter & " and IsHouston =0")
                    r("本月") = dtb.Compute("sum(Subtotal)", bym & costFilter & " and IsHouston =0")
                    r("本季度") = dtb.Compute("sum(Subtotal)", bjd & costFilter & " and IsHouston =0")
                    r("本年") = dtb.Compute("sum(Subtotal)", bn & costFilter & " and IsHouston =0")
                End If

            Next
        Next
        ' Adjacent equal 类型 cells are merged in the current sort order, which after the loop is
        ' insertion order.
        With dt
            .MergeMode = MergeModeEnum.CurrentSort
            .MergeCols.Add("类型")
            .AllowMerge = True
        End With

        With dt
            .SubtotalGroups.Clear()
            .GroupAboveData = False
            .TreeVisible = True
            .SpillNode = True

            Dim sg As SubtotalGroup
            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "类型"
            sg.TotalOn = "今天,本月,本季度,本年"
            ' {0} is filled with each group's 类型 value; the second group, on "*", adds one
            ' grand-total row over every row.
            sg.Caption = "{0} 小计"
            .SubtotalGroups.Add(sg)

            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "*"
            sg.TotalOn = "今天,本月,本季度,本年"
            sg.Caption = "总计"
            .SubtotalGroups.Add(sg)
            .Subtotal(False)
        End With
    End Sub
#End Region

#Region "最近入账记录"

    Public Sub AdrvK8svmC02O475p(ByVal e As Foxtable.ControlEventArgs)
        ' Acts only when checked; every tb_Bill row whose Serial equals Vars("Serial") gets State
        ' 正常, and Save writes the change back.
        If e.Sender.Checked = True Then
            With DataTables("tb_Bill")
                .ReplaceFor("State", "正常", "Serial='" & Vars("Serial") & "'")
                .Save()
            End With
        End If
    End Sub
#End Region

#Region "待办提醒工具栏：默认内容"

    '文本框_默认内容.GotFocus事件代码
    Public Sub AeKsr268YlHUGLQVG(ByVal e As Foxtable.ControlEventArgs)
        ' Records the caret position as text in the 光标位置 control each time the default-content box
        ' gains focus.
        e.Form.Controls("光标位置").Text = e.Sender.SelectionStart
    End Sub

    '文本框_默认内容.MouseUp事件代码
    Public Sub AjqtxpmBeUMMY6uUs(ByVal e As Foxtable.ControlMouseEventArgs)

    End Sub

    '按钮_默认.Click事件代码
    Public Sub A52AJgggZAJx5QP5j(ByVal e As Foxtable.ControlEventArgs)
        ' Empties the default-content box.
        e.Form.Controls("默认内容").Text = ""
    End Sub
#End Region

#End Region

#Region "常用设置"

    '复选框_锁屏.CheckedChanged事件代码
    Public Sub A253e7fT42ege1MSW(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            ' Only checking writes the config entry; unchecking does nothing here.
            Functions.Execute("Config", "锁屏方式", "手动锁屏", 0)

        End If
    End Sub

#End Region
#Region "收支统计"

    '组合_统计时间.SelectedIndexChanged事件代码
    Public Sub Ai6xA8lI3QNYcHkJU(ByVal e As Foxtable.ControlEventArgs)
        ' Stores the chosen text in Vars("lx"), while the period below is read from
        ' Vars("tjTime").
        Vars("lx") = e.Sender.Text()
        ' Same rebuild pattern as the other statistics grid: new source, merge on 项目, then two
        ' subtotal levels.
        Dim t1 As Foxtable.Table = Tables(e.Form.Name + "_Tab_收支统计")
        Dim dt As DataTableBuilder = New DataTableBuilder("收支")
        With dt
            .AddDef("类型", GetType(String), "", "类型")
            .AddDef("项目", GetType(String), "", "项目")
            .AddDef("操作", GetType(String), "", "操作")
            .AddDef("已进账金额", GetType(Double), "", "实收金额")
            .AddDef("待进账金额", GetType(Double), "", "应收金额")
            .AddDef("小计金额", GetType(Double), "", "小计金额")
        End With
        With t1
            Functions.Execute("DrowTable", .Name)
            .DataSource = dt.BuildDataSource
            .SetColVisibleWidth("项目|300|操作|200|已进账金额|200|待进账金额|200|小计金额|200")
            .MergeMode = 2
            .MergeCols.Clear()
            .MergeCols.Add("项目")
            .MergeSort = "项目"
            .AllowMerge = True
            For Each c As Col In .Cols
                c.TextAlign = 2
            Next
        End With

        Dim tb As Foxtable.DataTable = DataTables("tb_Bill")
        Dim dblxns As List(Of String()) = New List(Of String())
        Dim strFilt As String = Nothing
        ' A period not chosen yet is 本月, as on 首页.
        Select Case If(Vars("tjTime"), "本月")
            ' Each case yields a filter on addDate; a value matching no case leaves strFilt
            ' Nothing.
            Case "本月"
                strFilt = ("addDate >= #" & Functions.Execute("_Dates", "本月头") & "# and AddDate <= #" & (Functions.Execute("_Dates", "本月尾")) & "#")
            Case "今天"
                strFilt = "addDate = #" & Date.Today & "# "
            Case "昨天"
                strFilt = "addDate = #" & Date.Today.AddDays(-1) & "# "
            Case "近7天"
                ' 近7天 has no upper bound, so it covers the last seven days up to any later date.
                strFilt = "addDate >= #" & Date.Today.AddDays(-7) & "# "
            Case "近30天"
                strFilt = "addDate >= #" & Date.Today.AddDays(-30) & "# "
        End Select
        ' Old rows are removed before refilling; StopRedraw and ResumeRedraw bracket the row
        ' additions and must stay paired.
        t1.DataTable.DataRows.Clear(True)
        t1.StopRedraw()
        ' First pass covers only 押金 and 订金; each returned array holds CostName at index 0 and
        ' BookType at index 1, in the order of the field list.
        dblxns = tb.GetValues("CostName|BookType", strFilt & "and (CostName = '押金' or CostName = '订金')", "")
        For Each dblxn As String() In dblxns
            Dim r As Foxtable.Row = t1.AddNew
            r("类型") = "押金/订金费用"
            r("项目") = dblxn(0)
            r("操作") = dblxn(1)
            ' The pair filter escapes quotes as above and keeps only State 正常 rows, then each sum
            ' narrows it by IsHouston.
            Dim pairFilter As String = strFilt & " and CostName = '" & dblxn(0).Replace("'", "''") & "' and BookType= '" & dblxn(1).Replace("'", "''") & "' and State = '正常'"
            r("已进账金额") = tb.Compute("Sum(Subtotal)", pairFilter & " and IsHouston = 1")
            r("待进账金额") = tb.Compute("Sum(Subtotal)", pairFilter & " and IsHouston = 0")
            ' Adds the two amounts just read back from the row.
            r("小计金额") = r("已进账金额") + r("待进账金额")
        Next
        ' Second pass takes every other cost name, so the two passes split tb_Bill by cost name
        ' without overlap.
        dblxns = tb.GetValues("CostName|BookType", strFilt & " and (CostName<> '押金' and CostName<> '订金') and State ='正常'", "")
        For Each dblxn As String() In dblxns
            Dim r As Foxtable.Row = t1.AddNew
            r("类型") = "房屋租金等费用"
            r("项目") = dblxn(0)
            r("操作") = dblxn(1)
            Dim pairFilter As String = strFilt & " and CostName= '" & dblxn(0).Replace("'", "''") & "' and BookType= '" & dblxn(1).Replace("'", "''") & "' and State = '正常'"
            r("已进账金额") = tb.Compute("Sum(Subtotal)", pairFilter & " and IsHouston= 1")
            r("待进账金额") = tb.Compute("Sum(Subtotal)", pairFilter & " and IsHouston= 0")
            r("小计金额") = r("已进账金额") + r("待进账金额")
        Next
        t1.ResumeRedraw()

        ' Subtotals by 类型 first, then one grand total over all rows.
        With Tables("待办提醒_Tab_收支统计")
            .SubtotalGroups.Clear()
            .GroupAboveData = False
            .TreeVisible = True
            .SpillNode = False

            Dim sg As SubtotalGroup
            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "类型"
            sg.TotalOn = "已进账金额,待进账金额,小计金额"
            sg.Caption = "{0} 小计"
            .SubtotalGroups.Add(sg)

            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "*"
            sg.TotalOn = "已进账金额,待进账金额,小计金额"
            sg.Caption = "总计"
            .SubtotalGroups.Add(sg)
            .Subtotal(False)
        End With
        Dim tcon As WinForm.TabControl = e.Form.Controls("TabControl1")
        ' Selects the first tab of TabControl1 once the grid is filled.
        tcon.SelectedIndex = 0
    End Sub
#End Region
#Region "帮助"

    '按钮_帮助.Click事件代码
    Public Sub AdOwZvdmHkBoo90Cp(ByVal e As Foxtable.ControlEventArgs)
        Forms("在线帮助").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub
#End Region
#Region "字典"

    '组合_账单费用.SelectedIndexChanged事件代码
    Public Sub AboVEL5yby9ACQ6sp(ByVal e As Foxtable.ControlEventArgs)
        ' Choosing 管理... restores the text saved at DropDown, so the combo never keeps the manage
        ' entry as its value.
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars("OldValue")
            ' The combo's name tells the dictionary form which entry to edit; its Opened handler
            ' reads Vars("zdName").
            Vars("zdName") = e.Sender.Name
            Forms("字典管理").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

    '组合_账单费用.DropDown事件代码
    Public Sub AXeLrRJdNkpiC6UGA(ByVal e As Foxtable.ControlEventArgs)
        ' Saves the current value before the list is rebuilt, for the restore above.
        Vars("OldValue") = e.Sender.Value
        ' The list is the Config value read with mode 2 plus 管理... appended as the last item.
        e.Sender.ComboList = Functions.Execute("Config", e.Sender.Name, "", 2) & "|管理..."
    End Sub
#End Region
#Region "客户信息"

    ''' <summary>
    ''' Builds the customer grid with captions, then sets a one-year date range and runs the query.
    ''' </summary>
    Public Sub A4iIpXujYV5GOenoN(ByVal e As Foxtable.ControlEventArgs)
        Dim dtb As DataTableBuilder = New Foxtable.DataTableBuilder("gt")
        With dtb
            .AddDef("RentID", GetType(String))
            .AddDef("RoomID", GetType(String))
            .AddDef("CustID", GetType(String))
            .AddDef("GroupName", GetType(String), "", "区域-楼宇")
            .AddDef("RoomName", GetType(String), "", "楼层-房屋")
            .AddDef("CustNum", GetType(String), "", "客户人数")
            .AddDef("CustName", GetType(String), "", "客户名称")
            .AddDef("IDNumber", GetType(String), "", "身份证号码")
            .AddDef("IDAddress", GetType(String), "", "身份证地址")
            .AddDef("Sex", GetType(String), "", "性别")
            .AddDef("Age", GetType(String), "", "年龄")
            .AddDef("Tell", GetType(String), "", "联系电话")
            .AddDef("CustIdentity", GetType(String), "", "身份类型")
            .AddDef("CustRelation", GetType(String), "", "关系")
            .AddDef("CustType", GetType(String), "", "客户类型")
            .AddDef("CarNumber", GetType(String), "", "车牌号码")
            .AddDef("StartDate", GetType(Date), "", "入住日期")
            .AddDef("IsIn", GetType(String), "", "是否在租")
            .AddDef("zuqi", GetType(String), "", "实际租期")
            .AddDef("EndDate", GetType(Date), "", "退房日期")

        End With
        With Tables(e.Form.Name & "_kh_Table")
            .DataSource = dtb.BuildDataSource
            .SetColVisibleWidth("GroupName|120|RoomName|120|CustNum|80|CustName|100|IDNumber|150|IDAddress|150|Sex|40|Age|40|Tell|100|CustIdentity|80|CustRelation|80|CustType|80|CarNumber|100|StartDate|100|IsIn|70|zuqi|100|EndDate|100")
            Functions.Execute("DrowTable", .Name)
            .ExtendLastCol = 0
            .AllowClickSort = True
        End With
        Dim df, dt As WinForm.DateTimePicker
        df = e.Form.Controls("kh_Date_开始")
        ' Default range is the last 12 months through today, matching the 1年内 quick-select value
        ' set below.
        df.Value = Date.Today.AddMonths(-12)
        dt = e.Form.Controls("kh_Date_结束")
        dt.Value = Date.Today

        e.Form.Controls("kh_Com_日期快选").Value = "1年内"
        Dim b As WinForm.Button = e.Form.Controls("kh_btn_查询")
        ' PerformClick runs the query button's Click handler, so the grid fills without user
        ' action.
        b.PerformClick()
    End Sub
#End Region

#Region "右键设置"

    Public Sub A5HlF3b5N3PFh8rwp(ByVal e As Foxtable.ControlEventArgs)
        Dim con As WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        ' Expands the first panel of SplitContainer1.
        con.Panel1.Collapsed = False
    End Sub

    Public Sub AVPjKgp3u2iiDcNqH(ByVal e As Foxtable.ControlEventArgs)
        ' Both entries are written with an empty value and mode 0 before the success message
        ' appears.
        Functions.Execute("Config", "登录名单", "", 0)
        Functions.Execute("Config", "默认账号", "", 0)
        MessageBox.Show("清空成功!")

    End Sub
#End Region

    '按钮_打印.Click事件代码
    Public Sub AkbT7RSyU3fMiRctX(ByVal e As Foxtable.ControlEventArgs)
        ' Prints the same e.Form.Name + "_Table1" table that the first statistics handler fills.
        Functions.Execute("PrintTable", Tables(e.Form.Name + "_Table1"), "", "")
    End Sub

    '窗体.Opened事件代码
    Public Sub ApZKWVY3J7ubdeeNd(ByVal e As Foxtable.FormEventArgs)
        ' Title and content both come from the Config entry named by Vars("zdName"), set when
        ' 管理... was chosen; the mode-2 call's result fills TextBox1.
        e.Form.Text = Vars("zdName")
        e.Form.Controls("TextBox1").Value = Functions.Execute("Config", e.Form.Text, "", 2)
    End Sub

    '窗体.Opening事件代码
    Public Sub AyQCCnHPDHrOxfKww(ByVal e As Foxtable.FormEventArgs)
        ' Sets Vars("允许刷新") to False each time this form starts opening.
        Vars("允许刷新") = False
    End Sub


    '按钮_保存.Click事件代码
    Public Sub AZUNvva5E0vpSbFx6(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    '树视图_字典条目.NodeCheckChanged事件代码
    Public Sub A0sQ0f4EOmfNa1OQX(ByVal e As Foxtable.TreeViewEventArgs)
        ' Passes the changed node and the tree view to TreeCheckNode.
        Functions.Execute("TreeCheckNode", e.Node, e.Sender)
    End Sub

    '窗体.Opened事件代码
    Public Sub ArSyGRY3j87E9QTQN(ByVal e As Foxtable.FormEventArgs)
        ' Clicks 刷新 to load data on open, then maximizes the window.
        e.Form.Controls("刷新").PerformClick()
        e.Form.BaseForm.WindowState = System.Windows.Forms.FormWindowState.Maximized
    End Sub

End Module
