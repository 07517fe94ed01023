' Empties ComboBox1 to ComboBox3 and both date pickers so the next query has no filters.
Partial Public Module UserCode

   Public Sub Click_28dd667d(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 1 To 3
         e.Form.Controls("ComboBox" & i).value = Nothing
      Next
     
      For i As Integer = 1 To 2
         e.Form.Controls("DateTimePicker" & i).value = Nothing

      Next

   End Sub

End Module
