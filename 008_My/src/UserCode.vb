' Two cell event handlers: DrawCell shows each price followed by its cost unit, and Click starts
' editing unless either checkbox on the form is ticked; text comparisons here, including column
' names, ignore case.
Option Compare Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Foxtable
Imports Foxtable.Web
Imports Foxtable.Util
Imports System.Security.Cryptography
Imports System.Web.Mail

' 注意: 以下过程是用于用户代码点事件的。
'       将过程的名称改为事件的名称
'       将过程保存在用户功能中。

Public Module UserCode
    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)

        Select Case e.Col.Name
            Case "Price"
                ' Only the shown text changes; a Price of 12 with CostUnit kg displays as "12 kg".
                e.Text = e.Row("Price") & " " & e.Row("CostUnit")

        End Select

    End Sub

    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs)
        ' Either checkbox being ticked is enough to block editing.
        If e.Form.Controls("入账").Checked Or e.Form.Controls("结账").Checked Then
            Exit Sub
        End If
        e.Table.StartEditing()
    End Sub
End Module
