' Event handlers and helpers behind the tray program's main form keep wallpaper lists per
' category, import images from a folder, preview, delete and slide-show them, pass a chosen image
' to an external setter program, launch other programs and guard a master password. Several list
' changes made in code are wrapped in bClick = False so that lstWallPapers_SelectedIndexChanged,
' which opens a preview, does not run; bIgnored and bLoading do the same for some combo boxes and
' the password checkbox. Setting changes are written straight into hshAppSettings by key, and each
' category's wallpaper list is saved to a "<category>.dat" file in the startup folder.
' lWallpaperPointer links the list's selection to SetWallpaper, and lSSIndex carries the slideshow
' position from one SlideShow call to the next.
Imports System.Reflection
Imports System.IO
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports ZALDEMEX_ClassLibrary.ZALDEMEX_Libary
Imports System.Drawing.Text
Imports System.Management

Partial Public Class Form1 : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hands the wallpaper at lWallpaperPointer to SetWallPaper.exe in the program folder and
    ''' blocks until that process exits. Nothing happens if the listed image file is gone. If the
    ''' helper program itself is missing, a message is shown and End terminates the whole
    ''' application.
    ''' </summary>
    Private Sub SetWallpaper()
        If File.Exists(lstWallPapers.Items(lWallpaperPointer).ToString) Then
            Dim sSetWallPaperEXE As String = sAppPath & "SetWallPaper.exe"
            ' The image path is quoted so that spaces stay inside one argument, and the resize
            ' mode's ItemData follows as the second argument. For example, C:\My Pics\a.jpg with
            ' ItemData 2 gives "C:\My Pics\a.jpg" 2.
            Dim sArgs As String = """" & lstWallPapers.Items(lWallpaperPointer).ToString & """ " & cboResizeMode.Items(cboResizeMode.SelectedIndex).ItemData.ToString
            If Not File.Exists(sSetWallPaperEXE) Then
                MessageBox.Show("""" & sSetWallPaperEXE & """ does not exist!", "ERROR", MessageBoxButtons.OK)
                End
            Else
                Dim p As New Process
                p.StartInfo.FileName = sSetWallPaperEXE
                p.StartInfo.Arguments = sArgs
                p.Start()
                p.WaitForExit()
            End If
        End If
    End Sub

    Private Sub btnSetWallPaper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetWallPaper.Click
        ' SetWallpaper waits for the helper to exit, so the UI thread is busy for that time; the
        ' wait cursor covers the whole run.
        Me.Cursor = Cursors.WaitCursor
        SetWallpaper()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cboWallpaperInterval_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWallpaperInterval.SelectedIndexChanged
        ' ItemData holds the interval in milliseconds. Only the combo's index is saved to
        ' settings, so the selection can be restored by position.
        lWPInterval = cboWallpaperInterval.Items(cboWallpaperInterval.SelectedIndex).ItemData 'interval of time to wait before changing desktop wallpaper
        hshAppSettings.item("Settings_WallPaperInterval") = cboWallpaperInterval.SelectedIndex
        ' The timer ticks at least once a minute. Values of 60000 ms or more, and negative values,
        ' give a 60000 ms tick, so 300000 becomes 60000. Shorter values such as 30000 are used as
        ' they are.
        If lWPInterval >= 60000 Or lWPInterval < 0 Then
            aTimerDateTime.Interval = 60000
        Else : aTimerDateTime.Interval = lWPInterval
        End If
    End Sub

    Private Sub nfiExplorer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiExplorer.MouseDown
        ' The checked state of MenuItem29 chooses what opens: turbobrowser.exe beside the program
        ' when checked, otherwise explorer.exe /e from sWindDir.
        If MenuItem29.Checked Then
            LaunchEXE(Path.Combine(Application.StartupPath, "turbobrowser.exe"))
        Else
            LaunchEXE(sWindDir & "\" & "explorer.exe", "/e")
        End If
    End Sub

    ''' <summary>
    ''' Starts a program without waiting for it. A missing file gets a warning and the method
    ''' returns. Start failures are caught and shown, so callers never see an exception. The working
    ''' directory is c:\ only when that folder exists; otherwise the default is kept.
    ''' </summary>
    Private Sub LaunchEXE(ByVal sEXE As String, Optional ByVal sArg As String = Nothing)
        If Not File.Exists(sEXE) Then MessageBox.Show("""" & sEXE & """ not found!", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        Try
            Dim p As New ProcessStartInfo
            p.FileName = sEXE
            ' sArg defaults to Nothing, which starts the program with no arguments.
            p.Arguments = sArg
            If Directory.Exists("c:\") Then p.WorkingDirectory = "c:\"
            Process.Start(p)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub

    Private Sub nfiDOS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDOS.MouseDown
        LaunchEXE(sSysDir & "\" & "cmd.exe")
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Setting TRUECLOSED and then calling Close is the same exit pair that the restart
        ' handlers below use; they also set bRestart.
        TRUECLOSED = True
        Me.Close()
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click, MenuItem5.Click
        About()
    End Sub

    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click, MenuItem10.Click
        EnterRegistrationID()
    End Sub

    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click, MenuItem9.Click
        LaunchWebBrowser("www.vendor.example/icontray.html")
    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click, MenuItem8.Click
        Contents()
    End Sub

    Private Sub nfiDayOfWeek_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDayOfWeek.MouseMove
        ' The tooltip is rebuilt on every mouse move, so it always shows dtStartDate in its
        ' current string form.
        nfiDayOfWeek.Text = "Icon Tray has been running since " & dtStartDate.ToString
    End Sub

    Private Sub nfiDateOfMonth_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiDateOfMonth.MouseMove
        ' The shared sSysTimeUp string is overwritten with a fixed hint, which then becomes this
        ' icon's tooltip.
        sSysTimeUp = "Click this icon to put the PC into auto standby mode"
        nfiDateOfMonth.Text = sSysTimeUp
    End Sub

    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        ' MenuItem13 and MenuItem19 each open a new modal frmCalendar on every click.
        Dim f As New frmCalendar
        f.ShowDialog()
    End Sub

    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click
        Dim f As New frmCalendar
        f.ShowDialog()
    End Sub

    Private Sub MenuItem21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        Me.Visible = True
    End Sub

    Private Sub nfiMonth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nfiMonth.MouseDown
        ' Only a left-button press shows the form; other buttons leave its visibility unchanged.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Imports top-level .jpg, .bmp and .gif files from a chosen folder; subfolders are not
    ''' searched. The dialog starts at the saved Settings_SelectedPath. Whether the dialog was
    ''' confirmed or cancelled, the current list is then saved to the selected category's .dat file,
    ''' if a category is selected.
    ''' </summary>
    Private Sub btnSelectFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFolder.Click
        FolderBrowserDialog1.Description = "Select folder to import wallpapers:"
        FolderBrowserDialog1.SelectedPath = hshAppSettings.item("Settings_SelectedPath")
        Dim lFileCount As Long
        Dim r As DialogResult = FolderBrowserDialog1.ShowDialog()
        If r = Windows.Forms.DialogResult.OK Then
            Dim fi As IO.FileInfo
            Dim sSelectedPath As String = FolderBrowserDialog1.SelectedPath
            ' The folder is remembered as the last folder with a trailing backslash; each entry is
            ' the file's full name, whose separator the platform's image loading reads.
            If Not sSelectedPath.EndsWith("\") Then sSelectedPath = sSelectedPath & "\"
            Dim di As New DirectoryInfo(FolderBrowserDialog1.SelectedPath)
            ' The maximum is the count of all files in the folder, not just the image files that
            ' will be added.
            ProgressBar1.Maximum = di.GetFiles.Length

            If di.GetFiles.Length > 0 Then
                ProgressBar1.Value = 1
                ProgressBar1.Visible = True
                ' Entries added here open no preview (Mono's list raises SelectedIndexChanged when
                ' one is added).
                bClick = False
                For Each fi In di.GetFiles
                    ' Upper-casing the extension makes the test case-insensitive, so .jpg and .JPG
                    ' both match; .jpeg and .png do not.
                    If fi.Extension.ToUpper = ".JPG" Or fi.Extension.ToUpper = ".BMP" Or fi.Extension.ToUpper = ".GIF" Then
                        If chkAllowDuplicateWallpapers.Checked Then
                            lstWallPapers.Items.Add(fi.FullName)
                            lFileCount += 1
                        Else
                            ' Duplicates are found by exact full-path string, so the same file
                            ' reached through a differently cased path is added again.
                            If Not lstWallPapers.Items.Contains(fi.FullName) Then
                                lstWallPapers.Items.Add(fi.FullName)
                                lFileCount += 1
                            End If
                        End If
                        ' DoEvents lets the progress bar repaint during a long import, but it also
                        ' handles other user input in the middle of the loop.
                        Application.DoEvents()
                        ProgressBar1.PerformStep()
                    End If
                Next
                bClick = True
                ProgressBar1.Visible = False
                UpdateImageList()
                hshAppSettings.item("Settings_SelectedPath") = sSelectedPath
                ' lFileCount counts only entries actually added, so skipped duplicates and
                ' non-image files are excluded. For example, 1200 additions show as 1,200.
                MessageBox.Show(Format(lFileCount, "#,###") & " files imported to wallapers list.", "ADD ALL IMAGES FROM FOLDER", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        End If
        If lstCategories.SelectedIndex <> -1 Then
            ' The list file is named after the category, in the startup folder. When b64bit is
            ' set, "Program Files" in the path becomes "Program Files (x86)", so C:\Program
            ' Files\App\Nature.dat becomes C:\Program Files (x86)\App\Nature.dat. The delete
            ' handlers below build the same path.
            sWallPapers = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            If b64bit Then sWallPapers = sWallPapers.Replace("Program Files", "Program Files (x86)")
            SaveWallpapers()
        End If
    End Sub


    Private Sub cboResizeMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboResizeMode.SelectedIndexChanged
        ' bIgnored skips saving while code, not the user, sets the selection.
        If bIgnored Then Exit Sub
        hshAppSettings.item("Settings_ResizeModeIndex") = cboResizeMode.SelectedIndex
    End Sub

    Private Sub chkAllowMultiplePreviewImages_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllowMultiplePreviewImages.CheckedChanged
        hshAppSettings.item("Settings_AllowMultiplePreviewImages") = chkAllowMultiplePreviewImages.Checked
    End Sub

    ''' <summary>
    ''' Adds a category name to both lstCategories and arlCategoryList. An empty entry, which is
    ''' what a cancelled InputBox returns, is ignored. The duplicate test is an exact string match.
    ''' No .dat file is created until a list is saved for the category.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sCategory As String = InputBox("Enter Category?", "NEW CATEGORY")
        If sCategory <> "" Then
            If Not lstCategories.Items.Contains(sCategory) Then
                lstCategories.Items.Add(sCategory)
                arlCategoryList.Add(sCategory)
            Else
                MessageBox.Show("""" & sCategory & """ already exists!", "DUPLICATE ENTRY", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        lblWallpaperCategories.Text = sCategoriesCount()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The selected category's name is used both in the prompt and in the file path built
        ' below.
        Dim r As Integer = MessageBox.Show("Are you sure you want to delete """ & lstCategories.Items(lstCategories.SelectedIndex) & Chr(34), "REMOVE WALLPAPER CATEGORY", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        If r = DialogResult.Yes Then
            Dim sFile As String = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            If b64bit Then sFile = sFile.Replace("Program Files", "Program Files (x86)")
            Try
                ' The file is deleted first, and the category leaves both lists only if this does
                ' not throw. File.Delete does not throw for a missing file, so a category that
                ' never had a .dat file is still removed.
                File.Delete(sFile)
                arlCategoryList.Remove(lstCategories.Items(lstCategories.SelectedIndex))
                ' With bClick False, the lstCategories selection change caused by the removal
                ' reloads wallpapers while the preview handler stays off.
                ' lstCategories_SelectedIndexChanged saves and restores this same flag.
                bClick = False
                lstCategories.Items.Remove(lstCategories.Items(lstCategories.SelectedIndex))
                bClick = True
                ' The saved category index is reset to the first category after any removal.
                hshAppSettings.item("Settings_CategoryIndex") = 0
            Catch ex As Exception
                MessageBox.Show(Err.Description, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
            lblWallpaperCategories.Text = sCategoriesCount()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every category's .dat file and then clears both category lists and the wallpaper
    ''' list. An exception stops the loop before the clearing, so the lists stay as they were
    ''' whenever any delete fails.
    ''' </summary>
    Private Sub btnClearCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearCategories.Click
        Dim r2 As Integer = MessageBox.Show("Are you sure you want to delete all the wallpaper catetories and wallpaper lists?", "CLEAR ALL WALLPAPER CATEGORIES & LISTS", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        If r2 = DialogResult.Yes Then
            Dim I As Integer
            Dim sFile As String
            Try
                For I = 0 To lstCategories.Items.Count - 1
                    sFile = Application.StartupPath & "\" & lstCategories.Items(I) & ".dat"
                    If b64bit Then sFile = sFile.Replace("Program Files", "Program Files (x86)")
                    File.Delete(sFile)
                Next
                hshAppSettings.item("Settings_CategoryIndex") = 0
                lstCategories.Items.Clear()
                arlCategoryList.Clear()
                lstWallPapers.Items.Clear()
            Catch ex As Exception
                MessageBox.Show(Err.Description, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
            lblWallpaperCategories.Text = sCategoriesCount()
        End If
    End Sub


    ''' <summary>
    ''' Builds the category label text; three categories give "Desktop Wallpaper Categories (3)".
    ''' </summary>
    Private Function sCategoriesCount() As String
        Dim sMsg As String = "Desktop Wallpaper Categories (" & lstCategories.Items.Count.ToString & ")"
        Return sMsg
    End Function

    Private Sub chkAllowDuplicateWallpapers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllowDuplicateWallpapers.CheckedChanged
        hshAppSettings.item("Settings_AllowDuplicateWallpapers") = chkAllowDuplicateWallpapers.Checked
    End Sub

    ''' <summary>
    ''' Splits system uptime into the fields nDays, nHours, nMin and nSec for use elsewhere in the
    ''' form.
    ''' </summary>
    Private Sub ComputeUpTime()
        nTicks = Environment.TickCount And &HFFFFFFFFL
        ' TickCount is milliseconds since system start, held in a 32-bit Int32 that turns negative
        ' after 24.9 days; read as unsigned, it counts up to 49.7 days. Dividing by 1000
        ' gives whole seconds, which the steps below split by 86400, 3600 and 60. For example,
        ' 90061000 ms gives 90061 s, which is 1 day, 1 hour, 1 minute and 1 second.
        nTicks /= 1000
        ' Each step takes the whole units with Int and subtracts them, leaving the remainder for
        ' the next smaller unit. This keeps nHours below 24 and nMin below 60.
        nDays = Int(nTicks / 86400)
        nTicks -= (Int(nTicks / 86400) * 86400)
        nHours = Int(nTicks / 3600)
        nTicks -= (Int(nTicks / 3600) * 3600)
        nMin = Int(nTicks / 60)
        nTicks -= (Int(nTicks / 60) * 60)
        ' Only whole seconds under 60 remain here.
        nSec = CInt(nTicks)
    End Sub

    Private Sub cboTrayIconColors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTrayIconColors.SelectedIndexChanged
        If bIgnored Then Exit Sub
        ' The new index is saved before closing. bRestart and TRUECLOSED are then set, as in
        ' cboPCType's handler, so a color change ends with the form closed for a restart.
        hshAppSettings.item("Settings_TrayICOColorIndex") = cboTrayIconColors.SelectedIndex
        bRestart = True
        TRUECLOSED = True
        Me.Close()
    End Sub

    Private Sub lstCategories_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCategories.SelectedIndexChanged
        ' The category index is saved as soon as it changes, before the wallpaper list for the new
        ' category is loaded.
        hshAppSettings.item("Settings_CategoryIndex") = lstCategories.SelectedIndex
        ' Cleared with bClick False, as the other list changes made in code are, so the wallpaper
        ' list's handler does not run with no selection.
        Dim bWasClick As Boolean = bClick
        bClick = False
        lstWallPapers.Items.Clear()
        bClick = bWasClick
        ' LoadWallPapers runs after bClick has been restored to its earlier value.
        LoadWallPapers()
    End Sub

    ''' <summary>
    ''' Scales a byte count by powers of 1024. The "##.##" format drops trailing zeros, so 1536
    ''' gives "1.5 KB", 1572864 gives "1.5 MB" and 3221225472 gives "3 GB". Zero or negative input
    ''' returns "0 Bytes".
    ''' </summary>
    Private Function sGetFileSize(ByVal Bytes As Long) As String
        Dim decimalBytes As Decimal

        If Bytes >= 1073741824 Then
            decimalBytes = Decimal.Divide(Bytes, 1073741824)
            Return String.Format("{0:##.##} GB", decimalBytes)

        ElseIf Bytes >= 1048576 Then
            decimalBytes = Decimal.Divide(Bytes, 1048576)
            Return String.Format("{0:##.##} MB", decimalBytes)

        ElseIf Bytes >= 1024 Then
            decimalBytes = Decimal.Divide(Bytes, 1024)
            Return String.Format("{0:##.##} KB", decimalBytes)

        ElseIf Bytes > 0 And Bytes < 1024 Then
            decimalBytes = Bytes
            Return String.Format("{0:##.##} Bytes", decimalBytes)

        Else
            Return "0 Bytes"

        End If
    End Function

    ''' <summary>
    ''' Runs only when bClick is True. It records the pointer, updates the label and the saved
    ''' setting, and reads the file's size, creation time and pixel size. Outside a slideshow it
    ''' then opens a modal full-screen preview.
    ''' </summary>
    Private Sub lstWallPapers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstWallPapers.SelectedIndexChanged
        If bClick = False Then Exit Sub
        lWallpaperPointer = lstWallPapers.SelectedIndex
        ' The position is one-based: index 4 in a list of 1200 shows "Desktop Wallpapers (5 of
        ' 1,200)".
        lblDesktopWallPapers.Text = "Desktop Wallpapers (" & Format(lWallpaperPointer + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & ")"
        hshAppSettings.item("Settings_WallPaperPointer") = lWallpaperPointer.ToString

        Dim fi As New FileInfo(lstWallPapers.SelectedItems(0).ToString)
        Dim lLength As Long = fi.Length
        Dim sCreationTime As DateTime = fi.CreationTime
        ' A Bitmap loaded from a file holds that file open until it is disposed, so this one is
        ' disposed right after its size is read.
        Dim BM As New Bitmap(lstWallPapers.SelectedItems(0).ToString)
        lblImageProperties.Text = "[" & BM.Width.ToString & " x " & BM.Height.ToString & "] (" & sGetFileSize(lLength) & ") {" & sCreationTime & "}"
        BM.Dispose()
        If bSlideShow Then Exit Sub
        If Not lstWallPapers.SelectedItems.Count > 0 Then Exit Sub


        Dim f As New frmDisplayImage
        Dim D_BM As New Bitmap(lstWallPapers.SelectedItems(0).ToString)
        f.pctImage.Image = D_BM
        f.lblFileName.Text = lstWallPapers.Text.Substring(lstWallPapers.Text.LastIndexOf("\") + 1) & " [" & D_BM.Width.ToString & " x " & D_BM.Height.ToString & "] (" & sGetFileSize(lLength) & ") {" & sCreationTime & "}"
        ' An image larger than the primary monitor in either dimension is zoomed to fit with its
        ' aspect ratio kept; a smaller image is centered at actual size.
        If D_BM.Width > SystemInformation.PrimaryMonitorSize.Width Or D_BM.Height > SystemInformation.PrimaryMonitorSize.Height Then
            f.pctImage.SizeMode = PictureBoxSizeMode.Zoom
        Else
            f.pctImage.SizeMode = PictureBoxSizeMode.CenterImage
        End If
        f.Size = SystemInformation.PrimaryMonitorSize
        f.TopMost = True
        f.ShowDialog()
        ' D_BM is disposed only after the modal preview closes, because the picture box displays
        ' it until then.
        D_BM.Dispose()
    End Sub

    Private Sub btnSlideShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSlideShow.Click
        bSSCancel = False
        TimerSlideShow.Enabled = True
        ' The combo text must be a whole number of seconds, or Convert throws; "5" gives a 5000 ms
        ' interval.
        TimerSlideShow.Interval = 1000 * Convert.ToInt32(cboSlideShowInterval.Text)

        ' The show starts at the selected wallpaper, or at the first one if nothing is selected.
        lSSIndex = lstWallPapers.SelectedIndex
        If lSSIndex < 0 Then lSSIndex = 0
        BlankScreen = frmBlankScreen
        BlankScreen.Size = SystemInformation.PrimaryMonitorSize
        ' The blank form fills the primary monitor behind the images, and the first image is shown
        ' at once rather than after the first interval.
        BlankScreen.Show()
        SlideShow()
    End Sub


    ''' <summary>
    ''' Shows the image at lSSIndex in the frmDisplayImage instance and then advances the index. An
    ''' index past the end wraps to 0, so with three items the order runs 0, 1, 2, 0. A missing file
    ''' shows a message and End terminates the application.
    ''' </summary>
    Private Sub SlideShow()
        If lSSIndex >= lstWallPapers.Items.Count Then lSSIndex = 0
        If File.Exists(lstWallPapers.Items(lSSIndex).ToString) Then
            ' bm is a form-level field, replaced with a new image on each call.
            bm = New Bitmap(lstWallPapers.Items(lSSIndex).ToString)
            DisplayImage = frmDisplayImage
            DisplayImage.pctImage.Image = bm

            Dim sCreationTime As DateTime
            Dim fi As New FileInfo(lstWallPapers.Items(lSSIndex).ToString)
            Dim lLength As Long = fi.Length
            ' The slideshow shows the last write time, while the single-image preview shows the
            ' creation time.
            sCreationTime = fi.LastWriteTime

            ' The caption has the file name, size, date and a one-based position, for example
            ' "a.jpg [1920 x 1080] (1.5 MB) {...} [3 of 10]".
            DisplayImage.lblFileName.Text = lstWallPapers.Items(lSSIndex).Substring(lstWallPapers.Items(lSSIndex).LastIndexOf("\") + 1) & " [" & bm.Width.ToString & " x " & bm.Height.ToString & "] (" & sGetFileSize(lLength) & ") {" & sCreationTime & "} [" & Format(lSSIndex + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & "]"
            DisplayImage.pctImage.SizeMode = PictureBoxSizeMode.Zoom
            DisplayImage.Size = SystemInformation.PrimaryMonitorSize
            DisplayImage.TopMost = True
            DisplayImage.Show()

        Else
            MessageBox.Show("""" & lstWallPapers.Items(lSSIndex).ToString & """ not found!", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End
        End If
        lSSIndex += 1
    End Sub

    Private Sub cboPCType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPCType.SelectedIndexChanged
        If bIgnored Then Exit Sub
        hshAppSettings.item("Settings_PCType") = cboPCType.SelectedIndex
        bRestart = True
        TRUECLOSED = True
        Me.Close()
    End Sub

    Private Sub cboSlideShowInterval_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSlideShowInterval.SelectedIndexChanged
        hshAppSettings.item("Settings_SlideShowInterval") = cboSlideShowInterval.SelectedIndex
    End Sub

    ''' <summary>
    ''' Removes the selected entry from the list and saves the category list before deleting the
    ''' file from disk. If the delete then fails, the entry stays out of the list and only an error
    ''' is shown.
    ''' </summary>
    Private Sub btnDeleteFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteFile.Click
        Dim r As Integer
        If Not lstWallPapers.SelectedItems.Count > 0 Then Exit Sub
        r = MessageBox.Show("Are you sure you want to delete """ & lstWallPapers.SelectedItems(0).ToString & """ from your hard drive?", "WARNING!", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        If r = DialogResult.Yes Then
            Dim sSelection As String = lstWallPapers.SelectedItems(0).ToString
            bClick = False
            lstWallPapers.Items.Remove(sSelection)
            bClick = True
            UpdateImageList()
            SaveWallpapers()
            Try
                File.Delete(sSelection) 'delete file from HD
            Catch ex As Exception
                MessageBox.Show(Err.Description, "ERROR " & Err.Number, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        ' The menu check mark and the status strip's visibility are toggled together, so they
        ' always match.
        MenuItem24.Checked = Not MenuItem24.Checked
        StatusStrip1.Visible = MenuItem24.Checked
        ToolStripStatusLabel1.Visible = MenuItem24.Checked
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Starts the helper from the program folder without waiting; if it is missing, only a
        ' warning is shown.
        Dim sEXE As String = sAppPath & "taskbartrayicons.exe"
        If File.Exists(sEXE) Then
            Dim psi As New ProcessStartInfo
            psi.FileName = sEXE
            Process.Start(psi)
        Else
            MessageBox.Show("Missing """ & sEXE & """", "WARNING!")
        End If
    End Sub

    ''' <summary>
    ''' The stored password is decrypted, and the value "none" means no password is set. If one is
    ''' set, it must be entered correctly before frmSetPassword opens. On either path, a non-empty
    ''' NEWPASSWORD is stored at the end.
    ''' </summary>
    Private Sub mnuSetPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetPassword.Click
        Dim f As New frmSetPassword
        Dim sPassword As String = DECRYPT(sGetMasterPassword) 'none if not set...
        If Not sPassword = "none" Then
            Dim f3 As New frmGetPasword
            ' PASSWORD carries the prompt into the dialog and the entered text back out. An empty
            ' result is treated as no entry and skips the rest.
            f3.PASSWORD = "MASTER PASSWORD?"
            f3.ShowDialog()
            Dim sTest As String = f3.PASSWORD
            If Not sTest = vbNullString Then
                If sTest = sPassword Then
                    f.ShowDialog()
                    sTest = f.NEWPASSWORD
                    If Not sTest = vbNullString Then
                        bSetMasterPassword(sTest)
                    End If
                Else : MessageBox.Show("Incorrect password!", "WARNING!")
                End If
            End If
        Else
            f.ShowDialog()
        End If
        If Not f.NEWPASSWORD = vbNullString Then
            bSetMasterPassword(f.NEWPASSWORD)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the box requires the current master password, if one is set, and then stores
    ''' "none". Cancelling or a wrong password checks the box again. Checking the box runs the
    ''' set-password menu instead.
    ''' </summary>
    Private Sub chkPasswordRequired_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPasswordRequired.CheckedChanged
        If bLoading = True Then Exit Sub
        If chkPasswordRequired.Checked = False Then
            Dim sPassword As String = DECRYPT(sGetMasterPassword) 'none if not set...

            If Not sPassword = "none" Then
                Dim f As New frmGetPasword
                f.PASSWORD = "MASTER PASSWORD?"
                f.ShowDialog()
                Dim sTest As String = f.PASSWORD
                Select Case sTest
                    ' In VB, string comparison treats Nothing and "" as equal, so an empty entry
                    ' also counts as a cancel.
                    Case Is = Nothing 'cancel
                        ' bLoading is set before the box is checked again, so the CheckedChanged
                        ' event that this raises returns at once. The flag is cleared at the end
                        ' of this handler.
                        bLoading = True
                        chkPasswordRequired.Checked = True
                    Case Is = sPassword
                        bSetMasterPassword("none")
                    Case Else
                        MessageBox.Show("Incorrect password!", "WARNING!")
                        bLoading = True
                        chkPasswordRequired.Checked = True
                End Select
            End If
        Else
            mnuSetPassword.PerformClick()
        End If
        bLoading = False
    End Sub

    ''' <summary>
    ''' Returns the first line of sAccountFile, or Nothing when the file is missing, empty or starts
    ''' with a blank line. A read error shows the exception and End terminates the application.
    ''' Finally closes the reader on every return path.
    ''' </summary>
    Private Function sGetMasterPassword() As String
        If File.Exists(sAccountFile) Then
            Dim sr As StreamReader = Nothing
            Try
                sr = File.OpenText(sAccountFile)
                Dim S As String
                S = sr.ReadLine
                ' ReadLine gives Nothing for an empty file, and in VB a comparison with
                ' vbNullString is also true for "", so both cases return here.
                If S = vbNullString Then Return vbNullString
                If S.Length > 0 Then
                    Return S
                Else
                    Return vbNullString
                End If
            Catch ex As SystemException
                MessageBox.Show(ex.ToString, "ERROR RETRIEVING PASSWORD!")
                End
            Finally
                sr.Close()
            End Try
        End If
        Return vbNullString
    End Function

End Class
