' Dictionary lists, options saved by name, lock, backup, start with the system,
' login helpers and developer switches, driven through the forms as the start drives them.
Imports Foxtable

''' <summary>
''' These tests share the "project" collection, so they do not run in parallel with the other tests
''' that reopen the project.
''' </summary>
<Collection("project")>
Public Class SettingsTests
    Inherits HostCulture

    ''' <summary>
    ''' The opened copy's folder, which the backup test uses for the folders it creates.
    ''' </summary>
    Private ReadOnly _folder As String

    Public Sub New()
        _folder = TestProject.OpenCopy()
    End Sub

    Private Shared Function Setting(name As String, Optional fallback As Object = "") As Object
        ' These tests read settings with mode 2 and store them with mode 0 (as in the calls
        ' below). The fallback is the value the assertions expect when the name has no stored
        ' value.
        Return Functions.Execute("Config", name, fallback, 2)
    End Function

    <Fact>
    Public Sub ManageEntryRestoresTheValueAndEditsThatList()
        ' DropDownOpening loads the list, and choosing 管理... opens 字典管理 titled with the list's
        ' name.
        Act("open 基本设置", "event 基本设置.证件类型 DropDownOpening", "set 基本设置.证件类型 管理...")
        Assert.True(Forms("字典管理").Opened)
        Assert.Equal("证件类型", Forms("字典管理").Text)
        ' The list is saved as one text with entries separated by |.
        Dim shown = Act("set 字典管理.TextBox1 身份证|护照", "click 字典管理.保存")
        Assert.Equal({"保存成功!"}, shown)
        Act("event 基本设置.证件类型 DropDownOpening", "set 基本设置.证件类型 护照")
        ' Once reloaded, the combo offers the saved entries with 管理... appended at the end.
        Assert.Equal("身份证|护照|管理...", Forms("基本设置").Controls("证件类型").ComboList)
        Act("close 字典管理", "event 基本设置.证件类型 DropDownOpening", "set 基本设置.证件类型 管理...")
        ' Choosing 管理... again returns the combo to its previous value, 护照, while the dictionary
        ' form shows the stored list.
        Assert.Equal("护照", Forms("基本设置").Controls("证件类型").Value)
        Assert.Equal("身份证|护照", Forms("字典管理").Controls("TextBox1").Value)
        ' the other combos keep their lists under their own name, 出租方式 under 与租户关系
        Functions.Execute("Config", "户型", "一室|两室", 0)
        Act("event 基本设置.户型 DropDownOpening", "set 基本设置.户型 管理...")
        Assert.Equal({"户型", "一室|两室"}, {Forms("字典管理").Text, Forms("字典管理").Controls("TextBox1").Value})
        Act("event 基本设置.出租方式 DropDownOpening", "set 基本设置.出租方式 管理...")
        Assert.Equal("与租户关系", Forms("字典管理").Text)
        Act("event 基本设置.收款方式 DropDownOpening", "set 基本设置.收款方式 管理...")
        Assert.Equal("收款方式", Forms("字典管理").Text)
        ' 支付方式 takes its list from Config with no 管理... entry
        Functions.Execute("Config", "支付方式", "现金|转账", 0)
        ' 支付方式 loads its list on Enter rather than on DropDownOpening.
        Act("event 基本设置.支付方式 Enter")
        Assert.Equal("现金|转账", Forms("基本设置").Controls("支付方式").ComboList)
    End Sub

    <Fact>
    Public Sub OptionsAreSavedByNameAndReadBack()
        Act("open 基本设置", "set 基本设置.开启分区模式 True", "set 基本设置.开启房态图 True", "set 基本设置.展开第一栋 True",
            "set 基本设置.经手人 张三", "set 基本设置.表格字号 12", "set 基本设置.入账保证金应收 True")
        Assert.True(Setting("开启分区模式", False))
        Assert.True(Setting("展开第一栋", False))
        Assert.True(Setting("入账保证金应收", False))
        ' 开启房态图 carries 开启房态图楼房名称 with it, which saves itself too
        Assert.True(Forms("基本设置").Controls("开启房态图楼房名称").Checked)
        Assert.True(Setting("开启房态图楼房名称", False))
        Assert.Equal("张三", Setting("经手人"))
        ' 表格字号 is stored under the name TableFontSize, and DrowTable applies it to a table's font.
        Assert.Equal(12, Setting("TableFontSize", 10))
        Functions.Execute("DrowTable", "房屋设置_Table1")
        Assert.Equal(12.0F, Tables("房屋设置_Table1").Font.Size)
        Assert.Equal({"保存成功!"}, Act("click 基本设置.保存"))
        Act("set 基本设置.开启分区模式 False")
        Assert.False(Setting("开启分区模式", True))
        ' reminder numbers are kept at 1 or more; 合同逾期 is saved and kept in Vars
        Act("set 基本设置.欠费提醒 0", "set 基本设置.合同逾期 -2")
        ' Values below 1 are raised to 1: 0 becomes 1, and -2 is saved as 1 and copied into Vars.
        Assert.Equal(1.0, Forms("基本设置").Controls("欠费提醒").Value)
        Assert.Equal(1, Setting("合同逾期", 0))
        Assert.Equal(1.0, Vars("合同逾期"))
    End Sub

    <Fact>
    Public Sub LockTimeIsStoredInMilliseconds()
        Act("open 锁屏管理")
        Assert.Equal(0.0, Forms("锁屏管理").Controls("NumericComboBox1").Value)
        Dim shown = Act("set 锁屏管理.自动锁屏 True", "set 锁屏管理.NumericComboBox1 5", "click 锁屏管理.保存")
        Assert.Equal({"设置成功"}, shown)
        ' Five minutes are stored as the text 5 × 60 × 1000 = 300000 milliseconds. Reopening the
        ' form divides them back to 5.
        Assert.Equal("300000", Setting("锁屏时间"))
        Assert.Equal("自动锁屏", Setting("锁屏方式"))
        Assert.False(Forms("锁屏管理").Opened)
        Act("open 锁屏管理")
        Assert.Equal(5.0, Forms("锁屏管理").Controls("NumericComboBox1").Value)
        Assert.True(Forms("锁屏管理").Controls("自动锁屏").Checked)
        Act("set 锁屏管理.自动锁屏 False", "set 锁屏管理.锁屏 True")
        ' Choosing 锁屏 disables the minutes box and stores 手动锁屏.
        Assert.False(Forms("锁屏管理").Controls("NumericComboBox1").Enabled)
        Assert.Equal("手动锁屏", Setting("锁屏方式"))
    End Sub

    <Fact>
    Public Sub BackupZipsTheDataAndRemovesOldEntries()
        Dim folder = IO.Path.Combine(_folder, "bk")
        Dim kept = "BackupFile_" & Date.Today.AddDays(-29).ToString("yyyy-MM-dd") & ".zip"
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "BackupFile_2020-01-01.zip"), "")
        IO.File.WriteAllText(IO.Path.Combine(folder, kept), "")
        ' Each answer queues the reply for the next dialog before the click that shows it. Act
        ' returns each dialog with the reply it received.
        Dim shown = Act("open 基本设置", "answer " & folder, "click 基本设置.备份路径", "open 数据备份")
        Assert.Equal({"FolderBrowserDialog <- " & folder}, shown)
        ' An answer with no text cancels the file dialog.
        Assert.Equal({"OpenFileDialog <- (cancelled)"}, Act("answer", "click 基本设置.打开备份"))
        Dim zip = IO.Path.Combine(folder, "BackupFile_" & Date.Today.ToString("yyyy-MM-dd") & ".zip")
        Using archive = IO.Compression.ZipFile.OpenRead(zip)
            ' Separators are normalised before comparing, so the data file is found whichever
            ' slash the archive uses.
            Assert.Contains(archive.Entries, Function(entry) entry.FullName.Replace("\", "/") = "Data/YFData.xml")
        End Using
        ' After the backup, the 2020 file is gone while the one dated 29 days ago stays beside
        ' today's zip.
        Assert.Equal({kept, IO.Path.GetFileName(zip)}, IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim form = Forms("数据备份")
        Assert.Equal({"您从未备份数据,请及时备份!", folder, "30"}, {form.Controls("上次备份日期").Text, form.Controls("备份路径").Value, form.Controls("备份数量").Text})
        ' Thirteen timer ticks bring the progress bar to 100, show the completion text and stop
        ' the timer.
        For tick = 1 To 13
            Act("event 数据备份 TimerTick")
        Next
        Assert.Equal({"100", "数据备份完成 !", "False"}, {CStr(form.Controls("ProgressBar1").Value), form.Controls("提示").Text, CStr(form.TimerEnabled)})
        ' a second backup opens as well; the folder is copied where the user chooses
        Act("open 数据备份")
        Assert.StartsWith("上次备份时间 : ", form.Controls("上次备份日期").Text)
        Dim copy = IO.Path.Combine(_folder, "copy")
        shown = Act("answer " & copy, "click 数据备份.备份")
        Assert.Equal("文件已成功备份到 : " & copy, shown.Last())
        ' The copy lands in a single subfolder of the chosen folder, holding today's zip.
        Assert.True(IO.File.Exists(IO.Path.Combine(IO.Directory.GetDirectories(copy).Single(), IO.Path.GetFileName(zip))))
    End Sub

    <Fact>
    Public Sub StartWithTheSystemIsSetAndEmptied()
        ' The current user's Run key, from which Windows starts programs at logon. The project
        ' writes its value under the name YF.
        Const run = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
        Act("open 基本设置", "set 基本设置.开机启动 True")
        Assert.EndsWith("旗舰版.exe", CStr(Microsoft.Win32.Registry.GetValue(run, "YF", Nothing)))
        Assert.True(Setting("开机启动", False))
        Act("set 基本设置.开机启动 False")
        ' Turning the option off leaves the YF value as an empty string.
        Assert.Equal("", Microsoft.Win32.Registry.GetValue(run, "YF", Nothing))
        Assert.False(Setting("开机启动", True))
        ' on the login form 记住密码 follows it
        Act("open 用户登录", "set 用户登录.开机启动 True")
        Assert.True(Forms("用户登录").Controls("记住密码").Checked)
        Act("set 用户登录.开机启动 False")
        Assert.Equal("", Microsoft.Win32.Registry.GetValue(run, "YF", Nothing))
    End Sub

    <Fact>
    Public Sub PasswordHintIsMaskedAndRestored()
        Dim box = Forms("用户登录").Controls("登录密码")
        Act("open 用户登录", "event 用户登录.登录密码 KeyDown")
        ' ChrW(0) means no masking. While the hint text shows, a key press leaves the box
        ' unmasked.
        Assert.Equal(ChrW(0), box.PasswordChar)
        Act("event 用户登录.登录密码 Enter", "set 用户登录.登录密码 abc", "event 用户登录.登录密码 KeyDown")
        ' After Enter and typing, the next key press masks the box with *.
        Assert.Equal("*"c, box.PasswordChar)
        Act("set 用户登录.登录密码", "event 用户登录.登录密码 Leave")
        ' Leaving the box empty puts the hint 密码 back, unmasked.
        Assert.Equal({"密码", ChrW(0)}, {box.Text, box.PasswordChar})
        ' the remembered password of the chosen user, or the hint for one who keeps none
        Functions.Execute("Config", "王五记住密码", True, 0)
        Functions.Execute("Config", "王五的密码", "pw1", 0)
        Dim userPwd = Forms("用户登录").Controls("userPwd")
        Act("set 用户登录.用户名 王五")
        Assert.Equal({"pw1", "*"c}, {userPwd.Text, userPwd.PasswordChar})
        Assert.True(Forms("用户登录").Controls("记住密码").Checked)
        Act("set 用户登录.用户名 赵六")
        ' A user with nothing remembered gets the hint back and 记住密码 cleared.
        Assert.Equal({"密码", ChrW(0)}, {userPwd.Text, userPwd.PasswordChar})
        Assert.False(Forms("用户登录").Controls("记住密码").Checked)
        Functions.Execute("Config", "登录名单", "王五|赵六", 0)
        Assert.Equal({"清空成功!"}, Act("click 用户登录.清空登录名单"))
        ' Clearing stores empty values, so the fallback x is not returned for either name.
        Assert.Equal({"", ""}, {Setting("登录名单", "x"), Setting("默认账号", "x")})
    End Sub

    <Fact>
    Public Sub DeveloperSwitchesNeedThePassword()
        ' The menu state, the user type and the held key outlast the test, so the Finally block
        ' restores all three.
        Dim captions = TableCaptionVisible
        Try
            Act("open 开发者选项")
            ' With no Control key held and an ordinary user, both clicks do nothing and show no
            ' prompt.
            Assert.Empty(Act("click 开发者选项.发版前设置", "click 开发者选项.切换菜单"))
            Assert.False(Forms("发版前设置").Opened)
            Assert.Equal({"请输入密码: <- 1234", "请输入密码: <- 1234"},
                         Act("key Control", "answer 1234", "click 开发者选项.发版前设置", "answer 1234", "click 开发者选项.切换菜单"))
            Assert.False(Forms("发版前设置").Opened)
            Assert.Equal(captions, TableCaptionVisible)
            Act("open 基础设置")
            Assert.False(Forms("基础设置").Controls("Com_类型").Visible)
            ' a developer opens and switches directly
            User.Type = UserTypeEnum.Developer
            Dim menu = SystemMenu
            Act("key None", "click 开发者选项.发版前设置", "click 开发者选项.切换菜单")
            Assert.True(Forms("发版前设置").Opened)
            ' A developer gets no prompt. 切换菜单 flips both SystemMenu and TableCaptionVisible from
            ' their earlier value.
            Assert.Equal({Not menu, Not menu}, {SystemMenu, TableCaptionVisible})
            Act("click 开发者选项.系统菜单")
            Assert.Equal(menu, SystemMenu)
            Act("open 基础设置")
            ' The 类型 combo of 基础设置 shows only once the user is a developer.
            Assert.True(Forms("基础设置").Controls("Com_类型").Visible)
        Finally
            User.Type = UserTypeEnum.User
            Keyboard.Held = Windows.Forms.Keys.None
            TableCaptionVisible = captions
        End Try
    End Sub
End Class
