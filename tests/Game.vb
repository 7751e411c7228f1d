''' <summary>
''' Drives the real Form1 as the program does: shown, so that Form1_Load runs, then stepped by its
''' own key and timer handlers, with its state read from its fields.
''' </summary>
Module Game
    Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Function Start() As Form1
        ' Form1 loads its art from the current directory, as the program does beside HitPlane.exe.
        Environment.CurrentDirectory = Folder
        Dim Form As New Form1
        Form.Show()
        Return Form
    End Function

    Function Launch() As Process
        Return Process.Start(New ProcessStartInfo("mono", "HitPlane.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False})
    End Function

    Sub Press(ByVal Form As Form1, ByVal Key As Keys)
        GetType(Control).GetMethod("OnKeyDown", Hidden).Invoke(Form, {New KeyEventArgs(Key)})
    End Sub

    Sub Tick(ByVal Form As Form1, Optional ByVal Count As Integer = 1)
        For Index As Integer = 1 To Count
            GetType(Timer).GetMethod("OnTick", Hidden).Invoke(Member(Form, "Timer1"), {EventArgs.Empty})
        Next
    End Sub

    ''' <summary>A field of Form1, or a control that its designer declared.</summary>
    Function Member(ByVal Form As Form1, ByVal Name As String) As Object
        Dim Field As FieldInfo = GetType(Form1).GetField(Name, Hidden)
        If Field Is Nothing Then Return GetType(Form1).GetProperty(Name, Hidden).GetValue(Form)
        Return Field.GetValue(Form)
    End Function

    Sub SetMember(ByVal Form As Form1, ByVal Name As String, ByVal Value As Object)
        GetType(Form1).GetField(Name, Hidden).SetValue(Form, Value)
    End Sub

    ''' <summary>The ids of the streams that a process has open on the sound server.</summary>
    Function SoundStreams(ByVal ProcessId As Integer) As IEnumerable(Of String)
        Using Pactl = Process.Start(New ProcessStartInfo("pactl", "list sink-inputs") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return Pactl.StandardOutput.ReadToEnd().Split({"Sink Input #"}, StringSplitOptions.None) _
                .Where(Function(Stream) Stream.Contains("application.process.id = """ & ProcessId & """")) _
                .Select(Function(Stream) Stream.Split(CChar(vbLf))(0)).ToList()
        End Using
    End Function
End Module
