' Writes TextBox1 to TextBox4 back into the 值 of 配置表 rows 0 to 3 by position, then saves the
' table.
Partial Public Module UserCode

   Public Sub Click_c33ce247(ByVal e As Foxtable.ControlEventArgs)

      For i As Integer = 0 To 3

         Foxtable.GlobalProperties.DataTables("配置表").DataRows(i)("值") = e.Form.Controls("TextBox" & i + 1).value


      Next

      Foxtable.GlobalProperties.DataTables("配置表").Save()

   End Sub

End Module
