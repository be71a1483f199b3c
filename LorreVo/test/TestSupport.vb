Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Temporary folders, the example host run as a child process, and the closing of the windows the
''' code under test shows, as a user would close them (WM_DELETE_WINDOW).
''' </summary>
Public Module TestSupport

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal p_name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal p_display As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal p_display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal p_display As IntPtr, ByVal p_window As IntPtr, ByRef p_root As IntPtr, ByRef p_parent As IntPtr, ByRef p_children As IntPtr, ByRef p_count As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11.so.6" (ByVal p_display As IntPtr, ByVal p_window As IntPtr, ByRef p_name As IntPtr) As Integer
    Private Declare Ansi Function XInternAtom Lib "libX11.so.6" (ByVal p_display As IntPtr, ByVal p_name As String, ByVal p_onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal p_display As IntPtr, ByVal p_window As IntPtr, ByVal p_propagate As Boolean, ByVal p_mask As IntPtr, ByRef p_event As XClientMessageEvent) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (ByVal p_display As IntPtr) As Integer

    <StructLayout(LayoutKind.Sequential)>
    Private Structure XClientMessageEvent
        Public type As Integer
        Public serial As IntPtr
        Public send_event As Integer
        Public display As IntPtr
        Public window As IntPtr
        Public message_type As IntPtr
        Public format As Integer
        Public l0, l1, l2, l3, l4 As IntPtr
    End Structure

    Public Function NewFolder() As String
        Dim t_dir As String = Path.Combine(Path.GetTempPath(), "lorrevo-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(t_dir)
        Return t_dir
    End Function

    Public Function WriteFile(ByVal p_path As String, ByVal p_text As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(p_path))
        File.WriteAllText(p_path, p_text)
        Return p_path
    End Function

    Public Function LogLength() As Long
        Return If(File.Exists(GistCore.Logging.LogFile), New FileInfo(GistCore.Logging.LogFile).Length, 0)
    End Function

    Public Function LogSince(ByVal p_start As Long) As String
        Using t_log As New StreamReader(GistCore.Logging.LogFile)
            t_log.BaseStream.Seek(p_start, SeekOrigin.Begin)
            Return t_log.ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' Sends WM_DELETE_WINDOW to every window under p_window titled p_title; returns how many.
    ''' </summary>
    Public Function CloseWindows(ByVal p_title As String, Optional ByVal p_display As IntPtr = Nothing, Optional ByVal p_window As IntPtr = Nothing) As Integer
        Dim t_display As IntPtr = If(p_display = IntPtr.Zero, XOpenDisplay(IntPtr.Zero), p_display)
        Dim t_window As IntPtr = If(p_window = IntPtr.Zero, XDefaultRootWindow(t_display), p_window)
        Dim t_closed As Integer = 0
        Dim t_name As IntPtr
        If XFetchName(t_display, t_window, t_name) <> 0 AndAlso Marshal.PtrToStringAnsi(t_name) = p_title Then
            Dim t_event As New XClientMessageEvent With {.type = 33, .display = t_display, .window = t_window, .format = 32,
                .message_type = XInternAtom(t_display, "WM_PROTOCOLS", False), .l0 = XInternAtom(t_display, "WM_DELETE_WINDOW", False)}
            XSendEvent(t_display, t_window, False, IntPtr.Zero, t_event)
            t_closed += 1
        End If
        Dim t_root, t_parent, t_children As IntPtr
        Dim t_count As Integer
        XQueryTree(t_display, t_window, t_root, t_parent, t_children, t_count)
        For t_index As Integer = 0 To t_count - 1
            t_closed += CloseWindows(p_title, t_display, Marshal.ReadIntPtr(t_children, t_index * IntPtr.Size))
        Next
        If p_display = IntPtr.Zero Then
            XFlush(t_display)
            XCloseDisplay(t_display)
        End If
        Return t_closed
    End Function

    ''' <summary>
    ''' Runs the example host with p_args, closing every window titled p_title that it shows.
    ''' Returns its exit code; p_log gets what GistCore logged meanwhile, p_closed how many windows
    ''' were closed.
    ''' </summary>
    Public Function RunExample(ByVal p_args As String, ByRef p_log As String, ByRef p_closed As Integer, Optional ByVal p_title As String = "GIS") As Integer
        Dim t_start As Long = LogLength()
        Dim t_exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LorreVoExample.exe")
        Dim t_info As New ProcessStartInfo("mono", """" & t_exe & """ " & p_args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        p_closed = 0
        Using t_child As Process = Process.Start(t_info)
            Dim t_output As Threading.Tasks.Task(Of String) = t_child.StandardOutput.ReadToEndAsync()
            Dim t_deadline As DateTime = DateTime.Now.AddSeconds(60)
            Do Until t_child.WaitForExit(300)
                If DateTime.Now > t_deadline Then
                    t_child.Kill()
                    Throw New TimeoutException("example host still running: " & p_args)
                End If
                p_closed += CloseWindows(p_title)
            Loop
            t_output.Wait()
            p_log = LogSince(t_start)
            Return t_child.ExitCode
        End Using
    End Function

    Private Function AllControls(ByVal p_parent As Control) As IEnumerable(Of Control)
        Return p_parent.Controls.Cast(Of Control).SelectMany(Function(t_child) {t_child}.Concat(AllControls(t_child)))
    End Function

    ''' <summary>
    ''' Runs p_action on this thread while p_steps drive the forms it shows: each step gets the form
    ''' on top, returns False while that is not its form, else acts on it as the user would. After 30
    ''' seconds the open forms are disposed, so that a test never hangs.
    ''' </summary>
    Public Sub Drive(ByVal p_action As Action, ByVal ParamArray p_steps() As Func(Of Form, Boolean))
        Dim t_next As Integer = 0
        Dim t_deadline As DateTime = DateTime.Now.AddSeconds(30)
        Using t_timer As New Timer With {.Interval = 200}
            AddHandler t_timer.Tick, Sub()
                                         Dim t_forms As Form() = Application.OpenForms.Cast(Of Form).ToArray
                                         If DateTime.Now > t_deadline Then Array.ForEach(t_forms, Sub(t_form) t_form.Dispose())
                                         If t_next >= p_steps.Length OrElse t_forms.Length = 0 Then Return
                                         t_next += 1
                                         If Not p_steps(t_next - 1)(t_forms.Last) Then t_next -= 1
                                     End Sub
            t_timer.Start()
            p_action()
        End Using
        Assert.Equal(p_steps.Length, t_next)
    End Sub

    ''' <summary>
    ''' Clicks the button once the current step is over, so that the dialogs it opens get driven too.
    ''' </summary>
    Public Function Click(ByVal p_form As Form, ByVal p_text As String) As Boolean
        Dim t_button As Button = AllControls(p_form).OfType(Of Button).First(Function(t_each) t_each.Text = p_text OrElse t_each.Name = p_text)
        p_form.BeginInvoke(New Action(AddressOf t_button.PerformClick))
        Return True
    End Function

    ''' <summary>
    ''' The text of a message box; Nothing for any other form.
    ''' </summary>
    Public Function MessageText(ByVal p_form As Form) As String
        Dim t_text As Reflection.FieldInfo = p_form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(t_text Is Nothing, Nothing, CStr(t_text.GetValue(p_form)))
    End Function

    ''' <summary>
    ''' In a file dialog: gives its file type in p_filetype and picks p_path.
    ''' </summary>
    Public Function PickFile(ByVal p_form As Form, ByVal p_path As String, ByRef p_filetype As String) As Boolean
        Dim t_boxes As ComboBox() = AllControls(p_form).OfType(Of ComboBox).ToArray
        If t_boxes.Length = 0 Then Return False
        p_filetype = t_boxes.First(Function(t_box) t_box.DropDownStyle = ComboBoxStyle.DropDownList).Text
        t_boxes.First(Function(t_box) t_box.DropDownStyle = ComboBoxStyle.DropDown).Text = p_path
        Return Click(p_form, "Open")
    End Function

    ''' <summary>
    ''' Stores p_value in p_target; True, so that it chains in a step.
    ''' </summary>
    Public Function Record(Of T)(ByRef p_target As T, ByVal p_value As T) As Boolean
        p_target = p_value
        Return True
    End Function

End Module
