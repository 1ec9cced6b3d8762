' Handles clicks, cell drawing, filtering and sorting on a bill grid. Each click stores the row's
' Serial in Vars("Serial") and then acts on the clicked column. Depending on the column, it
' prints, opens the detail form, or sets a flag. Any flag change is copied to every tb_Bill row
' with that Serial, and the table is then saved. Filtering and sorting both re-run the summary by
' clicking the "汇总模式" control.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Sub Click(e As Foxtable.CellClickEventArgs)
        ' This is set before the Select, so any print function or form opened below runs after
        ' Vars("Serial") holds this row's Serial.
        Vars("Serial") = e.Row("Serial")
        Dim row As Foxtable.DataRow
        Select Case e.Col.Name
            Case "打印"
                ' Only the first tb_Bill row with this Serial decides the print path, so a 押金
                ' charge goes to PrintYaJin.
                row = DataTables("tb_Bill").Find("Serial='" & Vars("Serial") & "'")
                If row("CostName") = "押金" Then
                    Functions.Execute("PrintYaJin")
                Else
                    Functions.Execute("PrintOneTick", True)
                End If
            Case "详情"
                Forms("账单详情").Open()
            Case "入账"
                ' The posting flag works as a toggle, and each branch asks for confirmation first.
                ' The grid cell and IsHouston on all matching bills get the same value.
                If e.Row("入账") = False Then
                    Dim result As DialogResult
                    result = MessageBox.Show("您确认该收费进账吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        e.Row("入账") = True
                        DataTables("tb_Bill").ReplaceFor("IsHouston", True, "Serial='" & e.Row("Serial") & "'")
                        DataTables("tb_Bill").Save()
                    End If
                Else
                    Dim result As DialogResult
                    result = MessageBox.Show("您确认取消该收费进账吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        e.Row("入账") = False
                        DataTables("tb_Bill").ReplaceFor("IsHouston", False, "Serial='" & e.Row("Serial") & "'")
                        DataTables("tb_Bill").Save()
                    End If
                End If
            Case "结账"
                ' Settlement only goes forward. A row already marked 结账 has no branch here, so
                ' clicking it does nothing.
                If e.Row("结账") = False Then
                    Dim result As DialogResult
                    result = MessageBox.Show("您确认该收费结账吗?" & vbCrLf & "确认结账后,该费用将不可修改!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        e.Row("结账") = True
                        DataTables("tb_Bill").ReplaceFor("IsOK", True, "Serial='" & e.Row("Serial") & "'")
                        DataTables("tb_Bill").Save()
                    End If
                End If
        End Select

    End Sub

    Sub DrawCell(e As Foxtable.DrawCellEventArgs)
        Select Case e.Col.Name
            Case "打印"
                Functions.Execute("DrawCellButton", e, "print.png", "print.png")
            Case "详情"
                Functions.Execute("DrawCellButton", e, "listview.ico", "listview.ico")
        End Select
    End Sub


    Sub AfterFilter(e As Foxtable.FilterEventArgs)
        ' After a filter, the summary is rebuilt by clicking the same button again.
        e.Form.Controls("汇总模式").PerformClick()
    End Sub

    Sub AfterSort(e As Foxtable.SortEventArgs)
        e.Form.Controls("汇总模式").PerformClick()
    End Sub

    ''' <summary>
    ''' A double-click on any column opens the detail form for the row, like the 详情 column does.
    ''' </summary>
    Sub DoubleClick(e As Foxtable.CellClickEventArgs)
        Vars("Serial") = e.Row("Serial")
        Forms("账单详情").Open()
    End Sub
End Module
