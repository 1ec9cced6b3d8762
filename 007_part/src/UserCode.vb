' Handles grid and data events for a table of fee items. Clicking the 同步 cell copies eight fee
' fields from the clicked row into every 收费标准 row linked to it. Clicking any other cell except 删除
' starts editing. Editing CostName or CostType fills in dependent fields. DrawCell paints the two
' button columns through a shared DrawCellButton function. Option Compare Text makes every string
' Case below compare case-insensitively.
Option Compare Text
Imports Foxtable

Public Module UserCode

#Region "表格事件"

    Public Sub Click(ByVal e As CellClickEventArgs)

        Select Case e.Col.Name
            Case "同步"
                ' The loop copies column by column, so each pass rewrites the same set of linked
                ' rows.
                For Each sDataColName As String In New String() {"CostName", "CostPrice", "CostType", _
                                                                 "CostUnit", "CostCycle", "Precision", _
                                                                 "Multiple", "CostSort"}
                    ' ReplaceFor writes the value into every row that matches the filter. For
                    ' example, a row with ID 5 updates all rows where ItemID='5'. The ID is
                    ' wrapped in quotes, so it is compared as text.
                    Tables("基础设置_Table_收费标准").DataTable.ReplaceFor(sDataColName, e.Row(sDataColName), "ItemID='" & e.Row("ID") & "'")
                Next
            ' Naming 删除 here stops a click on it from falling into Case Else and starting edit
            ' mode.
            Case "删除"
            Case Else
                e.Table.StartEditing()
        End Select
    End Sub

#End Region
#Region "DataTable事件"


    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        Select Case e.DataCol.Name
            Case "CostType"
                ' 押金 sets CostCycle to 0 and the other listed types set it to 1. A type not in any
                ' list leaves CostCycle unchanged.
                Select Case e.NewValue
                    Case "押金"
                        e.DataRow("CostCycle") = 0
                    Case "按次计费", "预先充费", "滞纳金"
                        e.DataRow("CostCycle") = 1
                    Case "按月计费", "用量计费", "面积计费", "限额计费", "阶梯计费", "按天计费", "按户计费", ""
                        e.DataRow("CostCycle") = 1
                End Select
            Case "CostName"
                ' CalCost is set before the name is matched, so even an unrecognised name gets 租客.
                e.DataRow("CalCost") = "租客"
                Select Case e.NewValue
                    Case "押金", "门匙押金"
                        e.DataRow("CostUnit") = "元"
                        e.DataRow("CostType") = "押金"
                        e.DataRow("precision") = 2
                        e.DataRow("FeeAging") = "先收费"
                    Case "租金", "网费", "卫生费", "电视费"
                        e.DataRow("CostUnit") = "元/月"
                        e.DataRow("CostType") = "按月计费"
                        e.DataRow("precision") = 2
                        e.DataRow("FeeAging") = "先收费"
                    Case "水费", "热水费"
                        e.DataRow("CostUnit") = "元/立方"
                        e.DataRow("CostType") = "用量计费"
                        e.DataRow("precision") = 2
                        ' Only the metered names reset Multiple to 1. The other names keep
                        ' whatever Multiple the row already had.
                        e.DataRow("Multiple") = 1
                        e.DataRow("FeeAging") = "后收费"
                    Case "电费"
                        e.DataRow("CostUnit") = "元/度"
                        e.DataRow("CostType") = "用量计费"
                        e.DataRow("precision") = 2
                        e.DataRow("Multiple") = 1
                        e.DataRow("FeeAging") = "后收费"
                    Case "燃气费"
                        e.DataRow("CostUnit") = "元/立方"
                        e.DataRow("CostType") = "用量计费"
                        e.DataRow("precision") = 2
                        e.DataRow("Multiple") = 1
                        e.DataRow("FeeAging") = "后收费"
                    Case "物业费"
                        e.DataRow("CostUnit") = "元/平方"
                        e.DataRow("precision") = 2
                        e.DataRow("CostType") = "面积计费"
                        e.DataRow("FeeAging") = "先收费"
                    Case "阶梯电费"
                        e.DataRow("CostUnit") = "元/度"
                        e.DataRow("CostType") = "阶梯计费"
                        e.DataRow("precision") = 2
                        e.DataRow("Multiple") = 1
                        e.DataRow("FeeAging") = "后收费"
                    ' A cleared name resets the row to plain 元 defaults with an empty CostType.
                    Case ""
                        e.DataRow("CostUnit") = "元"
                        e.DataRow("CostType") = ""
                        e.DataRow("precision") = 2
                        e.DataRow("FeeAging") = "先收费"
                End Select
        End Select
    End Sub
    Public Sub DrawCell(ByVal e As DrawCellEventArgs)
        Select Case e.Col.Name
            Case "同步"
                ' The two image names are passed through unchanged; DrawCellButton decides how
                ' each one is used.
                Functions.Execute("DrawCellButton", e, "同步.png", "同步1.png")
            Case "删除"
                Functions.Execute("DrawCellButton", e, "删除.png", "删除1.png")
        End Select
    End Sub

#End Region
End Module
