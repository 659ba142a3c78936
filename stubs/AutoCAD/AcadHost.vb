' Stand-in for AutoCAD 2007's host program, not AutoCAD itself: it loads a plug-in as NETLOAD does and
' runs its commands from a Command: prompt on standard input.
Public Class AcadHost
    Private ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Application As New AcadApplication

    ''' <summary>Starts the application that GetObject attaches to, with the given support path.</summary>
    Public Sub New(supportPath As String)
        Application.Preferences.Files.SupportPath = supportPath
        AcadApplication.Running = Application
    End Sub

    ''' <summary>Loads the plug-in at path and registers each CommandMethod under its global name.</summary>
    Public Sub NetLoad(path As String)
        For Each t In Assembly.LoadFrom(path).GetTypes()
            For Each m In t.GetMethods()
                Dim command = m.GetCustomAttribute(Of CommandMethodAttribute)()
                If command IsNot Nothing Then Commands(command.GlobalName) = m
            Next
        Next
    End Sub

    ''' <summary>
    ''' Does what typing line at the Command: prompt does: runs the command of that name on a new
    ''' instance of its class, or prints the system variable of that name.
    ''' </summary>
    Public Sub Execute(line As String)
        Dim name = line.Trim()
        Dim method As MethodInfo = Nothing
        Dim value As Object = Nothing
        If Commands.TryGetValue(name, method) Then
            method.Invoke(Activator.CreateInstance(method.DeclaringType), Nothing)
        ElseIf Application.ActiveDocument.Variables.TryGetValue(name, value) Then
            Console.WriteLine(name.ToUpper() & " = " & value.ToString())
        ElseIf name <> "" Then
            Console.WriteLine("Unknown command """ & name.ToUpper() & """.")
        End If
    End Sub

    ''' <summary>Started with the path of the plug-in; the support path comes from ACAD, as in AutoCAD.</summary>
    Public Shared Sub Main(args As String())
        Dim host As New AcadHost(Environment.GetEnvironmentVariable("ACAD"))
        host.NetLoad(args(0))
        Do
            Console.Write("Command: ")
            Dim line = Console.ReadLine()
            If line Is Nothing Then Exit Do
            host.Execute(line)
        Loop
    End Sub
End Class
