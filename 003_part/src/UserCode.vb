' Double-clicking a picker row copies its product name, spec and unit into Main_APP005Table2's
' current row and closes the Jcsj12 drop-down; context menus are suppressed.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        With Tables("Main_APP005Table2").Current
            ' The name goes through the drop-down's value, not straight into the row like the two
            ' fields below.
            Forms("Jcsj12").DropDownBox.Value = e.Row("产品名称")
            .Item("规格") = e.Row("规格型号")
            .Item("单位") = e.Row("计量单位")

        End With

        Forms("Jcsj12").DropDownBox.CloseDropdown()

    End Sub

    Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        e.Cancel = True
    End Sub
End Module
