Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.Win32
Imports IconTray

Public Class IconTrayTests
    ''' <summary>
    ''' The trial stamp's key is read from Mono's registry, which lives in the test process's own
    ''' home folder.
    ''' </summary>
    Private Const TrialKey As String = "SOFTWARE\\REGISTRATION_CODE_PLACEHOLDER.reg"

    Private Shared Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' IconTray.cfg holds the settings as a Hashtable written with BinaryFormatter, so the test can
    ''' read what the program saved.
    ''' </summary>
    Private Shared Function Settings() As Hashtable
        Using reader As New FileStream(Path.Combine(Application.StartupPath, "IconTray.cfg"), FileMode.Open)
            Return CType(New BinaryFormatter().Deserialize(reader), Hashtable)
        End Using
    End Function

    ' A program that started once, on the given day.
    Private Shared Sub FirstRunOn(ByVal dtFirstRun As Date)
        ' One start and exit writes the trial key; FR is then overwritten to move the first run
        ' back to the given day.
        Start().MenuItem2.PerformClick()
        Registry.CurrentUser.OpenSubKey(TrialKey, True).SetValue("FR", dtFirstRun.ToString)
    End Sub

    <Fact>
    Public Sub FirstStartStampsTheTrialWritesTheSettingsAndShowsTodaysIcons()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()

        ' A first start opens no window at all: no days-left message and no registration prompt.
        Assert.Empty(Seen)
        Assert.True(f.Visible)
        Assert.Equal("?", Registry.CurrentUser.OpenSubKey(TrialKey).GetValue("DR"))
        ' Position 1 is shown as "Center" in cboMonth.
        Assert.Equal(1, Settings()("Settings_MonthPosition"))
        Assert.NotNull(f.nfiMonth.Icon)
        Assert.NotNull(f.nfiDayOfWeek.Icon)
        Assert.NotNull(f.nfiDateOfMonth.Icon)
        Assert.True(f.nfiMonth.Visible And f.nfiDayOfWeek.Visible And f.nfiDateOfMonth.Visible)
        Assert.Equal("Center", f.cboMonth.Text)
    End Sub

    <Fact>
    Public Sub LaterStartShowsTheDaysLeft()
        If RunInProgramFolder() Then Return
        ' Ten days into the 30-day trial leaves 20, shown in a window at start, so the OK answer
        ' is queued before Start.
        FirstRunOn(Now.AddDays(-10))
        Answer("OK")
        Dim f As Form1 = Start()

        Assert.Equal("Icon Tray 12.0.0|20 days remained.", Seen(0))
        Assert.True(f.Visible)
    End Sub

    <Fact>
    Public Sub AnExpiredTrialEndsOnAWrongCode()
        If RunInProgramFolder() Then Return
        ' Thirty-one days back is past the trial, so Form1 asks for a registration code; a wrong
        ' one closes the form in its own Load, and Program.Main ends with no form open and the
        ' registration value unchanged.
        FirstRunOn(Now.AddDays(-31))
        Answer("=wrong code")
        Program.Main()
        Assert.Equal("Icon Tray 12.0.0|Trial period has expired. Enter registration code:", Seen(0))
        Assert.Empty(Application.OpenForms)
        Assert.Equal("?", Registry.CurrentUser.OpenSubKey(TrialKey).GetValue("DR"))
    End Sub

    <Fact>
    Public Sub CloseBoxHidesToTheTrayAndExitSavesTheSettings()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' The close box only hides the window to the tray; MenuItem21 and a left click on the
        ' month icon each show it again.
        f.Close()
        Assert.False(f.Visible)
        f.MenuItem21.PerformClick()
        Assert.True(f.Visible)
        f.Close()
        [Call](f, "nfiMonth_MouseDown", f.nfiMonth, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.True(f.Visible)

        f.Left = 140
        ' MenuItem2 and MenuItem3 both end the program, and both save the window position as a
        ' string.
        f.MenuItem2.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal("140", Settings()("Settings_WindowsLeft"))

        Answer("OK")
        f = Start()
        Assert.Equal(140, f.Left)
        f.Left = 160
        f.MenuItem3.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal("160", Settings()("Settings_WindowsLeft"))
    End Sub

    <Fact>
    Public Sub ExitDisposesTheSixTrayIcons()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        Dim nDisposed As Integer = 0
        ' Each of the six tray icons fires Disposed once on exit, so the count is 6.
        For Each nfi As NotifyIcon In {f.nfiMonth, f.nfiDateOfMonth, f.nfiDayOfWeek, f.nfiExplorer, f.nfiDOS, f.nfiAccounts}
            AddHandler nfi.Disposed, Sub() nDisposed += 1
        Next
        f.MenuItem3.PerformClick()
        Assert.Equal(6, nDisposed)
    End Sub

    <Fact>
    Public Sub MonthIconTellsWhenWindowsLastStartedForWorkstationAndServer()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' The fourth line of sysstat.txt, from index 17 on, holds the time Windows started, which
        ' the month icon's tooltip repeats.
        Dim sSince As String = File.ReadAllLines(Path.Combine(Application.StartupPath, "sysstat.txt"))(3).Substring(17)
        Assert.Equal("Windows last started on " & sSince, f.nfiMonth.Text)

        ' Choosing Server disposes the form with bRestart set, the case Program.Main loops on; the
        ' next start rewrites sysstat.txt with server statistics, and the start time stays the
        ' same.
        f.cboPCType.SelectedIndex = 1
        Assert.True(f.IsDisposed And f.bRestart)
        Answer("OK")
        f = Start()
        Assert.StartsWith("Server Statistics", File.ReadAllLines(Path.Combine(Application.StartupPath, "sysstat.txt"))(0))
        Assert.Equal("Windows last started on " & sSince, f.nfiMonth.Text)
    End Sub

    <Fact>
    Public Sub CalendarOpensFromTheFileAndTheTrayMenus()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        Answer("Close")
        ' The calendar opens from both menus, each time closed by its "Close" answer, so exactly
        ' two windows are seen.
        f.MenuItem19.PerformClick()
        Answer("Close")
        f.MenuItem13.PerformClick()
        Assert.Equal(2, Seen.Count)
        Assert.All(Seen, Sub(s) Assert.StartsWith(New frmCalendar().Text & "|", s))
    End Sub

    <Fact>
    Public Sub TimersStatusShowsAndHidesTheStatusStrip()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' MenuItem24 toggles the status strip, whose label begins with the timer settings, the
        ' wallpaper interval shown as 3,600.
        f.MenuItem24.PerformClick()
        Assert.True(f.StatusStrip1.Visible)
        Assert.StartsWith("[lWPInterval=3,600]", f.ToolStripStatusLabel1.Text)
        f.MenuItem24.PerformClick()
        Assert.False(f.StatusStrip1.Visible)
    End Sub

    <Fact>
    Public Sub AMovedIconSwapsPlacesAndTheOrderIsKept()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' Positions are exclusive, so moves swap places. Month Center → Left swaps with day, which
        ' becomes Center while date stays Right; then date → Left swaps with month, which becomes
        ' Right; the final Right/Center/Left order survives a restart.
        f.cboMonth.SelectedIndex = 0
        Assert.Equal("Center", f.cboDay.Text)
        Assert.Equal("Right", f.cboDate.Text)
        Assert.True(f.nfiMonth.Visible And f.nfiDayOfWeek.Visible And f.nfiDateOfMonth.Visible)
        f.cboDate.SelectedIndex = 0
        Assert.Equal("Right", f.cboMonth.Text)
        f.MenuItem2.PerformClick()

        Answer("OK")
        f = Start()
        Assert.Equal(New String() {"Right", "Center", "Left"}, {f.cboMonth.Text, f.cboDay.Text, f.cboDate.Text})
    End Sub

    <Fact>
    Public Sub AnotherColourThemeIsSavedAndRestartsTheProgram()
        If RunInProgramFolder() Then Return
        ' Copying Default into a new Blue folder gives a second colour theme; picking the other
        ' index (1 − current) saves it and disposes the form for a restart.
        Dim sIcons As String = Path.Combine(Application.StartupPath, "Icons")
        Directory.CreateDirectory(Path.Combine(sIcons, "Blue"))
        For Each sFile As String In Directory.GetFiles(Path.Combine(sIcons, "Default"))
            File.Copy(sFile, Path.Combine(sIcons, "Blue", Path.GetFileName(sFile)))
        Next
        Dim f As Form1 = Start()
        Dim nOther As Integer = 1 - f.cboTrayIconColors.SelectedIndex
        f.cboTrayIconColors.SelectedIndex = nOther
        Assert.True(f.IsDisposed And f.bRestart)

        Answer("OK")
        f = Start()
        Assert.Equal(nOther, f.cboTrayIconColors.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ANewDayRedrawsTheIcons()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        Dim oldIcon As Icon = f.nfiDateOfMonth.Icon
        ' Setting nCurDate to 0, which no date equals, makes the next tick treat it as a new day,
        ' redraw the icons and store today's day.
        [Set](f, "nCurDate", 0)
        [Call](f, "aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
        Assert.Equal(Today.Day, [Get](Of Integer)(f, "nCurDate"))
        Assert.NotSame(oldIcon, f.nfiDateOfMonth.Icon)
    End Sub
End Class
