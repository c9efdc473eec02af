' Runs the host (the start command) as a user would, each run in its own folder with its own HOME
' so that the add-in's settings start empty unless a test carries them over.
Imports System.IO

Public Class HostRun
    Public ReadOnly Home As String
    Public ReadOnly Work As String

    Public Sub New()
        Home = Path.Combine(Path.GetTempPath(), "wordhost-" & Guid.NewGuid().ToString("N"))
        Work = Path.Combine(Home, "docs")
        Directory.CreateDirectory(Work)
    End Sub

    ''' <summary>Copies a document of tests/data into this run's folder and returns its path.</summary>
    Public Function Doc(name As String, Optional asName As String = Nothing) As String
        Dim target = Path.Combine(Work, If(asName, name))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), target, True)
        Return target
    End Function

    ''' <summary>Starts the host on DOCUMENT with the actions and returns what it printed.</summary>
    Public Function Run(document As String, ParamArray actions As String()) As String
        ' Actions that begin behind the licence check run in the tests' own start (BehindTheCheck).
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, If(actions.Any(Function(a) a.StartsWith("behind=")), "Tests.exe", "WordHost.exe"))
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", {document}.Concat(actions).Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.StandardOutputEncoding = Text.Encoding.UTF8
        psi.WorkingDirectory = Work
        psi.EnvironmentVariables("HOME") = Home
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim errTask = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(120000) Then p.Kill()
            Return out & errTask.Result
        End Using
    End Function
End Class
