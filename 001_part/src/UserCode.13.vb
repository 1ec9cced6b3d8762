' Event handlers for a set of Foxtable forms. They add and delete rows, fill date-range pickers
' from preset choices, and build area and building nodes in the house tree. They also store
' settings such as the lock screen, auto-start and backup path through the shared "Config"
' function, and check phone-number input. Most handlers find their controls and tables by exact
' name, often prefixed with the form's own name, so each form must supply them. Several handlers
' trigger another button with PerformClick, which runs that button's logic in turn. Option Compare
' Text makes every string comparison in this file case-insensitive, including the Select Case
' branches.
Option Compare Text
Imports System
Imports System.Data
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports Foxtable
Imports Foxtable.Util
Imports Foxtable.Extension
Imports System.Text
Imports System.IO
Imports C1.C1Excel
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports PYLib.Chinese.Chinese


Partial Public Module UserCode


#Region "介绍信窗体"
    Public Sub AddCostItem_Click(ByVal e As Foxtable.ControlEventArgs)
        '添加收费项目
        Dim T As Table = Tables(e.Form.Name & "_Table_收费项目")
        Dim R As Row
        R = T.AddNew
        ' Each new row gets its ID from the shared GenerateID function, and its name is set to a
        ' placeholder prompt the user is expected to replace.
        R("ID") = Functions.Execute("GenerateID", "费用项目ID")
        R("CostName") = "请选择或输入"
        ' This places the new item after the others: if the largest CostSort is 4, the new row
        ' gets 5.
        R("CostSort") = T.Compute("max(CostSort)") + 1
    End Sub

    ''' <summary>
    ''' The end date is always set to today first, and then the start date is moved back by the
    ''' chosen span. A value that matches no Case leaves the start date as it was. Months are
    ''' counted as 30 days, so "2个月内" means 60 days. "1 年内" must match with its inner space.
    ''' </summary>
    Public Sub ContractDateRange_Changed(ByVal e As Foxtable.ControlEventArgs)
        Dim dtpStartDate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("ht_Date_开始")
        Dim dtpEndDate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("ht_Date_结束")

        dtpEndDate.Value = System.DateTime.Today
        Select Case e.Sender.Value
            Case "3天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-3)
            Case "7天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-7)
            Case "15天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-15)
            Case "30天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-30)
            Case "2个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-60)
            Case "3个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-90)
            Case "6个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-180)
            Case "1 年内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-365)
        End Select
    End Sub

    Public Sub DeleteRentIncrease_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Result As DialogResult
        Dim strMessage As String = "您确定要删除设置吗?"
        Result = MessageBox.Show(strMessage, "提示", _
                                 MessageBoxButtons.YesNo, _
                                 MessageBoxIcon.Question)
        If Result = DialogResult.Yes Then
            ' All rent-increase rows are cleared first, then the form's "保存" button is clicked so
            ' the cleared state is saved.
            Tables(e.Form.Name & "_租金递增").DataTable.DataRows.Clear(True)
            e.Form.Controls("保存").PerformClick()
        End If
    End Sub

#End Region

#Region "基本设置"
    Public Sub BasicSettingsClose_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' The chosen folder is shown in the control and also written to the "备份路径" setting. Cancelling
    ''' the dialog changes neither.
    ''' </summary>
    Public Sub BackupPath_Browse(ByVal e As Foxtable.ControlEventArgs)
        Dim Fbr As New FolderBrowserDialog()
        If Fbr.ShowDialog() = DialogResult.OK Then
            e.Sender.Value = Fbr.SelectedPath
            Functions.Execute("Config", "备份路径", Fbr.SelectedPath, 0)
        End If
    End Sub

#End Region


    Public Sub HouseSettings_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Functions.Execute("BuildTree", Forms("房屋设置").Controls("TreeView2"))
    End Sub

    Public Sub HouseForm_SetTitle(ByVal e As Foxtable.FormEventArgs)
        ' The title depends only on the form's width: below 500 pixels it gets the first title,
        ' otherwise the second.
        If e.Form.Width < 500 Then
            e.Form.Text = "楼盘字典管理"
        Else
            e.Form.Text = "分散式房屋管理"
        End If
    End Sub

    Public Sub QueryBillButton_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Passing the sender's height as the y offset opens the context strip directly under the
        ' button.
        e.Sender.ShowContextStrip(0, e.Sender.Height, e.Form.Strips("查询账单"))
    End Sub

    Public Sub Tab_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        ' Index 1 is the second tab; selecting it clicks "抄表刷新" so the meter readings reload each
        ' time the tab is opened.
        If e.Sender.SelectedIndex = 1 Then
            Dim btnUpdateMonth As Foxtable.WinForm.Button = e.Form.Controls("抄表刷新")
            btnUpdateMonth.PerformClick()
        End If
    End Sub

    Public Sub AutoLock_CheckedChanged(ByVal e As Foxtable.ControlEventArgs)
        ' Only the checked state writes the auto-lock mode. Unchecking writes nothing and just
        ' disables the minutes box.
        If e.Sender.Checked Then
            Functions.Execute("Config", "锁屏方式", "自动锁屏", 0)
        End If
        e.Form.Controls("NumericComboBox1").Enabled = e.Sender.Checked
    End Sub

    Public Sub ReadIdCard_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("身份证读卡").Open()

    End Sub

    ''' <summary>
    ''' Does the same preset-to-range mapping as ContractDateRange_Changed, but for the bill date
    ''' pickers.
    ''' </summary>
    Public Sub BillDateRange_Changed(ByVal e As Foxtable.ControlEventArgs)
        Dim dtpStartDate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("zd_Date_开始")
        Dim dtpEndDate As Foxtable.WinForm.DateTimePicker = e.Form.Controls("zd_Date_结束")

        dtpEndDate.Value = System.DateTime.Today
        Select Case e.Sender.Value
            Case "3天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-3)
            Case "7天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-7)
            Case "15天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-15)
            Case "30天内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-30)
            Case "2个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-60)
            Case "3个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-90)
            Case "6个月内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-180)
            Case "1 年内"
                dtpStartDate.Value = System.DateTime.Today.AddDays(-365)
        End Select
    End Sub

    Public Sub PhoneInput_Enter(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ShowToolTip("请输入11位的手机号码!")
    End Sub

    Public Sub PhoneInput_Leave(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.HideToolTip()
    End Sub

    Public Sub HelpButton_Click(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("OpenHelpFile", "youfoeguanjia.pdf", True)
    End Sub

    Public Sub WeatherDetails_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("天气预报详情").Open()
    End Sub

    Public Sub PopupButton_MouseEnter(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ImageFile = "弹窗按钮_.png"
    End Sub

    Public Sub PopupButton_MouseLeave(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ImageFile = "弹窗按钮.png"
    End Sub

    Public Sub PrintTable_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The two empty strings are passed straight through to PrintTable along with the form's
        ' main table.
        Functions.Execute("PrintTable", Tables(e.Form.Name & "_Table1"), "", "")
    End Sub

    Public Sub ReportForm_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        ' The defaults are set in order: first a 30-day range, then the tree is built, then "制表"
        ' is clicked, so the first report already uses those dates.
        e.Form.BaseForm.WindowState = FormWindowState.Maximized

        e.Form.Controls("开始日期").Value = System.DateTime.Today.AddDays(-30)
        e.Form.Controls("结束日期").Value = System.DateTime.Today
        Dim treInfo As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")

        Functions.Execute("BuildTree", treInfo, True)

        e.Form.Controls("制表").PerformClick()
    End Sub

    Public Sub RoomTree_AfterSelect(ByVal e As Foxtable.TreeViewEventArgs)
        Dim treeView1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim btnRefresh As Foxtable.WinForm.Button
        ' Selection only drives a refresh when the tree has no checkboxes. In checkbox mode,
        ' clicking a node does not reload the data.
        If treeView1.CheckBoxes = False Then
            Functions.Execute("SelectRoomTree", treeView1)
            btnRefresh = e.Form.Controls("刷新")
            btnRefresh.PerformClick()
        End If
    End Sub

    Public Sub RefreshToServer_Click(ByVal e As Foxtable.ControlEventArgs)
        Functions.Execute("RefreshToServer")
    End Sub

    Public Sub LoadDefaultText_Click(ByVal e As Foxtable.ControlEventArgs)
        If FileSys.FileExists(ProjectPath & "Source\ht\usreText.txt") Then

            ' The text is read with Encoding.Default, the system's ANSI code page, so the file
            ' must be saved in that encoding to show correctly.
            Dim tt As String = FileSys.ReadAllText(ProjectPath & "Source\ht\usreText.txt", Encoding.[Default])

            e.Form.Controls("默认内容").Text = tt
        Else
            MessageBox.Show("文件不存在或已经被删除!", "提示")
        End If
    End Sub

    Public Sub OpenBackupFile_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim ofd As New OpenFileDialog
        ofd.Filter = "数据库文件|*.mdb"
        ' The dialog opens in the folder currently shown in the "备份路径" control.
        ofd.InitialDirectory = e.Form.Controls("备份路径").Value
        ofd.ShowDialog()
    End Sub

    Public Sub DeleteMeterRead_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Table = Tables(e.Form.Name & "_Table_抄表")
        If tb.Current IsNot Nothing Then
            Dim Result As DialogResult
            Dim strMessage As String = "您确认要删除该数据行吗?"
            Result = MessageBox.Show(strMessage, "提示", _
                          MessageBoxButtons.YesNo, _
                          MessageBoxIcon.Question)
            If Result = DialogResult.Yes Then
                ' The row is deleted from the backing tb_MeterRead table by matching ID and saved,
                ' and only then removed from the on-screen table.
                DataTables("tb_MeterRead").DeleteFor("ID='" & tb.Current("ID") & "'")
                DataTables("tb_MeterRead").Save()
                tb.Current.Remove()
            End If
        Else
            MessageBox.Show("请选择要删除的数据行!")
        End If
        tb = Nothing
    End Sub

    Public Sub MoveNodeUp_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim treeView1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim treeNode1 As Foxtable.WinForm.TreeNode = treeView1.SelectedNode
        If treeNode1 IsNot Nothing Then treeNode1.MoveUp()
    End Sub

    Public Sub SaveLockTime_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The box holds minutes and the stored value is in milliseconds: 5 minutes is saved as
        ' 300000.
        Functions.Execute("Config", "锁屏时间", e.Form.Controls("NumericComboBox1").Value * 60000, 0)
        MessageBox.Show("设置成功", "提示")
        e.Form.Close()
    End Sub

    Public Sub LockSettings_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        ' This reverses the conversion on load: a stored 300000 shows as 5 minutes. The calls with
        ' mode 2 are the ones whose result is read.
        e.Form.Controls("NumericComboBox1").Value = Functions.Execute("Config", "锁屏时间", 0, 2) / 60000
        ' The checkbox is only set when auto mode is stored; otherwise it keeps its designer
        ' state.
        If Functions.Execute("Config", "锁屏方式", "手动锁屏", 2) = "自动锁屏" Then
            e.Form.Controls("自动锁屏").Checked = True
        End If
    End Sub

    Public Sub Picture_BeforeGetImage(ByVal e As Foxtable.BeforeGetImageEventArgs)
        ' Every image request on this control is answered with the same fixed file.
        e.File = "2.jpg"
    End Sub

    Public Sub CloseButton_Click(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub ShowAllData_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The button's caption is changed to "全部数据" before it is clicked, so afterwards it shows
        ' that caption.
        e.Form.Controls("执行").Text = "全部数据"
        e.Form.Controls("执行").PerformClick()
    End Sub

    Public Sub AddArea_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim strGroupName As String = ""
        Dim tvwHouse As Foxtable.WinForm.TreeView
        Dim drNewGroup As Foxtable.DataRow
        If InputValue(strGroupName, "区域管理", "请输入区域名称:") Then
            tvwHouse = e.Form.Controls("TreeView1")
            ' An area is a top-level group: ParentID 0, level "区", and a sort number one past the
            ' current count of root nodes.
            drNewGroup = DataTables("tb_HousGroup").AddNew(1)
            drNewGroup("ID") = Functions.Execute("GenerateID", "楼房ID")
            drNewGroup("ParentID") = 0
            drNewGroup("GroupName") = strGroupName
            drNewGroup("GroupSort") = tvwHouse.Nodes.Count + 1
            drNewGroup("IsUseing") = True
            drNewGroup("Level") = "区"

            ' Tree nodes are keyed by the row ID, so a node's Name can later serve as ParentID.
            ' The node is added before the row is saved.
            tvwHouse.Nodes.Add(drNewGroup("ID"), drNewGroup("GroupName"))
            drNewGroup.Save()
        End If

    End Sub

    Public Sub AddBuilding_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim strGroupName As String = ""
        Dim tvwHouse As Foxtable.WinForm.TreeView
        Dim drNewGroup As Foxtable.DataRow
        ' A selected node is required as the parent. Any selected node is accepted, whatever its
        ' level.
        If e.Form.Controls("TreeView1").SelectedNode Is Nothing Then
            MessageBox.Show("请选择要添加楼房的区域")
            Return
        End If
        If InputValue(strGroupName, "楼房管理", "请输入楼房名称:") Then
            tvwHouse = e.Form.Controls("TreeView1")
            drNewGroup = DataTables("tb_HousGroup").AddNew(1)
            drNewGroup("ID") = Functions.Execute("GenerateID", "楼房ID")
            ' The parent is taken from the selected node's Name, which holds the group ID set when
            ' the node was added.
            drNewGroup("ParentID") = tvwHouse.SelectedNode.Name
            drNewGroup("GroupName") = strGroupName
            ' The building's sort number is one past the parent's current child count: a parent
            ' with 3 children gives 4.
            drNewGroup("GroupSort") = tvwHouse.SelectedNode.Nodes.Count + 1
            drNewGroup("IsUseing") = True
            drNewGroup("Level") = "楼"

            tvwHouse.SelectedNode.Nodes.Add(drNewGroup("ID"), drNewGroup("GroupName"))
            tvwHouse.SelectedNode.ExpandAll()
            drNewGroup.Save()
        End If

    End Sub

    Public Sub SaveRoomInfo_Click(ByVal e As Foxtable.ControlEventArgs)
        DataTables("tb_RoomInfo").Save()
        MessageBox.Show("保存成功!")
    End Sub

    Public Sub PhoneInput_Validating(ByVal e As Foxtable.ControlEventArgs)
        ' An empty value is flagged at once, without running the pattern.
        If e.Sender.Value = "" Then
            e.Sender.Error = "请输入正确的手机号码!"
            Exit Sub
        End If
        ' The number must have exactly 11 digits: a 1, then one of 3, 5, 7, 8 or 9, then nine more
        ' digits. "13" followed by nine digits passes; a value starting "12" fails.
        Dim pattern As String = "^[1][35789][0-9]{9}$"
        Dim objRegExp As Object = New Regex(pattern, RegexOptions.IgnoreCase)
        Dim blnResult As Object = objRegExp.isMatch(e.Sender.Value)
        If blnResult = False Then
            e.Sender.Error = "请输入正确的手机号码!"
        End If

    End Sub

    Public Sub AutoStart_CheckedChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim strProjectPath As String
        ' Removing "\project\" from the project path gives its parent folder, where the executable
        ' is expected to be.
        strProjectPath = ProjectPath.Replace("\project\", "\")

        If e.Sender.Checked Then
            ' Auto-start uses the current user's Windows Run key under the value name "YF".
            ' Unchecking writes an empty string to that value instead of deleting it.
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "YF", strProjectPath & "优房管家旗舰版.exe")
        Else
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "YF", "")
        End If
        Functions.Execute("Config", "开机启动", e.Sender.Checked, 0)
        ' The "记住密码" checkbox is set to match the auto-start choice.
        e.Form.Controls("记住密码").Checked = e.Sender.Checked
    End Sub

#Region "月份筛选"
    Public Sub MonthFilter_Changed(ByVal e As Foxtable.ControlEventArgs)
        ' Negative entries become positive: -3 becomes 3.
        e.Sender.Value = System.Math.Abs(e.Sender.Value)
    End Sub

#End Region


End Module
