Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts ZenvaVex as users start it, in a process of its own with the test's command line and
' HOME (Mono keeps the current user's registry under $HOME/.mono/registry). Mono has no UI
' automation, so a test that answers windows runs this assembly instead: it starts ZenvaVex.exe
' in an application domain of its own and runs the named driver beside it, which finds the
' program's windows through a message filter and prints what it reads to the test. A driver may
' also run alone, to call the mail part as a program does.
Public Module ProgramRun

    Private ReadOnly m_forms As New List(Of Form)

    ' The home of this test process and of the programs it starts, emptied for each test.
    Public Function NewHome() As String
        Static home As String = CreateHome()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software", False)
        Return home
    End Function

    ' Stores "Name=value" fields in the registry under the key, as the program's own classes do.
    Public Sub Store(ByVal key As String, ByVal ParamArray fields() As String)
        Dim objRegistry As New edtRegistryD()
        For Each field As String In fields
            objRegistry.gfnc_blnSetRegistry(key, field.Split("="c)(0), field.Split("="c)(1))
        Next
    End Sub

    Private Function CreateHome() As String
        Dim home As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(home)
        GetType(Microsoft.Win32.Registry).Assembly.GetType("Microsoft.Win32.KeyHandler") _
            .GetField("user_store", BindingFlags.NonPublic Or BindingFlags.Static) _
            .SetValue(Nothing, IO.Path.Combine(home, ".mono", "registry"))
        Return home
    End Function

    ' Runs the program to its end and returns what the driver printed; without a driver,
    ' ZenvaVex.exe itself is started.
    Public Function Run(ByVal home As String, ByVal driver As String, ByVal ParamArray args() As String) As String
        Return Start(home, driver, False, args)
    End Function

    ' Runs the driver alone, in a process of its own, and returns what it printed.
    Public Function RunAlone(ByVal home As String, ByVal driver As String) As String
        Return Start(home, driver, True, {})
    End Function

    Private Function Start(ByVal home As String, ByVal driver As String, ByVal alone As Boolean, ByVal args() As String) As String
        Dim exe As String = If(driver Is Nothing, "ZenvaVex.exe", IO.Path.GetFileName(GetType(ProgramRun).Assembly.Location))
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppContext.BaseDirectory, exe) & """ " & String.Join(" ", args))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = home
        info.EnvironmentVariables("HOME") = home
        info.EnvironmentVariables("ZENVAVEX_TEST_DRIVER") = driver
        info.EnvironmentVariables("ZENVAVEX_TEST_ALONE") = alone.ToString()
        Using objProcess As Process = Process.Start(info)
            Dim output As Task(Of String) = objProcess.StandardOutput.ReadToEndAsync()
            Dim errors As Task(Of String) = objProcess.StandardError.ReadToEndAsync()
            If Not objProcess.WaitForExit(60000) Then objProcess.Kill()
            Assert.True(objProcess.HasExited AndAlso objProcess.ExitCode = 0, "ZenvaVex did not end well: " & output.Result & errors.Result)
            Return output.Result
        End Using
    End Function

    <STAThread>
    Public Sub Main(ByVal args() As String)
        Dim domain As AppDomain = AppDomain.CreateDomain("ZenvaVex", Nothing, AppDomain.CurrentDomain.SetupInformation)
        If Environment.GetEnvironmentVariable("ZENVAVEX_TEST_ALONE") = "True" Then
            domain.DoCallBack(AddressOf RunDriverAlone)
        Else
            domain.DoCallBack(AddressOf StartDriver)
            domain.ExecuteAssembly(IO.Path.Combine(AppContext.BaseDirectory, "ZenvaVex.exe"), args)
        End If
    End Sub

    Private Sub RunDriverAlone()
        Application.AddMessageFilter(New FormSpy())
        ' Opens the display before the driver starts a thread of its own: opening it while another
        ' thread first reaches the window classes fails at times.
        Application.DoEvents()
        RunDriver()
    End Sub

    Private Sub StartDriver()
        Application.AddMessageFilter(New FormSpy())
        Dim thread As New Threading.Thread(AddressOf RunDriver)
        thread.IsBackground = True
        thread.Start()
    End Sub

    Private Sub RunDriver()
        Dim driver As String() = Environment.GetEnvironmentVariable("ZENVAVEX_TEST_DRIVER").Split("."c)
        Try
            Type.GetType("ZenvaVex.Tests." & driver(0)).GetMethod(driver(1)).Invoke(Nothing, Nothing)
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Environment.Exit(1)
        End Try
    End Sub

    ' Waits for a shown window by its Name or, for a message box, its type's name.
    Public Function WaitForm(ByVal name As String) As Form
        For intTry As Integer = 1 To 300
            SyncLock m_forms
                Dim found As Form = m_forms.Find(Function(f) (f.Name = name OrElse f.GetType().Name = name) AndAlso f.Visible)
                If found IsNot Nothing Then Return found
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("no window " & name)
    End Function

    ' Prints the text of the next message box, closes it and waits until its loop has ended
    ' (ShowDialog destroys the handle then).
    Public Sub PrintDialog()
        Dim dialog As Form = WaitForm("MessageBoxForm")
        Console.WriteLine("[dialog] " & dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog))
        SyncLock m_forms
            m_forms.Remove(dialog)
        End SyncLock
        dialog.Invoke(Sub() dialog.Close())
        WaitClosed(dialog)
    End Sub

    Public Sub WaitClosed(ByVal form As Form)
        Do While form.IsHandleCreated
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ' Prints the text of every message box until the program ends.
    Public Sub PrintDialogs()
        Do
            PrintDialog()
        Loop
    End Sub

    Public Sub SetText(ByVal form As Form, ByVal control As String, ByVal text As String)
        form.Invoke(Sub() form.Controls(control).Text = text)
    End Sub

    Public Function GetText(ByVal form As Form, ByVal control As String) As String
        Return form.Invoke(Function() form.Controls(control).Text)
    End Function

    ' Clicks without waiting, as the click may open a modal window.
    Public Sub Click(ByVal form As Form, ByVal button As String)
        form.BeginInvoke(Sub() CType(form.Controls(button), Button).PerformClick())
    End Sub

    ' Lets WaitForm find the windows of this application domain.
    Private Class FormSpy
        Implements IMessageFilter

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim control As Control = Control.FromHandle(m.HWnd)
            Dim form As Form = If(control Is Nothing, Nothing, TryCast(control.TopLevelControl, Form))
            SyncLock m_forms
                If form IsNot Nothing AndAlso Not m_forms.Contains(form) Then m_forms.Add(form)
            End SyncLock
            Return False
        End Function
    End Class

End Module
