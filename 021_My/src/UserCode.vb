' Event handlers for a table grid. Clicking the 支付方式 or 经手人 column rebuilds its dropdown from the
' Config function and adds a "管理..." entry. Choosing that entry opens the 字典管理 form and passes the
' column name through a shared variable.
Option Compare Text
Imports Foxtable
Imports Foxtable.Entities
Imports System
Imports System.Object
Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable.Sys.V3
Imports Foxtable.WinForm

Public Module UserCode
    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs)
        '表格单击时发生
        Select Case e.Col.Name
            Case "支付方式"
                ' The added "管理..." item is the value ChangeEdit watches for.
                e.Col.ComboList = Functions.Execute("Config", e.Col.Name, "", 2) & "|管理..."
            Case "经手人"
                e.Col.ComboList = Functions.Execute("Config", e.Col.Name, "", 2) & "|管理..."
        End Select

        Select Case e.Col.Name
            Case "字号", "记账日期", "支付方式", "账单类型", "经手人"
                ' On a single click, these columns go straight into edit mode.
                e.Table.StartEditing()
        End Select

    End Sub

    Public Sub ChangeEdit(ByVal e As Foxtable.ChangeEditEventArgs)
        '内容改变后发生
        Select Case e.Col.Name
            Case "支付方式", "经手人"
                If e.Text = "管理..." Then
                    ' This is set before the form opens, so the form can tell which column's list
                    ' to manage.
                    Vars.Var("zdName") = e.Col.Name
                    Forms("字典管理").Open()
                End If
        End Select
    End Sub

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        '变更数据列后发生
        Select Case e.DataCol.Name
            Case "账单类型"
                ' The event's form must have a button named 刷新.
                Dim btn As Foxtable.WinForm.Button = e.Form.Controls("刷新")
                btn.PerformClick()
        End Select
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        '绘制单元格时发生
        Select Case e.Col.Name
            ' Names ending in "-" match only columns with that exact name, not the plain columns.
            Case "字号-", "记账日期-", "支付方式-", "账单号-", "经手人-", "账单模板"
                e.Graphics.FillRectangle(Brushes.Gainsboro, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
        End Select
    End Sub

End Module
