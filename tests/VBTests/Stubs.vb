Imports System.IO

''' <summary>Starts a python3 helper (a stand-in from stubs/ or a launcher from tests/) and keeps its output lines.</summary>
Public Class StubProcess
    Implements IDisposable
    Public ReadOnly Lines As New List(Of String)
    Private ReadOnly Proc As Process

    Public Shared ReadOnly RepoRoot As String = FindRepoRoot()

    Private Shared Function FindRepoRoot() As String
        Dim dir = Path.GetDirectoryName(New Uri(GetType(StubProcess).Assembly.CodeBase).LocalPath)
        While Not File.Exists(Path.Combine(dir, "Dranolia.slnx"))
            dir = Path.GetDirectoryName(dir)
        End While
        Return dir
    End Function

    Public Sub New(script As String, args As String)
        Dim info As New ProcessStartInfo("/usr/bin/python3", """" & Path.Combine(RepoRoot, script) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Proc = Process.Start(info)
        AddHandler Proc.OutputDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing Then SyncLock Lines : Lines.Add(e.Data) : End SyncLock
                                            End Sub
        Proc.BeginOutputReadLine()
        Proc.BeginErrorReadLine()
        Dim until = Now.AddSeconds(10)
        While Count("listening") = 0 AndAlso Now < until
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Function Count(line As String) As Integer
        SyncLock Lines
            Return Lines.Where(Function(l) l = line).Count()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Proc.HasExited Then Proc.Kill()
        Proc.WaitForExit(5000)
    End Sub
End Class
