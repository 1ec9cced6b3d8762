' Event handlers for several forms read and write form controls, local tables and named settings.
' Settings go through the Config function: mode 0 stores a value under a key, and mode 2 returns a
' list used to fill drop-downs. The Vars entries OldValue and zdName pass state between handlers.
' BeforeDropDown saves the current value, SelectedIndexChanged restores it when the added "管理..."
' entry is picked, and the dictionary form then opens for the list named in zdName. Option Compare
' Text makes every string comparison here case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Stores the checkbox state under the control's own name, so each checkbox keeps its own
    ''' setting.
    ''' </summary>
    Sub Config_AfterCheck(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("Config", e.Sender.Name, e.Sender.Checked, 0)
    End Sub

    Sub btn_生成图标_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Passes the click on to the button of the same name on the 出租管理 form, so that form's
        ' handler does the work.
        Dim btn As Foxtable.WinForm.Button = Forms("出租管理").Controls("btn_生成图标")
        btn.PerformClick()
    End Sub

    Sub 欠费提醒_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        ' Keeps the value at 1 or more: 0 or -5 becomes 1.
        If e.Sender.Value <= 0 Then
            e.Sender.Value = 1
        End If
    End Sub

    Sub Form_Load(ByVal e As Foxtable.ControlEventArgs)
        Dim ll As Foxtable.WinForm.ListView = e.Form.Controls("ListView1")
        ' Clears groups, rows and images first, so loading the form again does not duplicate
        ' items.
        ll.Groups.Clear()
        ll.Rows.Clear()
        ll.Images.Clear()
        ll.View = View.LargeIcon

        Dim groups() As String = {"演示", "练习"}
        For Each gname As String In groups
            Dim grp = ll.Groups.Add
            grp.Name = gname
            grp.Text = gname + "案例"
        Next

        Dim dt As Foxtable.DataTable = Functions.Execute("_SQLCommand", "SAAS_Users", "select * from {sys_anli}", "ER")
        Dim rows = New List(Of Foxtable.DataRow)
        '读取案例
        rows = dt.Select("Type='演示' or Type='练习'")
        For Each dr As Foxtable.DataRow In rows
            ' The ICO value is also used as ImageKey below, which links each item to the image
            ' added here.
            ll.Images.AddImage(dr("ICO"), dr("ICO"), dr("ICO"))

            Dim lv = ll.Rows.Add
            lv.Text = dr("AnliName")
            lv.Name = dr("LoginName")
            lv.ImageKey = dr("ICO")
            lv.Group = dr("Type")
            ' Keeps the whole data row on the item, so later handlers can read its fields.
            lv.Tag = dr
        Next
    End Sub

    Sub Forms_Config_AfterCheck(ByVal e As Foxtable.ControlEventArgs)
        ' Acts only when the box is checked; unchecking does not undo the change.
        If e.Sender.Checked Then
            With DataTables("tb_Bill")
                ' Marks every bill with the current Serial as 坏账 and saves at once.
                .ReplaceFor("State", "坏账", "Serial='" & Vars("Serial") & "'")
                .Save()
            End With
        End If
    End Sub

    Sub MorePic_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim tableLayout As Foxtable.WinForm.Panel = e.Form.Controls("Panel1")
        Dim tableLayout2 As Foxtable.WinForm.Panel = e.Form.Controls("Panel2")
        tableLayout.Visible = Not tableLayout.Visible

        ' When shown, Panel2 sits directly below Panel1; when hidden, it moves to 30 above
        ' Panel1's top.
        tableLayout2.Top = IIf(tableLayout.Visible, tableLayout.Top + tableLayout.Height, tableLayout.Top - 30)
        e.Sender.BaseControl.Image = IIf(tableLayout.Visible, GetImage("control-270.png"), GetImage("control.png"))
        e.Sender.Text = IIf(tableLayout.Visible, "    填写详细信息", "    更多")


        ' Grows or shrinks the form by 1.1 times the panel height and moves Top by half that
        ' amount, so the form stays centred. For a 200-high panel, showing it adds 220 to the
        ' height and raises the form by 110, and hiding it reverses both.
        e.Form.BaseForm.Height = e.Form.BaseForm.Height + tableLayout.Height * IIf(tableLayout.Visible, 1.1, -1.1)

        e.Form.BaseForm.Top = e.Form.BaseForm.Top - (tableLayout.Height * IIf(tableLayout.Visible, 1.1, -1.1)) / 2

    End Sub
    Sub 支付方式_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ComboList = Functions.Execute("Config", "支付方式", "", 2)

    End Sub

    Sub Form_Load_1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("fk0").Text = DataTables("tb_RoomInfo").Compute("count(ID)", "IsUseing=1")
        e.Form.Controls("fk1").Text = DataTables("tb_RoomInfo").Compute("count(ID)", "IsUseing=1 and RentalStatus='已租'")
        e.Form.Controls("fk2").Text = DataTables("tb_RoomInfo").Compute("count(ID)", "IsUseing=1 and RentalStatus='未租'")
        e.Form.Controls("fk3").Text = Functions.Execute("TJ_qianfei")
        ' Counts contracts whose end date is at least three days past and that are still 在租. The
        ' date is built into a #...# literal.
        e.Form.Controls("fk4").Text = DataTables("tb_RentManage").Compute("count(ID)", "EndDate<= #" & Date.Today.AddDays(-3) & "# and RentStatus='在租'")

        Dim iAll As Double = DataTables("tb_RoomInfo").Compute("count(ID)", "IsUseing=1") '在用的房间
        ' Prevents division by zero. With no rooms in use, the rented count is also 0, so the
        ' result shows 0%.
        If iAll = 0 Then
            iAll = 1
        End If
        ' For example, 7 of 9 rooms rented gives 0.777…, which rounds to 0.78 and shows as 78%.
        e.Form.Controls("fk5").Text = Round2(DataTables("tb_RoomInfo").Compute("count(ID)", "IsUseing=1 and RentalStatus='已租'") / iAll, 2) * 100 & "%"

    End Sub

    Sub 帮助_Click(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("OpenHelpFile", "help.exe", True)
    End Sub

    Sub 证件类型_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        ' "管理..." is appended in BeforeDropDown. Picking it puts back the previous text and opens
        ' the dictionary form for this list.
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars("OldValue")
            Vars("zdName") = "证件类型"
            Forms("字典管理").Open()
        End If

    End Sub

    Sub 证件类型_BeforeDropDown(ByVal e As Foxtable.ControlEventArgs)
        Vars("OldValue") = e.Sender.Value
        e.Sender.ComboList = Functions.Execute("Config", "证件类型", "", 2) & "|管理..."
    End Sub

    Sub Form_AfterClick(ByVal e As Foxtable.ControlEventArgs)
        Dim lb = CStr(e.Sender.Text) '按钮文字

        ' Year buttons hold their year count in Name. The end date is the start date plus N years,
        ' minus one day.
        If lb.Contains("年") Then

            Dim inday As Foxtable.WinForm.DateTimePicker = e.Form.Controls("inday") '入住日期
            Dim workdate As Date = inday.Value
            e.Form.Controls("outDay").Value = workdate.AddYears(e.Sender.name).AddDays(-1) '日期计算

        End If

        ' Texts other than these three leave the save button's caption unchanged.
        Select Case e.Sender.Text
            Case "出租登记"
                e.Form.Controls("btnSave").Text = "确认出租"

            Case "预定登记"
                e.Form.Controls("btnSave").Text = "确认预定"


            Case "合同续约"
                e.Form.Controls("btnSave").Text = "确认续约"


        End Select
    End Sub

    Sub 增加_Click(ByVal e As Foxtable.ControlEventArgs)

        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Rooms can only be added under a floor node, which is Level 2. With nothing selected, the
        ' building dictionary opens instead.
        If tree.SelectedNode Is Nothing Then
            MessageBox.Show("请在楼盘字典中添加楼房和楼层")
            Call e.Form.Controls("btn_楼盘字典").PerformClick()
            Return
        ElseIf tree.SelectedNode.Level <> 2 Then
            MessageBox.Show("请选择要添加房屋的楼层")
            Return
        End If


        Dim dt = Tables(e.Form.Name & "_Table1")
        Dim dr = dt.AddNew

        ' Links the new row to the selected floor node by its Name.
        dr("GroupID") = tree.SelectedNode.Name
        dr("ID") = Functions.Execute("GenerateID", "房间ID")


    End Sub

    Sub 取消_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim sc As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        sc.Panel1.Collapsed = True

        ' Discards all unsaved changes in the table, including rows added by 增加.
        DataTables(e.Form.Name & "_Table1").RejectChanges()
    End Sub

    Sub 免费注册_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("用户注册").Open()
    End Sub

    Sub 已收定金_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        ' Recalculated only when 已收定金 changes, not when 应收押金 changes.
        e.Form.Controls("需补押金").Value = e.Form.Controls("应收押金").Value - e.Form.Controls("已收定金").Value
    End Sub


    Sub 房间状态_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.SelectedValue = "管理..." Then
            e.Sender.Text = Vars("OldValue")
            ' Unlike 证件类型, this uses the control's own name as the dictionary key.
            Vars("zdName") = e.Sender.Name
            Forms("字典管理").Open()
        End If

    End Sub


    Sub 房间状态_BeforeDropDown(ByVal e As Foxtable.ControlEventArgs)
        Vars("OldValue") = e.Sender.Value
        e.Sender.ComboList = Functions.Execute("Config", e.Sender.Name, "", 2) & "|管理..."
    End Sub

    Sub UserForm_Loading(ByVal e As Foxtable.FormEventArgs)
        Dim dt = Tables("基础设置_Table_房间管理")
        Dim cmb1 As Foxtable.WinForm.ComboBox = e.Form.Controls("roomType")
        ' Requires the 基础设置 form's room table to be loaded, because the list is copied from its
        ' roomType column.
        cmb1.ComboList = dt.Cols("roomType").ComboList
    End Sub


    Sub TreeView1_AfterSelect(ByVal e As Foxtable.TreeViewEventArgs)
        ' Copies the node text into the drop-down box that hosts this form, then closes it.
        e.Form.DropDownBox.Value = e.Sender.SelectedNode.Text

        e.Form.DropDownBox.CloseDropdown()
    End Sub
    Sub 登录密码_KeyDown(ByVal e As Foxtable.ControlEventArgs)
        ' "密码" is placeholder text: Enter clears it, Leave restores it without masking, and any
        ' other text is masked.
        If e.Sender.Text <> "密码" Then
            e.Sender.PasswordChar = "*"
        End If

    End Sub

    Sub 登录密码_Enter(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "密码" Then
            e.Sender.Text = ""
        End If
    End Sub

    Sub 登录密码_Leave(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "" Then
            e.Sender.PasswordChar = ""
            e.Sender.Text = "密码"
        End If
    End Sub

    Sub TreeView1_MouseDoubleClick(ByVal e As Foxtable.ControlEventArgs)
        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim t = tree.SelectedNode
        If t IsNot Nothing Then t.MoveRight()
    End Sub

    Sub 表格字号_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("Config", "TableFontSize", e.Sender.Value, 0)
    End Sub

    Sub gongyou_SelectedNodeChanged(ByVal e As Foxtable.TreeViewEventArgs)
        Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Works only when the tree has no checkboxes. It rebuilds the tree, then refreshes through
        ' the 刷新 button.
        If tree.CheckBoxes = False Then
            Functions.Execute("SelectRoomTree", tree)

            Dim btn As Foxtable.WinForm.Button = e.Form.Controls("刷新")
            btn.PerformClick()
        End If
    End Sub
End Module
