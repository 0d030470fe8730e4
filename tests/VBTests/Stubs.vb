Imports System.IO

''' <summary>Starts a python3 helper (a stand-in from stubs/ or a launcher from tests/) and keeps its output lines.</summary>
Public Class StubProcess
    Implements IDisposable
    ''' <summary>
    ''' The async reader thread appends stdout lines here while tests read them, so every access
    ''' locks on the list itself, as Count does.
    ''' </summary>
    Public ReadOnly Lines As New List(Of String)
    Private ReadOnly Proc As Process

    ''' <summary>
    ''' RepoRoot is computed once per test run. Every script path passed to the constructor is
    ''' resolved against it.
    ''' </summary>
    Public Shared ReadOnly RepoRoot As String = FindRepoRoot()

    Private Shared Function FindRepoRoot() As String
        ' CodeBase is a URI; its LocalPath gives a file path, and the directory of that path is
        ' the test binaries' folder.
        Dim dir = Path.GetDirectoryName(New Uri(GetType(StubProcess).Assembly.CodeBase).LocalPath)
        ' The walk goes up one parent at a time until a folder holds the solution file, so that
        ' file must sit somewhere above the binaries.
        While Not File.Exists(Path.Combine(dir, "Dranolia.slnx"))
            dir = Path.GetDirectoryName(dir)
        End While
        Return dir
    End Function

    Public Sub New(script As String, args As String)
        ' Only the script path is quoted here. The args string goes on the command line verbatim,
        ' so callers quote their own paths, as the TCPIP tests do for the records file.
        Dim info As New ProcessStartInfo("/usr/bin/python3", """" & Path.Combine(RepoRoot, script) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Proc = Process.Start(info)
        ' Attaching the handler before BeginOutputReadLine loses no line, because no output is
        ' read until that call.
        AddHandler Proc.OutputDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing Then SyncLock Lines : Lines.Add(e.Data) : End SyncLock
                                            End Sub
        Proc.BeginOutputReadLine()
        ' Stderr is redirected and read with no handler, which drains it so the child never stalls
        ' on a full pipe.
        Proc.BeginErrorReadLine()
        ' The wait needs a line that is exactly "listening". On timeout the constructor still
        ' returns, so a dead server shows up later, at the test's first call to it.
        Dim until = Now.AddSeconds(10)
        While Count("listening") = 0 AndAlso Now < until
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Function Count(line As String) As Integer
        SyncLock Lines
            ' Only whole lines match, so "ACK" does not count a line such as "ACK 2".
            Return Lines.Where(Function(l) l = line).Count()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' HasExited guards against a second Dispose, which happens when a test disposes the server
        ' itself inside a Using block. The wait is capped at 5 s.
        If Not Proc.HasExited Then Proc.Kill()
        Proc.WaitForExit(5000)
    End Sub
End Class

''' <summary>Runs a program's exe under Mono in a folder of its own, as a person starts it.</summary>
Public Class ProgramProcess
    Implements IDisposable
    ''' <summary>
    ''' A GUID in "N" format (32 hex digits) gives each instance its own folder, so runs never share
    ''' files.
    ''' </summary>
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "dranolia_" & Guid.NewGuid().ToString("N"))
    Private Proc As Process

    Public Sub New()
        Directory.CreateDirectory(WorkDir)
        Dim binDir = Path.GetDirectoryName(New Uri(GetType(ProgramProcess).Assembly.CodeBase).LocalPath)
        ' Only exe, dll and config files are copied. The program then runs with this folder as its
        ' working directory, so its settings and data files land here.
        For Each f In Directory.GetFiles(binDir)
            If f.EndsWith(".exe") OrElse f.EndsWith(".dll") OrElse f.EndsWith(".config") Then File.Copy(f, Path.Combine(WorkDir, Path.GetFileName(f)))
        Next
    End Sub

    Public Sub Start(exe As String)
        Dim info As New ProcessStartInfo("mono", exe) With {.UseShellExecute = False, .WorkingDirectory = WorkDir}
        ' MONO_IOMAP=all makes Mono tolerate file names whose case or backslash separators differ
        ' from the real paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Proc = Process.Start(info)
    End Sub

    Public ReadOnly Property HasExited As Boolean
        Get
            ' Start must be called before this property is read, since Proc is only set there.
            Return Proc.HasExited
        End Get
    End Property

    Public ReadOnly Property ExitCode As Integer
        Get
            Return Proc.ExitCode
        End Get
    End Property

    Public Sub Write(name As String, text As String)
        File.WriteAllText(Path.Combine(WorkDir, name), text)
    End Sub

    Public Function Read(name As String) As String
        ' A missing file reads as "", so WaitFor conditions can poll before the program has
        ' written it.
        Return If(File.Exists(Path.Combine(WorkDir, name)), File.ReadAllText(Path.Combine(WorkDir, name)), "")
    End Function

    ''' <summary>The companion's valid heartbeat reply for this folder.</summary>
    Public Function HeartbeatReply() As String
        ' This builds the same reply as UI.HeartbeatReply, but with this instance's folder, so the
        ' program accepts it when it runs here.
        Return "HB,1," & (CInt(Now.DayOfWeek) + 89).ToString & "," & WorkDir & "\"
    End Function

    ''' <summary>
    ''' The condition is polled every 100 ms and checked once more after the loop, so a condition
    ''' that turns true right at the deadline still passes.
    ''' </summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional timeoutMs As Integer = 30000) As Boolean
        Dim until = Now.AddMilliseconds(timeoutMs)
        While Not condition() AndAlso Now < until
            Threading.Thread.Sleep(100)
        End While
        Return condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Proc is Nothing when Start never ran. Deleting the folder recursively removes the copied
        ' binaries as well.
        If Proc IsNot Nothing AndAlso Not Proc.HasExited Then Proc.Kill()
        If Proc IsNot Nothing Then Proc.WaitForExit(5000)
        Directory.Delete(WorkDir, True)
    End Sub
End Class
