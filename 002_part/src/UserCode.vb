Option Compare Text
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.ShareLibriay


''' <summary>
''' Each function reads its inputs by position from the Object array Args, so every caller,
''' including the Functions.Execute calls inside this module, must pass values in the order that
''' function reads them.
''' </summary>
Public Module UserCode

'填充数据
Function AE38f97QGlwHkm7On(ByVal Args() As Object)
  Dim SQL, TableName As String
  TableName = Args(0)
  SQL = Args(1)
  ' Rows matching the condition are removed from the local table first and then loaded again with
  ' AppendLoad, so repeated calls refresh those rows instead of adding second copies.
  DataTables(TableName).RemoveFor(SQL)
  DataTables(TableName).AppendLoad(SQL, True)
End Function


''解决项目日期计算问题
Function _Dates(ByVal Args() As Object) As Object

  Dim Item

  Item = Args(0) '输入项
  ' Only these two keywords are recognised; any other input leaves the return value unset, so the
  ' caller receives Nothing.
  Select Case Item
    Case "本月头"
      _Dates = New DateTime(Date.Today.Year, Date.Today.Month, 1)
    Case "本月尾"
      ' DaysInMonth accounts for month length and leap years, so a February in a leap year ends on
      ' day 29.
      _Dates = New DateTime(Date.Today.Year, Date.Today.Month, DateTime.DaysInMonth(Date.Today.Year, Date.Today.Month))
  End Select

End Function


'获取一条记录
'版本：1.1.0
'Args(0)=表名，Args(1)=条件，Args(2)=排序，Args(3)=跳过的记录数
'如果不设置Args(3)参数，那么该参数默认为0，此时函数获取是的符合条件排序后的第一条记录。
Function AWQv40R0rF6nD4gl7(ByVal Args() As Object)
  Dim Table As Foxtable.DataTable = DataTables(Args(0))
  Dim Filter As String = Args(1)


  ' When rows are already loaded, the IDs held locally are joined into a quoted list, so
  ' AppendLoad fetches only matching rows not yet present; for example, IDs a|b become 'a','b' and
  ' the load condition becomes [ID] not In ('a','b') and the filter.
  If Table.DataRows.Count > 0 Then
    Dim str As String = Table.GetComboListString("ID")
    str = "'" & str.Replace("|", "','") & "'"
    Table.AppendLoad("[ID] not In (" & str & ") and " & Filter, True)
  Else
    ' With an empty table, the filter becomes the table's LoadFilter and a normal Load fills it,
    ' and that LoadFilter stays set on the table afterwards.
    Table.LoadFilter = Filter
    Table.Load()
  End If

  Dim R As Foxtable.DataRow
  ' The argument count selects the Find overload: two arguments take the first match, three add
  ' the sort order in Args(2), and four also pass Args(3) as the number of matches to skip; any
  ' other count returns Nothing.
  If Args.Count = 2 Then
    R = Table.Find(Filter)
  End If
  If Args.Count = 3 Then
    R = Table.Find(Filter, Args(2))
  End If
  If Args.Count = 4 Then
    R = Table.Find(Filter, Args(2), Args(3))
  End If
  Return R

End Function


Function _Process(ByVal Args() As Object)
  Dim P As New Foxtable.Process
  P.File = Args(0)
  ' Passing any second argument, whatever its value, switches the verb to Print; with one argument
  ' the file is opened with its default program.
  If Args.Count > 1 Then
    P.Verb = "Print"
  End If
  P.Start()
End Function



''数据库连接，自定义SQL指令（带查询）
Function _SQLCommand(ByVal Args() As Object)
  Dim ConnStr As String = Args(0)
  Dim SQL As String = Args(1)
  Dim Ques As String = Args(2)
  Dim Cmd As New SQLCommand
  Dim Ret As Object
  ' An empty connection name leaves the command on its default connection.
  If ConnStr <> "" Then Cmd.ConnectionName = ConnStr
  Cmd.CommandText = SQL
  ' Ques names the execution method: ES calls ExecuteScalar, EV ExecuteValues, EN ExecuteNonQuery
  ' and ER ExecuteReader(True); an unrecognised code executes nothing and returns Nothing.
  Select Case Ques
    Case "ES"
      Ret = Cmd.ExecuteScalar
    Case "EV"
      Ret = Cmd.ExecuteValues
    Case "EN"
      Ret = Cmd.ExecuteNonQuery
    Case "ER"
      Ret = Cmd.ExecuteReader(True)
  End Select
  Return Ret
End Function


'主界面显示事件
'版本：1.1.0
'Args(0)=面板，Args(1)=窗口名称
Function ArQ0Q1MaWK0ACMeHA(ByVal Args() As Object)
  Dim mypanel As Foxtable.WinForm.Panel = Args(0)

  Dim mForm As Foxtable.WinForm.Form '自定义窗体

  mForm = Forms(Args(1))
  ' The form is shown far outside the visible screen area, so it does not appear in view before it
  ' is moved into the panel.
  mForm.Show(-1000, -1500)
  ' WinForms refuses to add a top-level form to another control's Controls collection, so TopLevel
  ' must be False before the Add below.
  mForm.BaseForm.TopLevel = False
  mForm.BaseForm.FormBorderStyle = FormBorderStyle.None
  mForm.BaseForm.Dock = DockStyle.Fill

  ' Clearing first means the panel only ever hosts the most recently requested form.
  mypanel.BaseControl.Controls.Clear()
  mypanel.BaseControl.Controls.Add(mForm.BaseForm)

End Function



'功能：自动生成ID号函数
Function GenerateID(ByVal Args() As Object)
  Dim idKind = Args(0)

  Select Case idKind
    Case "用户ID"
      ' User IDs end with today's date and Args(1) formatted to four digits, so 7 gives 0007;
      ' every other kind reads only Args(0).
      Return "user-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMdd") & "-" & Format(Args(1), "0000")
    Case "楼房ID"
      Return "buld-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "房间ID"
      Return "room-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "费用项目ID"
      Return "cost-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "房间费用ID"
      Return "fee-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "合同ID"
      Return "rent-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "租户ID"
      Return "cust-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "收费记录ID"
      Return "bill-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHH")
    Case "收费流水号"
    Case "抄表记录ID"
      ' Meter reading IDs carry the time down to the second, while the other kinds stop at the
      ' hour, so their uniqueness within an hour rests on the random segments.
      Return "meter-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Rand.NextString(3) & "-" & Format(Date.Now, "yyyyMMddHHmmss")


  End Select
End Function

Function GrounpTree(ByVal Args() As Object)
  '获取树状结构节点函数
  ' *****把所有节点一直展开；此函数外面需要调用函数
  '*****第一个参数为树节点；第二个参数为数据表名称

  Dim Mynode As Foxtable.WinForm.TreeNode = Args(0)
  Dim table1 As Foxtable.DataTable = DataTables(Args(1))
  ' Only active children of this node are taken, matched by ParentID against the node's Name and
  ' ordered by GroupSort; each new node is keyed by the row's ID, which in turn becomes the
  ' ParentID looked up on the next level.
  Dim rows As List(Of Foxtable.DataRow) = table1.Select("[ParentID] = '" & (Mynode.Name) & "' and IsUseing=1", "GroupSort")

  For Each myrow As Foxtable.DataRow In rows
    Dim myNode2 As Foxtable.WinForm.TreeNode = Mynode.Nodes.Add(myrow("ID"), myrow("GroupName"), "Column.ico")

    ' The recursive call builds the tree depth first and ends on rows that have no children.
    Functions.Execute("GrounpTree", myNode2, Args(1)) '调用自身函数，把打开的节点名称输进来

  Next

End Function


'显示系统帮助文件
'版本：1.1.0
'Args(0)=帮助文件名称，Args(1)=是否打开标记
'更新文件，包括帮助
Function OpenHelpFile(ByVal Args() As Object)
  Dim mydir As String = ProjectPath & "help\"
  Dim Files As String = Args(0)
  ' The name must resolve inside the help folder before anything is downloaded or opened.
  If Not IsInsideFolder(mydir, Files) Then
    Return Nothing
  End If
  Dim readPath As String = "https://www.lorvedex.com/sour/helpFile/"
  ' Both the host connection test and the ping must succeed; otherwise the function returns
  ' Nothing without opening even a local copy.
  If Foxtable.TryConnectHost("www.lorvedex.com") = True Then
    If Not Network.Ping("www.lorvedex.com") Then
      Return Nothing
    End If
  Else
    Return Nothing
  End If
  Dim Mydate As Date
  Dim Mydate2 As Date
  If FileSys.DirectoryExists(mydir) = False Then
    FileSys.CreateDirectory(mydir)
  End If
  ' Version.txt is the local record of help file versions and is fetched only when it is missing.
  If FileSys.FileExists(mydir & "Version.txt") = False Then
    Network.DownloadFile(readPath & "Version.txt", mydir & "Version.txt")
  End If
  ' A missing help file is downloaded directly; an existing one is checked against a freshly
  ' downloaded Version1.txt.
  If FileSys.FileExists(mydir & Files) = False Then
    Network.DownloadFile(readPath & Files, mydir & Files)
  Else
    Network.DownloadFile(readPath & "Version.txt", mydir & "Version1.txt", "", "", False, 10000)
    Dim Path1 = FileSys.ReadAllText(mydir & "Version.txt")
    Dim Path2 = FileSys.ReadAllText(mydir & "Version1.txt")
    ' Each line has the form name_date; lines are joined with | and split, and the first line
    ' starting with the file name supplies the date that follows its first underscore.
    Path1 = Path1.Replace(vbCrLf, "|")
    Path2 = Path2.Replace(vbCrLf, "|")
    Dim oldPath() As String = Path1.Split("|")
    For Each oldpa As String In oldPath
      If oldpa.StartsWith(Files) Then
        Mydate = oldpa.Split("_")(1)
        Exit For
      End If
    Next
    Dim newPath() As String = Path2.Split("|")
    For Each newpa As String In newPath
      If newpa.StartsWith(Files) Then
        Mydate2 = newpa.Split("_")(1)
        Exit For
      End If
    Next
    ' Only a newer remote date triggers replacement: the file is deleted and downloaded again, and
    ' its entry in the local version text is rewritten with the new date before saving.
    If Mydate2 > Mydate Then
      FileSys.DeleteFile(mydir & Files)
      Network.DownloadFile(readPath & Files, mydir & Files, "", "", False, 10000)
      Path1 = Path1.Replace(Files & "_" & Mydate, Files & "_" & Mydate2)
      Path1 = Path1.Replace("|", vbCrLf)
      FileSys.WriteAllText(mydir & "Version.txt", Path1)
    End If
    FileSys.DeleteFile(mydir & "Version1.txt")
  End If
  ' The file is passed to _Process as its only argument, so it is opened rather than printed.
  If Args(1) = True Then
    Functions.Execute("_Process", mydir & Files)
  End If

End Function


Private Function IsInsideFolder(ByVal baseDir As String, ByVal fileName As String) As Boolean
  Try
    ' Both paths are made absolute so that .. segments resolve, and the trailing separator stops a
    ' sibling folder such as help2 from passing the prefix test; for example, ..\x.txt resolves
    ' outside the folder and gives False, and any path error also gives False.
    Dim baseFull As String = System.IO.Path.GetFullPath(baseDir)
    If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
      baseFull &= System.IO.Path.DirectorySeparatorChar
    End If
    Dim fullPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseFull, fileName))
    Return fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
  Catch ex As Exception
    Return False
  End Try
End Function


'**自定义函数 隐藏指定窗体以外的已打开窗体
'Args(0)  '窗体名称
Function AidwjClwV8WgrU1qd(ByVal Args() As Object)

  For Each Myform As Foxtable.WinForm.Form In Forms
    ' Every open form other than the named one is closed and reopened at Integer.MaxValue
    ' coordinates, which keeps it open but places it out of view.
    If Myform.Opened = True And Myform.Name <> Args(0) Then
      Myform.Close()
      Myform.Open(Integer.MaxValue, Integer.MaxValue) '隐藏主界面
    End If

  Next

End Function

'统计欠费房间数
Function TJ_qianfei(ByVal Args() As Object)
  Dim mylist As New List(Of Foxtable.DataRow)
  Dim mytime As Date
  Dim myrentinfor As Foxtable.DataRow
  Dim myitems As New List(Of String)
  Dim roominfors As New List(Of Foxtable.DataRow)
  ' Only rooms with IsUseing=1 and a contract whose status is 在租 are checked, and a room is
  ' counted once however many of its fees are due, so the result is a number of rooms, not of
  ' fees.
  roominfors = DataTables("tb_RoomInfo").Select("IsUseing=1")

  For Each row1 As Foxtable.DataRow In roominfors
    myrentinfor = DataTables("tb_RentManage").Find("RoomID='" & row1("ID") & "' and RentStatus='在租'")
    If myrentinfor Is Nothing Then
      Continue For
    End If
    mylist = DataTables("tb_RoomCost").Select("RoomID='" & row1("ID") & "' and CostSelect=1")
    For Each row3 As Foxtable.DataRow In mylist
      ' The latest normal bill, by Enddate descending, for this room, cost name and contract
      ' decides whether the fee is due.
      Dim mybill As Foxtable.DataRow = DataTables("tb_Bill").Find("[roomID] = '" & row1("ID") & "' and [CostName] = '" & row3("CostName") & "'and rentID =  '" & myrentinfor("ID") & "' and  State = '正常'", " Enddate DESC")
      Select Case row3("CostType")
        Case "押金"
          ' A deposit counts as owed only when no bill exists for it at all.
          If mybill Is Nothing Then '有押金没有收，或者没有收押金
            If Not myitems.Contains(row1("ID")) Then myitems.Add(row1("ID"))
          End If
        Case Else '非押金的费项
          If Not mybill Is Nothing Then '有收过
            mytime = mybill("Enddate")
            ' For 后收费 fees the due date is the paid-up Enddate plus CostCycle months; for example,
            ' an Enddate at the end of March with a cycle of 1 becomes the end of April, and the
            ' room counts only once that date is before Today.
            If row3("FeeAging") = "后收费" Then
              mytime = mytime.AddMonths(row3("CostCycle"))
            End If
            If mytime < Today Then
              If Not myitems.Contains(row1("ID")) Then myitems.Add(row1("ID"))
            End If
          Else '没有收
            ' Without any bill, a 后收费 fee falls due one cycle after the contract StartDate.
            If row3("FeeAging") = "后收费" Then
              mytime = myrentinfor("StartDate")
              mytime = mytime.AddMonths(row3("CostCycle"))
              If mytime < Today Then
                If Not myitems.Contains(row1("ID")) Then myitems.Add(row1("ID"))
              End If
            Else
              ' Any other FeeAging with no bill counts as owed at once.
              If Not myitems.Contains(row1("ID")) Then myitems.Add(row1("ID"))
            End If
          End If
      End Select

    Next


  Next
  Return myitems.Count
End Function


Function Tosite(ByVal Args() As Object)
  Dim P As New Foxtable.Process
  ' An empty argument opens a fixed home page instead of the given address.
  If Args(0) = "" Then
    P.File = "http://lorvedex.com"
  Else
    P.File = Args(0)
  End If
  P.Start()

End Function

'加载网页函数:禁用右键菜单、脚本错误提示和滚动条
Function web(ByVal Args() As Object)
  Dim WebBrowser As Foxtable.WinForm.WebBrowser = Args(0)
  Dim B As System.Windows.Forms.WebBrowser = WebBrowser.BaseControl
  ' These settings are applied to the underlying WinForms control before Address is set, so the
  ' page loads with them already in effect.
  B.ScriptErrorsSuppressed = True
  B.IsWebBrowserContextMenuEnabled = False
  B.ScrollBarsEnabled = False
  WebBrowser.Address = Args(1)

End Function


'打印或预览
'版本:1.1.0
'Args(0)=PrintDoc对象，Args(1)=执行类型
Function AXIMN4Gy2cOlf5yVY(ByVal Args() As Object)

  Dim Pdoc As Foxtable.PrintDoc = Args(0)

  Select Case CStr(Args(1))
    Case "基础预览"
      Pdoc.Preview()
    Case "PDF预览"
      ' The PDF folder is deleted and created again on each call, so only the newest exported
      ' document stays on disk.
      Dim mydir As String = ProjectPath & "单据PDF文件\"

      If FileSys.DirectoryExists(mydir) Then
        FileSys.DeleteDirectory(mydir, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
      End If
      FileSys.CreateDirectory(mydir)
      Dim FileName As String = mydir & "费用单据-" & Format(Date.Now, "yyyy-MM-dd-HHmmss") & ".PDF"

      Pdoc.SavePDF(FileName)
      ' Opening is skipped when SavePDF did not produce the file.
      If FileSys.FileExists(FileName) Then
        Dim P As New Foxtable.Process
        P.File = FileName
        P.Start()
      End If

    Case "自动打印"
      Pdoc.Print()
  End Select


End Function


Function DrawCellButton(ByVal Args() As Object)
  Dim e = Args(0) '数据绘制事件参数

  If e.Row.IsGroup = True Then '如果当前行是分组行直接退出
    Return Nothing
  End If
  Dim myadd, myminus As Image
  myadd = GetImage(Args(1))
  myminus = GetImage(Args(2))
  ' The size is taken from the first image only, so both images are expected to have the same
  ' dimensions.
  Dim Height, Width, Left, Top As Integer
  Height = myadd.Height
  Width = myadd.Width
  ' Args(3) and Args(4) optionally give the offsets inside the cell; otherwise the image is
  ' centred, so a 16-pixel image in a 100 by 32 cell is drawn at 42, 8.
  If Args.Length >= 4 Then
    Left = Args(3)
  Else
    Left = (e.width - Width) / 2
  End If
  If Args.Length >= 5 Then
    Top = Args(4)
  Else
    Top = (e.height - Height) / 2
  End If

  e.StartDraw()
  ' The image from Args(2) replaces the one from Args(1) while the mouse is over the cell.
  If e.MouseHover = False Then
    e.Graphics.DrawImage(myadd, e.x + Left, e.y + Top)
  Else
    e.Graphics.DrawImage(myminus, e.x + Left, e.y + Top)
  End If

  e.EndDraw()
  e = Nothing
End Function


'表格自定义函数
'版本:1.1.0
Function DrowTable(ByVal Args() As Object)
  '调整表格控件格式
  Dim T As Table = Tables(Args(0))

  T.UseVisualStyle = False
  T.ListMode = True
  T.FocusRect = False
  T.Grid.ScrollBars = ScrollBars.Both '显示表格滚动条
  T.Grid.Styles.Normal.Border.Color = Color.Lavender
  T.Grid.Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted
  T.Grid.Styles.Normal.Border.Width = 1
  T.Grid.Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both
  T.Grid.Styles.EmptyArea.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
  T.Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
  '设置行标题的颜色
  T.Grid.Styles("UnchangedRowHeader").ForeColor = Color.Black
  T.Grid.Styles("UnchangedRowHeader").BackColor = Color.White
  T.Grid.Styles("AddedRowHeader").ForeColor = Color.DarkGray
  T.Grid.Styles("AddedRowHeader").BackColor = Color.White
  '设置表头的背景色
  T.Grid.Styles("Fixed").ForeColor = Color.Black
  T.Grid.Styles("Fixed").BackColor = Color.Gainsboro
  '设置Normal格式背景格式
  T.Grid.Styles("Normal").BackColor = Color.White
  T.Grid.Styles("Normal").ForeColor = Color.Black
  '设置空白区域样式
  T.Grid.Styles("EmptyArea").BackColor = Color.White
  '设置合计行背景颜色
  T.Grid.Styles("GrandTotal").BackColor = Color.PaleGreen
  '设置当前行的背景颜色
  T.Grid.Styles("CurrentRow").BackColor = System.Drawing.Color.Beige
  T.Grid.Styles("CurrentRow").ForeColor = Color.Black
  ' The font size is the result of Functions.Execute("Config", "TableFontSize", 10, 2), which must
  ' be numeric for the Font constructor.
  T.Font = New Font("微软雅黑", Functions.Execute("Config", "TableFontSize", 10, 2))
  T.DefaultRowHeight = 32
  T.SetHeaderRowHeight(22, 26)

  T.ExtendLastCol = True
  T.EnterKeyActionDown = True

  ' Cells and headers of every column are centred.
  For Each mycol As Col In T.Cols
    mycol.TextAlign = Foxtable.TextAlignEnum.Center
    mycol.TextAlignFixed = Foxtable.TextAlignEnum.Center
  Next

  T = Nothing
End Function

'地址生成函数
'版本：1.1.0
Function AiPLTFGslLXyYO8V9(ByVal Args() As Object) 'args(0)=房间ID
  Dim MyTable As Foxtable.DataTable = DataTables("tb_RoomInfo")
  Dim MyTable2 As Foxtable.DataTable = DataTables("tb_HousGroup")

  Dim roomID As String = Args(0)

  Dim Myrow As Foxtable.DataRow
  ' The address climbs tb_HousGroup through ParentID: the room's group gives 'group-room', that
  ' group's parent gives 'parent group-room', and with 开启分区模式 on one more level is added with '-';
  ' every level must exist, or a Find returns Nothing and the next lookup fails.
  Myrow = DataTables("tb_RoomInfo").Find("ID='" & roomID & "'") '获取对象房间名称
  Dim Mystr As String = Myrow("RoomName")

  '获取对象所属楼房
  Myrow = DataTables("tb_HousGroup").Find("ID='" & Myrow("GroupID") & "'")
  Mystr = Myrow("GroupName") & "-" & Mystr
  Myrow = DataTables("tb_HousGroup").Find("ID='" & Myrow("ParentID") & "'")
  Mystr = Myrow("GroupName") & " " & Mystr
  If Functions.Execute("Config", "开启分区模式", False, 2) Then
    Myrow = DataTables("tb_HousGroup").Find("ID='" & Myrow("ParentID") & "'")
    Mystr = Myrow("GroupName") & "-" & Mystr
  End If
  Return Mystr
End Function

Function TopicLinkICO(ByVal Args() As Object)

  Dim MyBar As Foxtable.WinForm.TopicBar = Args(0)
  Dim MyLink As WinForm.TopicLink = Args(1) '被点击的对象
  Dim Mypaga As WinForm.TopicPage
  Dim Mylink2 As WinForm.TopicLink
  ' Every link on every page is reset to Option.ico first, so afterwards only the clicked link
  ' shows Accept.ico.
  For Each Mypaga In MyBar.Pages '修改所有对象的打开图标
    For Each Mylink2 In Mypaga.Links
      Mylink2.ImageFile = "Option.ico"
    Next
  Next
  MyLink.ImageFile = "Accept.ico"
End Function

Function Au4XI9aSDCCXe3tZ0(ByVal Args() As Object)

  Dim e As Object = Args(1)
  Dim i, CellHeight As Integer
  Dim MyTable As Foxtable.Table '获取表格对象
  Dim Mygrid As C1.Win.C1FlexGrid.C1FlexGrid '表格控件对象
  Dim My2Grid As C1.Win.C1FlexGrid.C1FlexGrid '表格控件对象
  Dim Mystyle As C1.Win.C1FlexGrid.CellStyle '控件style
  Dim Location As Point '坐标

  If Args(0).Name = "" Then '不存在表格返回空
    Return Nothing
  End If

  If Tables.Contains(Args(0).Name) = False Then '不存在表格返回空
    Return Nothing
  End If

  ' Args(0) is the grid control, and its Name must match a table so that the GrandTotal settings
  ' can be read from it.
  MyTable = Tables(Args(0).Name)

  If MyTable.GrandTotal = False Then
    If Args(0).Controls.ContainsKey("Myhuizong") Then   '如果存在汇总表格删除
      Args(0).Controls.RemoveByKey("Myhuizong")
    End If
    Return Nothing
  End If


  ' If the last row starts above the height minus two row heights, the real total row is visible,
  ' so the floating copy is removed; for example, a 300-pixel grid with 30-pixel rows keeps the
  ' copy only once the last row starts at 240 or lower.
  If Args(0).Rows(Args(0).Rows.count - 1).Top < Args(0).Height - Args(0).Rows(Args(0).rows.count - 1).Height * 2 Then
    '如果合计行，

    If Args(0).Controls.ContainsKey("Myhuizong") Then   '如果存在汇总表格删除
      Args(0).Controls.RemoveByKey("Myhuizong")
    End If

    Return Nothing
  End If

  '获取合计行的高度
  CellHeight = Args(0).rows(Args(0).rows.count - 1).Height '获取合计行的高度
  ' A height of -1 stands for the default size, so the displayed height is used instead.
  If CellHeight = -1 Then CellHeight = Args(0).rows(Args(0).rows.count - 1).HeightDisplay

  Dim Bottom

  Bottom = Args(0).Height - 1

  '如果有滚动条
  If Args(0).ScrollBarsVisible = ScrollBars.Horizontal _
  OrElse Args(0).ScrollBarsVisible = ScrollBars.Both Then
    ' Nineteen pixels are left free for a horizontal scroll bar, and the copy's width is likewise
    ' nineteen pixels less than the grid's.
    Bottom = Bottom - 19
  End If
  '获取表格控件指向，
  If Args(0).Controls.ContainsKey("Myhuizong") = False Then
    ' The totals grid named Myhuizong is created only once; later calls find it by key and only
    ' reposition and refill it, and row 0 is given zero height so that only row 1 shows.
    My2Grid = New C1.Win.C1FlexGrid.C1FlexGrid '定义汇总表格对象
    With My2Grid
      .Name = "Myhuizong"
      .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
      .Cols.Count = Args(0).Cols.Count
      .Rows.Count = 2
      .Rows(0).Height = 0  '隐藏第一行
      .Enabled = False '禁用表头点击
    End With

    Args(0).Controls.add(My2Grid)

  End If
  Mygrid = Args(0).Controls("Myhuizong")
  If Args(0).ScrollBarsVisible = ScrollBars.None _
  OrElse Args(0).ScrollBarsVisible = ScrollBars.Vertical Then
    Mygrid.ScrollBars = ScrollBars.Vertical  '如果父控件不显示滚动条，那么子控件显示垂直滚动条
  Else
    Mygrid.ScrollBars = ScrollBars.None  '取消底部的滚动条
  End If
  With Mygrid
    .Left = 0
    .Top = Bottom - CellHeight - 1
    .Width = Args(0).width - 19
    .Height = CellHeight + 2
    .Rows(1).Height = CellHeight '设置表格高
  End With

  '增加一个Fixed的样式
  Mystyle = Mygrid.Styles.Add("LightBlue")
  Mystyle.BackColor = Color.PaleGreen

  '汇总表格的所有列宽和控件相同
  For i = 0 To Args(0).Cols.count - 1
    If Args(0).Cols(i).width = -1 Then
      Mygrid.Cols(i).Width = Args(0).Cols.DefaultSize '父表格的默认
    Else
      Mygrid.Cols(i).Width = Args(0).Cols(i).width
    End If
    Mygrid.Cols(i).Style = Args(0).Cols(i).Style
    If i > 0 Then Mygrid.SetCellStyle(1, i, Mystyle)
    Mygrid.Cols(i).Visible = Args(0).Cols(i).Visible
  Next
  Mygrid.Cols.Frozen = Args(0).Cols.Frozen

  ' Copying ScrollPosition keeps the totals scrolled sideways in step with the grid.
  Mygrid.ScrollPosition = Args(0).ScrollPosition

  '循环，如果父控件的列汇总属性为True ，那么设置值
  Mygrid(1, 1) = "合计"

  ' Grid column i maps to table column i-1, and column 1 holds the label, so totals start at
  ' column 2; a column with GrandTotal gets the sum of rows 0 through Rows.Count-2, which leaves
  ' out the last row.
  For i = 2 To Args(0).Cols.count - 1
    If MyTable.Cols(i - 1).GrandTotal = True Then
      Mygrid(1, i) = Args(0).Aggregate(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, i, Args(0).Rows.count - 2, i, 1)
    Else
      Mygrid(1, i) = Nothing
    End If
  Next

End Function


End Module
