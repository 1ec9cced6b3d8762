' Responds to two Foxtable table events. When "本次读数" or "上次读数" changes, "用量" is recomputed. When
' cells are painted, the reading columns get coloured backgrounds, the "记账" and "保存" columns get
' an image button picked by "状态", and "状态" is drawn as a coloured boxed label. Option Compare Text
' makes every string comparison here case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.Command
Imports Foxtable.Main
Imports Foxtable.Entity
Imports System.Drawing.Drawing2D
Imports System.Drawing
Public Module UserCode

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        Select Case e.DataCol.Name
            Case "本次读数", "上次读数", "抄表日期", "开始", "结束"
                If (e.DataCol.Name) = "本次读数" Or (e.DataCol.Name) = "上次读数" Then
                    ' Usage is the current reading minus the previous one, e.g. 120 - 95 gives 25.
                    e.DataRow("用量") = e.DataRow("本次读数") - e.DataRow("上次读数")
                End If
        End Select
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Select Case (e.Col.Name)
            Case "本次读数", "上次读数"
                ' Fills gold inset by one pixel so the grid lines stay visible.
                e.Graphics.FillRectangle(Brushes.Gold, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)

                ' Only an empty "本次读数" cell has its gold fill replaced by aquamarine.
                If e.Row.IsNull("本次读数") And (e.Col.Name) = "本次读数" Then
                    e.Graphics.FillRectangle(Brushes.Aquamarine, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                End If
            Case "记账", "保存"
                ' Any "状态" value other than "未记账" gets the second image.
                If e.Row("状态") = "未记账" Then
                    Functions.Execute("DrawCellButton", e, "Cell_jzICO.png", "Cell_jzICO.png")
                Else

                    Functions.Execute("DrawCellButton", e, "Cell_bujizhang.gif", "Cell_bujizhang.gif")
                End If

            Case "状态"
                ' Group rows keep default drawing.
                If e.Row.IsGroup = False Then

                    Dim strStatus As String = e.Text
                    ' Only the text before the first "-" is shown, e.g. "已记账-2" becomes "已记账".
                    strStatus = strStatus.Split("-")(0)

                    e.StartDraw()


                    Dim TextLength As Integer = e.Text.Length
                    If TextLength > 0 Then

                        Dim aLineWidth As Integer = e.Width - 20
                        Dim aLineHeight As Integer = 22
                        ' The box is 20 pixels narrower than the cell and 22 high, centred; a
                        ' 100-wide cell gives an 80-wide box starting at X+10.
                        Dim aLineLeft As Integer = e.X + (e.Width - aLineWidth) / 2
                        Dim aLineTop As Integer = e.Y + (e.Height - aLineHeight) / 2

                        Dim aFont = New Font("微软雅黑", 10, FontStyle.Bold)
                        Dim aBrush As Brush

                        Dim aPen As Pen
                        ' Orange marks "已记账", lime green "未记账", and gray any other value.
                        Select Case strStatus
                            Case "已记账"
                                aPen = New Pen(Color.Orange, 2)
                                aBrush = New SolidBrush(Color.Orange)
                            Case "未记账"
                                aPen = New Pen(Color.LimeGreen, 2)
                                aBrush = New SolidBrush(Color.LimeGreen)
                            Case Else
                                aPen = New Pen(Color.Gray, 2)
                                aBrush = New SolidBrush(Color.Gray)
                        End Select

                        Dim sFormat As New StringFormat()
                        sFormat.Alignment = StringAlignment.Center
                        sFormat.LineAlignment = StringAlignment.Center
                        e.Graphics.DrawRectangle(aPen, aLineLeft, aLineTop, aLineWidth, aLineHeight)
                        e.Graphics.DrawString(strStatus, aFont, aBrush, New Rectangle(e.X, e.Y, e.Width, e.Height), sFormat)
                        aFont.Dispose() : aPen.Dispose() : aBrush.Dispose() : sFormat.Dispose()
                        ' Clearing the text stops the default text from being drawn over the
                        ' custom label.
                        e.Text = ""
                        e.EndDraw()
                    End If
                End If

        End Select
    End Sub

End Module
