' Event handlers for a fee-standard grid on a form: clicking the 状态 column toggles a row's
' CostSelect flag, editing a column marks the row as changed, and drawing shows the flag as a tick
' or cross image. When the form's 批量设置 box is checked, a change made on the first row is copied to
' every row whose ID differs, so that row acts as a template for batch setting.
Option Compare Text

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.Entity
Imports System.Data.SqlClient

Public Module UserCode


    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs)

        ' Clicks on these three columns do nothing, so they neither toggle nor start editing;
        ' Option Compare Text makes these name checks ignore case.
        If e.Col.Name = "build" Or e.Col.Name = "roomName" Or e.Col.Name = "CostName" Then


        ElseIf e.Col.Name = "状态" Then

            e.Row.Item("CostSelect") = Not e.Row.Item("CostSelect")

            If e.Row.Index = 0 And e.Form.Controls("批量设置").Checked Then
                e.Table.DataTable.ReplaceFor("CostSelect", e.Row.Item("CostSelect"), "ID<>'" & e.Row.Item("ID") & "'")
            End If

            e.Table.Refresh()

        Else
            e.Table.StartEditing()

        End If

    End Sub

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        ' Skipping isChange itself stops the assignment below from re-entering this handler
        ' without end.
        If e.DataCol.Name <> "isChange" Then
            e.DataRow.Item("isChange") = True

        End If


        Select Case e.DataCol.Name

            Case "CostPrice", "CostType" _
                 , "CostCycle", "Precision", "Multiple" _
                 , "CostSort", "CostUnit", "FeeAging", "CalCost"


                Dim T As Table = Tables(e.Form.Name & "_Table_收费标准")

                If T.Rows.Count > 0 Then
                    ' The batch copy is keyed on the table's current row, not on e.DataRow, being
                    ' the first row.
                    If T.Current.Index = 0 And e.Form.Controls("批量设置").Checked Then
                        e.DataTable.ReplaceFor(e.DataCol.Name, e.NewValue, "ID<>'" & e.DataRow.Item("ID") & "'")

                        e.DataTable.Refresh()
                    End If

                End If


        End Select
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)

        Select Case e.Col.Name
            Case "状态"
                ' A False flag draws the cross image; any other value draws the tick.
                If e.Row.Item("CostSelect") = False Then
                    Functions.Execute("DrawCellButton", e, "打叉20.png", "打叉20.png")
                Else

                    Functions.Execute("DrawCellButton", e, "打钩20.png", "打钩20.png")
                End If

            Case Else

                If e.Row.Index = 0 And e.Form.Controls("批量设置").Checked Then

                End If


        End Select

    End Sub

End Module
