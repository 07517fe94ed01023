' Queries the 运费登记 table alone and binds the result to the Main form's APP029Table1 grid. Filled
' controls among ComboBox1 to ComboBox3 and the two date pickers each add an And clause on 分厂, 车主,
' 车牌号 or 日期. No fixed clause is appended, so with every control empty Filter stays Nothing.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_e6155ee1(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP029"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "运费管理"
        Dim Filter As String

        With CType(GlobalProperties.Forms("Main").Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table, Table)

            Dim F1 As Object = e.Form.Controls("ComboBox1") '分厂
            If F1.value Is Nothing Then


            Else

                ' Doubling single quotes keeps a value like O'K inside one quoted literal.
                Filter = "分厂 = " & "'" & Replace(F1.value, "'", "''") & "'"

            End If
            F1 = Nothing

            Dim F2 As Object = e.Form.Controls("ComboBox2") '车主
            If F2.Value Is Nothing Then

            Else
                ' Nothing compares equal to "" so the first clause has no leading And; with only
                ' ComboBox3 = X, Filter is "车牌号 = 'X'".
                If Filter > "" Then Filter &= " And "
                Filter &= "车主 = " & "'" & Replace(F2.value, "'", "''") & "'"
            End If
            F2 = Nothing


            Dim F3 As Object = e.Form.Controls("ComboBox3") '车牌号
            If F3.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "车牌号 = " & "'" & Replace(F3.value, "'", "''") & "'"
            End If
            F3 = Nothing


            Dim F6 As Object = e.Form.Controls("DateTimePicker1") '开始日期
            If F6.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                ' The # delimiters mark a date literal, and both bounds are inclusive.
                Filter &= "日期 >= " & "#" & F6.Value & "#"
            End If
            F6 = Nothing

            Dim F7 As Object = e.Form.Controls("DateTimePicker2") '结束日期
            If F7.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "日期 <= " & "#" & F7.Value & "#"
            End If
            F7 = Nothing

            Dim t1 As New Foxtable.SQLJoinTableBuilder("查询表1", "运费登记")
            t1.ConnectionName = ("erp") '必写子句
            t1.AddCols("日期", "分厂", "车主", "车牌号", "账户", "期初", "增加应付", "减少应付", "结余", "备注")
            t1.Filter = Filter

            .DataSource = t1.BuildDataSource
        End With

    End Sub

End Module
