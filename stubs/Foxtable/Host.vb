' Stand-in for the host application: starts a project folder, loads the parts, runs their
' functions and event handlers. Not the host itself.

Namespace Foxtable

    Public Module Host
        Public Definition As XElement
        Private Parts As New List(Of Type)
        Private Methods As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

        <STAThread>
        Public Sub Main(ByVal args() As String)
            Start(If(args.Length > 0, args(0), "Project"))
            AddHandler Application.Idle, Sub()
                                             If Application.OpenForms.Count = 0 Then Application.ExitThread()
                                         End Sub
            Application.Run()
        End Sub

        ''' <summary>Opens a project folder: parts, definition, start-up functions, tables, start form.</summary>
        Public Sub Start(ByVal folder As String)
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
            ProjectPath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(ProjectPath & "Reports")
            LoadParts()
            Vars.Clear() : Forms.Clear() : DataTables.Clear() : Tables.Clear() : Connections.Clear()
            Definition = XElement.Load(ProjectPath & "Forms.xml")
            For Each f As String In Definition.@startup.Split(","c)
                Functions.Execute(f)
                If Syscmd.Project.Exited Then Return
            Next
            For Each t As XElement In Definition.Elements("DataTable")
                DataTables.Add(New DataTable(t.@name, t.@name, Nothing, t))
            Next
            Forms(Definition.@start).Show()
        End Sub

        Private Sub LoadParts()
            If Parts.Count > 0 Then Return
            Dim dir As String = Path.GetDirectoryName(GetType(Host).Assembly.Location)
            For Each f As String In Directory.GetFiles(dir, "Part*.dll")
                Dim t As Type = Assembly.LoadFrom(f).GetType("UserCode")
                If t Is Nothing Then Continue For
                Parts.Add(t)
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    If Not Methods.ContainsKey(m.Name) Then Methods.Add(m.Name, m)
                Next
            Next
        End Sub

        ''' <summary>Runs a project method with the given arguments and returns its value.</summary>
        Public Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Dim m As MethodInfo = Nothing
            If Not Methods.TryGetValue(name, m) Then Throw New MissingMethodException("UserCode", name)
            Try
                Return m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function
    End Module

    ''' <summary>Runs project function X as method AX of the parts' UserCode.</summary>
    Public Class FunctionRunner
        Public Function Execute(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return Invoke("A" & name, New Object() {args})
        End Function
    End Class

End Namespace
