' Double-clicking a tab closes it unless it is the first, then discards unsaved changes in every
' DataTable.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub DoubleClick_68c20fe6(ByVal e As Foxtable.ControlEventArgs)
        e.Form.StopRedraw()

        If e.Sender.Selectedindex > 0 Then
            e.Sender.TabPages.Delete(e.Sender.Selectedindex)

        End If
        GlobalProperties.DataTables.RejectChanges()

        e.Sender.basecontrol.VisualStyle = 5
        e.Form.ResumeRedraw()


    End Sub

End Module
