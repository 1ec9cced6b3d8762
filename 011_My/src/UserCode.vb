Option Compare Text

Public Module UserCode
    
    ''' <summary>
    ''' On a cell click, calls StartEditing on the event's table only when the clicked column is one
    ''' of those listed below.
    ''' </summary>
    Public Sub Click(ByVal e As Foxtable.CellClickEventArgs)
        
        Select Case e.Col.Name
            ' Option Compare Text makes these column-name matches case-insensitive.
            Case "CostPrice", "CostUnit", "CostCycle", "Precision", "Multiple", "CostSort", "CostSelect", "FeeAging"
                e.Table.StartEditing()
            ' Any other column falls through here and the click does nothing.
            Case Else
        End Select
    End Sub
    
End Module
