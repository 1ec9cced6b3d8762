' Paints custom grid cells and handles double-clicks. DrawCell turns the rent status column into a
' colored outlined box with bold centered text, hands two action columns to a shared
' "DrawCellButton" function with a pair of images, and leaves other columns alone. DoubleClick
' opens a form. Option Compare Text makes the column-name tests and the Select Case matching
' case-insensitive.
Option Compare Text
Imports System.Drawing
Imports Foxtable

Public Module UserCode

    Sub DrawCell(ByVal e As DrawCellEventArgs)
        If e.Col.Name = "RentStatus" Then  '列名
            If e.Row.IsGroup = False Then  '判断是否为非分组行()
                Dim txt As String = e.Text
                e.StartDraw()
                Dim intlen As Integer = e.Text.Length  '取得现有字符长度
                If intlen > 0 Then
                    ' For a 100-pixel-wide, 30-pixel-high cell, RoundW is 80, X is e.X + 10 and H
                    ' is 22, giving a box inset 10 pixels on each side and 4 pixels from the top
                    ' and bottom.
                    Dim RoundW As Integer = e.Width - 20  '控制圆角宽度
                    Dim H As Integer = e.Height - 8  '控制圆角高度
                    Dim X As Integer = e.X + (e.Width - RoundW) / 2  '控制起始位置 X
                    Dim Y As Integer = e.Y + 4  '控制起始位置 Y
                    Dim ft As Font = New Font("微软雅黑", 10, FontStyle.Bold)
                    Dim pe As Pen = Nothing
                    Dim br As Brush = Nothing
                    ' Any status not listed falls to gray, so pe and br are never Nothing when the
                    ' box and text are drawn.
                    Select Case txt
                        Case "预定"
                            pe = New Pen(Color.Orange, 2)
                            br = New SolidBrush(Color.Orange)
                        Case "新签"
                            pe = New Pen(Color.DarkCyan, 2)
                            br = New SolidBrush(Color.DarkCyan)
                        Case "续约"
                            pe = New Pen(Color.OrangeRed, 2)
                            br = New SolidBrush(Color.OrangeRed)
                        Case "逾期"
                            pe = New Pen(Color.Crimson, 2)
                            br = New SolidBrush(Color.Crimson)
                        Case "退租"
                            pe = New Pen(Color.DimGray, 2)
                            br = New SolidBrush(Color.DimGray)
                        Case Else
                            pe = New Pen(Color.Gray, 2)
                            br = New SolidBrush(Color.Gray)
                    End Select
                    Dim f As StringFormat = New StringFormat()
                    f.Alignment = StringAlignment.Center
                    f.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawRectangle(pe, X, Y, RoundW, H)  '绘制边框
                    ' The text is centered in the full cell rather than the inset box, and both
                    ' share the same center.
                    Dim rt As Rectangle = New Rectangle(e.X, e.Y, e.Width, e.Height)
                    e.Graphics.DrawString(e.Text, ft, br, rt, f)
                    ft.Dispose() : pe.Dispose() : br.Dispose() : f.Dispose()
                    ' The text has already been painted by hand, so it is cleared before EndDraw
                    ' finishes the cell.
                    e.Text = ""
                    e.EndDraw()
                End If
            End If
        ElseIf e.Col.Name = "caozuoXQ" Then
            ' The two image names are passed as a pair to the shared button-drawing function.
            Functions.Execute("DrawCellButton", e, "Cell_chakan.gif", "Cell_chakan_.gif")

        ElseIf e.Col.Name = "caozuoDY" Then
            Functions.Execute("DrawCellButton", e, "Cell_dayin.gif", "Cell_dayin_.gif")

        End If

    End Sub

    ''' <summary>
    ''' The click arguments are not consulted, so a double-click on any cell opens the same form.
    ''' </summary>
    Sub DoubleClick(ByVal e As CellClickEventArgs)
        '使用代码打开其他窗口。其他窗口的名称，可以在窗口属性中找到
        Forms("账单管理").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

End Module
