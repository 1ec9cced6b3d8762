' Event handlers for a Foxtable application. A navigation click recolors the form's buttons and
' shows the form whose name matches the clicked button. A tab switch clicks that tab's refresh
' button. The other handlers fill a payment combo, check contract dates, copy the data folder for
' backup and close a form. Because text comparison is on, name checks here ignore case.
Option Compare Text
Partial Public Module UserCode
    Public Sub HomeTreeview_AfterSelect(ByVal e As Foxtable.ControlEventArgs)
        ' Only controls inside Panel2 act as navigation; clicks anywhere else are ignored.
        If e.Sender.parent.Name <> "Panel2" Then
            Exit Sub
        End If
        e.Form.Controls("TextBox1").Select()
        ' Every button except 案例演示 is reset to the base blue, and only the sender gets the lighter
        ' highlight.
        For Each ctr As Foxtable.WinForm.Control In e.Form.Controls
            If ctr.Name = "案例演示" Then
                Continue For
            ElseIf TypeOf ctr Is Foxtable.WinForm.Button Then
                ctr.BackColor = Color.FromArgb(0, 114, 198)
                If ctr.Name = e.Sender.Name Then
                    ctr.BackColor = Color.FromArgb(10, 132, 255)
                End If
            End If
        Next
        ' A form opens only when one exists with the button's name, and the main table is then
        ' switched to tb_HousGroup.
        If TypeOf e.Sender Is Foxtable.WinForm.Button = True And Foxtable.Forms.Contains(e.Sender.name) = True Then
            Foxtable.Forms(e.Sender.name).Show(Int32.MaxValue, Int32.MaxValue)
            Foxtable.MainTable = Foxtable.Tables("tb_HousGroup")
        End If
    End Sub
    Public Sub BtnkfzmCreate_Click(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Forms("初始化系统").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub
    Public Sub cmbzffsLoaded(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ComboList = Foxtable.Functions.Execute("Config", "支付方式", "", 2)
    End Sub
    Public Sub SoutDayValueChanged(ByVal e As Foxtable.ControlEventArgs)
        Dim bt As Foxtable.WinForm.DateTimePicker = e.Form.Controls("inday")
        Dim sst As Foxtable.WinForm.DateTimePicker = e.Form.Controls("outDay")
        ' An end date earlier than the start date resets the sender to the start date, so an end
        ' of the 3rd with a start of the 5th becomes the 5th.
        If sst.Value < bt.Value Then
            MessageBox.Show("合同截至日期不可以小于起始日期!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Sender.Value = bt.Value
            Return
        End If
    End Sub
    Public Sub btnBackupClick(ByVal e As Foxtable.ControlEventArgs)
        Dim objFBD As New System.Windows.Forms.FolderBrowserDialog
        '打开备份文件夹窗体
        objFBD.Description = "你准备将数据文件备份到:"
        If objFBD.ShowDialog() = DialogResult.OK Then
            ' Each backup goes into a new subfolder stamped to the second, so repeated backups
            ' land in separate folders; the source folder comes from Config.
            Foxtable.FileSys.CopyDirectory(Foxtable.Functions.Execute("Config", "备份路径", "", 2), objFBD.SelectedPath & "\" & "优房管家备份文件_" & Format(DateTime.Now, "yyyyMMddHHmmss"), True)
            MessageBox.Show("文件已成功备份到 : " & objFBD.SelectedPath, "提示")
        End If
    End Sub
    Public Sub TremailClosed(ByVal e As Foxtable.ControlEventArgs)
        e.Form.close()
    End Sub
    Public Sub Comclick(e As Foxtable.ControlEventArgs)
        ' Indexes 0, 3 and 5 do nothing; 1, 2 and 4 click the matching tab's button.
        Select Case e.Sender.SelectedIndex
            Case 0
            Case 1
                Dim btn As Foxtable.WinForm.Button = e.Form.Controls("zd_btn_初始化")
                btn.PerformClick()
            Case 2
                Dim btn As Foxtable.WinForm.Button = e.Form.Controls("ht_btn_刷新")
                btn.PerformClick()
            Case 3
            Case 4
                e.Form.Controls("kh_btn_刷新").PerformClick()
            Case 5
        End Select
    End Sub
End Module
