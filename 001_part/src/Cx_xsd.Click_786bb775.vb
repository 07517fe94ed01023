' Filters the Main form's APP009Table1 table by reloading its DataTable with a built filter, then
' adds one grand total row. Filled combos, a checked 记账标志 radio button and the date range each add
' a clause, and 单据类型 = '3' is always appended. Column names are unqualified here because the
' filter applies to that single table's load.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

   Public Sub Click_786bb775(ByVal e As Foxtable.ControlEventArgs)

      Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP009"
      Foxtable.GlobalProperties.Vars.Var("Pgrid") = "销售出货"
      Dim filter As String


      With CType(GlobalProperties.Forms("Main").Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table, Table)

         Dim F1 As Object = e.Form.Controls("ComboBox1") '分厂
         If F1.value Is Nothing Then


         Else

            filter = "分厂 = " & "'" & Replace(F1.value, "'", "''") & "'"

         End If
         F1 = Nothing

         Dim F2 As Object = e.Form.Controls("ComboBox2") '一级单位
         If F2.Value Is Nothing Then

         Else
            ' Nothing compares equal to "" so the first clause has no leading And; with only
            ' RadioButton2 checked, Filter ends as "记账标志 = false And 单据类型 = '3'".
            If filter > "" Then filter &= " And "
            filter &= "一级单位 = " & "'" & Replace(F2.value, "'", "''") & "'"
         End If
         F2 = Nothing


         Dim F3 As Object = e.Form.Controls("ComboBox3") '二级单位
         If F3.Value Is Nothing Then

         Else
            If filter > "" Then filter &= " And "
            filter &= "二级单位 = " & "'" & Replace(F3.value, "'", "''") & "'"
         End If
         F3 = Nothing


         Dim F4 As Object = e.Form.Controls("RadioButton1") '记账
         If F4.checked Then


            If filter > "" Then filter &= " And "
            filter &= "记账标志 = true"


         Else


         End If
         F4 = Nothing

         Dim F5 As Object = e.Form.Controls("RadioButton2") '没记账
         If F5.checked Then


            If filter > "" Then filter &= " And "
            filter &= "记账标志 = false"


         Else

         End If
         F5 = Nothing

         Dim F6 As Object = e.Form.Controls("RadioButton3") '都选
         ' When RadioButton3 is checked Filter is left as is, so 记账标志 is not constrained.
         If F6.checked Then


            filter = filter


         Else

         End If
         F6 = Nothing


         Dim F7 As Object = e.Form.Controls("DateTimePicker1") '开始日期
         If F7.Value Is Nothing Then

         Else
            If filter > "" Then filter &= " And "
            filter &= "单据日期 >= " & "#" & F7.Value & "#"
         End If
         F7 = Nothing


         Dim F8 As Object = e.Form.Controls("DateTimePicker2") '结束日期
         If F8.Value Is Nothing Then

         Else
            If filter > "" Then filter &= " And "
            filter &= "单据日期 <= " & "#" & F8.Value & "#"
         End If
         F8 = Nothing
         If filter > "" Then filter &= " And "
         filter &= "单据类型 = '" & "3" & "'"


         ' LoadFilter is set before Load, which then fetches only the matching rows.
         .DataTable.LoadFilter = filter
         .DataTable.Load()

         .SubtotalGroups.Clear()

         Dim tg As New SubtotalGroup
         tg.Aggregate = AggregateEnum.Sum
         ' GroupOn "*" makes a single group over all rows, so 总数量 and 总金额 are summed once under
         ' the 总计 caption; GroupAboveData places that row above the data.
         tg.GroupOn = "*"
         tg.TotalOn = "总数量,总金额"
         tg.Caption = "总计"
         .GroupAboveData = True
         .SubtotalGroups.Add(tg)
         .Subtotal(False)

      End With

   End Sub

End Module
