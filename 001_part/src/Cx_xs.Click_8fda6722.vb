' Clears ComboBox1 through ComboBox5 and both date pickers, returning the form to an unfiltered
' query.
Partial Public Module UserCode

   Public Sub Click_8fda6722(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 1 To 5
         e.Form.Controls("ComboBox" & i).value = Nothing
      Next

      For i As Integer = 1 To 2
         e.Form.Controls("DateTimePicker" & i).value = Nothing

      Next

   End Sub

End Module
