Option Compare Text

Imports Foxtable

Public Module UserCode


    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs)
        e.Table.StartEditing()
    End Sub

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        Dim dt As Foxtable.Table = Tables(e.Form.Name & "_租金递增")
        If e.DataCol.Name = "递增比例" Then
            Dim 租金 As Double = Vars("租金")
            ' Exponent is the changed row's index plus one: rent 1000, rate 0.1, second row gives 1210.
            e.DataRow("递增后金额") = Round2(租金 * (1 + e.DataRow("递增比例")) ^ (dt.FindRow(e.DataRow) + 1), 0)

        End If
    End Sub
End Module
