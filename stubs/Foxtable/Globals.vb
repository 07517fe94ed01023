' Stand-in for the host application's global objects, connections, processes and event
' arguments. Not the host itself.

Namespace Foxtable

    Public Module GlobalProperties
        Public ProjectPath As String
        Public ReadOnly Vars As New VarStore
        Public ReadOnly Functions As New FunctionRunner
        Public ReadOnly DataTables As New DataTableCollection
        Public ReadOnly Tables As New TableCollection
        Public ReadOnly Forms As New FormCollection
        Public ReadOnly Connections As New ConnectionCollection
        Public ReadOnly FileSys As New FileSystem
        Public ReadOnly Syscmd As New SystemCommands

        Public ReadOnly Property Var As VarStore
            Get
                Return Vars
            End Get
        End Property

        ''' <summary>The host's main window: here the project's Main form.</summary>
        Public ReadOnly Property BaseMainForm As System.Windows.Forms.Form
            Get
                Return Forms("Main").BaseForm
            End Get
        End Property

        Public Function Execute(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return Functions.Execute(name, args)
        End Function
    End Module

    ''' <summary>Global variables, reached as Vars("x"), Var("x") and Vars.Var("x").</summary>
    Public Class VarStore
        Private Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal name As String) As Object
            Get
                Dim v As Object = Nothing
                Values.TryGetValue(name, v)
                Return v
            End Get
            Set(ByVal value As Object)
                Values(name) = value
            End Set
        End Property

        Public ReadOnly Property Var As VarStore
            Get
                Return Me
            End Get
        End Property

        Public Sub Add(ByVal name As String, ByVal type As Type)
            Values(name) = If(type.IsValueType, Activator.CreateInstance(type), Nothing)
        End Sub

        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class

    Public Class ConnectionCollection
        Private Strings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Opens an SQLite connection for a "Data Source=…" string, creating the file from bin\schema.sql when missing.</summary>
        Public Function Open(ByVal name As String) As SqliteConnection
            Dim cs As String = Strings(name)
            Dim file As String = New SqliteConnectionStringBuilder(cs).DataSource.Replace("\", Path.DirectorySeparatorChar)
            Dim create As Boolean = Not IO.File.Exists(file)
            Dim cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            If create Then
                Using cmd As New SqliteCommand(IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(file), "schema.sql")), cn)
                    cmd.ExecuteNonQuery()
                End Using
            End If
            Return cn
        End Function

        Public Function TryConnect(ByVal connectionString As String) As Boolean
            Try
                Dim file As String = New SqliteConnectionStringBuilder(connectionString).DataSource
                If String.IsNullOrEmpty(file) OrElse Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(file.Replace("\", Path.DirectorySeparatorChar)))) Then Return False
                Strings("~") = connectionString
                Open("~").Close()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub Add(ByVal name As String, ByVal connectionString As String)
            Strings(name) = connectionString
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            Return Strings.ContainsKey(name)
        End Function

        Public Sub Clear()
            Strings.Clear()
        End Sub
    End Class

    Public Class FileSystem
        Public Function ReadAllText(ByVal file As String, ByVal encoding As Text.Encoding) As String
            Return IO.File.ReadAllText(file, encoding)
        End Function
    End Class

    Public Class SystemCommands
        Public ReadOnly Project As New ProjectCommands
    End Class

    Public Class ProjectCommands
        Public Exited As Boolean

        ''' <summary>Ends the project: every form closes.</summary>
        Public Sub [Exit](Optional ByVal force As Boolean = False)
            Exited = True
            For Each f As System.Windows.Forms.Form In Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                f.Close()
            Next
            Application.ExitThread()
        End Sub
    End Class

    ''' <summary>Starts a file with the system's opener, or says "open: file" where there is none.</summary>
    Public Class Process
        Public File As String

        Public Sub Start()
            Dim opener As String = If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator).Select(Function(d) Path.Combine(d, "xdg-open")).FirstOrDefault(AddressOf IO.File.Exists)
            ' When no xdg-open is found on PATH, this stub only prints the file name. The host
            ' would open the file with its associated program instead.
            If opener Is Nothing Then
                Console.WriteLine("open: " & File)
            Else
                Diagnostics.Process.Start(opener, """" & File & """")
            End If
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public ReadOnly Property Form As WinForm.Form

        Public Sub New(ByVal form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public ReadOnly Property Sender As Object

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object)
            MyBase.New(form)
            Me.Sender = sender
        End Sub
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Public ReadOnly Property KeyCode As Keys

        Public Sub New(ByVal form As WinForm.Form, ByVal sender As Object, ByVal keyCode As Keys)
            MyBase.New(form, sender)
            Me.KeyCode = keyCode
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Property Row As Row
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public Property DataRow As DataRow
    End Class

    Public Class DrawCellEventArgs
        Inherits EventArgs
        Public Property Row As Row
        Public Property Style As String
    End Class

End Namespace
