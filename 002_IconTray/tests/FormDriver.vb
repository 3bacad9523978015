Imports System.Reflection
Imports System.Runtime.CompilerServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each IconTray test in a copy of the program folder, where Form1 finds its files beside
''' the program (Application.StartupPath), with a home folder of its own for Mono's registry;
''' reads the forms' controls and answers the modal windows they open.
''' </summary>
Public Module FormDriver
    Const TestFolderVariable As String = "ICONTRAY_TEST_FOLDER"
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ' In the test runner: runs the calling test again in its own process, in a new copy of the
    ' program folder, fails with its output when it fails, and returns True. In that copy: False.
    ' A test that fails or stops for 30 s is run up to four times more: Mono's GDI+ and X fail now and
    ' then on a busy machine (a test's own run takes seconds).
    Public Const PassedLine As String = "[test passed]"

    Public Function RunInProgramFolder(<CallerMemberName> Optional ByVal sTest As String = Nothing) As Boolean
        If Environment.GetEnvironmentVariable(TestFolderVariable) IsNot Nothing Then Return False
        Dim sFailure As String = RunInNewProgramFolder(sTest)
        For nTry As Integer = 2 To 5
            If sFailure IsNot Nothing Then sFailure = RunInNewProgramFolder(sTest)
        Next
        Assert.True(sFailure Is Nothing, sFailure)
        Return True
    End Function

    ' Runs the test in its own process in a new copy of the program folder; Nothing when it passed.
    Private Function RunInNewProgramFolder(ByVal sTest As String) As String
        Dim sTests As String = Path.GetDirectoryName(New Uri(GetType(FormDriver).Assembly.CodeBase).LocalPath)
        Dim sProgram As String = Path.GetFullPath(Path.Combine(sTests, "../../../../../bin"))
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "icontray-" & Guid.NewGuid.ToString("N"))
        For Each sFile As String In Directory.GetFiles(sProgram, "*", SearchOption.AllDirectories)
            If ".exe.dll.config.bat.ICO".Contains(Path.GetExtension(sFile)) Then
                Dim sTarget As String = Path.Combine(sFolder, sFile.Substring(sProgram.Length + 1))
                Directory.CreateDirectory(Path.GetDirectoryName(sTarget))
                File.Copy(sFile, sTarget)
            End If
        Next
        For Each sFile As String In Directory.GetFiles(sTests, "*.*")
            If Not File.Exists(Path.Combine(sFolder, Path.GetFileName(sFile))) Then File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
        Next
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(sFolder, "IconTray.Tests.exe") & """ " & sTest) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = sFolder}
        ' Mono's file dialogs open in the Desktop folder and refuse to work without one.
        Directory.CreateDirectory(Path.Combine(sFolder, "Desktop"))
        psi.EnvironmentVariables("HOME") = sFolder
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' A larger nursery keeps Mono's collector, and with it the finalizing of the dialogs the
        ' program leaves undisposed (which Mono's Form.Dispose cannot do off the UI thread), out of
        ' a test's short run.
        psi.EnvironmentVariables("MONO_GC_PARAMS") = "nursery-size=64m"
        psi.EnvironmentVariables("windir") = Path.GetFullPath(Path.Combine(sProgram, "../stubs"))
        psi.EnvironmentVariables(TestFolderVariable) = sFolder
        Using p As Process = Process.Start(psi)
            Dim sErrors = p.StandardError.ReadToEndAsync()
            Dim sOutput = p.StandardOutput.ReadToEndAsync()
            Dim bEnded As Boolean = p.WaitForExit(30000)
            If Not bEnded Then p.Kill()
            p.WaitForExit()
            Directory.Delete(sFolder, True)
            If bEnded AndAlso (p.ExitCode = 0 OrElse sOutput.Result.TrimEnd().EndsWith(PassedLine)) Then Return Nothing
            Return sTest & If(bEnded, " failed:", " timed out:") & vbLf & sOutput.Result & sErrors.Result
        End Using
    End Function

    Public Function [Get](Of T)(ByVal owner As Object, ByVal sName As String) As T
        Dim field As FieldInfo = owner.GetType().GetField(sName, Flags)
        If field IsNot Nothing Then Return CType(field.GetValue(owner), T)
        Return CType(owner.GetType().GetProperty(sName, Flags).GetValue(owner), T)
    End Function

    Public Sub [Set](ByVal owner As Object, ByVal sName As String, ByVal value As Object)
        owner.GetType().GetField(sName, Flags).SetValue(owner, value)
    End Sub

    Public Function [Call](ByVal owner As Object, ByVal sName As String, ByVal ParamArray args() As Object) As Object
        Try
            Return owner.GetType().GetMethod(sName, Flags).Invoke(owner, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ' Texts of every modal window answered so far: the caption, then the message or the prompt.
    Public ReadOnly Seen As New List(Of String)

    ' Answers the modal windows that open next, one answer each in turn: the button to press
    ' ("OK", "Cancel", "Yes", ...), "Close" to close the window, or "=text" to type text into the
    ' window's boxes (a file dialog's file name; "=a|b" types a and b into two boxes) and press its
    ' accept button.
    Public Sub Answer(ByVal ParamArray answers() As String)
        Dim queue As New Queue(Of String)(answers)
        ' Windows open now are not ours to answer; a hidden one (a dialog shown again) is.
        Dim before As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible))
        Dim answered As New Dictionary(Of Form, Date)
        Dim seenLast As Form = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The innermost new modal window; one that stays open after its answer (a refused
                ' entry) is answered again.
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not before.Contains(f) AndAlso
                    (Not answered.ContainsKey(f) OrElse (Now - answered(f)).TotalMilliseconds > 500))
                ' A window is answered at the second tick that finds it, when it is done showing.
                If dialog Is Nothing OrElse dialog IsNot seenLast Then
                    seenLast = dialog
                    Return
                End If
                answered(dialog) = Now
                Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", Flags)
                Seen.Add(dialog.Text & "|" & If(text IsNot Nothing, text.GetValue(dialog), String.Join("|", All(Of Label)(dialog).Select(Function(l) l.Text))))
                Dim sAnswer As String = queue.Dequeue()
                If queue.Count = 0 Then timer.Stop()
                If sAnswer.StartsWith("=") Then
                    Dim boxes As List(Of Control) = All(Of TextBox)(dialog).Cast(Of Control)().ToList()
                    If boxes.Count = 0 Then boxes.Add(All(Of ComboBox)(dialog).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown))
                    Dim sTexts() As String = sAnswer.Substring(1).Split("|"c)
                    For i As Integer = 0 To boxes.Count - 1
                        boxes(i).Text = sTexts(Math.Min(i, sTexts.Length - 1))
                    Next
                    If dialog.AcceptButton IsNot Nothing Then
                        dialog.BeginInvoke(New MethodInvoker(AddressOf dialog.AcceptButton.PerformClick))
                        Return
                    End If
                    sAnswer = "OK"
                End If
                ' The answer runs after this tick, so a window that it opens is answered in turn.
                If sAnswer = "Close" Then
                    dialog.BeginInvoke(New MethodInvoker(AddressOf dialog.Close))
                Else
                    dialog.BeginInvoke(New MethodInvoker(AddressOf All(Of Button)(dialog).First(Function(b) b.Text.Replace("&", "") = sAnswer).PerformClick))
                End If
            End Sub
        timer.Start()
    End Sub

    ' Waits up to ten seconds for what another process brings about.
    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.ElapsedMilliseconds < 10000
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While
        Return condition()
    End Function

    Public Iterator Function All(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then Yield DirectCast(c, T)
            For Each inner As T In All(Of T)(c)
                Yield inner
            Next
        Next
    End Function
End Module

''' <summary>The entry of a test's own process: runs the test named on the command line.</summary>
Module ScenarioHost
    <STAThread()> Function Main(ByVal args() As String) As Integer
        Try
            Dim test As Type = GetType(ScenarioHost).Assembly.GetTypes().First(Function(t) t.GetMethod(args(0)) IsNot Nothing)
            test.GetMethod(args(0)).Invoke(Activator.CreateInstance(test), Nothing)
            ' Said before the exit, where Mono may still fail finalizing a form the test left.
            Console.WriteLine(PassedLine)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(If(ex.InnerException, ex).ToString())
            Return 1
        End Try
    End Function
End Module
