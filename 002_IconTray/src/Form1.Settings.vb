Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The close box only hides the window to the tray; Exit and a restart end the program.
        If Not TRUECLOSED Then
            e.Cancel = True
            Visible = False
            Exit Sub
        End If
        ' When the close is real, settings are saved only while bWriteAcess is True; otherwise
        ' hshAppSettings, the category list and the wallpaper list are not written back.
        If bWriteAcess Then SaveConfig()
    End Sub

    ' IconTray.cfg holds hshAppSettings and Categories.dat the category list, both serialized as
    ' LoadConfig reads them; the current category's wallpaper list is saved with them.
    Private Sub SaveConfig()
        ' The window position goes into the hashtable as text just before serializing, so the
        ' saved file always holds where the form was at the last save.
        hshAppSettings("Settings_WindowsTop") = Top.ToString
        hshAppSettings("Settings_WindowsLeft") = Left.ToString
        Dim formatter As New BinaryFormatter
        ' FileMode.Create truncates an existing file, so each save replaces the whole hashtable
        ' rather than appending to it.
        Using writer As New FileStream(sConfigFile, FileMode.Create)
            formatter.Serialize(writer, hshAppSettings)
        End Using
        Using writer As New FileStream(sCategories, FileMode.Create)
            formatter.Serialize(writer, arlCategoryList)
        End Using
        ' SaveWallpapers does nothing when no category was loaded, so the wallpaper file is
        ' written only for a selected category.
        SaveWallpapers()
    End Sub

    ' First start: every setting the program reads, with the designer's values, saved at once.
    Private Sub InitializeAllSettings()
        hshAppSettings("Settings_UseTurboBrowser") = "False"
        ' Values mix strings ("False", "0") and numbers; the readers must accept both, e.g.
        ' LoadWallPapers reads the pointer through Val.
        hshAppSettings("Settings_SlideShowInterval") = 0
        hshAppSettings("Settings_PCType") = 0
        hshAppSettings("Settings_BackColor") = lblBackColor.BackColor.ToArgb
        hshAppSettings("Settings_ForeColor") = lblForeColor.BackColor.ToArgb
        hshAppSettings("Settings_FontName") = lstWallPapers.Font.Name
        hshAppSettings("Settings_FontSize") = lstWallPapers.Font.Size
        hshAppSettings("Settings_FontBold") = lstWallPapers.Font.Bold
        hshAppSettings("Settings_FontItalic") = lstWallPapers.Font.Italic
        hshAppSettings("Settings_WallPaperInterval") = 12
        hshAppSettings("Settings_ResizeModeIndex") = 0
        hshAppSettings("Settings_AllowMultiplePreviewImages") = False
        hshAppSettings("Settings_AllowDuplicateWallpapers") = False
        hshAppSettings("Settings_TrayICOColorIndex") = 0
        hshAppSettings("Settings_DayOfWeekPosition") = 0
        ' Month 1 and day-of-week 0 leave position 3 - 1 - 0 = 2 for the date icon, the rule
        ' cboPosition_SelectedIndexChanged relies on.
        hshAppSettings("Settings_MonthPosition") = 1
        hshAppSettings("Settings_CategoryIndex") = 0
        hshAppSettings("Settings_SelectedPath") = ""
        hshAppSettings("Settings_WallPaperPointer") = "0"
        ' Saved at once so a crash before the first normal close still leaves a complete settings
        ' file.
        SaveConfig()
        ' A missing account file gets a first line holding the encrypted default password; an
        ' existing file keeps its password.
        If Not File.Exists(sAccountFile) Then bSetMasterPassword("none")
    End Sub

    ' A Left/Center/Right combo changed: the icon that held that place takes the old place of the
    ' one moved, and the icons are shown in the new order.
    Private Sub cboPosition_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMonth.SelectedIndexChanged, cboDay.SelectedIndexChanged, cboDate.SelectedIndexChanged
        ' bIgnored is True during Load and while this handler sets the other combo itself, which
        ' stops the swap from re-entering.
        If bIgnored Then Exit Sub
        Dim cbo() As ComboBox = {cboMonth, cboDay, cboDate}
        Dim nPos() As Integer = {hshAppSettings("Settings_MonthPosition"), hshAppSettings("Settings_DayOfWeekPosition"), 0}
        ' The three positions are 0, 1 and 2 in some order, so the date's place is whatever is
        ' left from 3.
        nPos(2) = 3 - nPos(0) - nPos(1)
        Dim nMoved As Integer = Array.IndexOf(cbo, sender)
        ' Finds which icon already sits at the newly chosen place. Example: month 1, day 0, date
        ' 2; the day combo is set to 1, so nMoved = 1 and nOther = 0 (month).
        Dim nOther As Integer = Array.IndexOf(nPos, cbo(nMoved).SelectedIndex)
        ' The displaced icon takes the mover's old place: month becomes 0 and day 1, leaving the
        ' date at 2.
        nPos(nOther) = nPos(nMoved)
        nPos(nMoved) = cbo(nMoved).SelectedIndex
        hshAppSettings("Settings_MonthPosition") = nPos(0)
        hshAppSettings("Settings_DayOfWeekPosition") = nPos(1)
        bIgnored = True
        ' Only the displaced combo needs updating; the sender already shows its new value.
        cbo(nOther).SelectedIndex = nPos(nOther)
        bIgnored = False
        IconPositions()
    End Sub

    ' The selected category's wallpaper list: one image path a line in "<category>.dat" beside
    ' the program.
    Private Sub LoadWallPapers()
        ' Cleared first so that, with no category selected, SaveWallpapers will not write
        ' anything.
        sWallPapers = Nothing
        If lstCategories.SelectedIndex <> -1 Then
            sWallPapers = Application.StartupPath & "\" & lstCategories.Items(lstCategories.SelectedIndex) & ".dat"
            If File.Exists(sWallPapers) Then
                ' bClick is held False while items are added so the list's selection handlers do
                ' not treat the load as a user click; its old value is restored afterwards.
                Dim bWasClick As Boolean = bClick
                bClick = False
                lstWallPapers.Items.AddRange(File.ReadAllLines(sWallPapers))
                bClick = bWasClick
            End If
        End If
        ' The saved pointer is text, so Val turns it back into a number; UpdateImageList then
        ' clamps it to the loaded list.
        lWallpaperPointer = Val(hshAppSettings("Settings_WallPaperPointer"))
        UpdateImageList()
    End Sub

    Private Sub SaveWallpapers()
        If sWallPapers = Nothing Then Exit Sub
        ' With an empty list the bound is -1, giving a zero-length array, so an empty file is
        ' written and the cleared list survives a restart.
        Dim sItems(lstWallPapers.Items.Count - 1) As String
        lstWallPapers.Items.CopyTo(sItems, 0)
        File.WriteAllLines(sWallPapers, sItems)
    End Sub

    ' After the list changed: the pointer stays in the list, its wallpaper is selected without a
    ' preview, and the count label follows.
    Private Sub UpdateImageList()
        ' Clamping example: 3 items and a pointer of 5 gives 2; an empty list gives -1, which
        ' clears the selection on the next lines.
        If lWallpaperPointer >= lstWallPapers.Items.Count Then lWallpaperPointer = lstWallPapers.Items.Count - 1
        If lWallpaperPointer < 0 And lstWallPapers.Items.Count > 0 Then lWallpaperPointer = 0
        Dim bWasClick As Boolean = bClick
        bClick = False
        lstWallPapers.ClearSelected()
        lstWallPapers.SelectedIndex = lWallpaperPointer
        bClick = bWasClick
        ' The label counts from 1, so pointer 2 of 3 items reads "3 of 3".
        lblDesktopWallPapers.Text = "Desktop Wallpapers (" & Format(lWallpaperPointer + 1, "#,###") & " of " & Format(lstWallPapers.Items.Count, "#,###") & ")"
    End Sub

    Private Sub TimerSetWallPaper()
        If lstWallPapers.Items.Count = 0 Then Exit Sub
        ' Mod wraps to the start: with 3 items a pointer of 2 becomes 0.
        lWallpaperPointer = (lWallpaperPointer + 1) Mod lstWallPapers.Items.Count
        UpdateImageList()
        ' Stored as text, the same form LoadWallPapers reads back with Val.
        hshAppSettings("Settings_WallPaperPointer") = lWallpaperPointer.ToString
        SetWallpaper()
        ' dtWP marks when the wallpaper last changed.
        dtWP = Now
    End Sub

    Private Sub SetFonts()
        ' Nothing is changed until a font name and a positive size are known, so the designer's
        ' font stays in place otherwise.
        If sFontName = Nothing Or fFontSize <= 0 Then Exit Sub
        Dim fsStyle As FontStyle = FontStyle.Regular
        ' Bold and italic are flags, so both can be combined into one style.
        If bFontBold Then fsStyle = fsStyle Or FontStyle.Bold
        If bFontItalic Then fsStyle = fsStyle Or FontStyle.Italic
        lstWallPapers.Font = New Font(sFontName, fFontSize, fsStyle)
    End Sub

    Private Sub About()
        Dim sState As String = If(bRegister, "Registered copy", nNumDaysLeft & " days left in the trial")
        MessageBox.Show(sProgramName & " " & sVersion & vbCrLf & sState & vbCrLf & sProductURL, "ABOUT " & sProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub Contents()
        Help.ShowHelp(Me, sAppPath & "IconTray.chm")
    End Sub

    Private Sub LaunchWebBrowser(ByVal sURL As String)
        Try
            Process.Start(sURL)
        Catch ex As Exception
            ' The URL is the message text and the exception's message is the caption, so the user
            ' sees what failed to open.
            MessageBox.Show(sURL, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSelectImages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectImages.Click
        OpenFileDialog1.Filter = "Images (*.jpg;*.bmp;*.gif)|*.jpg;*.JPG;*.bmp;*.BMP;*.gif;*.GIF"
        OpenFileDialog1.Title = "Add Wallpaper(s)"
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        bClick = False
        For Each sFile As String In OpenFileDialog1.FileNames
            ' A path already in the list is skipped unless duplicates are allowed; several files
            ' from one dialog are checked one by one against the growing list.
            If chkAllowDuplicateWallpapers.Checked Or Not lstWallPapers.Items.Contains(sFile) Then lstWallPapers.Items.Add(sFile)
        Next
        bClick = True
        ' The list is clamped and saved at once, so additions are written without waiting for a
        ' close.
        UpdateImageList()
        SaveWallpapers()
    End Sub

    ' Takes the selected wallpaper off the list; the file stays.
    Private Sub btnRemoveImages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveImages.Click
        If lstWallPapers.SelectedIndex = -1 Then Exit Sub
        bClick = False
        lstWallPapers.Items.RemoveAt(lstWallPapers.SelectedIndex)
        bClick = True
        ' After a removal the pointer may be past the end; UpdateImageList pulls it back to the
        ' last item.
        UpdateImageList()
        SaveWallpapers()
    End Sub

    Private Sub btnClearWallpapersList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearWallpapersList.Click
        If MessageBox.Show("Are you sure you want to clear the wallpapers list?", "CLEAR WALLPAPERS LIST", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Exit Sub
        bClick = False
        lstWallPapers.Items.Clear()
        bClick = True
        UpdateImageList()
        SaveWallpapers()
    End Sub

    Private Sub btnFonts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFonts.Click
        FontDialog1.Font = lstWallPapers.Font
        If FontDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        sFontName = FontDialog1.Font.Name
        fFontSize = FontDialog1.Font.Size
        bFontBold = FontDialog1.Font.Bold
        bFontItalic = FontDialog1.Font.Italic
        hshAppSettings("Settings_FontName") = sFontName
        hshAppSettings("Settings_FontSize") = fFontSize
        hshAppSettings("Settings_FontBold") = bFontBold
        hshAppSettings("Settings_FontItalic") = bFontItalic
        SetFonts()
    End Sub

    ' The colour labels show the list's colours; a click chooses a new one.
    Private Sub lblColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblBackColor.Click, lblForeColor.Click
        ' Both colour labels share this handler; the label that was clicked decides whether the
        ' back or the fore colour changes.
        Dim lblColor As Label = sender
        ColorDialog1.Color = lblColor.BackColor
        If ColorDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        lblColor.BackColor = ColorDialog1.Color
        If lblColor Is lblBackColor Then
            lstWallPapers.BackColor = ColorDialog1.Color
            ' Colours are kept as ARGB integers, the same form InitializeAllSettings stores.
            hshAppSettings("Settings_BackColor") = ColorDialog1.Color.ToArgb
        Else
            lstWallPapers.ForeColor = ColorDialog1.Color
            hshAppSettings("Settings_ForeColor") = ColorDialog1.Color.ToArgb
        End If
    End Sub

    ' The accounts window, behind the master password when one is required.
    Private Sub nfiAccounts_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles nfiAccounts.MouseDown
        If chkPasswordRequired.Checked Then
            Dim f As New frmGetPasword
            f.PASSWORD = "MASTER PASSWORD?"
            f.ShowDialog()
            ' An empty answer from the dialog ends the request without a warning.
            If f.PASSWORD = vbNullString Then Exit Sub
            ' The typed text is compared with the decrypted stored password; only a match opens
            ' the accounts window.
            If f.PASSWORD <> DECRYPT(sGetMasterPassword) Then
                MessageBox.Show("Incorrect password!", "WARNING!")
                Exit Sub
            End If
        End If
        Dim fAccounts As New frmAccounts
        fAccounts.Show()
    End Sub

    ' The date icon puts the PC into standby, as its tooltip says.
    Private Sub nfiDateOfMonth_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles nfiDateOfMonth.MouseDown
        ' Only the left button suspends; force and wake-event suppression are both off.
        If e.Button = MouseButtons.Left Then Application.SetSuspendState(PowerState.Suspend, False, False)
    End Sub

    ' The day-of-week icon shows the calendar.
    Private Sub nfiDayOfWeek_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles nfiDayOfWeek.MouseDown
        ' Any mouse button opens it, unlike the date icon, which reacts only to the left button.
        MenuItem13.PerformClick()
    End Sub

End Class
