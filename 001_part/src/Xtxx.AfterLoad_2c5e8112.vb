' Applies one font to all controls, tints the first tab page, and loads the 值 of 配置表 rows 0 to 3
' into TextBox1 to TextBox4 by position.
Imports Foxtable

Partial Public Module UserCode

   Public Sub AfterLoad_2c5e8112(ByVal e As Foxtable.FormEventArgs)
      For Each d As WinForm.Control In e.Form.Controls
         d.Font = New Font("微软雅黑", 9)
      Next


      e.Form.Controls("TabControl1").tabpages(0).backcolor = Color.WhiteSmoke


      For i As Integer = 0 To 3
         e.Form.Controls("TextBox" & i + 1).value = Foxtable.GlobalProperties.DataTables("配置表").DataRows(i)("值")

      Next

   End Sub

End Module
