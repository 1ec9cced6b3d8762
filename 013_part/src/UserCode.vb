' Appends a ㎡ unit to displayed RoomArea values above zero in one table; name checks ignore case.
Option Compare Text

Public Module UserCode
    Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        If e.Table.Name = "基础设置_Table_房间管理" AndAlso e.Col.Name = "RoomArea" AndAlso e.Row("RoomArea") > 0 Then
            e.Text = e.Text & " ㎡"
        End If
    End Sub
End Module
