' Ends the first running process named foxtable; throws if none is found.
Partial Public Module UserCode

   Public Sub Click_72ca1808(ByVal e As Foxtable.ControlEventArgs)

      Dim p() As Process = Process.GetProcessesByName("foxtable")      '关闭程序
      p(0).Kill()
   End Sub

End Module
