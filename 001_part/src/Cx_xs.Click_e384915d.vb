' Runs a line-level query over 单据子表 joined to 单据主表 and binds it to the Main form's APP026Table1
' grid. Up to seven controls each add one And-joined clause, and 单据类型 = '3' is always added last.
' The header's 一级单位 and 二级单位 appear renamed as 业务员 and 工地名称.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_e384915d(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP026"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "销售明细账"
        Dim Filter As String
        '===得到查询条件

        With CType(GlobalProperties.Forms("Main").Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table, Table)

            Dim F1 As Object = e.Form.Controls("ComboBox1") '分厂
            If F1.value Is Nothing Then


            Else

                ' Doubling single quotes keeps a value like O'K inside one quoted literal.
                Filter = "{单据主表}.分厂 = " & "'" & Replace(F1.value, "'", "''") & "'"

            End If
            F1 = Nothing

            Dim F2 As Object = e.Form.Controls("ComboBox2") '一级单位
            If F2.Value Is Nothing Then

            Else
                ' Nothing compares equal to "" so the first clause gets no leading And; with only
                ' ComboBox3 = X, Filter reads "{单据主表}.二级单位 = 'X'" before the type clause.
                If Filter > "" Then Filter &= " And "
                Filter &= "{单据主表}.一级单位 = " & "'" & Replace(F2.value, "'", "''") & "'"
            End If
            F2 = Nothing


            Dim F3 As Object = e.Form.Controls("ComboBox3") '二级单位
            If F3.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "{单据主表}.二级单位 = " & "'" & Replace(F3.value, "'", "''") & "'"
            End If
            F3 = Nothing


            Dim F4 As Object = e.Form.Controls("ComboBox4") '品名
            If F4.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "品名 = " & "'" & Replace(F4.value, "'", "''") & "'"
            End If
            F4 = Nothing


            Dim F5 As Object = e.Form.Controls("ComboBox5") '规格
            If F5.value Is Nothing Then


            Else


                If Filter > "" Then Filter &= " And "
                Filter &= "规格 = " & "'" & Replace(F5.value, "'", "''") & "'"


            End If
            F5 = Nothing


            Dim F6 As Object = e.Form.Controls("DateTimePicker1") '开始日期
            If F6.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                ' Both date bounds are inclusive, and the # delimiters mark date literals.
                Filter &= "{单据主表}.单据日期 >= " & "#" & F6.Value & "#"
            End If
            F6 = Nothing

            Dim F7 As Object = e.Form.Controls("DateTimePicker2") '结束日期
            If F7.Value Is Nothing Then

            Else
                If Filter > "" Then Filter &= " And "
                Filter &= "{单据主表}.单据日期 <= " & "#" & F7.Value & "#"
            End If
            F7 = Nothing

            If Filter > "" Then Filter &= " And "
            Filter &= "{单据主表}.单据类型 = '" & "3" & "'"

            Dim t1 As New Foxtable.SQLJoinTableBuilder("查询表1", "单据子表")
            t1.ConnectionName = ("erp") '必写子句
            ' The left join pairs child and header rows on 单据编号 and 单据类型 together.
            t1.AddTable("单据子表", New String() {"单据编号", "单据类型"}, "单据主表", New String() {"单据编号", "单据类型"}, JoinModeEnum.LeftJoin)
            t1.AddCols("单据日期")
            t1.AddExp("分厂", "分厂")
            ' AddExp takes the output name first and the source expression second, so this column
            ' is titled 业务员 but holds 一级单位.
            t1.AddExp("业务员", "一级单位")
            t1.AddExp("工地名称", "二级单位")
            t1.AddCols("品名", "规格", "单位", "数量", "单价", "金额", "{单据子表}.单据编号")


            t1.Filter = Filter

            .DataSource = t1.BuildDataSource
        End With

    End Sub

End Module
