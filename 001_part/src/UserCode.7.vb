' Event handlers for several forms that look up controls on e.Form by name and then rebuild a grid
' schema, fill it from DataTables, change the layout, or hand work to shared routines through
' Functions.Execute (Config, DrowTable, BuildTree, PrintTable). Grid setup follows the same order
' each time: define the columns with a DataTableBuilder, bind it as DataSource, set the visible
' widths, then apply merge and alignment settings. Handlers pass values to each other only through
' Vars and the Config store, or by clicking another control's button with PerformClick. Option
' Compare Text makes every string "=" test here, such as the period names and "收费",
' case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.WinForm
Partial Module UserCode

    ''' <summary>
    ''' An empty quick-date combo marks the first run. Only then is the contract grid schema built,
    ''' the 90-day range set and the query button clicked. Later calls skip straight to the
    ''' topic-bar step.
    ''' </summary>
    Public Sub A1bqSgBudW1hgLAAw(ByVal e As ControlEventArgs)
        If e.Form.Controls("ht_Com_日期快选").Value = "" Then
            Dim gt As New DataTableBuilder("gt")
            With gt
                .AddDef("RentID", GetType(String))
                .AddDef("RoomID", GetType(String))
                .AddDef("CustID", GetType(String))
                .AddDef("GroupName", GetType(String), "", "区域-楼宇")
                .AddDef("RoomName", GetType(String), "", "楼层-房屋")
                .AddDef("RoomArea", GetType(String), "", "租赁面积")
                .AddDef("CustName", GetType(String), "", "客户")
                .AddDef("RentType", GetType(String), "", "签约对象")
                .AddDef("StartDate", GetType(Date), "", "合同开始日期")
                .AddDef("EndDate", GetType(Date), "", "合同结束日期")
                .AddDef("YafuType", GetType(String), "", "押付方式")
                .AddDef("yajin", GetType(Double), "", "押金")
                .AddDef("zujin", GetType(Double), "", "租金")
                .AddDef("RentStatus", GetType(String), "", "合同状态")
                .AddDef("caozuoXQ", GetType(String), "", "管理_详情")
                .AddDef("caozuoDY", GetType(String), "", "管理_打印")
            End With

            ' The grid is found by the form name plus "_ht_Table2", so the handler works on any
            ' form whose table follows that naming.
            Dim grd As Table = Tables(e.Form.Name & "_ht_Table2")
            With grd
                .DataSource = gt.BuildDataSource
                ' The pairs are column name then width. RentID, RoomID and CustID are left out of
                ' the list, so only the descriptive columns get a width here.
                .SetColVisibleWidth("RentStatus|75|GroupName|120|RoomName|120|RoomArea|90|CustName|110|RentType|90|YafuType|80|yajin|90|zujin|90|StartDate|110|EndDate|110|caozuoXQ|70|caozuoDY|70")
                Functions.Execute("DrowTable", grd.Name)
                ' ExtendLastCol is set after the shared DrowTable call, so this value stands even
                ' if that routine also sets it.
                .ExtendLastCol = False
                .Sort = "RentStatus DESC"
                .AllowClickSort = True
            End With

            Dim dtp_begin As DateTimePicker = e.Form.Controls("ht_Date_开始")
            dtp_begin.Value = Date.Today.AddDays(-90)
            Dim dtp_end As DateTimePicker = e.Form.Controls("ht_Date_结束")
            dtp_end.Value = Date.Today
            ' The combo is filled before the click, so the next run skips the setup block. Its
            ' text matches the -90 day span set just above.
            e.Form.Controls("ht_Com_日期快选").Value = "3个月内"
            Dim btn_CX As Button = e.Form.Controls("ht_btn_查询")
            ' The click runs the query handler with the date range already in place.
            btn_CX.PerformClick()
        End If

        Dim topbar As TopicBar = e.Form.Controls("ht_TopicBar3")
        ' Config is read with key, default False and mode 2. The Boolean result decides whether
        ' the owner-contract and summary pages show.
        Dim landlordMode As Boolean = Functions.Execute("Config", "开启二房东管理模式", False, 2)
        ' The pages follow the flag on every call, not only on the first run.
        If landlordMode = True Then
            topbar.Pages("业主合同").Visible = True
            topbar.Pages("汇总").Visible = True
        Else
            topbar.Pages("业主合同").Visible = False
            topbar.Pages("汇总").Visible = False
        End If
    End Sub

    '界面载入窗体.加载程序
    Public Sub Al5CDTFgVQGWvm81O(ByVal e As FormEventArgs)

        Dim wb As WebBrowser = e.Form.Controls("WebBrowser1")
        ' BaseControl exposes the underlying WinForms WebBrowser, whose properties the wrapper
        ' does not offer.
        Dim baseWebb As System.Windows.Forms.WebBrowser = wb.BaseControl
        baseWebb.ScriptErrorsSuppressed = True                          ' 禁止显示脚本错误信息。
        baseWebb.ScrollBarsEnabled = False                              ' 不显示滚动条。
        baseWebb.IsWebBrowserContextMenuEnabled = False                ' 不显示右键菜单。
        wb.Address = "http://i.tianqi.com/index.php?c=code&id= 57&py=zhongshan"
        ' 0.95 leaves the form 5% transparent.
        e.Form.BaseForm.Opacity = 0.95          '窗体透明度

    End Sub

    '界面离开窗体.刷新
    Public Sub ARxSiEBqMMcbm9RwE(ByVal e As ControlEventArgs)
        Dim bt As Button = e.Form.Controls("刷新")
        ' The refresh button runs first, then the tab control returns to its first page.
        bt.PerformClick()

        Dim cls As TabControl = e.Form.Controls("TabControl1")
        cls.SelectedIndex = 0
    End Sub

    '界面离开窗体.加载程序
    Public Sub AlcxfYqUiXHyPTVv4(ByVal e As FormEventArgs)
        e.Form.BaseForm.WindowState = FormWindowState.Maximized        '设置窗体最大化

        Dim tb_Bill As DataTable = DataTables("tb_Bill")
        Dim lis As New List(Of String())
        Dim cmbFast_Com_栋号 As ComboBox = e.Form.Controls("Comb_sdlf")
        ' The selected combo item is used as a DataRow; its ID picks the building whose bill items
        ' become columns.
        Dim dro As DataRow = cmbFast_Com_栋号.SelectedItem
        ' One column is added per BookType/CostName pair of the building chosen in Comb_sdlf. The
        ' ID is compared as text.
        lis = tb_Bill.GetValues("BookType|CostName", "louID = '" & dro.Item("ID") & "'")
        Dim dtb As New DataTableBuilder("统计")
        ' Holds "|name|88" pairs. It starts as Nothing, which VB concatenates as "", so each pair
        ' adds a leading "|". For income 水费 and expense 维修 it becomes "|水费|88|维修.|88".
        Dim AddCol_zhichu As String '给支出类排序
        With dtb
            .AddDef("楼房名称", GetType(String))
            .AddDef("所在楼层", GetType(String))
            .AddDef("房间名称", GetType(String))
            For Each cost As String() In lis
                If cost(0) = "收费" Then
                    .AddDef(cost(1), GetType(Double), "", "收入_" & cost(1))
                    AddCol_zhichu = AddCol_zhichu & "|" & cost(1) & "|88"
                Else
                    ' Expense columns get a trailing "." so an expense and an income with the same
                    ' CostName do not clash as column names. The caption prefix tells them apart
                    ' on screen.
                    .AddDef(cost(1) & ".", GetType(Double), "", "支出_" & cost(1))
                    AddCol_zhichu = AddCol_zhichu & "|" & cost(1) & ".|88"
                End If
            Next
            .AddDef("合计", GetType(Double))
        End With

        Dim tb_show As Table = Tables("财务中心_Table_时段")
        With tb_show
            .DataSource = dtb.BuildDataSource
            ' The accumulated pairs sit between the room column and 合计. 楼房名称 is not in the list
            ' and gets no width here.
            .SetColVisibleWidth("所在楼层|120|房间名称|120" & AddCol_zhichu & "|合计|150")
            '居中所有的列对齐方式
            For Each vcol As Col In .Cols
                vcol.TextAlign = TextAlignEnum.CenterCenter
            Next
            '设置合并单元格
            .MergeMode = MergeModeEnum.SingleGroupMerge

            ' Building and floor cells merge. MergeSort orders the rows so equal values are
            ' adjacent and can merge.
            .MergeCols.Clear()
            .MergeCols.Add("楼房名称")
            .MergeCols.Add("所在楼层")
            .MergeSort = "楼房名称,所在楼层"

            .AllowMerge = True
            .ListMode = True

            Functions.Execute("DrowTable", .Name)
            .ExtendLastCol = False
        End With

    End Sub

    ' 出租管理"时段统计"标签双击事件
    Public Sub A8IZo6SKqVHfzihte(ByVal e As ControlEventArgs)
        ' The clicked label's text is kept in Vars("lx") for other handlers.
        Vars("lx") = e.Sender.Text
        Dim tab As TabControl = e.Form.Controls("TabControl1")
        tab.SelectedIndex = 0

        Dim tjdate As String
        Dim tbStat As Table = Tables(e.Form.Name & "_Tab_收支统计")       '时段统计.表格控件

        Dim dtb As New DataTableBuilder("租赁")
        With dtb
            .AddDef("类型", GetType(String), "", "类型")
            .AddDef("房屋名称", GetType(String), "", "房屋名称")
            .AddDef("租户名称", GetType(String), "", "租户名称")
            .AddDef("入住日期", GetType(DateTime), "", "入住日期")
            .AddDef("退房日期", GetType(DateTime), "", "退房日期")
        End With

        With tbStat
            ' Here DrowTable runs before the DataSource is assigned, unlike the other grids in
            ' this module.
            Functions.Execute("DrowTable", .Name)
            .DataSource = dtb.BuildDataSource()
            .SetColVisibleWidth("类型|200|房屋名称|200|租户名称|200|入住日期|200|退房日期|200")

            '设置表格自动合并模式
            .MergeMode = MergeModeEnum.SingleGroupMerge
            '设置要合并的列.
            .MergeCols.Clear()
            .MergeCols.Add("类型")
            .MergeSort = "类型"
            '显示自动合并效果
            .AllowMerge = True
            '居中所有的列对齐方式
            For Each vcol As Col In .Cols
                vcol.TextAlign = TextAlignEnum.CenterCenter
            Next
        End With

        ' A period not chosen yet is 本月, as on 首页.
        Dim chosenPeriod As Object = If(Vars("tjTime"), "本月")
        ' Each period becomes a filter with the placeholder "tj". For 近7天 it is "tj > = #" plus
        ' the date seven days ago. The two Selects below then swap in the real column name.
        If chosenPeriod = "本月" Then
            tjdate = "tj >= #" & Functions.Execute("_Dates", "本月头") & "# and tj <= #" & Functions.Execute("_Dates", "本月尾") & "#"
        ElseIf chosenPeriod = "今天" Then
            tjdate = "tj = #" & Date.Today & "# "
        ElseIf chosenPeriod = "昨天" Then
            tjdate = "tj = #" & Date.Today.AddDays(-1) & "# "
        ElseIf chosenPeriod = "近7天" Then
            tjdate = "tj > = #" & Date.Today.AddDays(-7) & "# "
        ElseIf chosenPeriod = "近30天" Then
            tjdate = "tj > = #" & Date.Today.AddDays(-30) & "# "
        End If

        Dim ru As New List(Of DataRow)
        Dim chu As New List(Of DataRow)
        ' Leases whose StartDate falls in the period become 出租 rows.
        ru = DataTables("tb_RentManage").Select(tjdate.Replace("tj", "StartDate"))
        ' The "> =" written with a space in the 7- and 30-day filters is what this Replace turns
        ' into an upper bound of today for the EndDate query, so it takes the leases that ended in
        ' those days. The month, today and yesterday filters contain no "> ", so both queries use
        ' the same comparison for them.
        chu = DataTables("tb_RentManage").Select(tjdate.Replace("tj", "EndDate").Replace("> = ", "<= #" & Date.Today & "# and EndDate >= "))

        ' Existing rows are cleared before refilling, so repeated clicks do not pile up rows.
        tbStat.DataTable.DataRows.Clear(True)
        Dim RowDef As Row
        ' Redraw is paused during the bulk AddNew calls and resumed after both loops.
        tbStat.StopRedraw()
        For Each row As DataRow In ru
            RowDef = tbStat.AddNew()
            RowDef.Item("类型") = "出租"
            ' Room and customer names are found by matching their ID as text in the lookup tables.
            RowDef.Item("房屋名称") = DataTables("tb_RoomInfo").Find("ID='" & row.Item("RoomID") & "'")("RoomName")
            RowDef.Item("租户名称") = DataTables("tb_CustInfo").Find("ID='" & row.Item("CustID") & "'")("CustName")
            RowDef.Item("入住日期") = row.Item("StartDate")
            RowDef.Item("退房日期") = row.Item("EndDate")

        Next

        ' Leases selected by EndDate become 退租 rows, with the same lookups as above.
        For Each rowc As DataRow In chu
            RowDef = tbStat.AddNew()
            RowDef.Item("类型") = "退租"
            RowDef.Item("房屋名称") = DataTables("tb_RoomInfo").Find("ID='" & rowc.Item("RoomID") & "'")("RoomName")
            RowDef.Item("租户名称") = DataTables("tb_CustInfo").Find("ID='" & rowc.Item("CustID") & "'")("CustName")
            RowDef.Item("入住日期") = rowc.Item("StartDate")
            RowDef.Item("退房日期") = rowc.Item("EndDate")
        Next
        tbStat.ResumeRedraw()
    End Sub

    Public Sub Aw960me1cfo1gKLeI(ByVal e As ControlEventArgs)
        Dim tab As TabControl = e.Form.Controls("TabControl")
        Dim btnAddOK As Button = e.Form.Controls("btnAdd")
        Dim btnReturn As Button = e.Form.Controls("btnReturn")
        Dim prog As ProgressBar = e.Form.Controls("ProgressBar1")
        Dim num As NumericComboBox = e.Form.Controls("Num_lcNum")
        ' The form, tab, progress bar and buttons move together: the second page makes the form
        ' 160 taller (336 to 496) and the tab 162 taller. Any other page text leaves the layout as
        ' it is.
        Select Case e.Sender.SelectedPage.Text
            Case "每层房间数相同"
                e.Form.BaseForm.Height = 336
                tab.Height = 138
                prog.Top = 243
                btnAddOK.Top = 270
                btnReturn.Top = 270
            Case "每层房间数不同"
                e.Form.BaseForm.Height = 496
                tab.Height = 300
                prog.Top = 405
                btnAddOK.Top = 430
                btnReturn.Top = 430
        End Select
    End Sub

    ' 财务中心 "所要统计年份" 创建菜单项 之 单击事件
    Public Sub AQHdSj53TAozrfKEC(ByVal e As ControlEventArgs)
        ' The menu item's checked state is saved under its own control name, with mode 0.
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
    End Sub

    ' 出租管理 "刷新关联树" 创建菜单项 之 单击事件
    Public Sub A4FMUoDwzGabAaInY(ByVal e As ControlEventArgs)
        ' The tree control is reached through the 出租管理 form rather than e.Form.
        Functions.Execute("BuildTree", Forms("出租管理").Controls("TreeView1"), True)
    End Sub

    '类型控件改变时触发的事件
    Public Sub Ajanulz1qEQjR4vLi(ByVal e As ControlEventArgs)
        ' The type is stored in Vars first, so the two buttons clicked next can read it. 空置管理 runs
        ' before the association refresh.
        Vars("custype") = e.Sender.Value
        e.Form.Controls("空置管理").PerformClick()
        e.Form.Controls("btn_关联刷新").PerformClick()

    End Sub

    ' 费用设置界面 收缩页面 之 单击事件
    Public Sub Ai0Fc0sjjCB47Ziug(ByVal e As ControlEventArgs)
        e.Form.Close()
    End Sub

    ' 合同管理"截止日期"选择时触发事件
    Public Sub Atq5BUHzbc0ZJKuMB(ByVal e As ControlEventArgs)
        Dim dattime1 As DateTimePicker = e.Form.Controls("inday")
        Dim dattime2 As DateTimePicker = e.Form.Controls("outDay")
        ' Both pickers must hold a date before they are compared.
        If dattime2.Value IsNot Nothing And dattime1.Value IsNot Nothing Then
            If dattime2.Value < dattime1.Value Then
                MessageBox.Show("合同截至日期不可以小于起始日期000!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The sender is reset to the start date. For start 2 and end 1 of a month, the end
                ' date becomes day 2.
                e.Sender.Value = dattime1.Value
            End If
        End If
    End Sub

    ' 二房东管理"入账保证金应收"创建菜单项 之 单击事件
    Public Sub AmzPwev0KS1NRlThw(ByVal e As ControlEventArgs)
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
    End Sub

    ' 费用设置界面 收缩页面 之 单击事件
    Public Sub AHy3bl40utPZCcJwI(ByVal e As ControlEventArgs)
        e.Form.Close()
    End Sub

    ' 基本设置 "保存" 创建菜单项 之 单击事件
    Public Sub AAB1sEVFSYXXeObJw(ByVal e As ControlEventArgs)
        ' The value is saved under the form's title text as its key.
        Functions.Execute("Config", e.Form.Text, e.Form.Controls("TextBox1").Value, 0)
        MessageBox.Show("保存成功!")
    End Sub

    '统计数据改变时触发事件
    Public Sub AvY8xt4kO4GelB25C(ByVal e As ControlEventArgs)
        Dim lv As ListView = e.Form.Controls("ListView1")
        Dim tb As DataTable
        With lv
            ' Groups, rows and images are all cleared, so each change rebuilds the list from
            ' sys_Report.
            .Groups.Clear()
            .Rows.Clear()
            .Images.Clear()
            .View = View.LargeIcon
            tb = DataTables("sys_Report")
        End With

        Dim value As String
        Dim lvgroup As ListViewGroup
        Dim lvri As ListViewRow
        Dim listgroup As New List(Of String)
        ' One group is created per distinct rptGroup value. Its Name is set so rows can join it by
        ' that value below.
        listgroup = tb.GetValues("rptGroup", "")
        For Each value In listgroup
            lvgroup = lv.Groups.Add()
            lvgroup.Name = value
            lvgroup.Text = value
        Next

        Dim row As DataRow
        Dim list As New List(Of DataRow)
        list = tb.Select("")
        For Each row In list
            ' rptIco is passed for every argument, so the image key equals the ImageKey given to
            ' the row.
            lv.Images.AddImage(row.Item("rptIco"), row.Item("rptIco"), row.Item("rptIco"))
            lvri = lv.Rows.Add()
            lvri.Text = row.Item("rptName")
            lvri.ImageKey = row.Item("rptIco")
            lvri.Group = row.Item("rptGroup")
        Next
    End Sub

    ' 年度统计表 "打印" 创建菜单项 之 单击事件
    Public Sub Aku6BmOEXwyep8zY4(ByVal e As ControlEventArgs)
        ' Prints the form's "_Table1" grid through the shared PrintTable routine, passing two
        ' empty strings.
        Functions.Execute("PrintTable", Tables(e.Form.Name & "_Table1"), "", "")
    End Sub

    ' 账单管理"车辆收费管理"创建菜单项 之 单击事件
    Public Sub Afks0118nTmmu5yj4(ByVal e As ControlEventArgs)
        Dim sp As SplitContainer = e.Form.Controls("SplitContainer1")
        ' Expanding Panel1 brings the left pane of the split container into view.
        sp.Panel1.Collapsed = False
    End Sub


End Module
