Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test's form work on a thread of its own (the programs' default form instances are
''' per thread), answers the modal dialogs the code opens, and reaches private members.
''' </summary>
Public Module UI
    ''' <summary>The programs' folder: under the test host this is the host's own folder.</summary>
    Public ReadOnly Folder As String = Path.GetDirectoryName(Path.GetFullPath(Environment.GetCommandLineArgs()(0)))

    <ThreadStatic> Private _started As List(Of Form)
    Private ReadOnly Property Started As List(Of Form)
        Get
            If _started Is Nothing Then _started = New List(Of Form)
            Return _started
        End Get
    End Property

    ''' <summary>The AnswerDialogs timers of the running test, stopped when its body ends.</summary>
    Private ReadOnly Answering As New List(Of System.Windows.Forms.Timer)
    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread

    ''' <summary>
    ''' Runs the body on the one UI thread all tests share (it pumps messages while idle, so events
    ''' the programs' sockets send to earlier forms still get through) and rethrows what it threw.
    ''' </summary>
    Public Sub OnUiThread(body As Action)
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      While True
                                          Dim item As Action = Nothing
                                          If Work.TryTake(item, 20) Then item() Else Application.DoEvents()
                                      End While
                                  End Sub) With {.IsBackground = True}
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         For Each f In Started
                             Finish(f)
                         Next
                         Started.Clear()
                         For Each t In Answering
                             t.Dispose()
                         Next
                         Answering.Clear()
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(240000) Then Throw New TimeoutException("UI thread did not finish")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Pumps messages until the condition holds or the time runs out; returns the condition.</summary>
    Public Function PumpUntil(condition As Func(Of Boolean), Optional timeoutMs As Integer = 20000) As Boolean
        Dim until As Date = Now.AddMilliseconds(timeoutMs)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return condition()
    End Function

    Public Sub Pump(ms As Integer)
        PumpUntil(Function() False, ms)
    End Sub

    ''' <summary>
    ''' Answers the modal dialogs opened on this thread in order: each handler gets the dialog and
    ''' does what a person would. The returned list holds each dialog's title.
    ''' </summary>
    Public Function AnswerDialogs(ParamArray handlers() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim queue As New Queue(Of Action(Of Form))(handlers)
        Dim answered As New HashSet(Of Form)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 150}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) AndAlso queue.Count > 0 Then
                                           answered.Add(f)
                                           seen.Add(f.Text)
                                           Dim handler = queue.Dequeue()
                                           f.BeginInvoke(Sub() handler(f))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Answering.Add(timer)
        timer.Start()
        Return seen
    End Function

    ''' <summary>Clicks the button with this text on the form (message boxes included).</summary>
    Public Sub Click(f As Form, text As String)
        Dim b = FindControls(Of Button)(f).First(Function(x) x.Text.Replace("&", "") = text)
        b.PerformClick()
    End Sub

    Public Function FindControls(Of T As Control)(parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(DirectCast(c, T))
            found.AddRange(FindControls(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Types into the named text box of a dialog.</summary>
    Public Sub Type(f As Form, boxName As String, text As String)
        FindControls(Of Control)(f).First(Function(x) x.Name = boxName).Text = text
    End Sub

    Public Function Password(text As String) As Action(Of Form)
        Return Sub(f)
                   Type(f, "txtPassword", text)
                   Click(f, "OK")
               End Sub
    End Function

    ''' <summary>The program's default instance of a form, as the program itself reaches it.</summary>
    Public Function DefaultForm(program As Assembly, name As String) As Form
        Dim myProject = program.GetTypes().First(Function(x) x.FullName.EndsWith(".My.MyProject"))
        Dim forms = myProject.GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        Dim f = DirectCast(forms.GetType().GetProperty(name).GetValue(forms), Form)
        Started.Add(f)
        Return f
    End Function

    ''' <summary>The program's frmMain shown, as the program starts it.</summary>
    Public Function StartMain(program As Assembly) As Form
        Dim f = DefaultForm(program, "frmMain")
        f.Show()
        Return f
    End Function

    ''' <summary>A field, or a WithEvents control (VB makes those properties).</summary>
    Public Function GetField(o As Object, name As String) As Object
        Dim fi = o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If fi IsNot Nothing Then Return fi.GetValue(o)
        Return o.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Public Sub SetField(o As Object, name As String, value As Object)
        o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(o, value)
    End Sub

    Public Function Invoke(o As Object, name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    ''' <summary>Raises a timer's Tick (or a menu item's Click) the way the program wires it.</summary>
    Public Sub Tick(f As Form, timerName As String)
        Invoke(f, timerName & "_Tick", f, EventArgs.Empty)
    End Sub

    ''' <summary>Closes the form and frees the one-instance semaphore so the next test may start.</summary>
    Public Sub Finish(f As Form)
        Dim semField = f.GetType().GetField("TheFirstSemaphore", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim sem = If(semField Is Nothing, Nothing, TryCast(semField.GetValue(f), IDisposable))
        ' 002's socket is left open by the program at exit; the process would end it.
        Dim socketField = f.GetType().GetField("_socket", BindingFlags.Instance Or BindingFlags.NonPublic)
        If socketField IsNot Nothing AndAlso socketField.GetValue(f) IsNot Nothing Then
            socketField.GetValue(f).Close()
            ' Its disconnect event waits on this thread (Invoke): let it through before the form goes.
            Pump(300)
        End If
        If sem IsNot Nothing Then sem.Dispose()
        ' Disposed without closing: closing 005's main form ends the process.
        Try
            f.Dispose()
            Application.DoEvents()
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>Empties the shared working folder of every program's settings and data files.</summary>
    Public Sub CleanFolder()
        Directory.SetCurrentDirectory(Folder)
        For Each pattern In {"PBX_*.txt", "*.tis", "*.wes", "*.brarerix", "*.tmp", "*.tra", "DHS_LCU.exe", "records.txt", "CHECKING.txt", "DisconnectionLog.txt", "DisplayName.txt", "UnusedData.txt", "*Log*.txt", "Bulk*.txt", "DelayUpload.txt", "HTTP_*.txt"}
            For Each f In Directory.GetFiles(Folder, pattern)
                File.Delete(f)
            Next
        Next
        For Each d In {"CDR", "USERS", "USER_LIST", "albedex_copy_tmp"}
            If Directory.Exists(Path.Combine(Folder, d)) Then Directory.Delete(Path.Combine(Folder, d), True)
        Next
    End Sub

    Public Sub WriteFile(name As String, text As String)
        File.WriteAllText(Path.Combine(Folder, name), text)
    End Sub

    Public Function ReadFile(name As String) As String
        Return File.ReadAllText(Path.Combine(Folder, name))
    End Function

    Public Function Exists(name As String) As Boolean
        Return File.Exists(Path.Combine(Folder, name))
    End Function

    ''' <summary>The companion's heartbeat reply: fourth field the folder with "\", third the day + 89.</summary>
    Public Function HeartbeatReply(Optional valid As Boolean = True) As String
        Dim day As Integer = CInt(Now.DayOfWeek) + 89
        If Not valid Then day += 1
        Return "HB,1," & day.ToString & "," & Folder & "\"
    End Function
End Module

