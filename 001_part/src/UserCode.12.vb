Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    '生成费用列表：tree_费用项目中选中的费用项目，每个房间一行
    '已保存的收费标准取自tb_RoomCost，未保存的取费用项目的值，未启用
    Public Sub 生成费用列表_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Tree As Foxtable.WinForm.TreeView = e.Form.Controls("tree_费用项目")
        Dim T As Foxtable.Table = Tables(e.Form.Name & "_Table_收费标准")
        T.DataTable.DataRows.Clear()
        If Tree.SelectedNode Is Nothing Then Exit Sub
        Dim Item As Foxtable.DataRow = DataTables("tb_CostItem").Find("ID='" & Tree.SelectedNode.Name & "'")
        For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("IsUseing=1", "RoomName")
            Dim Cost As Foxtable.DataRow = DataTables("tb_RoomCost").Find("ItemID='" & Item("ID") & "' and RoomID='" & Room("ID") & "'")
            Dim Floor As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
            Dim R As Foxtable.Row = T.AddNew()
            R("ID") = If(Cost Is Nothing, Functions.Execute("GenerateID", "房间费用ID"), Cost("ID"))
            R("roomID") = Room("ID")
            R("ItemID") = Item("ID")
            R("CostSelect") = Cost IsNot Nothing AndAlso Cost("CostSelect") = True
            R("build") = If(Floor Is Nothing, "", Floor("GroupName"))
            R("roomName") = Room("RoomName")
            For Each Name As String In {"CostName", "CostPrice", "CostType", "CostUnit", "CostCycle", "Precision", "FeeAging", "CalCost", "Multiple", "CostSort"}
                R(Name) = If(Cost, Item)(Name)
            Next
            R("isChange") = False
        Next
        T.Position = 0
    End Sub

    '#Region 记账管理、抄表、账单详情、账单管理
    '#End Region 记账管理

    '#Region 出租管理、入住登记、租客信息
    '出租管理加载：生成楼房树，按保存的切换模式显示表格或房态图，此后切换模式才起作用
    Public Sub 出租管理_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Functions.Execute("BuildTree", e.Form.Controls("TreeView1"), True)
        Vars("moshi") = Functions.Execute("Config", "切换模式", "表格模式", 2)
        Vars("允许刷新") = True
        e.Form.Controls("切换模式").Value = Vars("moshi")
    End Sub

    '切换模式改变后记下显示的模式，表格筛选后按它重建房态图
    Public Sub 切换模式_SelectedIndexChanged(ByVal e As Foxtable.ControlEventArgs)
        Vars("moshi") = e.Sender.Value
    End Sub

    '生成表格：房间表只显示树中勾选(没有勾选时为选中)节点下的房间，图标模式时房态图随之重建
    Public Sub btn_生成表格_Click(ByVal e As Foxtable.ControlEventArgs)
        Tables(e.Form.Name & "_Table1").Filter = TreeRooms(e.Form, "ID")
        If Vars("moshi") <> "表格模式" Then e.Form.Controls("btn_生成图标").PerformClick()
    End Sub

    '生成图标：房态图，房间表中显示的房间每间一个按钮，按出租状态着色
    Public Sub 生成图标_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim sp As Foxtable.WinForm.SplitContainer = e.Form.Controls("Split_综合2")
        For Each c As Foxtable.WinForm.Control In e.Form.Controls
            If c.Name.StartsWith("fj_") Then c.Visible = False
        Next
        Dim 楼房名称 As Boolean = Functions.Execute("Config", "开启房态图楼房名称", False, 2)
        For Each R As Foxtable.Row In Tables(e.Form.Name & "_Table1").Rows
            Dim b As Foxtable.WinForm.Button
            If e.Form.Controls.Contains("fj_" & R("ID")) Then
                b = e.Form.Controls("fj_" & R("ID"))
            Else
                b = e.Form.CreateControl("fj_" & R("ID"), ControlTypeEnum.Button)
                sp.Panel1.AddControl(b)
            End If
            b.Text = If(楼房名称, RoomPlace(R("ID"))(0) & " ", "") & R("RoomName")
            Select Case R("RentalStatus")
                Case "已租" : b.BackColor = Color.DarkCyan
                Case "预定" : b.BackColor = Color.Orange
                Case "逾期" : b.BackColor = Color.Crimson
                Case Else : b.BackColor = Color.LimeGreen
            End Select
            b.Left = (R.Index Mod 8) * 90
            b.Top = (R.Index \ 8) * 60
            b.Visible = True
        Next
    End Sub

    '账单页初始化：建账单表，日期默认3个月内，然后查询
    Public Sub zd_btn_初始化_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim gt As New DataTableBuilder("gt")
        gt.AddDef("Serial", GetType(String), "", "账单号")
        gt.AddDef("RoomName", GetType(String), "", "楼层-房屋")
        gt.AddDef("CostName", GetType(String), "", "费用名称")
        gt.AddDef("CostType", GetType(String), "", "计费方式")
        gt.AddDef("Subtotal", GetType(Double), "", "金额")
        gt.AddDef("AddDate", GetType(Date), "", "记账日期")
        gt.AddDef("State", GetType(String), "", "状态")
        gt.AddDef("_State", GetType(String))
        gt.AddDef("caozuoJZ", GetType(String), "", "管理_记账")
        gt.AddDef("caozuoDY", GetType(String), "", "管理_打印")
        Tables(e.Form.Name & "_zd_Table").DataSource = gt.BuildDataSource()
        Functions.Execute("DrowTable", e.Form.Name & "_zd_Table")
        e.Form.Controls("zd_Date_开始").Value = Date.Today.AddDays(-90)
        e.Form.Controls("zd_Date_结束").Value = Date.Today
        e.Form.Controls("zd_Com_日期快选").Value = "3个月内"
        e.Form.Controls("zd_btn_查询").PerformClick()
    End Sub

    '账单查询：所选房间在日期范围内记账的账单；作废坏账为异常，结账，已入账为实收(付)，否则应收(付)
    Public Sub zd_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_zd_Table")
        T.DataRows.Clear()
        For Each Bill As Foxtable.DataRow In DataTables("tb_Bill").Select(RangeFilter(e.Form, "zd_", "AddDate", "roomID"), "AddDate")
            Dim R As Foxtable.DataRow = T.AddNew()
            For Each Name As String In {"Serial", "CostName", "CostType", "Subtotal", "AddDate"}
                R(Name) = Bill(Name)
            Next
            R("RoomName") = If(Bill("roomID") = "", "", RoomPlace(Bill("roomID"))(1))
            R("State") = If(Bill("State") <> "正常", "异常", If(Bill("IsOK"), "结账", If(Bill("IsHouston"), "实", "应") & If(Bill("BookType") = "付", "付", "收")))
        Next
    End Sub

    '合同查询：所选房间中开始日期在日期范围内的合同；在租的为新签或续约，过了结束日期为逾期
    Public Sub ht_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_ht_Table2")
        T.DataRows.Clear()
        For Each Rent As Foxtable.DataRow In DataTables("tb_RentManage").Select(RangeFilter(e.Form, "ht_", "StartDate", "RoomID"), "StartDate")
            Dim R As Foxtable.DataRow = LeaseRow(T, Rent)
            Dim Cust As Foxtable.DataRow = DataTables("tb_CustInfo").Find("ID='" & Rent("CustID") & "'")
            If Cust IsNot Nothing Then R("CustName") = Cust("CustName")
            R("RoomArea") = DataTables("tb_RoomInfo").Find("ID='" & Rent("RoomID") & "'")("RoomArea")
            For Each Name As String In {"RentType", "YafuType", "yajin", "zujin"}
                R(Name) = Rent(Name)
            Next
            R("RentStatus") = If(Rent("RentStatus") = "在租", If(Rent("EndDate") < Date.Today, "逾期", Rent("SignType")), Rent("RentStatus"))
        Next
    End Sub

    '客户查询：所选房间中开始日期在日期范围内的合同的租客
    Public Sub kh_btn_查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim T As Foxtable.DataTable = DataTables(e.Form.Name & "_kh_Table")
        T.DataRows.Clear()
        For Each Rent As Foxtable.DataRow In DataTables("tb_RentManage").Select(RangeFilter(e.Form, "kh_", "StartDate", "RoomID"), "StartDate")
            Dim Cust As Foxtable.DataRow = DataTables("tb_CustInfo").Find("ID='" & Rent("CustID") & "'")
            If Cust Is Nothing Then Continue For
            Dim R As Foxtable.DataRow = LeaseRow(T, Rent)
            For Each Name As String In {"CustNum", "CustName", "IDNumber", "IDAddress", "Sex", "Age", "Tell", "CustIdentity", "CustRelation", "CustType", "CarNumber"}
                R(Name) = Cust(Name)
            Next
            R("IsIn") = If(Rent("RentStatus") = "在租", "是", "否")
            '实际租期：从开始日期到结束日期或今天(取早的)的天数
            R("zuqi") = DateDiff(DateInterval.Day, Rent("StartDate"), If(Rent("EndDate") < Date.Today, Rent("EndDate"), Date.Today)) & "天"
        Next
    End Sub

    '租金改变时记入Vars("租金")，租金递增按它计算
    Public Sub 租金_ValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Vars("租金") = e.Sender.Value
    End Sub

    '保存租金递增：递增表的行写入tb_RentIncrease
    Public Sub SaveRentIncrease_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Foxtable.DataTable = DataTables("tb_RentIncrease")
        dt.DeleteFor("")
        For Each R As Foxtable.Row In Tables(e.Form.Name & "_租金递增").Rows
            Dim N As Foxtable.DataRow = dt.AddNew()
            N("递增比例") = R("递增比例")
            N("递增后金额") = R("递增后金额")
        Next
        dt.Save()
    End Sub

    '确认出租/预定/续约：出租管理当前房间的合同和租客，房间的出租状态、租客和电话
    '续约沿用在租合同的租客，原合同退租
    Public Sub btnSave_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Room As Foxtable.Row = Tables("出租管理_Table1").Current
        Dim Old As Foxtable.DataRow = DataTables("tb_RentManage").Find("RoomID='" & Room("ID") & "' and RentStatus='在租'")
        Dim Cust As Foxtable.DataRow
        If e.Sender.Text = "确认续约" AndAlso Old IsNot Nothing Then
            Cust = DataTables("tb_CustInfo").Find("ID='" & Old("CustID") & "'")
            Old("RentStatus") = "退租"
            Old.Save()
        Else
            Cust = DataTables("tb_CustInfo").AddNew()
            Cust("ID") = Functions.Execute("GenerateID", "租户ID")
        End If
        Cust("CustName") = e.Form.Controls("租客姓名").Value
        Cust("Tell") = e.Form.Controls("联系电话").Value
        Cust.Save()
        Dim Rent As Foxtable.DataRow = DataTables("tb_RentManage").AddNew()
        Rent("ID") = Functions.Execute("GenerateID", "合同ID")
        Rent("RoomID") = Room("ID")
        Rent("CustID") = Cust("ID")
        Rent("RentType") = "租客"
        Rent("RentStatus") = If(e.Sender.Text = "确认预定", "预定", "在租")
        Rent("SignType") = If(e.Sender.Text = "确认续约", "续约", "新签")
        Rent("StartDate") = e.Form.Controls("inday").Value
        Rent("EndDate") = e.Form.Controls("outDay").Value
        Rent("YafuType") = e.Form.Controls("押付方式").Value
        Rent("yajin") = e.Form.Controls("应收押金").Value
        Rent("zujin") = e.Form.Controls("租金").Value
        Rent.Save()
        Room("RentalStatus") = If(e.Sender.Text = "确认预定", "预定", "已租")
        Room("CustName") = Cust("CustName")
        Room("Tell") = Cust("Tell")
        Room.Save()
        e.Form.Close()
    End Sub

    '树中勾选的节点(没有勾选时为选中节点及其下级)中房间的条件，Col为房间ID列；都没有时为空(全部房间)
    Private Function TreeRooms(ByVal Form As Foxtable.WinForm.Form, ByVal Col As String) As String
        Dim Tree As Foxtable.WinForm.TreeView = Form.Controls("TreeView1")
        Dim Names As New List(Of String)
        AddNodeNames(Tree.Nodes, Names, False)
        If Names.Count = 0 AndAlso Tree.SelectedNode IsNot Nothing Then
            Names.Add(Tree.SelectedNode.Name)
            AddNodeNames(Tree.SelectedNode.Nodes, Names, True)
        End If
        If Names.Count = 0 Then Return ""
        Dim List As String = "('" & String.Join("','", Names) & "')"
        Dim Rooms As List(Of Foxtable.DataRow) = DataTables("tb_RoomInfo").Select("ID In " & List & " or GroupID In " & List)
        Return Col & " In ('" & String.Join("','", Rooms.Select(Function(r) CStr(r("ID")))) & "')"
    End Function

    Private Sub AddNodeNames(ByVal Nodes As Foxtable.WinForm.TreeNodeCollection, ByVal Names As List(Of String), ByVal All As Boolean)
        For Each Node As Foxtable.WinForm.TreeNode In Nodes
            If All OrElse Node.Checked Then Names.Add(Node.Name)
            AddNodeNames(Node.Nodes, Names, All)
        Next
    End Sub

    '日期列在Pre开头的开始、结束日期之间(含结束日)，且房间在树中所选房间内
    Private Function RangeFilter(ByVal Form As Foxtable.WinForm.Form, ByVal Pre As String, ByVal DateCol As String, ByVal RoomCol As String) As String
        Dim Rooms As String = TreeRooms(Form, RoomCol)
        Return DateCol & " >= #" & Format(Form.Controls(Pre & "Date_开始").Value, "yyyy-MM-dd") & "# and " & DateCol & " < #" & _
            Format(Form.Controls(Pre & "Date_结束").Value.AddDays(1), "yyyy-MM-dd") & "#" & If(Rooms = "", "", " and " & Rooms)
    End Function

    '合同表、客户表的一行：合同、房间和所在的区域-楼宇、楼层-房屋
    Private Function LeaseRow(ByVal T As Foxtable.DataTable, ByVal Rent As Foxtable.DataRow) As Foxtable.DataRow
        Dim R As Foxtable.DataRow = T.AddNew()
        Dim Place() As String = RoomPlace(Rent("RoomID"))
        R("RentID") = Rent("ID")
        R("RoomID") = Rent("RoomID")
        R("CustID") = Rent("CustID")
        R("GroupName") = Place(0)
        R("RoomName") = Place(1)
        R("StartDate") = Rent("StartDate")
        R("EndDate") = Rent("EndDate")
        Return R
    End Function

    '房间所在的区域-楼宇，和楼层-房屋名称
    Private Function RoomPlace(ByVal RoomID As String) As String()
        Dim Room As Foxtable.DataRow = DataTables("tb_RoomInfo").Find("ID='" & RoomID & "'")
        Dim Names As New List(Of String) From {Room("RoomName")}
        Dim G As Foxtable.DataRow = DataTables("tb_HousGroup").Find("ID='" & Room("GroupID") & "'")
        Do While G IsNot Nothing
            Names.Insert(0, G("GroupName"))
            G = DataTables("tb_HousGroup").Find("ID='" & G("ParentID") & "'")
        Loop
        Dim n As Integer = Math.Max(Names.Count - 2, 0)
        Return {String.Join("-", Names.Take(n)), String.Join("-", Names.Skip(n))}
    End Function
    '#End Region 出租管理

    '#Region 报表
    '#End Region 报表

    '#Region 楼房与房间
    '#End Region 楼房与房间
End Module
