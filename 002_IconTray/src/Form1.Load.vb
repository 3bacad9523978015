Imports ZALDEMEX_ClassLibrary
Imports ZALDEMEX_ClassLibrary.ZALDEMEX_Libary
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports System.Math
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' TRUECLOSED is set before Close, as in the other exit menu handlers, so the close is marked
    ''' as a deliberate exit.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        TRUECLOSED = True
        Close()
    End Sub

    ''' <summary>
    ''' Runs the whole start-up in a fixed order: identity and paths, the registry first-run record,
    ''' a write test on the program folder, the trial check, then LoadConfig and the controls that
    ''' read hshAppSettings, the tray icons, the window position and the wallpaper list. Several
    ''' steps set SelectedIndex or Checked, which raises handlers that restart the form or prompt
    ''' for a password unless bIgnored or bLoading is True. Those guards and bClick are released
    ''' only at the very end, just before the form is shown.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When the sOS string starts with this prefix, the button that launches
        ' taskbartrayicons.exe is hidden.
        If sOS.StartsWith("Microsoft Windows NT 6") Then Button3.Visible = False

        ' The form stays hidden while loading and is shown only at the last step, after every
        ' guard flag has been released.
        Visible = False

        sProgramName = "Icon Tray"
        sVersion = "12.0.0"
        REGCODE = "REGISTRATION_CODE_PLACEHOLDER"

        Text = sProgramName & " " & sVersion

        sProductURL = "www.vendor.example/icontray.html"
        sWindDir = System.Environment.GetEnvironmentVariable("windir")
        sSysDir = System.Environment.SystemDirectory
        sConfigFile = Application.StartupPath & "\IconTray.cfg"
        sCategories = Application.StartupPath & "\Categories.dat"

        nCurMonth = DateTime.Today.Month
        nCurDayOfWeek = CInt(DateTime.Today.DayOfWeek)
        nCurDate = DateTime.Today.Day

        ' The key is opened writable under HKEY_CURRENT_USER. Nothing means the key does not exist
        ' yet, which is treated as the first run.
        regVersion = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" & REGCODE & ".reg", True)

        If regVersion Is Nothing Then
            regVersion = Registry.CurrentUser.CreateSubKey("SOFTWARE\\" & REGCODE & ".reg")
            ' FR records the first-run time as text, read back later with Convert.ToDateTime, and
            ' DR of "?" marks an unregistered copy. sFirstRun is left unset in this branch, so the
            ' check below takes the new-install path.
            regVersion.SetValue("FR", DateTime.Now.ToString)
            regVersion.SetValue("DR", "?")
            regVersion.Close()
        Else
            ' GetValue falls back to 0 for a missing value, so a key without FR or DR gives the
            ' string "0" rather than Nothing.
            sFirstRun = CType(regVersion.GetValue("FR", 0), String)
            sRegDate = CType(regVersion.GetValue("DR", 0), String)
            regVersion.Close()
        End If

        ' A file is written and then deleted to prove that the current account can write to the
        ' program folder, where the settings and category files are kept.
        Dim sTestFile As String = Application.StartupPath & "\test.dat"

        Try
            Dim stream As System.IO.StreamWriter = File.CreateText(sTestFile)
            stream.WriteLine("test write")
            stream.Close()
            stream.Dispose()
            stream = Nothing
        Catch exErr As System.Exception
            MessageBox.Show("This user's account does not have write access to the folder " & Chr(34) & Application.StartupPath & "." & Chr(34) & vbCrLf & vbCrLf & "Please contact your system administrator to request write access to this folder.", "ERROR!")
            ' On failure the form is closed from inside Load, and Exit Sub skips the rest of the
            ' start-up.
            TRUECLOSED = True
            bWriteAcess = False
            Close()
            Exit Sub
        End Try
        File.Delete(sTestFile)

        ' A VB string compared with Nothing is also equal when it is empty, so both an unset and
        ' an empty sFirstRun count as a new install, which gets the full 30 days and default
        ' settings.
        If sFirstRun = Nothing Then  'NEW INSTALL
            nNumDaysLeft = 30
            InitializeAllSettings()
        Else 'NOT NEW - Possible values for sRegDate = ?, Reg Code, Date 
            If sRegDate = "?" Then
                Dim dtFirstRun As DateTime = Convert.ToDateTime(sFirstRun)
                Dim dtToday As DateTime = DateTime.Now
                Dim dtDiff As TimeSpan = dtToday - dtFirstRun

                ' Days counts the whole days since the first run. For example, 35 days gives the
                ' expired prompt, 20 days shows 10 days remaining, and exactly 30 days is not more
                ' than 30, so it shows 0 remaining.
                If dtDiff.Days > 30 Then
                    Dim sValue As String = InputBox("Trial period has expired. Enter registration code:", sProgramName & " " & sVersion)
                    ' A cancelled InputBox returns an empty string, so cancel and blank input both
                    ' end the program, as a wrong code does below.
                    If sValue = Nothing Or sValue = "" Then
                        TRUECLOSED = True
                        bWriteAcess = False
                        Close()
                        Exit Sub
                    ElseIf sValue = REGCODE Then
                        ' A matching code is saved and loading continues as registered.
                        Call SaveRegFile()
                        bRegister = True
                    Else
                        TRUECLOSED = True
                        bWriteAcess = False
                        Close()
                        Exit Sub
                    End If
                Else
                    nNumDaysLeft = 30 - dtDiff.Days
                    MessageBox.Show(nNumDaysLeft.ToString & " days remained.", sProgramName & " " & sVersion, MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    bRegister = False
                End If
            Else  'REGISTERED USER
                ' Any DR value other than "?" is taken as registered, with no date check.
                bRegister = True
            End If
        End If

        'Full Application Path for other procedures
        sAppPath = Application.StartupPath
        'Enforce backlash "\" at the end of sAppPath
        If Not sAppPath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sAppPath += Path.DirectorySeparatorChar
        End If

        ' LoadConfig must run before any hshAppSettings read below, since it replaces the table
        ' from the config file and fills the category list.
        LoadConfig()
        MenuItem29.Checked = CBool(hshAppSettings("Settings_UseTurboBrowser"))
        nfiExplorer.Text = IIf(MenuItem29.Checked, "Turbo Browser", "Windows Explorer")

        ' Setting SelectedIndex raises the combo handlers. cboPCType_SelectedIndexChanged would
        ' close and restart the form unless bIgnored is True, and bIgnored is cleared only at the
        ' end of this method. The PC type must be set here because GetLastStartTime reads it to
        ' pick its batch file.
        cboSlideShowInterval.SelectedIndex = CInt(hshAppSettings("Settings_SlideShowInterval"))
        cboPCType.SelectedIndex = CInt(hshAppSettings("Settings_PCType"))

        GetLastStartTime()

        Dim sysUpTime As TimeSpan = GetSystemUpTime()
        ' sTime receives days, hours, minutes and seconds as its format arguments 0 to 3.
        sSysTimeUp = String.Format(sTime, sysUpTime.Days, sysUpTime.Hours, sysUpTime.Minutes, sysUpTime.Seconds)

        nfiMonth.Text = sWinLastStartTime

        ' Colours are stored as ARGB integers. A missing entry leaves the label's current colour,
        ' which is then copied to the wallpaper list.
        If Not hshAppSettings("Settings_BackColor") = Nothing Then
            lblBackColor.BackColor = Color.FromArgb(CInt(hshAppSettings("Settings_BackColor")))
        End If
        If Not hshAppSettings("Settings_ForeColor") = Nothing Then
            lblForeColor.BackColor = Color.FromArgb(CInt(hshAppSettings("Settings_ForeColor")))
        End If

        ' The font settings are read into fields before SetFonts.
        sFontName = CType(hshAppSettings("Settings_FontName"), String)
        fFontSize = Convert.ToSingle(hshAppSettings("Settings_FontSize"))
        bFontBold = Convert.ToBoolean(hshAppSettings("Settings_FontBold"))
        bFontItalic = Convert.ToBoolean(hshAppSettings("Settings_FontItalic"))

        lstWallPapers.BackColor = lblBackColor.BackColor
        lstWallPapers.ForeColor = lblForeColor.BackColor

        SetFonts()

        ' Each entry's ItemData is the interval in milliseconds, with -1 for disabled. The
        ' positions matter, because the tick handler treats stored index 0 as disabled and index 1
        ' as midnight mode. Selecting an entry runs cboWallpaperInterval_SelectedIndexChanged,
        ' which sets lWPInterval and the timer interval and writes the index back to the settings.
        With cboWallpaperInterval
            .Items.Add(New Mylist("Disable Auto Wallpaper", -1))                 'Index = 0
            .Items.Add(New Mylist("At Midnight", 86400000))                      'Index = 1
            .Items.Add(New Mylist("Every 5 seconds", 5000))                      'Index = 2
            .Items.Add(New Mylist("Every 10 seconds", 10000))                    'Index = 3
            .Items.Add(New Mylist("Every 20 seconds", 20000))                    'Index = 4
            .Items.Add(New Mylist("Every 30 seconds", 30000))                    'Index = 5
            .Items.Add(New Mylist("Every 45 seconds", 45000))                    'Index = 6
            .Items.Add(New Mylist("Every Minute", 60000))                        'Index = 7
            .Items.Add(New Mylist("Every 5 Minutes", 300000))                    'Index = 8
            .Items.Add(New Mylist("Every 15 Minutes", 900000))                   'Index = 9
            .Items.Add(New Mylist("Every 30 Minutes", 1800000))                  'Index = 10
            .Items.Add(New Mylist("Every 45 Minutes", 2700000))                  'Index = 11
            .Items.Add(New Mylist("Every Hour", 3600000))                        'Index = 12
            .Items.Add(New Mylist("Every 2 Hours", 7200000))                     'Index = 13
            .Items.Add(New Mylist("Every 3 Hours", 10800000))                    'Index = 14
            .Items.Add(New Mylist("Every 6 Hours", 21600000))                    'Index = 15
            .Items.Add(New Mylist("Every 12 Hours", 43200000))                   'Index = 16
            .Items.Add(New Mylist("Every 18 Hours", 64800000))                   'Index = 17
            .Items.Add(New Mylist("Once A Day", 86400000))                       'Index = 18
            'Initialize Correct Interval - Default = Every Hour
            If hshAppSettings("Settings_WallPaperInterval") Is Nothing Then
                ' With no stored setting, index 12, one hour, is the default.
                .SelectedIndex = 12
            Else
                .SelectedIndex = Convert.ToInt32(hshAppSettings("Settings_WallPaperInterval"))
            End If
        End With

        ' Convert.ToInt32 turns a missing setting into 0, which selects the first mode.
        Dim nResizeModeIndex As Integer = Convert.ToInt32(hshAppSettings("Settings_ResizeModeIndex"))

        With cboResizeMode
            .Items.Add(New Mylist("Keep Original Image Size", 0))
            .Items.Add(New Mylist("Fit Image To Screen", 1))
            ' A stored index past the end is clamped to the last entry, so a stored 5 selects
            ' index 1. The chosen ItemData, 0 or 1, is what SetWallpaper passes to
            ' SetWallPaper.exe.
            If nResizeModeIndex >= cboResizeMode.Items.Count Then
                .SelectedIndex = cboResizeMode.Items.Count - 1
            Else
                .SelectedIndex = nResizeModeIndex
            End If
        End With

        chkAllowMultiplePreviewImages.Checked = CBool(hshAppSettings("Settings_AllowMultiplePreviewImages"))
        chkAllowDuplicateWallpapers.Checked = CBool(hshAppSettings("Settings_AllowDuplicateWallpapers"))

        'Initialize Protect Settings CheckBox
        Dim sPassword As String

        ' Without an account file the master password counts as "none". Setting Checked runs
        ' chkPasswordRequired_CheckedChanged, which returns at once while bLoading is True, so no
        ' prompt appears during load.
        If System.IO.File.Exists(sAccountFile) Then
            sPassword = CDSSLIB.DECRYPT(sGetMasterPassword)
        Else
            sPassword = "none"
        End If

        If sPassword = "none" Then
            chkPasswordRequired.Checked = False
        Else
            chkPasswordRequired.Checked = True
        End If

        ' bClick stays False while lists are filled in code, so lstWallPapers_SelectedIndexChanged
        ' opens no preview until bClick is set True at the end.
        bClick = False

        ' Each subfolder of Icons becomes one colour choice, listed by folder name in the order
        ' GetDirectories returns. The stored colour index refers to that order, so adding or
        ' removing a folder can shift the saved choice.
        Dim sColorDirs() As String = Directory.GetDirectories(sAppPath & "Icons"),
            sColorName As String

        For Each sColorName In sColorDirs
            cboTrayIconColors.Items.Add(Path.GetFileName(sColorName))
        Next

        ' A missing index selects the first colour. The change handler would restart the form
        ' unless bIgnored is True.
        If hshAppSettings("Settings_TrayICOColorIndex") = Nothing Then
            cboTrayIconColors.SelectedIndex = 0
        Else
            cboTrayIconColors.SelectedIndex = CInt(hshAppSettings("Settings_TrayICOColorIndex"))
        End If

        ' SetDate must follow the colour selection, because it builds the icon folder path from
        ' the item selected in cboTrayIconColors.
        SetDate()
        ComboBoxesIndex()
        IconPositions()

        ' VB treats Nothing as equal to an empty string, and OrElse skips StartsWith in that case,
        ' so a missing or negative saved position places the form at 0. Convert.ToInt16 accepts
        ' values only up to 32767.
        Dim sOldTop As String = hshAppSettings("Settings_WindowsTop"),
            sOldLeft As String = hshAppSettings("Settings_WindowsLeft")

        If sOldTop = "" OrElse sOldTop.StartsWith("-") Then
            Top = 0
        Else
            Top = Convert.ToInt16(sOldTop)
        End If

        If sOldLeft = "" OrElse sOldLeft.StartsWith("-") Then
            Left = 0
        Else
            Left = Convert.ToInt16(sOldLeft)
        End If

        ' Choosing a category in LoadConfig may already have filled the list through
        ' lstCategories_SelectedIndexChanged, so the list is cleared first to avoid loading its
        ' entries twice.
        lstWallPapers.Items.Clear()
        LoadWallPapers()

        If lstWallPapers.Items.Count > 0 Then
            Dim strFile As String = lstWallPapers.SelectedItems(0).ToString

            If File.Exists(strFile) Then
                Dim objFile As System.IO.FileInfo = New System.IO.FileInfo(lstWallPapers.SelectedItems(0).ToString),
                    lSize As Long = objFile.Length(),
                    dtFileDate As DateTime = objFile.CreationTime
                ' The Bitmap is read only for its size and disposed at once so the image file is
                ' not held open. The label uses the same layout as the wallpaper list's selection
                ' handler.
                Dim bmpImage As New Bitmap(lstWallPapers.SelectedItems(0).ToString)

                lblImageProperties.Text = "[" & bmpImage.Width.ToString & " x " & bmpImage.Height.ToString & "] (" & sGetFileSize(lSize) & ") {" & dtFileDate & "}"

                bmpImage.Dispose()
            Else
                MessageBox.Show(Chr(34) & strFile & Chr(34) & " not exists!", "WARNING!")
            End If
        End If

        ' Intervals are shown in seconds, so 3600000 ms appears as "3,600".
        ToolStripStatusLabel1.Text = "[lWPInterval=" & (0.001 * lWPInterval).ToString("#,###") & "] [Last Tick=" & DateTime.Now & "] [dtWP=" & dtWP & "]"

        ' The guards are released only now, after every control has been set, with bClick last,
        ' just before the form appears.
        bLoading = False
        bIgnored = False

        bClick = True
        Visible = True
    End Sub

    ''' <summary>
    ''' The timer ticks at least once a minute, and every interval when that is shorter than a
    ''' minute. lWCSeconds is the whole seconds since dtWP, compared with lWPInterval converted to
    ''' seconds.
    ''' </summary>
    Private Sub aTimerDateTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles aTimerDateTime.Tick

        lWCSeconds = DateDiff("s", dtWP, Now)   'lWCSeconds = DateDiff(interval, Starting_date, Ending_date)

        ToolStripStatusLabel1.Text = "[nDoW=" & nCurDayOfWeek & "] [nMo=" & nCurMonth & " [ClockD/LastD=" & DateTime.Today.Day & "/" & nCurDate & "] [lWCSeconds=" & lWCSeconds.ToString("#,###") & "] [lWPInterval=" & (0.001 * lWPInterval).ToString("#,###") & "] [Last Tick=" & Now() & "] [dtWP=" & dtWP & "]"

        ' Any change of month, weekday or date, such as passing midnight, refreshes the tray icons
        ' through SetDate, which also stores the new date so this runs once per day. In midnight
        ' mode, index 1, this is the only place where the wallpaper changes.
        If DateTime.Today.Month <> nCurMonth Or CInt(DateTime.Today.DayOfWeek) <> nCurDayOfWeek Or DateTime.Today.Day <> nCurDate Then
            SetDate()
            'Reset WallPaper ICO, if interval setting is on midnight
            If cboWallpaperInterval.SelectedIndex = 1 Then
                TimerSetWallPaper()
            End If
        End If

        ' Stored index 0 is the disabled mode, and index 1 is left to the date check above. With a
        ' 5 minute interval (300 s) and a 60 s tick, the wallpaper changes on the first tick after
        ' more than 300 s have passed, so it can come up to one tick late.
        If hshAppSettings("Settings_WallPaperInterval") <> 0 Then
            If lWCSeconds > 0.001 * lWPInterval Then
                If hshAppSettings("Settings_WallPaperInterval") <> 1 Then TimerSetWallPaper()
                lWCSeconds = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each tick first closes the image shown by the previous SlideShow call.
    ''' </summary>
    Private Sub TimerSlideShow_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSlideShow.Tick
        DisplayImage.Close()

        ' SlideShow advances lSSIndex after each display, so lSSIndex - 1 is the entry last shown:
        ' after index 4 is shown, lSSIndex is 5 and index 4 is selected. bSlideShow is set around
        ' the selection so the list handler refreshes only the properties label and opens no
        ' preview.
        If bSSCancel = True Then
            TimerSlideShow.Enabled = False
            BlankScreen.Close()
            bSlideShow = True
            lstWallPapers.SelectedIndex = lSSIndex - 1
            bm.Dispose()
            bSlideShow = False
        Else
            SlideShow()
        End If
    End Sub

#Region " Get System Up Time "

    ''' <summary>
    ''' The first NextValue call primes the counter, and the second gives the up time in seconds,
    ''' which becomes a TimeSpan. The counter is disposed after reading.
    ''' </summary>
    Public Function GetSystemUpTime() As TimeSpan
        Dim upTime As New System.Diagnostics.PerformanceCounter("System", "System Up Time")
        upTime.NextValue()
        GetSystemUpTime = TimeSpan.FromSeconds(upTime.NextValue())
        upTime.Dispose()
    End Function

#End Region 'GET SYSTEM UP TIME

#Region " Get Last Start Date & Time Of The Machine "

    Private Sub GetLastStartTime()

        ' PC type index 0 selects sysstat-w.bat, and any other index selects sysstat-s.bat. A
        ' missing batch file ends the whole program with End.
        If cboPCType.SelectedIndex = 0 Then
            sBatFile = sAppPath & "sysstat-w.bat"
        Else
            sBatFile = sAppPath & "sysstat-s.bat"
        End If

        If Not File.Exists(sBatFile) Then
            MessageBox.Show(Chr(34) & sBatFile & Chr(34) & " does not exist!", "ERROR", MessageBoxButtons.OK)
            End
        End If

        Dim myProcess As New Process,
            srSysinfo As StreamReader

        myProcess.StartInfo.FileName = sBatFile

        ' The batch file runs in a hidden window, and WaitForExit blocks the UI thread until it
        ' finishes, so sysstat.txt is read only after the run.
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        myProcess.Start()
        myProcess.WaitForExit()

        sFileName = sAppPath & "sysstat.txt"

        If Not File.Exists(sFileName) Then
            MessageBox.Show(Chr(34) & sFileName & Chr(34) & " does not exist!", "ERROR", MessageBoxButtons.OK)
            End
        End If

        srSysinfo = Nothing

        Try
            srSysinfo = File.OpenText(sFileName)

            ' The first three lines are skipped and the fourth is kept. Its first 17 characters
            ' are dropped and the rest is shown. A file with fewer than four lines, or a fourth
            ' line shorter than 17 characters, throws a SystemException, which is shown before the
            ' program ends.
            sLine = srSysinfo.ReadLine
            sLine = srSysinfo.ReadLine
            sLine = srSysinfo.ReadLine
            sLine = srSysinfo.ReadLine
            sWinLastStartTime = "Windows last started on " & sLine.Substring(17, sLine.Length - 17)

        Catch exErr As SystemException
            MessageBox.Show(exErr.ToString)
            End
        Finally
            srSysinfo.Close()
        End Try

    End Sub

#End Region 'GET LAST START DATE AND TIME OF THE MACHINE

    ''' <summary>
    ''' The month, weekday and date are stored first, and the tick handler compares them with today
    ''' to detect a change of day.
    ''' </summary>
    Private Sub SetDate()
        nCurMonth = DateTime.Today.Month
        nCurDayOfWeek = CInt(DateTime.Today.DayOfWeek)
        nCurDate = DateTime.Today.Day

        ' Icons come from Icons\<colour>\ for the colour selected in the combo box.
        Dim sPath As String = sAppPath & "Icons\" & cboTrayIconColors.Items(cboTrayIconColors.SelectedIndex).ToString & "\"
        Try
            Dim mIcon As Icon, dIcon As Icon, wIcon As Icon,
                mIconPath As String = Nothing

            ' Month 3 selects MAR.ICO, and Sunday below selects Sun.ICO.
            Select Case DateTime.Today.Month
                Case 1
                    mIconPath = sPath & "JAN.ICO"
                Case 2
                    mIconPath = sPath & "FEB.ICO"
                Case 3
                    mIconPath = sPath & "MAR.ICO"
                Case 4
                    mIconPath = sPath & "APR.ICO"
                Case 5
                    mIconPath = sPath & "MAY.ICO"
                Case 6
                    mIconPath = sPath & "JUN.ICO"
                Case 7
                    mIconPath = sPath & "JUL.ICO"
                Case 8
                    mIconPath = sPath & "AUG.ICO"
                Case 9
                    mIconPath = sPath & "SEP.ICO"
                Case 10
                    mIconPath = sPath & "OCT.ICO"
                Case 11
                    mIconPath = sPath & "NOV.ICO"
                Case 12
                    mIconPath = sPath & "DEC.ICO"
            End Select

            mIcon = New Icon(mIconPath)
            nfiMonth.Icon = mIcon
            mIcon = Nothing

            Select Case DateTime.Today.DayOfWeek
                Case DayOfWeek.Sunday
                    mIconPath = sPath & "Sun.ICO"
                Case DayOfWeek.Monday
                    mIconPath = sPath & "Mon.ICO"
                Case DayOfWeek.Tuesday
                    mIconPath = sPath & "Tue.ICO"
                Case DayOfWeek.Wednesday
                    mIconPath = sPath & "Wed.ICO"
                Case DayOfWeek.Thursday
                    mIconPath = sPath & "Thu.ICO"
                Case DayOfWeek.Friday
                    mIconPath = sPath & "Fri.ICO"
                Case DayOfWeek.Saturday
                    mIconPath = sPath & "Sat.ICO"
            End Select

            wIcon = New Icon(mIconPath)
            nfiDayOfWeek.Icon = wIcon
            wIcon = Nothing

            ' The date icon is named by the plain day number, so the 7th loads 7.ICO, with no
            ' leading zero.
            mIconPath = sPath & DateTime.Today.Day.ToString & ".ICO"

            dIcon = New Icon(mIconPath)
            nfiDateOfMonth.Icon = dIcon
            dIcon = Nothing

        Catch exErr As Exception
            ' Any missing or unreadable icon lands here, and the form is closed.
            MessageBox.Show(Err.Description, "ERROR #99", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            MessageBox.Show(Now)
            Close()
        End Try

    End Sub

    ''' <summary>
    ''' All three icons are hidden first, then shown in three passes for positions 2, 1 and 0. In
    ''' each pass the month icon wins if its position matches, then the weekday icon, and the date
    ''' icon takes any position neither of them claims. For example, month 0 and weekday 2 shows the
    ''' weekday for 2, the date for 1 and the month for 0. If both settings hold the same value, the
    ''' weekday icon is never shown.
    ''' </summary>
    Private Sub IconPositions()
        nfiMonth.Visible = False
        nfiDateOfMonth.Visible = False
        nfiDayOfWeek.Visible = False

        If hshAppSettings("Settings_MonthPosition") = 2 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 2 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If

        If hshAppSettings("Settings_MonthPosition") = 1 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 1 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If

        If hshAppSettings("Settings_MonthPosition") = 0 Then
            nfiMonth.Visible = True
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 0 Then
            nfiDayOfWeek.Visible = True
        Else
            nfiDateOfMonth.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The same position rule is copied into the three combo boxes, in passes for 0, 1 and 2. A box
    ''' set in two passes keeps the later value: with month and weekday both 1, cboMonth gets 1 and
    ''' cboDate gets 0 and then 2.
    ''' </summary>
    Private Sub ComboBoxesIndex()
        If hshAppSettings("Settings_MonthPosition") = 0 Then
            cboMonth.SelectedIndex = 0
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 0 Then
            cboDay.SelectedIndex = 0
        Else
            cboDate.SelectedIndex = 0
        End If

        If hshAppSettings("Settings_MonthPosition") = 1 Then
            cboMonth.SelectedIndex = 1
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 1 Then
            cboDay.SelectedIndex = 1
        Else
            cboDate.SelectedIndex = 1
        End If

        If hshAppSettings("Settings_MonthPosition") = 2 Then
            cboMonth.SelectedIndex = 2
        ElseIf hshAppSettings("Settings_DayOfWeekPosition") = 2 Then
            cboDay.SelectedIndex = 2
        Else
            cboDate.SelectedIndex = 2
        End If
    End Sub

    Private Sub LoadConfig()

        ' The settings table is read back with BinaryFormatter. On a read failure the error is
        ' shown, and hshAppSettings keeps the table it held before.
        If File.Exists(sConfigFile) Then
            Dim reader As New FileStream(sConfigFile, FileMode.Open),
                formatter As New BinaryFormatter

            Try
                hshAppSettings = CType(formatter.Deserialize(reader), Hashtable)
            Catch exErr As Exception
                MessageBox.Show(exErr.Message, "ERROR LOADING SETTINGS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                reader.Close()
            End Try
        End If

        If File.Exists(sCategories) Then
            Dim reader As New FileStream(sCategories, FileMode.Open),
                formatter As New BinaryFormatter

            Try
                ' An empty categories file is skipped, since an empty stream cannot be
                ' deserialized.
                If reader.Length <> 0 Then arlCategoryList = CType(formatter.Deserialize(reader), ArrayList)
            Catch exErr As Exception
                MessageBox.Show(exErr.Message, "ERROR LOADING WALLPAPER CATEGORIES", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                reader.Close()
            End Try
        End If

        ' Categories are listed in their stored order.
        If arlCategoryList.Count > 0 Then
            Dim lIndex As Integer
            For lIndex = 0 To arlCategoryList.Count - 1
                lstCategories.Items.Add(arlCategoryList.Item(lIndex))
            Next lIndex

            ' A stored index past the end is reset to 0 without selecting anything, so with three
            ' categories a stored 5 leaves the list unselected. Otherwise the selection raises
            ' lstCategories_SelectedIndexChanged, which loads that category's wallpapers. A
            ' missing setting compares as 0 and selects the first category.
            If hshAppSettings("Settings_CategoryIndex") > lstCategories.Items.Count - 1 Then
                hshAppSettings("Settings_CategoryIndex") = 0
            Else
                lstCategories.SelectedIndex = CInt(hshAppSettings("Settings_CategoryIndex"))
            End If
        End If

        lblWallpaperCategories.Text = sCategoriesCount()
    End Sub

End Class
