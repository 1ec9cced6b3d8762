' Event handlers for a rental-management application's forms: bills, rooms, leases, fee standards,
' contracts and report links. Each handler finds its controls by name and its tables as the form
' name plus a suffix, such as e.Form.Name & "_Table1". Shared work is passed to routines through
' Functions.Execute. State moves between handlers through Vars.Var keys: "Serial" names the open
' bill, while "JLCs" and "build" set the mode and record for a building form. A bill can only be
' deleted after the void handler has marked it, because deletion requires the "作废-" checkbox to be
' checked.
Option Compare Text
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable

Partial Module UserCode
    ''' <summary>
    ''' Only the 打印 item acts; it prints the form's Table1 through PrintTable with two empty extra
    ''' arguments, and the 刷新 and 查找 items do nothing.
    ''' </summary>
    Sub ARAuzBAJz4w1gJ8Le(ByVal e As Foxtable.StripItemEventArgs)
    Select Case e.StripItem.Name
        Case "刷新"
      
        Case "打印"
            Functions.Execute("PrintTable", Tables(e.Form.Name & "_Table1"), "", "")
        Case "查找"
          
    End Select
        
    End Sub

    Sub ANIRNgk7uW3WPei93(ByVal e As Foxtable.ControlEventArgs)
        Dim Pages As WinForm.TabControl = e.Form.Controls("TabControl1")
        Pages.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The void checkbox must be checked before deletion is allowed; the void itself is done by
    ''' Awzm6Aae18HkSbb9Q.
    ''' </summary>
    Sub AcDTgsBCmPm8RWXqy(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("作废-").Checked = False Then
            MessageBox.Show("只有作废的账单才可以删除,如要删除,请先作废账单!")
            Exit Sub
        End If

        Dim s As DialogResult = MessageBox.Show("您确认删除该账单吗?" & vbCrLf & "删除后该账单将无法恢复,请谨慎操作!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If s = DialogResult.No Then Exit Sub
        ' Deletes every tb_Bill row that shares the serial in Vars.Var("Serial"), so all lines of
        ' one bill are removed together.
        DataTables("tb_Bill").DeleteFor("Serial='" & Vars.Var("Serial") & "'")
    End Sub

    Sub AAmUjIqUJqllndzCq(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Sub AVJppvLPNxYQOn6Ll(ByVal e As Foxtable.ControlEventArgs)
        Dim tbFee As Table = Tables(e.Form.Name & "_Table_收费标准")
        ' Any value other than these three leaves the current filter unchanged.
        Select Case e.Sender.Value
            Case "全部房间"
                tbFee.Filter = ""
            Case "已设置的房间"
                tbFee.Filter = "CostSelect=1"
            Case "未设置的房间"
                tbFee.Filter = "CostSelect=0"
        End Select
    End Sub

    Sub ABmGmblguFlX47TOv(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked Then
            MessageBox.Show("批量操作的方法:" & vbCrLf & vbCrLf & "在左边表格 , 第一行输入值,下面所有的数据行同步修改!")
        End If
    End Sub

    Sub AIpOMvwWmhAdrcJrr(ByVal e As Foxtable.ControlEventArgs)
        ' Any answer other than Yes cancels before anything is touched.
        Dim d As DialogResult = MessageBox.Show("您确定删除这条数据吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If d <> DialogResult.Yes Then Exit Sub
        Dim tbLease As Table = Tables(e.Form.Name & "_Table1")
        Dim rw As Row = tbLease.Current
        If rw Is Nothing Then Exit Sub
        ' The room is freed before the lease row is removed, because rw("ID") can no longer be
        ' read once the row is gone.
        DataTables("tb_RoomInfo").ReplaceFor("IsUseing", False, "ID='" & rw("ID") & "'")
        rw.Remove()
        DataTables("tb_RoomInfo").Save()
        MessageBox.Show("删除成功")
    End Sub

    Sub A5WVgIGtksgqwB3Aw(ByVal e As Foxtable.ControlEventArgs)
        Dim Pwd As String
        ' Developers skip the checks; everyone else must hold Ctrl while clicking and then enter
        ' the matching password, and a cancel or wrong entry does nothing.
        If User.Type = UserTypeEnum.Developer Then
            '开发者可直接打开
            Forms("发版前设置").Open()
        Else
            ' An exact comparison, so Ctrl pressed together with Shift or Alt does not match.
            If ModifierKey = Keys.Control Then
                If InputPassword(Pwd, "提示", "请输入密码:") Then
                    If Pwd = "<PASSWORD>" Then
                          Forms("发版前设置").Open()   
                    End If
                End If
            End If

        End If
    End Sub

    Sub ARQpQDugbXe8GKRqw(ByVal e As Foxtable.ControlEventArgs)
        Forms("快速入门").Show()
        MainTable = Tables("设备参数")
    End Sub

    ''' <summary>
    ''' Each firing flips the button between red and green, so repeated firing makes it blink; any
    ''' colour other than red turns red.
    ''' </summary>
    Sub A8Uv16mm6B7ICuqlY(ByVal e As Foxtable.FormEventArgs)
        Dim btn As WinForm.Button = e.Form.Controls("空置管理")
        If btn.ForeColor = Color.Red Then
            btn.ForeColor = Color.Green
        Else
            btn.ForeColor = Color.Red
        End If
    End Sub

    Sub A9RxbJuydmQl9wGBF(ByVal e As Foxtable.ControlEventArgs)
        ' Only controls whose names contain "_" trigger this, and negative input is replaced by
        ' its absolute value.
        If e.Sender.Name.Contains("_") Then
            e.Sender.Value = Math.Abs(e.Sender.Value)
            ' Amount = days × base amount × ratio ÷ multiple; for example, 10 days × 1000 × 0.05 =
            ' 500, then ÷ 100 = 5.
            e.Form.Controls("应缴金额").Value = e.Form.Controls("违约天数_").Value * e.Form.Controls("计算金额_").Value * e.Form.Controls("计算比例_").Value
            e.Form.Controls("应缴金额").Value = e.Form.Controls("应缴金额").Value / e.Form.Controls("倍数_").Value
        End If
    End Sub

    Sub AMTfEbUIrIdnfwhCy(ByVal e As Foxtable.FormEventArgs)
        ' The mode text in JLCs becomes the title; if it contains 层, Label1 reads 楼层名称 instead.
        e.Form.Text = Vars.Var("JLCs")
        e.Form.Controls("Label1").Text = IIf(Vars.Var("JLCs").contains("层"), "楼层名称", e.Form.Controls("Label1").Text)
        ' In edit mode, the form is filled from the tb_HousGroup row whose ID equals
        ' Vars.Var("build"); if no row is found, the fields keep their current values.
        If Vars.Var("JLCs").contains("修改") Then
            Dim RoomGroup As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Vars.Var("build") & "'")
            If RoomGroup Is Nothing Then Exit Sub
            e.Form.Controls("楼房名称").Value = RoomGroup("GroupName")
            e.Form.Controls("楼房类型").Value = RoomGroup("BuildingType")
            e.Form.Controls("楼房地址").Value = RoomGroup("BuildingAddress")
            e.Form.Controls("业主名称").Value = RoomGroup("Owner")
            e.Form.Controls("备注").Value = RoomGroup("Remarks")

        End If
    End Sub

    Sub A9MgdhSjmT5bfXEKw(ByVal e As Foxtable.FormEventArgs)

    End Sub

    Sub AACigq31VfZ2XIPg6(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("Tosite", "")

    End Sub

    Sub AQAzGYzMoCG8gAvhF(ByVal e As Foxtable.ControlEventArgs)
        Forms("账户管理").Open()
    End Sub

    Sub AfMoFA9ObmcWdHUDn(ByVal e As Foxtable.ControlEventArgs)
        Dim tbItem As Table = Tables(e.Form.Name & "_Table_收费项目")
        ' A new fee item row gets its ID from GenerateID under the 费用项目ID key.
        Dim rwItem As Row = tbItem.AddNew()
        rwItem("ID") = Functions.Execute("GenerateID", "费用项目ID")

    End Sub
   
    Sub A0QlktNyyYffDxNpz(ByVal e As Foxtable.ControlEventArgs)
        ' If Yanshi returns True, the form is not opened.
        If Functions.Execute("Yanshi") Then Exit Sub
        Forms("集中式楼房").Open()
    End Sub

    Sub AvfjEhzJqEzqBKJgo(ByVal e As Foxtable.ControlEventArgs)
        ' Saves the checkbox state under the Config key 展开第一栋.
        Functions.Execute("Config", "展开第一栋", e.Sender.Checked, 0)
    End Sub

    Sub A7iBBw5sn3CpHhfQv(ByVal e As Foxtable.ControlEventArgs)
        '如果 只有一个抬头项目,并且是押金,则直接打印,不打印单号标题和日期 
        Dim tbCh As table = Tables(e.Form.Name & "_ChTable")
        ' The count is taken on the underlying DataTable, so it covers all loaded rows and not
        ' only the visible ones.
        If tbCh.DataTable.DataRows.Count = 1 Then
            If tbCh.Current("CostName") = "押金" Then
                Functions.Execute("PrintYaJin")
                Exit Sub
            End If
        End If
        ' Any other case prints the full ticket through PrintOneTick with True.
        Functions.Execute("PrintOneTick", True)
    End Sub

    Sub AGNDuBWJl5tFvfkMh(ByVal e As Foxtable.TreeViewEventArgs)
        ' Only third-level nodes count; the label joins the grandparent text with the node text,
        ' so A栋 and 101 give "更换到 : A栋 101".
        If e.sender.SelectedNode.Level = 2 Then
            e.Form.Controls("新房屋").Text = "更换到 : " & e.Node.ParentNode.ParentNode.Text & " " & e.Node.Text
        End If
    End Sub

    Sub AGpVsgKSvtWTE5avw(ByVal e As Foxtable.ControlEventArgs)
        ' Each click rebuilds the reminder table with DrowTable, binds it to a fresh three-column
        ' source, adds five count rows, draws them as a bar chart, and switches to the second tab.
        Dim tbTip As Table = Tables(e.Form.Name & "_Tab_待办提醒")

        Dim tbTip1 As DataTableBuilder = New DataTableBuilder("收支")
        With tbTip1
            .AddDef("类型", GetType(String), "", "类型")
            .AddDef("提醒项目", GetType(String), "", "提醒项目")
            .AddDef("数量", GetType(Double), "", "数量")
        End With

        With tbTip
            Functions.Execute("DrowTable", .Name)
            .DataSource = tbTip1.BuildDataSource
            .SetColVisibleWidth("提醒项目|100|数量|60")
        End With

        Dim Rw As Row = tbTip.AddNew
        Rw("类型") = ""
        Rw("提醒项目") = "总房屋数"
        ' Every count is limited to rooms with IsUseing = 1; the 合同到期 row counts rooms whose
        ' RentalStatus is 逾期.
        Rw("数量") = DataTables("tb_RoomInfo").Compute("Count(RoomName)", "IsUseing = 1 ")
        Rw = tbTip.AddNew
        Rw("类型") = ""
        Rw("提醒项目") = "已租房屋"
        Rw("数量") = DataTables("tb_RoomInfo").Compute("Count(RoomName)", "IsUseing = 1  and RentalStatus = '已租'")
        Rw = tbTip.AddNew
        Rw("类型") = ""
        Rw("提醒项目") = "未租房屋"
        Rw("数量") = DataTables("tb_RoomInfo").Compute("Count(RoomName)", "IsUseing = 1 and RentalStatus = '未租'")
        Rw = tbTip.AddNew
        Rw("类型") = ""
        Rw("提醒项目") = "合同到期"
        Rw("数量") = DataTables("tb_RoomInfo").Compute("Count(RoomName)", "IsUseing = 1 and RentalStatus = '逾期'")
        Rw = tbTip.AddNew
        Rw("类型") = ""
        Rw("提醒项目") = "标记房屋"
        Rw("数量") = DataTables("tb_RoomInfo").Compute("Count(RoomName)", "IsUseing = 1 and FlagType Is not null")

        Dim chart1 As WinForm.Chart = e.Form.Controls("Chart1")

        ' The chart is bound by table name once the rows exist.
        chart1.DataSource = tbTip.Name
        ' Clearing the series first stops repeated clicks from stacking extra series.
        chart1.SeriesList.clear
        chart1.ChartType = Foxtable.ChartTypeEnum.Bar
        Dim s As WinForm.ChartSeries = chart1.SeriesList.Add

        s.X.DataField = "提醒项目"
        s.Y.DataField = "数量"


   
        '转置显示
        chart1.InVerted = True
        '显示数值
        s.DataLabelText = "{#YVAL}"
        '圆柱体显示
        chart1.VisualEffect = True
        Dim TabControl1 As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        TabControl1.SelectedIndex = 1
    End Sub

    Sub ArWN1ZpFEH408Pzq1(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("PrintTable", Tables(e.Form.Name & "_kh_Table"), "", "")
    End Sub

    Sub AzrNLzP68BXyDeKOs(ByVal e As Foxtable.TreeViewEventArgs)
        ' Only trees without checkboxes react; after SelectRoomTree runs, the 制表 button is clicked
        ' so its own handler rebuilds the table.
        If Not e.Sender.CheckBoxes Then
            Functions.Execute("SelectRoomTree", e.Sender)
            Dim btn As WinForm.Button = e.Form.Controls("制表")

            btn.PerformClick()
        End If
    End Sub

    Sub AJrj7Eobq3wmwx8Sw(ByVal e As Foxtable.StripItemEventArgs)
        Select Case e.Strip.Name
            Case "打印方式"
                ' The chosen print mode is copied to the button's text before it is clicked, so
                ' the button's handler can read the mode from its own label.
                Dim btnPrint As WinForm.Button = e.Form.Controls("打印操作")
                btnPrint.Text = e.StripItem.Text
                btnPrint.PerformClick()
            Case "插入代码"


                ' 光标位置 holds the caret index as text; while it still reads "光标位置", no position has
                ' been chosen.
                If e.Form.Controls("光标位置").Text <> "光标位置" Then
                    Dim r As String = e.Form.Controls("默认内容").Text
                    '代码不能一样,多次插入一样的内容容易错乱,
                    If r.Contains(e.StripItem.Name) = False Or e.StripItem.Name.Contains("line") Then
                        ' Inserts the item name at that index, so 默认内容 "AB" at position 1 with
                        ' item "X" becomes "AXB"; names containing "line" may be inserted more
                        ' than once.
                        e.Form.Controls("默认内容").Text = r.Insert(e.Form.Controls("光标位置").Text, e.StripItem.Name)
                    Else
                        e.Strip.Close()
                        MessageBox.Show("已存在该项目!", "提示")
                    End If

                Else
                    e.Strip.Close()
                    MessageBox.Show("请选择要插入内容的位置")
                End If
        End Select
    End Sub

    Sub AR0Qg6yi1ZM2rghob(ByVal e As Foxtable.TopicLinkEventArgs)
        ' 个性报表定制 opens the online help, and each other link opens the report form of the same
        ' name.
        Select Case e.Link.Name


            Case "个性报表定制"
                Forms("在线帮助").Open()
            Case "流水明细报表"
                Forms("账单明细报表").Open()
            Case "应收实收汇总报表"
                Forms("应收实收汇总报表").Open()
            Case "经手人统计报表"
                Forms("经手人统计报表").Open()

        End Select
    End Sub

    Sub Awzm6Aae18HkSbb9Q(ByVal e As Foxtable.ControlEventArgs)
        ' Unchecking does nothing; a confirmed void sets State to 作废 on every row of the serial
        ' and saves at once.
        If e.Sender.Checked Then
            Dim s As DialogResult = MessageBox.Show("您确认作废该账单吗,作废的账单将无法统计到报表", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If s = DialogResult.Yes Then
                With DataTables("tb_Bill")
                    .ReplaceFor("State", "作废", "Serial='" & Vars.Var("Serial") & "'")
                    .Save

                End With

            End If
        End If

    End Sub

    Sub AEx1LZ8Yy4UOF2UbI(ByVal e As Foxtable.ControlEventArgs)
        With Tables(e.Form.Name & "_Table1")
            ' Moves the current row up one place; a row already at position 0 stays where it is.
            If Not .Current Is Nothing AndAlso .Position > 0 Then
                .Current.Move(.Position - 1)
            End If
        End With
    End Sub

    Sub AspFRf7HWwll4YIhU(ByVal e As Foxtable.ControlEventArgs)
        ' 字典管理 contains neither 层 nor 修改, so the checks in AMTfEbUIrIdnfwhCy only use it as the
        ' title.
        Vars.Var("JLCs") = "字典管理"
        Vars.Var("build") = "0"
        With Forms("分散式楼房")
            .Open()


        End With
    End Sub

    Sub AbxNRvUWoJMq4vNnW(ByVal e As Foxtable.TopicLinkEventArgs)
        Dim Filter As String
        ' The page sets the base condition on RentType; the link then adds a RentStatus condition,
        ' and 全部合同 adds none.
        Select Case e.Page.Name
            Case "租客合同"
                Filter = "RentType='租客'"
            Case "业主合同"
                Filter = "RentType='业主'"
        End Select
        '主题连接处理
        Select Case e.Link.Name
            Case "全部合同"
            Case "预定合同"
                Filter += " and RentStatus='预定'"
            Case "新签合同"
                Filter += " and RentStatus='新签'"
            Case "续约合同"
                Filter += " and RentStatus='续约'"
            Case "逾期合同"
                Filter += " and RentStatus='逾期'"
            Case "退租合同"
                Filter += " and RentStatus='退租'"
        End Select
        ' For example, page 租客合同 with link 逾期合同 gives "RentType='租客' and RentStatus='逾期'".
        Tables(e.Form.Name & "_ht_Table2").Filter = Filter

        ' TopicLinkICO receives the topic bar and the clicked link once the filter is applied.
        Functions.Execute("TopicLinkICO", e.Sender, e.Link)
    End Sub
End Module
