' Clears ComboBox1 to ComboBox3 and both date pickers and unchecks RadioButton1 and RadioButton2,
' leaving RadioButton3 untouched.
Partial Public Module UserCode

   Public Sub Click_88b4efff(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 1 To 3
         e.Form.Controls("ComboBox" & i).value = Nothing
      Next

      For i As Integer = 1 To 2
         e.Form.Controls("RadioButton" & i).checked = False
         e.Form.Controls("DateTimePicker" & i).value = Nothing

      Next

   End Sub

End Module
