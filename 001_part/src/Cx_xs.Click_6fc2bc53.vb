' Runs a grouped query over 单据子表 joined to 单据主表 and shows it in the Main form's APP026Table1 grid.
' Each filled control among ComboBox1 to ComboBox5 and the two date pickers adds one clause, and
' 单据类型 = '3' is always appended. Groups are 品名 then 规格, with 数量 and 金额 summed and an overall total
' row.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_6fc2bc53(ByVal e As Foxtable.ControlEventArgs)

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
                ' Nothing compares equal to "" so no leading And is written; with ComboBox2 = A
                ' and ComboBox4 = B, Filter reads "{单据主表}.一级单位 = 'A' And 品名 = 'B'" before the date
                ' and type clauses.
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
                ' Both date bounds are inclusive and wrapped in # as date literals.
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

            Dim t1 As New Foxtable.SQLGroupTableBuilder("查询表1", "单据子表")
            t1.ConnectionName = ("erp") '必写子句
            ' Child and header rows are paired on 单据编号 and 单据类型 together through a left join.
            t1.AddTable("单据子表", New String() {"单据编号", "单据类型"}, "单据主表", New String() {"单据编号", "单据类型"}, JoinModeEnum.LeftJoin)
            t1.Groups.AddDef("品名")
            t1.Groups.AddDef("规格")
            t1.Totals.AddDef("数量")
            t1.Totals.AddDef("金额")
            t1.VerticalTotal = True
            t1.Filter = Filter

            .DataSource = t1.BuildDataSource
        End With

    End Sub

End Module
