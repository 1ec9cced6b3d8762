' Handles grid cell events: a click loads the payment and manager dropdowns from the Config
' function and may start editing, a changed value is copied into matching tb_Bill rows, and cells
' of some columns are drawn shaded. Option Compare Text makes the column-name matches
' case-insensitive.
Option Compare Text

Imports System.Drawing
Imports Foxtable

Public Module UserCode

    '在此过程中编写单元格点击事件代码：
    '    e.Col       指示所在列
    '    e.DataRow   指示所在行（如果是数据表）
    '    e.Form      指示所在窗体
    '    e.Table     指示所在表
    Public Sub Click(e As CellClickEventArgs)
        Select Case e.Col.Name
            Case "Payment"
                ' The option list from Config gets one extra trailing item appended after a pipe.
                e.Col.ComboList = Functions.Execute("Config", "支付方式", "", 2) & "|管理..."
            Case "Manager"
                e.Col.ComboList = Functions.Execute("Config", "经手人", "", 2) & "|管理..."
        End Select

        '单元格能编辑的时候就开始编辑
        Select Case e.Col.Name
            Case "BookType", "AddDate", "Payment", "State", "Manager"
                ' The Then branch is empty, so editing starts only when neither control is
                ' checked.
                If e.Form.Controls("入账").Checked Or e.Form.Controls("结账").Checked Then

                Else
                    e.Table.StartEditing()
                End If

        End Select


    End Sub

    '在此过程中编写表单控件的DataColChanged事件代码：
    '    e.DataCol   发生改变的列
    '    e.DataRow   发生改变的行
    Public Sub DataColChanged(e As DataColEventArgs)
        ' Columns that tb_Bill lacks are skipped.
        If DataTables("tb_Bill").DataCols.Contains(e.DataCol.Name) Then
            ' The value is written into every tb_Bill row whose Serial equals the stored Serial
            ' variable.
            DataTables("tb_Bill").ReplaceFor(e.DataCol.Name, e.DataRow(e.DataCol.Name), "Serial='" & Vars.Var("Serial") & "'")
        End If
    End Sub

    Public Sub DrawCell(e As DrawCellEventArgs)
        Dim f = e.Col.Name
        Select Case f
            Case "字号-", "记账日期-", "支付方式-", "账单号-", "经手人-"
                ' The fill starts one pixel in, so the top and left edge pixels stay unpainted.
                e.Graphics.FillRectangle(Brushes.WhiteSmoke, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
        End Select
    End Sub
End Module
