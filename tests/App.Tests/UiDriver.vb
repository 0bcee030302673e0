Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Runtime.CompilerServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each UI test in a child process, `mono App.Tests.exe <test name>`, started from the test output folder: the
''' print module finds its Templates beside Application.StartupPath, which in the test host is the SDK's folder.
''' The child runs the same test method, whose body then runs on an STA thread there.
''' </summary>
Public Module Ui
    Private m_IsChild As Boolean

    Public Sub Main(ByVal args() As String)
        m_IsChild = True
        Try
            Dim test As MethodInfo = GetType(PrintJobTests).GetMethod(args(0))
            test.Invoke(Activator.CreateInstance(GetType(PrintJobTests)), Nothing)
            Environment.Exit(0)
        Catch ex As Exception
            Console.WriteLine(If(ex.InnerException, ex).ToString())
            Environment.Exit(1)
        End Try
    End Sub

    Public Sub Run(ByVal body As Action, <CallerMemberName> Optional ByVal testName As String = "")
        If Not m_IsChild Then
            RunChild(testName)
            Exit Sub
        End If
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(TimeSpan.FromSeconds(90)) Then Throw New TimeoutException("UI test did not finish (a dialog left open?)")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub RunChild(ByVal testName As String)
        ' CodeBase: the test runner may run a shadow copy of this assembly.
        Dim exe As String = New Uri(GetType(Ui).Assembly.CodeBase).LocalPath
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & testName)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.WorkingDirectory = Path.GetDirectoryName(exe)
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        For attempt As Integer = 1 To 2
            Using p As Process = Process.Start(psi)
                Dim output As Task(Of String) = p.StandardOutput.ReadToEndAsync()
                Dim errors As Task(Of String) = p.StandardError.ReadToEndAsync()
                If Not p.WaitForExit(120000) Then
                    p.Kill()
                    Assert.Fail("timed out: " & output.Result & errors.Result)
                End If
                If p.ExitCode = 0 Then Exit Sub
                ' A display that refused the connection (another xvfb-run starting) is tried once more.
                If attempt = 1 AndAlso (output.Result & errors.Result).Contains("Could not open display") Then Continue For
                Assert.Fail("exit code " & p.ExitCode & ": " & output.Result & errors.Result)
            End Using
        Next
    End Sub

    ''' <summary>A control of a form, by its designer name.</summary>
    Public Function Ctl(Of T As Control)(ByVal f As Control, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A field, also a private one of a base class (the print view's manager, Mono's dialog parts).</summary>
    Public Function Field(Of T)(ByVal o As Object, ByVal name As String) As T
        Dim owner As Type = o.GetType()
        While owner.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance) Is Nothing
            owner = owner.BaseType
        End While
        Return CType(owner.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(o), T)
    End Function

    ''' <summary>Lets pending window messages run (paints, layout).</summary>
    Public Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(ms)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub
End Module

''' <summary>
''' Answers the modal dialogs a call opens, in order: each step waits for a visible form of its kind, then acts on it
''' (sets fields, clicks a button). Message boxes are answered with a DialogResult and their text is recorded.
''' </summary>
Public Class DialogScript
    Implements IDisposable

    Private Class [Step]
        Public Match As Func(Of Form, Boolean)
        Public Act As Action(Of Form)
    End Class

    Private ReadOnly m_Steps As New Queue(Of [Step])
    Private ReadOnly m_Done As New HashSet(Of Form)
    Private ReadOnly m_Poller As Thread
    Private m_Stopped As Boolean
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>A background thread watches the open forms and hands each step to the UI thread (BeginInvoke), so a
    ''' step may itself open further modal dialogs that later steps answer.</summary>
    Public Sub New()
        m_Poller = New Thread(AddressOf Poll)
        m_Poller.IsBackground = True
        m_Poller.Start()
    End Sub

    Public Function [On](Of T As Form)(ByVal act As Action(Of T)) As DialogScript
        Enqueue(New [Step] With {.Match = Function(f) TypeOf f Is T, .Act = Sub(f) act(CType(f, T))})
        Return Me
    End Function

    ''' <summary>A message box (or the file dialog of Mono, a plain Form) answered with result.</summary>
    Public Function Answer(ByVal result As DialogResult) As DialogScript
        Enqueue(New [Step] With {.Match = AddressOf IsMessageBox, .Act = Sub(f) Press(f, result)})
        Return Me
    End Function

    ''' <summary>Mono's file dialog: types the file name and presses Open/Save.</summary>
    Public Function FileName(ByVal path As String) As DialogScript
        Enqueue(New [Step] With {.Match = Function(f) f.GetType().Name = "DialogForm" AndAlso TypeOf Field(Of Object)(f, "owner") Is FileDialog,
                                         .Act = Sub(f)
                                                    Dim d As Object = Field(Of Object)(f, "owner")
                                                    Field(Of ComboBox)(d, "fileNameComboBox").Text = path
                                                    Field(Of Button)(d, "openSaveButton").PerformClick()
                                                End Sub})
        Return Me
    End Function

    Public ReadOnly Property Pending() As Integer
        Get
            SyncLock m_Steps
                Return m_Steps.Count
            End SyncLock
        End Get
    End Property

    Private Shared Function IsMessageBox(ByVal f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    Private Sub Press(ByVal f As Form, ByVal result As DialogResult)
        Messages.Add(Field(Of String)(f, "msgbox_text"))
        For Each b As Button In Field(Of Button())(f, "buttons")
            If b IsNot Nothing AndAlso b.DialogResult = result Then
                b.PerformClick()
                Exit Sub
            End If
        Next
        f.DialogResult = result
    End Sub

    Public ReadOnly Errors As New List(Of String)

    Private Sub Perform(ByVal s As [Step], ByVal f As Form)
        Try
            s.Act(f)
        Catch ex As Exception
            Errors.Add(ex.ToString())
            Console.WriteLine(ex.ToString())
            f.Close()
        End Try
    End Sub

    Private Sub Enqueue(ByVal s As [Step])
        SyncLock m_Steps
            m_Steps.Enqueue(s)
        End SyncLock
    End Sub

    Private Sub Poll()
        While Not m_Stopped
            Thread.Sleep(150)
            SyncLock m_Steps
                If m_Steps.Count = 0 Then Continue While
                Dim head As [Step] = m_Steps.Peek()
                Dim forms As Form()
                Try
                    forms = Application.OpenForms.Cast(Of Form)().ToArray()
                Catch ex As InvalidOperationException
                    ' The UI thread opened or closed a form while this thread read the list: look again.
                    Continue While
                End Try
                For i As Integer = forms.Length - 1 To 0 Step -1
                    Dim f As Form = forms(i)
                    If f.IsHandleCreated AndAlso f.Visible AndAlso Not m_Done.Contains(f) AndAlso head.Match(f) Then
                        m_Steps.Dequeue()
                        m_Done.Add(f)
                        Dim target As Form = f
                        f.BeginInvoke(New Action(Sub() Perform(head, target)))
                        Exit For
                    End If
                Next
            End SyncLock
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Stopped = True
    End Sub
End Class
