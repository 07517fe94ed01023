' Queries 应收应付 alone and binds the result to the Main form's APP025Table1 grid. ComboBox2,
' ComboBox3 and the two date pickers each add an And clause when filled, and 类型 = '3' is always
' appended; ComboBox1 is not read. Columns 一级单位, 二级单位, 借方 and 贷方 appear renamed as 业务员, 工地名称, 收回应收
' and 增加应收.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_f29a275b(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP025"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "应收账款"
        Dim Filter As String

        With CType(GlobalProperties.Forms("Main").Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table, Table)


            Dim F2 As Object = e.Form.Controls("ComboBox2") '一级单位
            If F2.Value Is Nothing Then

            Else
                ' Filter is still Nothing here, which compares equal to "", so this first clause
                ' gets no leading And.
                If Filter > "" Then Filter &= " And "
                ' Doubled quotes keep a value like O'K inside one literal.
                Filter &= "一级单位 = " & "'" & Replace(F2.value, "'", "''") & "'"
            End If
            F2 = Nothing


            Dim F3 As Object = e.Form.Controls("ComboBox3") '二级单位
            If F3.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "二级单位 = " & "'" & Replace(F3.value, "'", "''") & "'"
            End If
            F3 = Nothing


            Dim F6 As Object = e.Form.Controls("DateTimePicker1") '开始日期
            If F6.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                ' Date bounds are inclusive and wrapped in # as date literals.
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

            ' Appending 类型 last guarantees Filter is a non-empty string before the Contains checks
            ' below.
            If Filter > "" Then Filter &= " And "
            Filter &= "类型 = '" & "3" & "'"

            Dim t1 As New Foxtable.SQLJoinTableBuilder("查询表1", "应收应付")
            t1.ConnectionName = ("erp") '必写子句
            t1.AddCols("日期")
            t1.AddExp("业务员", "一级单位")
            t1.AddExp("工地名称", "二级单位")
            t1.AddCols("科目")


            ' The four branches cover every combination of the two Contains tests and each adds
            ' the same 期初 column, so it is always present.
            If filter.Contains("一级单位") AndAlso filter.Contains("二级单位") Then
                t1.AddExp("期初", "期初")
            ElseIf filter.Contains("一级单位") = False AndAlso filter.Contains("二级单位") Then
                t1.AddExp("期初", "期初")
            ElseIf filter.Contains("一级单位") = False AndAlso filter.Contains("二级单位") = False Then
                t1.AddExp("期初", "期初")
            ElseIf filter.Contains("一级单位") AndAlso filter.Contains("二级单位") = False Then
                t1.AddExp("期初", "期初")
            End If

            t1.AddExp("收回应收", "借方")
            t1.AddExp("增加应收", "贷方")


            ' As above, every branch adds 结余, so the column is included whatever the filter holds.
            If filter.Contains("一级单位") AndAlso filter.Contains("二级单位") Then
                t1.AddExp("结余", "结余")
            ElseIf filter.Contains("一级单位") = False AndAlso filter.Contains("二级单位") Then
                t1.AddExp("结余", "结余")
            ElseIf filter.Contains("一级单位") = False AndAlso filter.Contains("二级单位") = False Then
                t1.AddExp("结余", "结余")
            ElseIf filter.Contains("一级单位") AndAlso filter.Contains("二级单位") = False Then
                t1.AddExp("结余", "结余")
            End If
            t1.Filter = Filter

            .DataSource = t1.BuildDataSource
        End With

    End Sub

End Module
