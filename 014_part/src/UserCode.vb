' Foxtable event handlers: the row at index 3 is drawn 100 tall, and a double-click opens one of
' two forms chosen by the custype control.
Option Compare Text
Imports Foxtable

Public Module UserCode
   Public Sub BeforeDrawRow(e As Foxtable.DrawRowEventArgs)
        If e.Row.Index = 3 Then
           e.height=100
        End if
    End Sub

    Public Sub DoubleClick(e As Foxtable.CellClickEventArgs)
        ' Any other custype value, including an empty one, opens 业主信息 instead.
        If e.Form.Controls("custype").Value="租客管理" Then
            Forms("入住登记").Open
            Else
            Forms("业主信息").Open
        End If

    End Sub

End Module
