' Event handlers for several forms: each reads controls on e.Form, then changes tables, shared
' Vars entries or settings saved through the Config function, and often passes control on by
' calling PerformClick on another button. The cost-item grid is built with a DataTableBuilder and
' filled from tb_CostItem. Search and tree-selection handlers set a table Filter or run named
' Functions, then click a refresh button. The form-load handler zips the Source folder into a
' dated backup and removes old backups, and the form timer then moves a progress bar. Vars entries
' such as Serial, rms and addDate carry state between these handlers and other forms.
Option Compare Text
Imports System, System.Data, System.Data.OleDb
Imports Foxtable , Foxtable.Database
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Public Module UserCode

    '生成一个"收费项目"的datatable数据源,保存到预创建的表"收费项目"中
    Public Sub A9CiZBdbbtddfVbsl(ByVal e As Foxtable.ControlEventArgs)
        '生成一个新的DataTableBuilder对象，名称为gt
        Dim gt As New DataTableBuilder("gt")

        ' Each AddDef gives a column name, its type and a caption, and the grid built below has
        ' exactly these seven columns.
        With gt
            .AddDef("ID", GetType(String), "", "ID")
            .AddDef("CostName", GetType(String), "", "费用名称")
            .AddDef("CostPrice", GetType(Double), "", "费用单价")
            .AddDef("CostType", GetType(String), "", "费用类型")
            .AddDef("CostUnit", GetType(String), "", "单位")
            .AddDef("Precision", GetType(String), "", "计算精度")
            .AddDef("select", GetType(Boolean), "", "选择")
        End With

        ' '将DataTableBuilder对象转换成一个动态的数据源对象DataSourceTable
        '并赋于table1的DataSource属性
        '从“收费项目"拷贝“单价”,“收费类型”,“单位”到临时表的对应字段
        Dim DsT As Foxtable.Table = Tables(e.Form.Name & "_Table_收费项目")
        Dim CI As Table
        CI = Tables("tb_CostItem")

        With DsT
            ' DataSource must be set before the column settings below, because the named columns
            ' exist only once the built source is attached.
            .DataSource = gt.BuildDataSource '创建datasource

            .SetColVisibleWidth("CostName|150|CostPrice|110|CostType|110|CostUnit|110|Precision|100|select|120")
            .Cols("CostName").ComboList = "定金|工本费|滞纳金|自定义"
            .Cols("CostType").AllowDirectType = False
            .Cols("CostType").ComboList = "按次收费|按面积收费|滞纳金|预先充值|定金"
            .Cols("CostUnit").ComboList = "元|元/次|元/平方|元/户"

            ' The Precision column borrows the DataMap of tb_CostItem's Precision column, so
            ' copied values show the same way as in the source table.
            .Cols("Precision").DataMap = CI.Cols("Precision").DataMap
            Functions.Execute("DrowTable", e.Form.Name & "_Table_收费项目")

            .SetHeaderRowHeight(26, 0)
            .DefaultRowHeight = 36
            .ExtendLastCol = False

        End With
        '在数据表中筛选出临时收费项目.加入到datatable 数据源中
        Dim trs As New List(Of Foxtable.DataRow)
        ' Only cost items whose BookType is '临时' are copied, and each one becomes a new grid row.
        trs = DataTables("tb_CostItem").Select("BookType='临时'")
        Dim rr As Foxtable.DataRow, ttr As Foxtable.Row
        For Each rr In trs
            ' The select column is not copied, so it keeps the value that AddNew gives it.
            ttr = DsT.AddNew  '在DsT中增加行
            ttr("ID") = rr("ID")
            ttr("CostName") = rr("CostName")
            ttr("CostPrice") = rr("CostPrice")
            ttr("CostType") = rr("CostType")
            ttr("CostUnit") = rr("CostUnit")
            ttr("Precision") = rr("Precision")
        Next
        '************************************************


    End Sub

    Public Sub AXqLwBFu2j1GDjvvH(ByVal e As Foxtable.ControlEventArgs)
        ' Sets IsHouston to the checkbox state on every tb_Bill row whose Serial equals
        ' Vars("Serial"), and Save then writes those changes to the database.
        DataTables("tb_Bill").ReplaceFor("IsHouston", e.Sender.Checked, "Serial=" & "'" & Vars("Serial") & "'") '房费包括租售屋所有者房费 
        DataTables("tb_Bill").Save()
    End Sub

    Public Sub AtQrKIgY9S7QcgXD5(ByVal e As Foxtable.ControlEventArgs)
        Dim dr As Foxtable.WinForm.DropDownBox = e.Form.Controls("样式设置")
        dr.OpenDropDown()

    End Sub

    Public Sub AJmgTzwYj0ej2agRK(ByVal e As Foxtable.ControlEventArgs)
        ' When the Yanshi function returns True, the handler stops before any Vars are set or the
        ' form is opened.
        If Functions.Execute("Yanshi") Then
            Exit Sub
        End If


        ' These two Vars are set before Open, so the 分散式楼房 form can read them as it loads.
        Vars("JLCs") = "新建楼房"
        Vars("build") = "0"
        Forms("分散式楼房").Open()
    End Sub

    Public Sub AgdED5JEwyGfYrfgG(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()                      '关闭当前对话框 模态窗体
    End Sub

    Public Sub AlqJXL4NN36QGsiCO(ByVal e As Foxtable.ControlEventArgs)
        '在子表生成滞纳金数据
        Dim tr1 As Foxtable.Row
        Dim chTable As Table = Tables("记账管理_ChTable")
        ' The late-fee values go into whichever row is current in the child table, and the amount
        ' due is written to both xiaoji and Price.
        tr1 = chTable.Current
        tr1("xiaoji") = e.Form.Controls("应缴金额").Value
        tr1("Price") = e.Form.Controls("应缴金额").Value
        tr1("beizhu") = "违约了 " & e.Form.Controls("违约天数_").Value & " 天 "
        tr1("select") = True
        '保存滞纳金比率
        Functions.Execute("Config", "滞纳金比率", e.Form.Controls("计算比例_").Value, 0)
        e.Form.Close()

    End Sub

    Public Sub AvwjWHbX0lQfzNIxa(ByVal e As Foxtable.ControlEventArgs)
        Dim Tb As Foxtable.Table, SearchDw As String
        Dim SearchBox As Foxtable.WinForm.TextBox
        Dim sBt As Foxtable.WinForm.Button
        Tb = Tables(e.Form.Name & "_Table1")
        SearchBox = e.Form.Controls("模糊查找")
        ' A search box that is empty or still shows its prompt text clears the filter instead of
        ' matching that text.
        If SearchBox.Text = "" Or SearchBox.Text = "输入房号,租客姓名或电话查找" Then
            Tb.Filter = ""
        Else
            ' Single quotes are doubled so the search text cannot end the quoted literal; for
            ' example O'Neil becomes '%O''Neil%'.
            SearchDw = "'%" & SearchBox.Text.Replace("'", "''") & "%'"
            Tb.Filter = "CustName Like " & SearchDw & "or Tell Like " & SearchDw & "or RoomName Like " & SearchDw & _
           "or roomType Like " & SearchDw & "or Sex Like " & SearchDw & "or CarNumber Like " & SearchDw & "or yezhuName Like " & SearchDw
        End If
        ' Whichever way the filter was set, the 生成图标 button is clicked so the view is rebuilt from
        ' the filtered rows.
        sBt = e.Form.Controls("btn_生成图标")
        sBt.PerformClick()
        '************************************************
    End Sub

    Public Sub AJqrMOc07GNrUgogL(ByVal e As Foxtable.TreeViewEventArgs)

        Dim treeView As Foxtable.WinForm.TreeView = e.Sender
        ' Without checkboxes, SelectRoomTree runs first, and then the refresh button that belongs
        ' to the selected tab is clicked. Tab 3 clicks nothing.
        If Not treeView.CheckBoxes Then
            Functions.Execute("SelectRoomTree", treeView)
            Dim tabC As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
            Select Case tabC.SelectedIndex
                Case 0
                    Dim pBtn As WinForm.Button = e.Form.Controls("btn_生成表格")
                    pBtn.PerformClick
                Case 1
                    Dim pBtn As WinForm.Button = e.Form.Controls("zd_btn_查询")
                    pBtn.PerformClick
                Case 2
                    Dim pBtn As WinForm.Button = e.Form.Controls("ht_btn_查询")
                    pBtn.PerformClick
                Case 3
                Case 4
                        e.Form.Controls("kh_btn_刷新").PerformClick
            End Select
        End If
        ' In checkbox mode the title always reads 全部房屋. Otherwise it shows whatever Vars("rms")
        ' holds after SelectRoomTree has run.
        If e.Sender.CheckBoxes Then
            Vars("rms") = "全部房屋"
        End If
        e.Form.Controls("biaoti").Text = Vars("rms")
    End Sub

    Public Sub AUG8duwMCxMGQjikd(ByVal e As Foxtable.TreeViewEventArgs)
        '选择节点
        Functions.Execute("TreeCheckNode", e.Node, e.Sender)

        Dim btn As Foxtable.WinForm.Button = e.Form.Controls("btn_生成表格")
        btn.PerformClick()
    End Sub

    Public Sub A7WZRFUIPGdFqeRbx(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ShowToolTip("请输入身份证号码!")
    End Sub

    Public Sub A5XYUSeoJD3pKL4Jr(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.HideToolTip
    End Sub

    Public Sub AshLOUMjbncHtYpf2(ByVal e As Foxtable.FormEventArgs)

        '窗体定时器起用
        e.Form.TimerEnabled = True
        ' A 100 ms interval drives the progress-bar tick handler below.
        e.Form.TimerInterval = 100
        Vars.Add("guanbi", GetType(Boolean), False)

        '备份数据
        Dim ZipPath As String = ProjectPath.Split(":")(0) & ":\lorvedexBF"

        '*************************1.更改备份路径
        ZipPath = Functions.Execute("Config", "备份路径", ZipPath, 2)
        If Not FileSys.DirectoryExists(ZipPath) Then FileSys.CreateDirectory(ZipPath)

        '*************************03.备份文件
        Dim z1 As Foxtable.ZipFile
        z1 = New Foxtable.ZipFile
        z1.Create(ZipPath & "\BackupFile_" & Format(Date.Today, "yyyy-MM-dd") & ".zip")
        z1.AddFolder(ProjectPath & "Source\")
        z1.Close()

        '*************************5.删除备份文件
        Dim bfj As String
        Dim L As Date = Date.Today
        Dim Q As Integer = Functions.Execute("Config", "保存数量", 30, 0)
        ' With the default of 30 from Config, the cutoff is today minus 30 days, and dated backups
        ' on or before it are deleted.
        L = L.AddDays(-Q)

        For Each bfj In FileSys.GetFiles(ZipPath)
            If bfj.Contains("BackupFile_") Then                    '保存30天内的文件
                ' This keeps the text after the first underscore, and the next split keeps only
                ' its last path segment, without the .zip.
                bfj = bfj.Split("_")(1)
                bfj = bfj.Split("\")(bfj.Split("\").Length - 1).Replace(".zip", "")
                If bfj <= L Then
                    FileSys.DeleteFile(ZipPath & "\BackupFile_" & bfj & ".zip")
                End If
            End If
        Next

        '*************************刷新备份控件


        e.Form.Controls("上次备份日期").Text = IIf(Functions.Execute("Config", "备份数量", "", 2) = "", "您从未备份数据,请及时备份!", _
                                                          "上次备份时间 : " & Functions.Execute("Config", "备份数量", "", 2))

        Functions.Execute("Config", "备份数量", Now(), 2)
        e.Form.Controls("备份路径").Value = Functions.Execute("Config", "备份路径", ZipPath, 2)
        e.Form.Controls("备份数量").Value = Functions.Execute("Config", "备份数量", 30, 0)

    End Sub

    Public Sub AIODBpB5dPvPhxX64(ByVal e As Foxtable.FormEventArgs)
        Dim prp As Foxtable.WinForm.ProgressBar
        prp = e.Form.Controls("ProgressBar1")
        prp.Minimum = 0
        prp.Maximum = 100
        ' Minimum and Maximum are reset on every tick, but Value carries over, so the bar advances
        ' 8 per tick, up to Maximum, where the timer stops.
        prp.Value = Math.Min(prp.Value + 8, prp.Maximum)                            ' 设置进度条前进值
        ' Starting from 0, the bar reaches 100 on the 13th tick (12 × 8 = 96, then capped at 100),
        ' about 1.3 seconds at the 100 ms interval.
        If prp.Value >= prp.Maximum Then      '进度条的值大于等于最大值，提示备份完成
            e.Form.Controls("提示").Text = "数据备份完成 !"
            e.Form.TimerEnabled = False
        End If

    End Sub

    Public Sub AFNQ1kRlgJu5x8uJM(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    Public Sub Ag7jkziG1cobOlj67(ByVal e As Foxtable.ControlEventArgs)
        Dim pwd As String
        ' For a developer, each click toggles between the user and the system menu, and table
        ' captions are hidden or shown to match.
        If User.Type = UserTypeEnum.Developer Then
            If SystemMenu Then
                TableCaptionVisible = False
                Syscmd.Project.OpenUserMenu()
            Else
                Syscmd.Project.OpenSystemMenu()
                TableCaptionVisible = True
            End If
        Else
            ' Equality with Keys.Control means this works only when Ctrl alone is held; a correct
            ' password then flips caption visibility.
            If ModifierKey = Keys.Control Then
                If InputPassword(pwd, "提示", "请输入密码:") Then
                    If pwd = "PASSWORD_PLACEHOLDER" Then  '密码正确,显示表名集合
                        TableCaptionVisible = Not TableCaptionVisible
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub A00wnJrf6hD7Uw1Yn(ByVal e As Foxtable.ControlEventArgs)

        ' Button1 to Button4 are enabled or disabled together, following the checkbox.
        For i As Integer = 1 To 4
            e.Form.Controls("Button" & i).Enabled = e.Sender.Checked
        Next

    End Sub

    Public Sub ATZ1gmqyXH0x95ZFn(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.Value = "微软雅黑"
    End Sub

    Public Sub Awnah0Y6dOId4fWWm(ByVal e As Foxtable.ControlEventArgs)
        '双击日历
        Dim rw As Foxtable.DataRow
        ' The calendar's current item carries its DataRow in Tag, and that row's beizhu is what
        ' gets shown.
        rw = e.Sender.Current.Tag 'datarow
        '设置窗体控件的值
        e.Form.Controls("TextBox1").Value = rw("beizhu")
    End Sub

    Public Sub A4pv8h2pg0jXul8Ar(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("查看案例").PerformClick()
    End Sub

    Public Sub A0hgMvhsdlqSnEnPO(ByVal e As Foxtable.ControlEventArgs)
        With e.Form.Controls("效果图_BG")
            .BaseControl.BackGroundImage = GetImage(ProjectPath & "Images\物业小区0001.jpg")
            .basecontrol.BackgroundImageLayout = ImageLayout.Stretch
        End With

    End Sub

    Public Sub AuHynwXkEAzKGu3f4(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("PrintTable", Tables(e.Form.Name & "_Table1"), "", "")
    End Sub

    Public Sub AAOD1s84sJ5yr8xCK(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("抄表刷新").PerformClick()
    End Sub

    Public Sub ARJqF90v2j0n6YnaL(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("执行").Text = "抄表账单数据"
        e.Form.Controls("执行").PerformClick()
    End Sub

    Public Sub A3sBin3GWL8pCEFJD(ByVal e As Foxtable.ControlEventArgs)
        Dim tree1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim sndp As WinForm.TreeNode
        sndp = tree1.SelectedNode
        sndp.MoveDown()
    End Sub

    Public Sub AY9PtP0zqnwrTSdFG(ByVal e As Foxtable.ControlEventArgs)
        '设置开机启动

        Dim appPath As String = ProjectPath.Replace("\project\", "\")
        If e.Sender.Checked Then
            ' Any value under the current user's Windows Run key is launched at sign-in.
            ' Unchecking writes an empty string to the YF value and does not delete it.
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "YF", appPath & "优房管家旗舰版.exe")
        Else
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "YF", "")
        End If


        '保存开机启动到config表中
        Functions.Execute("Config", "开机启动", e.Sender.Checked, 0)
    End Sub

    Public Sub AqDhfu2BQDgjw5JQX(ByVal e As Foxtable.ControlEventArgs)
        Dim cal1, cal2 As Foxtable.WinForm.Calendar
        cal1 = e.Form.Controls("Calendar1")
        cal2 = e.Form.Controls("Calendar2")
        If cal1.Value > cal2.Value Then
            MessageBox.Show("开始日期不可大于结束日期")
        ElseIf (cal2.Value - cal1.Value).Days > 30 Then
            MessageBox.Show("请将时间段设置在30天内!")
            cal1.Value = cal2.Value.AddDays(-29)
        Else
            Vars("Fd") = cal1.Value
            ' The condition starts with " and " so it can be appended after another filter
            ' condition.
            Dim lStr As String = " and AddDate>=#" + CType(cal1.Value, String) + "# " + _
                  "and AddDate<=#" + CType(cal2.Value, String) + "#"
            '筛选缴费日期
            Vars("addDate") = lStr

            ' The 财务报表 form is refreshed only after Vars("addDate") is set, and then the drop-down
            ' is closed.
            Forms("财务报表").Controls("刷新").PerformClick
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    Public Sub AWPu6HDsjGYGlKaeD(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked Then
            MessageBox.Show("批量操作的方法:" + vbCrLf + vbCrLf + "在左边表格 , 第一行输入值,下面所有的数据行同步修改!")
        End If
    End Sub

End Module
