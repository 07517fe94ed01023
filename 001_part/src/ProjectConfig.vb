''' <summary>Keeps settings as name=value lines in bin\project.cfg of the project folder.</summary>
Public Class ProjectConfig

    Public Shared Function GetConfigValue(ByVal name As String, ByVal defaultValue As String) As String
        Dim path As String = Foxtable.GlobalProperties.ProjectPath & "bin\project.cfg"
        If System.IO.File.Exists(path) = False Then Return defaultValue
        For Each line As String In System.IO.File.ReadAllLines(path)
            ' Only the first = splits the line, so a value may itself contain =.
            Dim p As Integer = line.IndexOf("="c)
            If p > 0 AndAlso line.Substring(0, p) = name Then Return line.Substring(p + 1)
        Next
        Return defaultValue
    End Function

    Public Shared Sub SaveConfigValue(ByVal name As String, ByVal value As String)
        Dim path As String = Foxtable.GlobalProperties.ProjectPath & "bin\project.cfg"
        Dim lines As New System.Collections.Generic.List(Of String)
        If System.IO.File.Exists(path) Then lines.AddRange(System.IO.File.ReadAllLines(path).Where(Function(l) Not l.StartsWith(name & "=")))
        lines.Add(name & "=" & value)
        System.IO.File.WriteAllLines(path, lines.ToArray())
    End Sub

End Class
