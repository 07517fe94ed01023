' Resets the query form by emptying ComboBox1 to ComboBox4 and both DateTimePicker dates.
Partial Public Module UserCode

   Public Sub Click_92b5294b(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 1 To 4
         e.Form.Controls("ComboBox" & i).value = Nothing
      Next

      For i As Integer = 1 To 2
         e.Form.Controls("DateTimePicker" & i).value = Nothing

      Next

   End Sub

End Module
