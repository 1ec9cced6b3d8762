Option Compare Text
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable

Partial Public Module UserCode

'配置读写函数
'Args(0)=配置名称，Args(1)=写入的值或读取时的默认值，Args(2)=模式
'模式0：写入并返回写入的值；模式2：读取，没有该配置时返回默认值；模式3：读取记住的密码，原样返回
'配置保存在sys_Config表中，随数据一起保存
Function Config(ByVal Args() As Object) As Object
  Dim Table As Foxtable.DataTable = DataTables("sys_Config")
  Dim Name As String = Args(0)
  ' Quotes in the name are doubled so that a name with an apostrophe stays inside the filter
  ' literal. Find returns Nothing when no row matches, and each mode below handles that case.
  Dim Row As Foxtable.DataRow = Table.Find("Name='" & Name.Replace("'", "''") & "'")
  ' Mode 0 writes, and mode 3 returns the stored value untouched or "" when it is absent. Any
  ' other number, including the 2 that the callers in this module pass, reads the value with a
  ' fallback default.
  Select Case CInt(Args(2))
    Case 0
      If Row Is Nothing Then
        Row = Table.AddNew()
        Row("Name") = Name
      End If
      ' The value is always stored as text. A later read gets its type back from the default's
      ' type.
      Row("Value") = CStr(Args(1))
      Row.Save()
      ' Returns the argument as it was given, not the string that was saved.
      Return Args(1)
    Case 3
      If Row Is Nothing Then Return ""
      Return Row("Value")
    Case Else
      If Row Is Nothing Then Return Args(1)
      '按默认值的类型返回，不能转换时原样返回
      If Args(1) Is Nothing OrElse TypeOf Args(1) Is String Then Return Row("Value")
      Try
        ' CTypeDynamic converts the stored text to the default's runtime type. For example,
        ' Config("展开第一栋", False, 2) with "True" stored returns Boolean True, and a default of 0
        ' with "12" stored returns Integer 12.
        Return CTypeDynamic(Row("Value"), Args(1).GetType())
      Catch ex As InvalidCastException
        Return Row("Value")
      End Try
  End Select
End Function

'生成楼房树
'Args(0)=树控件，Args(1)=True时在楼层下列出房间
'根节点为区域，下级节点由GrounpTree按tb_HousGroup生成；配置"展开第一栋"为True时展开第一个区域
Function BuildTree(ByVal Args() As Object)
  Dim Tree As Foxtable.WinForm.TreeView = Args(0)
  ' Args(1) is optional, and a missing flag counts as False.
  Dim WithRooms As Boolean = Args.Length > 1 AndAlso Args(1) = True
  Tree.Nodes.Clear()
  ' Only in-use top-level groups, whose ParentID is '0', are taken, in GroupSort order. Each
  ' node's name is the group ID, which AddRoomNodes later matches against tb_RoomInfo.GroupID.
  For Each Row As Foxtable.DataRow In DataTables("tb_HousGroup").Select("[ParentID] = '0' and IsUseing=1", "GroupSort")
    Dim Node As Foxtable.WinForm.TreeNode = Tree.Nodes.Add(Row("ID"), Row("GroupName"), "Column.ico")
    Functions.Execute("GrounpTree", Node, "tb_HousGroup")
    ' Runs after GrounpTree has filled the children, because AddRoomNodes walks the child nodes
    ' that already exist.
    If WithRooms Then AddRoomNodes(Node)
  Next
  ' Mode 2 with a default of False means the tree stays collapsed while the setting has never been
  ' written.
  If Tree.Nodes.Count > 0 AndAlso Functions.Execute("Config", "展开第一栋", False, 2) Then
    Tree.Nodes(0).ExpandAll()
  End If
End Function

'在楼层节点下加入房间节点，节点名称为房间ID
Private Sub AddRoomNodes(ByVal Node As Foxtable.WinForm.TreeNode)
  For Each Child As Foxtable.WinForm.TreeNode In Node.Nodes
    ' Recursing first gives every descendant its rooms. Rooms are added to this node after the
    ' loop, so the new room nodes are not walked again.
    AddRoomNodes(Child)
  Next
  For Each Room As Foxtable.DataRow In DataTables("tb_RoomInfo").Select("GroupID = '" & Node.Name & "' and IsUseing=1", "RoomName")
    Node.Nodes.Add(Room("ID"), Room("RoomName"), "Room.ico")
  Next
End Sub

'选择房屋树节点：把选中节点的路径（区域 楼房 楼层 房间）记入Vars("rms")，供标题和随后的刷新使用
Function SelectRoomTree(ByVal Args() As Object)
  Dim Tree As Foxtable.WinForm.TreeView = Args(0)
  Dim Node As Foxtable.WinForm.TreeNode = Tree.SelectedNode
  Dim Title As String = ""
  Do While Node IsNot Nothing
    ' Prepends each ancestor's text while walking up to the root. For example, room 101 under
    ' floor 1F under building A under area 东区 gives "东区 A 1F 101", and Trim drops the trailing
    ' space left by the first step.
    Title = (Node.Text & " " & Title).Trim()
    Node = Node.ParentNode
  Loop
  ' With nothing selected the loop never runs, so the title stays empty.
  Vars("rms") = If(Title = "", "全部房屋", Title)
End Function

'勾选树节点时，下级节点跟随勾选
'Args(0)=节点，Args(1)=树控件
Function TreeCheckNode(ByVal Args() As Object)
  Dim Node As Foxtable.WinForm.TreeNode = Args(0)
  For Each Child As Foxtable.WinForm.TreeNode In Node.Nodes
    ' Each child copies the parent's state and then recurses through Functions.Execute, so the
    ' whole subtree follows. Args(1) is passed down unchanged.
    Child.Checked = Node.Checked
    Functions.Execute("TreeCheckNode", Child, Args(1))
  Next
End Function

'演示账号检查：当前登录的是sys_anli中的演示账号时，提示后返回True
Function Yanshi(ByVal Args() As Object) As Boolean
  Dim Cases As Foxtable.DataTable = Functions.Execute("_SQLCommand", "SAAS_Users", "select * from {sys_anli}", "ER")
  ' Returns False, letting the operation go ahead, when the login is not listed as a 演示 account.
  If Cases.Find("Type='演示' and LoginName='" & User.Name.Replace("'", "''") & "'") Is Nothing Then Return False
  MessageBox.Show("演示账号不能进行此操作,请注册后使用!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
  Return True
End Function

'打印表格
'Args(0)=表，Args(1)=标题(为空时用表名)，Args(2)=副标题
Function PrintTable(ByVal Args() As Object)
  Dim T As Foxtable.Table = Args(0)
  Dim Doc As New Foxtable.PrintDoc
  ' CStr of Nothing is "", so a missing title also falls back to the table name.
  Doc.Lines.Add(If(CStr(Args(1)) = "", T.Name, Args(1)))
  If CStr(Args(2)) <> "" Then Doc.Lines.Add(Args(2))
  Dim Cols As List(Of Foxtable.Col) = T.Cols.Where(Function(c) c.Visible AndAlso Not c.Name.StartsWith("_")).ToList()
  Doc.Lines.Add(String.Join(vbTab, Cols.Select(Function(c) c.Caption)))
  For Each R As Foxtable.Row In T.Rows
    Doc.Lines.Add(String.Join(vbTab, Cols.Select(Function(c) CStr(R(c.Name)))))
  Next
  '合计行：第一列写合计，GrandTotal列为各行之和
  If T.GrandTotal Then Doc.Lines.Add(String.Join(vbTab, Cols.Select(Function(c, i) If(i = 0, "合计", If(c.GrandTotal, CStr(T.Rows.Sum(Function(R) Val(CStr(R(c.Name))))), "")))))
  Functions.Execute("AXIMN4Gy2cOlf5yVY", Doc, "基础预览")
End Function

'押金收据：只打印押金项目和金额，不打印单号标题和日期
Function PrintYaJin(ByVal Args() As Object)
  Dim Doc As New Foxtable.PrintDoc
  Doc.Lines.Add("押金收据")
  AddBillLines(Doc)
  Functions.Execute("AXIMN4Gy2cOlf5yVY", Doc, PrintMode())
End Function

'打印一张收据：单号、日期、各收费项目和合计
'Args(0)=True时打印收款人、收款单位和收据备注
Function PrintOneTick(ByVal Args() As Object)
  Dim Doc As New Foxtable.PrintDoc
  ' The date comes from the first row with this serial, and the date line is left out when there
  ' is none.
  Dim Bill As Foxtable.DataRow = DataTables("tb_Bill").Find("Serial='" & Vars("Serial") & "'")
  Doc.Lines.Add("收款收据")
  Doc.Lines.Add("单号: " & Vars("Serial"))
  If Bill IsNot Nothing Then Doc.Lines.Add("日期: " & Format(Bill("AddDate"), "yyyy-MM-dd"))
  AddBillLines(Doc)
  If Args.Length > 0 AndAlso Args(0) = True Then
    Doc.Lines.Add("收款人: " & Functions.Execute("Config", "收款人", "", 2))
    Doc.Lines.Add("收款单位: " & Functions.Execute("Config", "收款单位", "", 2))
    Doc.Lines.Add(Functions.Execute("Config", "收据备注", "", 2))
  End If
  Functions.Execute("AXIMN4Gy2cOlf5yVY", Doc, PrintMode())
End Function

'当前账单(Vars("Serial"))的收费项目和合计
Private Sub AddBillLines(ByVal Doc As Foxtable.PrintDoc)
  Dim Filter As String = "Serial='" & Vars("Serial") & "'"
  For Each Line As Foxtable.DataRow In DataTables("tb_Bill").Select(Filter)
    Doc.Lines.Add(Line("CostName") & vbTab & Format(Line("Subtotal"), "0.00"))
  Next
  ' With no matching rows Compute gives no number, and appending "" before Val turns that into 0,
  ' so "0.00" is printed.
  Doc.Lines.Add("合计" & vbTab & Format(Val(DataTables("tb_Bill").Compute("sum(Subtotal)", Filter) & ""), "0.00"))
End Sub

'记账管理中选择的打印方式，未打开时为基础预览
Private Function PrintMode() As String
  ' The form is checked for both existence and being open before its control is read.
  If Forms.Contains("记账管理") AndAlso Forms("记账管理").Opened Then
    Dim Mode As String = Forms("记账管理").Controls("打印操作").Text
    If Mode = "PDF预览" OrElse Mode = "自动打印" Then Return Mode
  End If
  Return "基础预览"
End Function

'检查升级：读取网站的版本文件，与本地Version.txt比较
'有新版本返回"有升级"，没有返回"无升级"，连不上网站时无法判断，返回""
Function _Update(ByVal Args() As Object) As String
  Dim readPath As String = "http://www.lorvedex.com/sour/update/"
  ' A failed check returns "", which the caller can tell apart from both upgrade answers.
  If Foxtable.TryConnectHost("www.lorvedex.com") = False OrElse Not Network.Ping("www.lorvedex.com") Then
    Return ""
  End If
  Dim mydir As String = ProjectPath & "update\"
  ' The folder must exist before DownloadFile writes into it.
  If FileSys.DirectoryExists(mydir) = False Then
    FileSys.CreateDirectory(mydir)
  End If
  Network.DownloadFile(readPath & "Version.txt", mydir & "Version.txt", "", "", False, 10000)
  Dim NewVersion As String = FileSys.ReadAllText(mydir & "Version.txt").Trim()
  Dim OldVersion As String = FileSys.ReadAllText(ProjectPath & "Version.txt").Trim()
  ' Version compares each part as a number, so "1.10" is newer than "1.9", unlike a plain string
  ' comparison.
  If New Version(NewVersion) > New Version(OldVersion) Then
    Return "有升级"
  End If
  Return "无升级"
End Function

'把工程的各表保存到数据源
Function RefreshToServer(ByVal Args() As Object)
  For Each Table As Foxtable.DataTable In DataTables
    ' Saves every table in the project, in the collection's order.
    Table.Save()
  Next
End Function

End Module
