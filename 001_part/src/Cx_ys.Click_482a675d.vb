' Clears only ComboBox2 and ComboBox3 plus both date pickers; ComboBox1 keeps its value.
Partial Public Module UserCode

   Public Sub Click_482a675d(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 2 To 3
         e.Form.Controls("ComboBox" & i).value = Nothing
      Next

      For i As Integer = 1 To 2
         e.Form.Controls("DateTimePicker" & i).value = Nothing

      Next

   End Sub

End Module
