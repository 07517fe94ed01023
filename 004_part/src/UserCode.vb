Option Compare Text
Imports System
Imports System.Data
Imports System.Math
Imports Foxtable
Imports Foxtable.Entities
Imports System.Data.SqlClient
Public Module UserCode


#Region "提示功能"

    ''' <summary>
    ''' New rows get today's date in 日期, which DrawCell later compares with Today to choose a style.
    ''' </summary>
    Public Sub DataRowAdding(ByVal e As DataRowEventArgs)
        e.DataRow("日期") = Today
    End Sub

#End Region

    Public Sub DrawCell(ByVal e As DrawCellEventArgs)
        Dim o As Object = e.Row("已完成")
        ' Completed rows use sty1.
        If o = True Then
            e.Style = "sty1"
        ElseIf o = False Then
            ' Incomplete rows use sty2 only when dated after today (for example, tomorrow). Rows
            ' dated today or earlier use sty3.
            If e.Row("日期") > Today Then
                e.Style = "sty2"
            Else
                e.Style = "sty3"
            End If
        End If
    End Sub

End Module
