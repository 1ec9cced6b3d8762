' Event handlers for a Foxtable rental and billing project. They respond to form loads and control
' events by syncing control state, opening or closing forms, saving tables and building in-memory
' grids. Many handlers act on other forms by calling PerformClick on their buttons, so the real
' work runs in those buttons' own handlers. State passes between handlers through Vars (OldValue,
' zdName, addDate, Fd, guanbi) and through Functions.Execute("Config", ...). Option Compare Text
' makes the string tests in Select Case and "=" case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode



    '-----------月账单
    Public Sub A3oifBMSUwT5gMsPC(ByVal e As Foxtable.FormEventArgs)
        ' Only acts when 账单管理 is already open. It clicks the management-mode button before 空置管理,
        ' so the vacancy view is applied within that mode.
        If Forms("账单管理").Opened Then
            Forms("账单管理").Controls("btn_管理账单模式").PerformClick()
            Forms("账单管理").Controls("空置管理").PerformClick()
        End If
        Dim tab As Foxtable.WinForm.TabControl = Forms("出租管理").Controls("TabControl1")
        ' The selected page's Name picks which refresh button to click. Any other page name does
        ' nothing.
        Select Case tab.SelectedPage.Name
            Case "综合管理"
                Forms("出租管理").Controls("btn_生成表格").PerformClick()
            Case "账单管理"
                Forms("出租管理").Controls("zd_btn_查询").PerformClick()
        End Select


    End Sub

    '-----------成员分组管理 ListView1  checkbox
    Public Sub A1tNwNWBKTLFFBpyv(ByVal e As Foxtable.ControlEventArgs)
        ' Only senders whose name contains "-" get the image swap. Checked shows 打钩20.png and
        ' unchecked shows 打钩20-.png.
        If e.Sender.name.contains("-") Then
            If e.Sender.Checked Then
                e.Sender.ImageFile = "打钩20.png"
            Else
                e.Sender.ImageFile = "打钩20-.png"
            End If
        End If
    End Sub


    '-----------实景案例内的单击事件

    Public Sub A6mzvhSyhJGtKkn9E(ByVal e As Foxtable.ControlEventArgs)
        Dim lv As Foxtable.WinForm.ListView = e.Form.Controls("ListView1")
        If lv.Current IsNot Nothing Then  '当前项
            ' The list item's Tag holds the DataRow. Its Links value is handed to the Tosite
            ' function.
            Dim dr As Foxtable.DataRow = lv.Current.Tag
            Functions.Execute("Tosite", dr("Links"))
        Else
            MessageBox.Show("请选择要查看的案例")
        End If
    End Sub



    '---------------质检单日历范围选择

    Public Sub A3hN6sSThogUuW3Yd(ByVal e As Foxtable.ControlEventArgs)
        Dim d1, d2 As Foxtable.WinForm.DateTimePicker
        d1 = e.Form.Controls("ht_Date_开始")
        d2 = e.Form.Controls("ht_Date_结束")
        ' The end date is always reset to today, and the start date moves back a fixed number of
        ' days. Months and years are counted as days, so "2个月内" is 60 days and "1 年内" is 365. The
        ' text must match exactly, including the space in "1 年内". An unmatched value leaves the
        ' start date as it was.
        d2.Value = Date.Today

        Select Case e.Sender.Value
            Case "3天内"
                d1.Value = Date.Today.AddDays(-3)
            Case "7天内"
                d1.Value = Date.Today.AddDays(-7)
            Case "15天内"
                d1.Value = Date.Today.AddDays(-15)
            Case "30天内"
                d1.Value = Date.Today.AddDays(-30)
            Case "2个月内"
                d1.Value = Date.Today.AddDays(-60)
            Case "3个月内"
                d1.Value = Date.Today.AddDays(-90)
            Case "6个月内"
                d1.Value = Date.Today.AddDays(-180)
            Case "1 年内"
                d1.Value = Date.Today.AddDays(-365)
        End Select
    End Sub

    '合同到期汇总表单启动时
    Public Sub AUXTj7ADhmT9kNBbY(ByVal e As Foxtable.FormEventArgs)
        ' The 30-day range and the tree are set up before clicking 制表, so the first table it
        ' builds uses those dates.
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
        e.Form.Controls("开始日期").Value = Date.Today.AddDays(-30)
        e.Form.Controls("结束日期").Value = Date.Today
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Functions.Execute("BuildTree", tv, True)
        e.Form.Controls("制表").PerformClick()

    End Sub

    Public Sub ANFHQHPBrwip9CUDi(ByVal e As Foxtable.ControlEventArgs)
        ' The signature panel's visibility follows the checkbox directly.
        e.Form.Controls("签字区面板").Visible = e.Sender.Checked
    End Sub

    '-----------实景报告菜单按钮，隐藏第2标签页（已关联轮播图表）
    Public Sub ATfLDCxsYq44oxOOx(ByVal e As Foxtable.ControlEventArgs)
        Dim tab As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        ' Each click flips Page2 between shown and hidden.
        tab.TabPages("Page2").Visible = Not tab.TabPages("Page2").Visible
    End Sub

    '出租管理-综合管理-隐藏管理标签页
    Public Sub AnYIglenxaseAv3e9(ByVal e As Foxtable.ControlEventArgs)
        ' The checkbox state is stored through Config (mode 0) before the UI changes. The first
        ' page is selected before ShowTabs changes, so hiding the tabs leaves page 0 on screen.
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
        Dim Tab As Foxtable.WinForm.TabControl = Forms("出租管理").Controls("TabControl1")
        tab.SelectedIndex = 0
        tab.ShowTabs = e.Sender.Checked
    End Sub

    '账单管理-
    Public Sub AxDCMKG6wpbqFou5F(ByVal e As Foxtable.ControlEventArgs)
        ' Only stores the checkbox state through Config in mode 0. Nothing on screen changes here.
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)

    End Sub
    Public Sub AozsnSmnCO5Yap8eK(ByVal e As Foxtable.ControlEventArgs)
        ' Forwards the event to btn_生成图标 on 出租管理.
        Dim bt As Foxtable.WinForm.Button = Forms("出租管理").Controls("btn_生成图标")
        bt.PerformClick()
    End Sub

    '房间出租-租客信息表单内的，入住和离店时间控制
    Public Sub AH31zenJ8epoZKoLn(ByVal e As Foxtable.ControlEventArgs)
        Dim d1, d2 As Foxtable.WinForm.DateTimePicker
        d1 = e.Form.Controls("inday")
        d2 = e.Form.Controls("outDay")
        ' When the end date is earlier than the start date, it warns and sets the changed picker
        ' to the start date.
        If d2.Value < d1.Value Then
            Messagebox.show("合同截至日期不可以小于起始日期!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Sender.Value = d1.Value
        End If
    End Sub
    '记账管理-设置费用项-保存数据
    Public Sub AjiezmOGmkcGMt6YE(ByVal e As Foxtable.FormEventArgs)
        ' Cost items are saved first, then 记账管理 is refreshed so it shows the saved items.
        DataTables("tb_CostItem").Save()
        Forms("记账管理").Controls("刷新").PerformClick()
    End Sub

    '注册关闭
    Public Sub ATm8p1Wv18wdJ2i52(ByVal e As Foxtable.ControlEventArgs)
        ' The guanbi flag records in Vars that the form was closed through this button.
        Vars.Var("guanbi") = True
        e.Form.Close()
    End Sub

    '注册服务
    Public Sub ARcJxmQAHXOZMi1vC(ByVal e As Foxtable.ControlEventArgs)
        ' Picking "管理..." puts the previous text back from Vars("OldValue"). It stores this
        ' combo's name in zdName and then opens the dictionary form.
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars.Var("OldValue")
            Vars.Var("zdName") = e.Sender.Name
            Forms("字典管理").Open()
        End If
    End Sub

    Public Sub ARqSPGbUSg3T39Qk3(ByVal e As Foxtable.ControlEventArgs)
        ' The list comes from Config in mode 2, with "管理..." appended as the last item. The
        ' handler above watches for that item.
        e.Sender.ComboList = Functions.Execute("Config", e.Sender.Name, "", 2) & "|管理..."
    End Sub

    '单据管理
    '-----------单据管理-保存按钮
    Public Sub A4gQWMkRlbmG0wYzI(ByVal e As Foxtable.ControlEventArgs)
        ' Save runs before the message and the close, so the form only closes after the save call
        ' returns.
        DataTables("tb_Bill").Save()
        MessageBox.Show("保存成功!")
        e.Form.Close()
    End Sub

    Public Sub As9dU3cQbeUVqC0aV(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    '旧版租客信息修改 默认隐藏右侧信息
    Public Sub AMrkY5DQHxjkZnXMM(ByVal e As Foxtable.ControlEventArgs)
        Dim sp1 As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        Dim sp2 As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer2")
        ' Collapses the right panel and narrows the form to 488. It then centers the form
        ' horizontally, so on a 1920-wide screen Left = (1920 - 488) / 2 = 716.
        sp1.Panel2.Collapsed = True
        sp2.Panel2.Collapsed = False
        e.Form.BaseForm.Width = 488
        e.Form.BaseForm.Left = (SysInfo.ScreenWidth - 488) / 2

    End Sub

    Public Sub AwJ5KdN8EwiBotLH4(ByVal e As Foxtable.ControlEventArgs)
        Dim d1, d2 As Foxtable.WinForm.DateTimePicker
        d1 = e.Form.Controls("inday")
        d2 = e.Form.Controls("outDay")
        ' Both values are checked before comparing. Because And is not short-circuit, both IsNot
        ' tests are evaluated either way. On a bad range the sender takes the end date's value.
        If d2.Value IsNot Nothing And d1.Value IsNot Nothing Then
            If d2.Value < d1.Value Then
                Messagebox.show("合同截至日期不可以小于起始日期000!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Sender.Value = d2.Value
            End If
        End If

    End Sub


    '-----------收入统计明细表单装载值制作数据源并设置表格列
    Public Sub AXGRZ3H8PDp5fecEz(ByVal e As Foxtable.FormEventArgs)

        '创建动态数据表gt
        Dim dy As New Foxtable.DataTableBuilder("gt")
        '添加数据列
        With dy
            ' In-memory table gt has one text column and three totals columns, and it backs the
            ' form's _Table1 grid.
            .AddDef("费用名称", GetType(String))
            .AddDef("收入合计", GetType(Double))
            .AddDef("支出合计", GetType(Double))
            .AddDef("利润合计", GetType(Double))
        End With

        Dim tb As Foxtable.Table = Tables(e.Form.Name & "_Table1")
        With tb
            .DataSource = dy.BuildDataSource()


            .SetColVisibleWidth("费用名称|88|收入合计|88|支出合计|88|利润合计|88")

            .ExtendLastCol = True
            '1.设置表格内正常单元格
            .Grid.Styles("Normal").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            .Grid.Styles("Normal").ForeColor = Color.FromArgb(0, 0, 0) '设置字体为黑色
            '2.设置表格内空白位置
            .Grid.Styles("EmptyArea").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            '3.交替行颜色
            .Grid.Styles("Alternate").BackColor = Color.FromArgb(250, 250, 250)

            '4.标题行颜色
            .Grid.Styles("Fixed").BackColor = Color.FromArgb(70, 128, 216)
            '5.标题行字体
            .Grid.Styles("Fixed").ForeColor = Color.FromArgb(100, 100, 150)
            For Each c As Col In .Cols
                .SetHeaderCellBackColor(c.Name, Color.FromArgb(250, 250, 250), 0)  '设置标题项颜色
                ' A default of "0" makes new rows start at zero instead of being filled
                ' automatically.
                c.DataCol.DefaultValue = "0" '设置默认值避免新增行时自动赋值，劫持自动赋值
                c.TextAlign = TextAlignEnum.Center  '设置文本为居中


                ' Each column contributes to the grand-total row turned on below.
                c.GrandTotal = True  '设置统计行各列
            Next c
            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            .Grid.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
            .Grid.Styles.EmptyArea.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None '去掉空白区域边框
            .SetHeaderRowHeight(30) '设置标题行高度
            .ExtendLastCol = True  '最后一列自动适应宽度
            .Font = New System.Drawing.Font("微软雅黑", 10)  '设置表格字体
            .DefaultRowHeight = 38  '设置行默认高度
            .GrandTotal = True  '设置统计行
        End With

        ' Second in-memory table for the payment-method totals grid, styled the same way as the
        ' first.
        Dim dy1 As New Foxtable.DataTableBuilder("表格")
        '添加数据列
        With dy1
            .AddDef("收费方式", GetType(String))
            .AddDef("金额汇总", GetType(Double))
        End With

        Dim tb1 As Foxtable.Table = Tables(e.Form.Name & "_Tab_lx")
        With tb1
            .DataSource = dy1.BuildDataSource()

            .SetColVisibleWidth("收费方式|100|金额汇总|100")


            .ExtendLastCol = True
            '1.设置表格内正常单元格
            .Grid.Styles("Normal").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            .Grid.Styles("Normal").ForeColor = Color.FromArgb(0, 0, 0) '设置字体为黑色
            '2.设置表格内空白位置
            .Grid.Styles("EmptyArea").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            '3.交替行颜色
            .Grid.Styles("Alternate").BackColor = Color.FromArgb(250, 250, 250)

            '4.标题行颜色
            .Grid.Styles("Fixed").BackColor = Color.FromArgb(70, 128, 216)
            '5.标题行字体
            .Grid.Styles("Fixed").ForeColor = Color.FromArgb(100, 100, 150)
            For Each c As Col In .Cols
                .SetHeaderCellBackColor(c.Name, Color.FromArgb(250, 250, 250), 0)  '设置标题项颜色
                c.DataCol.DefaultValue = "0" '设置默认值避免新增行时自动赋值，劫持自动赋值
                c.TextAlign = TextAlignEnum.Center  '设置文本为居中


                c.GrandTotal = True  '设置统计行各列
            Next c
            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            .Grid.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
            .Grid.Styles.EmptyArea.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None '去掉空白区域边框
            .SetHeaderRowHeight(30) '设置标题行高度
            .ExtendLastCol = True  '最后一列自动适应宽度
            .Font = New System.Drawing.Font("微软雅黑", 10)  '设置表格字体
            .DefaultRowHeight = 38  '设置行默认高度
            .GrandTotal = True  '设置统计行
        End With

        '创建动态数据表
        Dim dy2 As New Foxtable.DataTableBuilder("表格")
        ' sd starts as Nothing, which VB concatenation treats as an empty string.
        Dim sd As String
        '添加数据列
        With dy2
            '按天统计
            For i As Integer = 1 To 30
                .AddDef(i, GetType(String))
                sd = sd & i & "|" & "43" & "|"
            Next
        End With
        ' Trims the trailing "|" so SetColVisibleWidth receives clean name|width pairs.
        sd = sd.Trim("|")

        Dim tb3 As Foxtable.Table = Tables(e.Form.Name & "_Tab_按天统计")

        With tb3
            .DataSource = dy2.BuildDataSource()
            .DataTable.SysStyles("Normal").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            .DataTable.SysStyles("Normal").ForeColor = Color.FromArgb(0, 0, 0) '设置字体为黑色
            .DataTable.SysStyles("EmptyArea").BackColor = Color.FromArgb(255, 255, 255) '设置背景为白色
            .DataTable.SysStyles("Alternate").BackColor = Color.FromArgb(252, 252, 252)

            .Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
            .Grid.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat
            .Grid.Styles.EmptyArea.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None '去掉空白区域边框
            ' Header height 0 hides the column names (1 to 30). The grid's own rows carry the
            ' labels instead.
            .SetHeaderRowHeight(0) '设置标题行高度
            .ExtendLastCol = True  '最后一列自动适应宽度
            .DefaultRowHeight = 22  '设置行默认高度
            .SetColVisibleWidth(sd)
            For Each c As Col In .Cols
                .SetHeaderCellBackColor(c.Name, Color.FromArgb(250, 250, 250), 0)  '设置标题项颜色
                c.DataCol.DefaultValue = "0" '设置默认值避免新增行时自动赋值，劫持自动赋值
                c.TextAlign = TextAlignEnum.Center  '设置文本为居中
            Next c
            ' Adds the two rows this daily grid displays (labels and amounts).
            .AddNew(2)
        End With


        'DropDownBox显示汇总期间
        Dim sdt As Foxtable.WinForm.DropDownBox = e.Form.Controls("DropBox1")
        ' AddDays(-29) through today is 30 days including today, which matches the "(30天内)" label.
        sdt.Value = "日期范围: " & Format(Date.Today.AddDays(-29), "yyyy 年 MM 月 dd 日") & " 至 " & Format(Date.Today, "yyyy 年 MM 月 dd 日") & " (30天内)"

        ' addDate holds a filter fragment that starts with " and ", so it can be appended to
        ' another condition. Fd holds the start date. 刷新 is clicked last so it runs after both are
        ' set.
        Vars.Var("addDate") = " and AddDate>=#" & Date.Today.AddDays(-29) & "# and AddDate<=#" & Date.Today & "#"
        Vars("Fd") = Date.Today.AddDays(-29)
        e.Form.Controls("刷新").PerformClick()
    End Sub
    '租客信息表单得方块不能高度自适应
    Public Sub AqkZ97ZwuLm4gx25G(ByVal e As FormEventArgs)
        Dim p As Foxtable.WinForm.Panel = e.Form.Controls("方块")
        Dim m, n As Double
        m = 0  '边距
        n = 6  '间距
        ' Splits the panel into two columns. With p.Width = 300, w = Ceiling(300 / 2) + 1 = 151,
        ' so fk0 gets Left 0 and fk1 gets Left 151, each Width 145. The gap n is taken out of each
        ' block's width.
        Dim w As Double = Math.Ceiling((p.Width - m * 2) / 2) + 1
        For i As Integer = 0 To 1
            e.Form.Controls("fk" & i).Width = w - n
            e.Form.Controls("fk" & i).Left = m + w * i
        Next i
    End Sub



    Public Sub A7uxoLeCRHogcw0vF(ByVal e As Foxtable.FormEventArgs)
        '先创建一个数据表建立器
        Dim Builder As New DataTableBuilder("设置楼层")
        ' 楼层名称 is limited to 8 characters and 单位 to 2.
        Builder.AddDef("楼层名称", GetType(String), 8)
        Builder.AddDef("房间数量", GetType(Integer))
        Builder.AddDef("单位", GetType(String), 2)
        Builder.Build(True)

        '获取表
        Dim t As Foxtable.Table = Tables(e.Form.Name & "_Table1")
        t.DataSource = Builder.BuildDataSource()  '设置表格数据源
        t.ExtendLastCol = True
        ' Enter and Tab both move the cursor down, which suits entering floors one after another.
        t.EnterKeyActionDown = True
        t.TabKeyActionDown = True
        t.AllowEdit = True
        t.SetColVisibleWidth("楼层名称|120|房间数量|80|单位|30")
        For Each c As Col In t.Cols
            c.TextAlign = TextAlignEnum.Center
            c.TextAlignFixed = TextAlignEnum.Center  '固定列标题对齐
        Next c

    End Sub

    '点击按钮时切换用户菜单为常规系统菜单
    Public Sub Atvwfqb8f2QXZT7ko(ByVal e As Foxtable.ControlEventArgs)
        ' When the system menu is showing, it switches to the user menu and hides table captions.
        ' Otherwise it opens the system menu and shows the captions.
        If SystemMenu Then
            TableCaptionVisible = False
            Syscmd.Project.OpenUserMenu()
        Else
            Syscmd.Project.OpenSystemMenu()  '打开系统菜单
            TableCaptionVisible = True

        End If
    End Sub


End Module
