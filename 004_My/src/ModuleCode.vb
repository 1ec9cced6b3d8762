' Handles table cell events: clicking a 操作 cell opens the 记账管理 form, and drawing shows a button on
' 操作 cells and adds 个月 to 收费周期.
Option Compare Text
Imports Foxtable

Namespace My
	Partial Friend Class MyApplication
	End Class
End Namespace
Public Module UserCode
    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs) '添加自定义代码处理Click事件
        
		If e.Col.Name ="操作" Then	
			Forms("记账管理").Open(Int32.MaxValue, Int32.MaxValue)
		End If
    End Sub
	
    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs) '添加自定义代码自定义绘制单元格
		 If e.Col.Name = "操作" Then
            ' Only rows whose 起始日期 is today or earlier get the button image.
            If e.Row.Item("起始日期") <= Date.Today Then
             Functions.Execute("DrawCellButton", e, "Cell_jzICO.png", "Cell_jzICO.png")
         End If
		End If
		If e.Col.Name ="收费周期" then
            ' Only the shown text changes, so a value of 3 displays as "3个月".
            e.text=e.Row.Item("收费周期")&"个月"
				End If
    End Sub
	
End Module
