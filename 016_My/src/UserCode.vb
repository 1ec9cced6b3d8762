' Shows the hovered row's Tips value as a tooltip on that table cell when the Config function,
' asked about the room-status tooltip setting, returns True, and hides the tooltip when the mouse
' leaves.
Option Compare Text
Imports Foxtable
Imports Foxtable.Controls
Imports Foxtable.Controls.PinchZoom
Imports Foxtable.Appearance

''' <summary>
''' The two handlers share no state, and the hide call runs whether or not a tooltip was shown.
''' </summary>
Public Module UserCode

    '鼠标位于某单元格时触发
    Public Sub MouseEnterCell(ByVal e As Foxtable.RowColEventArgs)
        '当开启提示时
        If Functions.Execute("Config", "开启房态图房间信息提示", True, 2) Then
            ' 显示提示信息
            e.Table.ShowToolTip(e.Row("Tips"), e.Row, e.Col, -1)
        End If
    End Sub

    '鼠标离开某单元格时触发
    Public Sub MouseLeaveCell(ByVal e As Foxtable.RowColEventArgs)
        ' 隐藏提示
        e.Table.HideToolTip()

    End Sub

End Module
