' Custom-draws grid cells by column: a red warning for usage-billed rows with a zero subtotal, an
' outlined coloured badge for the state text, and image buttons for two action columns.
' Double-clicking a cell opens a form. With Option Compare Text, string equality and Select Case
' matching ignore case.
Option Compare Text
Imports Foxtable
Imports System.Drawing

Public Module UserCode

    #Region "表格事件"

    ''' <summary>
    ''' 绘制单元格时发生。
    ''' </summary>
    ''' <param name="e">包含事件数据的<see cref="Foxtable.DrawCellEventArgs"></see>。有关参数的详细信息，请参阅帮助。</param>
    Public Sub DrawCell(e As Foxtable.DrawCellEventArgs)
        Dim stringFormat As New StringFormat()
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Center
        Dim brush As Brush
        Select Case e.Col.Name
            Case "Subtotal"
                ' Both comparisons are evaluated because And does not short-circuit.
                If e.Row("CostType") = "用量计费" And e.Row("Subtotal") = 0 Then
                    e.Text = "未抄表"
                    Dim font As New Font("微软雅黑", 10, FontStyle.Bold)
                    brush = New SolidBrush(Color.Red)

                    ' The centred text fills the whole cell rectangle, so it stays centred for any
                    ' cell size.
                    e.Graphics.DrawString(e.Text, font, brush, New Rectangle(e.X, e.Y, e.Width, e.Height), stringFormat)
                    font.Dispose() : brush.Dispose()
                    '清空单元格中的文字
                    e.Text = ""
                End If
            Case "State"
                If Not e.Row.IsGroup = True Then
                    Dim _StrState As String = e.Text
                    ' Only the part before the first hyphen is kept, so "实收-现金" becomes "实收". Text
                    ' without a hyphen is kept whole.
                    _StrState = _StrState.Split("-"c)(0)
                    e.StartDraw()
                    Dim length = e.Text.Length
                    ' With empty cell text, no badge or text is drawn.
                    If length = 0 Then
                        Exit Select
                    End If
                    Dim height = 22
                    Dim width = e.Width - 20
                    ' The badge is 20 pixels narrower than the cell. In a 100-wide, 35-high cell
                    ' it is 80 wide at X+10. The Y offset (35-22)/2 = 6.5 converts to an Integer
                    ' by rounding, giving Y+6.
                    Dim locationX As Integer = e.X + (e.Width - width) / 2
                    Dim locationY As Integer = e.Y + (e.Height - height) / 2
                    Dim font As New Font("微软雅黑", 10, FontStyle.Bold)
                    Dim pen As Pen
                    ' Each known prefix picks one colour for both the outline and the text. "应付"
                    ' and "实付" share IndianRed, and any other value falls back to Gray.
                    Select Case _StrState
                        Case "应收"
                            pen = New Pen(Color.Orange, 2)
                            brush = New SolidBrush(Color.Orange)
                        Case "应付"
                            pen = New Pen(Color.IndianRed, 2)
                            brush = New SolidBrush(Color.IndianRed)
                        Case "实收"
                            pen = New Pen(Color.DarkCyan, 2)
                            brush = New SolidBrush(Color.DarkCyan)
                        Case "实付"
                            pen = New Pen(Color.IndianRed, 2)
                            brush = New SolidBrush(Color.IndianRed)
                        Case "结账"
                            pen = New Pen(Color.OrangeRed, 2)
                            brush = New SolidBrush(Color.OrangeRed)
                        Case "异常"
                            pen = New Pen(Color.Crimson, 2)
                            brush = New SolidBrush(Color.Crimson)
                        Case "待记"
                            pen = New Pen(Color.LimeGreen, 2)
                            brush = New SolidBrush(Color.LimeGreen)
                        Case Else
                            pen = New Pen(Color.Gray, 2)
                            brush = New SolidBrush(Color.Gray)
                    End Select

                    e.Graphics.DrawRectangle(pen, locationX, locationY, width, height)
                    ' The label is centred on the full cell rather than the inset rectangle, so it
                    ' lands in the middle of the badge.
                    e.Graphics.DrawString(_StrState, font, brush, New Rectangle(e.X, e.Y, e.Width, e.Height), stringFormat)
                    font.Dispose() : pen.Dispose() : brush.Dispose()

                    '清空单元格中的文字
                    e.Text = ""
                    e.EndDraw()
                End If
            Case "caozuoJZ"
                e.Text = ""
                ' The choice is made on the row's "_State" column, not on the displayed "State"
                ' column.
                If e.Row("_State") = "待记" Then
                    Functions.Execute("DrawCellButton", e, "Cell_jzICO.png", "Cell_jzICO.png")
                Else
                    Functions.Execute("DrawCellButton", e, "Cell_chakan.gif", "Cell_chakan_.gif")
                End If
            Case "caozuoDY"
                e.Text = ""
                Functions.Execute("DrawCellButton", e, "Cell_dayin.gif", "Cell_dayin_.gif")

        End Select
        ' A single StringFormat is shared by every branch and disposed here after the Select.
        stringFormat.Dispose()
    End Sub

    ''' <summary>
    ''' 双击单元格时发生
    ''' </summary>
    ''' <param name="e">包含事件数据的<see cref="Foxtable.CellClickEventArgs"></see>。有关参数的详细信息，请参阅帮助。</param>
    Public Sub DoubleClick(e As Foxtable.CellClickEventArgs)
        ' This opens the form on a double-click in any cell, without reading the clicked row or
        ' column.
        Forms("账单管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    #End Region


End Module
