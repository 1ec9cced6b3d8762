' Handles cell clicks and cell drawing for a fee grid by switching on the column name, then on the
' row's CostType. Click toggles selection, routes the "anniu" button cell to a tab, a message box
' or a form, and starts editing in other columns; DrawCell paints type-specific icons through
' DrawCellButton and shows the unit beside Price.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms


Public Module UserCode

    Public Sub Click(ByVal e As CellClickEventArgs)
        Select Case e.Col.Name
            Case "select"
                e.Row("select") = Not e.Row("select")
            Case "CostName"
            Case "anniu"
                Dim b As Boolean = True
                ' b is set True, so each branch is a plain test; the first match wins, so CostName
                ' is checked only when neither CostType matches.
                If b = (e.Row("CostType") = "用量计费") Then
                    Dim p As WinForm.TabControl = e.Form.Controls("TabControl1")
                    p.SelectedIndex = 1
                ElseIf b = (e.Row("CostType") = "预先充值") Then
                    MessageBox.Show("充值业务")
                ElseIf b = (e.Row("CostName") = "滞纳金") Then
                    Forms("滞纳金管理").Open()
                End If
            ' Columns not listed start editing; "select", "CostName" and "anniu" never do.
            Case Else

                e.Table.StartEditing()

        End Select
    End Sub

    Public Sub DrawCell(ByVal e As DrawCellEventArgs)
        Select Case e.Col.Name
            Case "shuliang"
                If e.Row("CostType") = "面积计费" Then
                End If

            Case "anniu"
                Select Case e.Row("CostType")
                    Case "用量计费"
                        Functions.Execute("DrawCellButton", e, "Cell_chaobiaoICO.png", "Cell_chaobiaoICO.png")
                    Case "滞纳金"
                        Functions.Execute("DrawCellButton", e, "Cell_shezhi.png", "Cell_shezhi.png")
                    Case "预先充值"
                        Functions.Execute("DrawCellButton", e, "Cell_qianbao.png", "Cell_qianbao.png")
                End Select
            Case "Price"
                ' A Price of 5 with CostUnit "元" displays as "5 元".
                e.Text = e.Row("Price") & " " & e.Row("CostUnit")
        End Select
    End Sub

End Module
