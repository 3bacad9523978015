Imports IconTray
Imports ZALDEMEX_ClassLibrary

''' <summary>
''' Each test returns at once in the runner and does its work in a process of its own, in a fresh
''' copy of the program folder, so files such as Accounts.dat and Grid.dat start out absent in every
''' test.
''' </summary>
Public Class AccountsAndMenusTests
    Private Shared Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    Private Shared ReadOnly AccountsFile As String = Path.Combine(Application.StartupPath, "Accounts.dat")

    ''' <summary>
    ''' Builds one line of Accounts.dat: seven fields split by "|" (name, URL, user, the password
    ''' encrypted on its own, a spare field, a description, the category), and then the whole line
    ''' is encrypted again.
    ''' </summary>
    Private Shared Function Account(ByVal sName As String, ByVal sPassword As String, ByVal sCategory As String) As String
        Return ZALDEMEX_Libary.ENCRYPT(sName & "|http://" & sName & ".example|joe|" & ZALDEMEX_Libary.ENCRYPT(sPassword) & "|extra|about " & sName & "|" & sCategory)
    End Function

    Private Shared Function OpenAccounts(ByVal f As Form1) As frmAccounts
        ' Opens the accounts window the way a left click on its tray icon does; Nothing comes back
        ' when no frmAccounts stays open, as after a refused master password.
        [Call](f, "nfiAccounts_MouseDown", f.nfiAccounts, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Return Application.OpenForms.OfType(Of frmAccounts)().SingleOrDefault()
    End Function

    <Fact>
    Public Sub AccountsLoadFilterCopySetAndSave()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        File.WriteAllLines(AccountsFile, {ZALDEMEX_Libary.ENCRYPT("none"), Account("bank", "pw1", "Money"), Account("mail", "pw2", "Web")})
        Dim fa As frmAccounts = OpenAccounts(f)
        ' There are three rows: the two accounts and the grid's row for a new entry.
        Assert.Equal(3, fa.dgvAccounts.Rows.Count)
        Assert.Equal(New Object() {"Money", "Web"}, fa.lstCategories.Items.Cast(Of Object)().ToArray())

        ' Picking "Web" hides the rows of other categories, so the row for bank (Money) becomes
        ' invisible; Show All makes it visible again.
        fa.lstCategories.SelectedIndex = 1
        [Call](fa, "lstCategories_Click", fa.lstCategories, EventArgs.Empty)
        Assert.False(fa.dgvAccounts.Rows(0).Visible)
        Assert.True(fa.dgvAccounts.Rows(1).Visible)
        fa.btnShowAllCategories.PerformClick()
        Assert.True(fa.dgvAccounts.Rows(0).Visible)

        ' A click on column 3 copies the decrypted password (pw1) to the clipboard; a double-click
        ' asks for a new one, and "pw9" is stored back in the cell still encrypted.
        [Call](fa, "dgvAccounts_CellClick", fa.dgvAccounts, New DataGridViewCellEventArgs(3, 0))
        Assert.Equal("pw1", Clipboard.GetText())
        Answer("=pw9")
        [Call](fa, "dgvAccounts_CellDoubleClick", fa.dgvAccounts, New DataGridViewCellEventArgs(3, 0))
        Assert.Equal("pw9", ZALDEMEX_Libary.DECRYPT(fa.dgvAccounts.Rows(0).Cells(3).Value))

        ' A click on the URL column also copies that row's password (pw2); the double-click tries
        ' to open the URL, which fails in the test folder, and the error window shows the URL as
        ' its message.
        [Call](fa, "dgvAccounts_CellClick", fa.dgvAccounts, New DataGridViewCellEventArgs(1, 1))
        Answer("OK")
        [Call](fa, "dgvAccounts_CellDoubleClick", fa.dgvAccounts, New DataGridViewCellEventArgs(1, 1))
        Assert.Equal("pw2", Clipboard.GetText())
        Assert.StartsWith("Cannot find the specified file|http://mail.example", Seen.Last())
        ' A header and the new-entry row's empty URL hold no address to open.
        [Call](fa, "dgvAccounts_CellClick", fa.dgvAccounts, New DataGridViewCellEventArgs(3, -1))
        [Call](fa, "dgvAccounts_CellDoubleClick", fa.dgvAccounts, New DataGridViewCellEventArgs(3, -1))
        [Call](fa, "dgvAccounts_CellClick", fa.dgvAccounts, New DataGridViewCellEventArgs(1, 2))
        Answer("OK")
        [Call](fa, "dgvAccounts_CellDoubleClick", fa.dgvAccounts, New DataGridViewCellEventArgs(1, 2))
        ' For the new-entry row the URL is empty, so the answered window's text ends at the
        ' separator.
        Assert.EndsWith("|", Seen.Last())

        ' OK writes the grid back in the same doubly encrypted form that Account builds, and saves
        ' eleven layout values to Grid.dat.
        fa.btnOK.PerformClick()
        Assert.Equal(Account("bank", "pw9", "Money"), File.ReadAllLines(AccountsFile)(1))
        Assert.Equal(11, File.ReadAllLines(Path.Combine(Application.StartupPath, "Grid.dat")).Length)

        fa = OpenAccounts(f)
        fa.dgvAccounts.Rows(0).Cells(0).Value = "changed"
        ' Cancel drops the edit, so the file keeps the saved line.
        fa.btnCancel.PerformClick()
        Assert.Equal(Account("bank", "pw9", "Money"), File.ReadAllLines(AccountsFile)(1))

        ' A saved category with no accounts left shows the empty list, and the layout is read.
        hshAppSettings("Category_Index") = 0
        ' With no account lines, the saved category index 0 matches nothing, so no category is
        ' selected.
        File.WriteAllLines(AccountsFile, {ZALDEMEX_Libary.ENCRYPT("none")})
        ' Of the eleven layout values, the fifth is read back as the width of column 0 (123).
        File.WriteAllLines(Path.Combine(Application.StartupPath, "Grid.dat"), {"0", "0", "600", "300", "123", "100", "80", "70", "70", "70", "70"})
        fa = OpenAccounts(f)
        Assert.Equal(-1, fa.lstCategories.SelectedIndex)
        Assert.Equal(123, fa.dgvAccounts.Columns(0).Width)
    End Sub

    <Fact>
    Public Sub MasterPasswordIsSetAskedChangedAndCleared()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' Ticking the box opens three windows in turn: two differing entries ("one", "two"), the
        ' mismatch warning answered with OK, and then two matching entries.
        Answer("=one|two", "OK", "=secret|secret")
        f.chkPasswordRequired.Checked = True
        ' Seen(0) is the first password window, so the warning is Seen(1).
        Assert.Equal("WARNING!|Passwords not matched!", Seen(1))
        Assert.Equal("secret", ZALDEMEX_Libary.DECRYPT(File.ReadAllLines(AccountsFile)(0)))

        ' A wrong password brings up a warning, and the accounts window never opens.
        Answer("=wrong", "OK")
        Assert.Null(OpenAccounts(f))
        Assert.Equal("WARNING!|Incorrect password!", Seen.Last())
        Answer("=secret")
        OpenAccounts(f).Close()

        ' Set Password first asks for the current password and then for the new one twice.
        Answer("=secret", "=better|better")
        f.mnuSetPassword.PerformClick()
        Assert.Equal("better", ZALDEMEX_Libary.DECRYPT(File.ReadAllLines(AccountsFile)(0)))

        Answer("=better")
        ' Unticking asks for the current password once and writes "none" back, after which the
        ' accounts window opens with no question.
        f.chkPasswordRequired.Checked = False
        Assert.Equal("none", ZALDEMEX_Libary.DECRYPT(File.ReadAllLines(AccountsFile)(0)))
        Assert.NotNull(OpenAccounts(f))
    End Sub

    <Fact>
    Public Sub TrayLaunchersAndUtilitiesStartTheirPrograms()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        [Call](f, "nfiExplorer_MouseDown", f.nfiExplorer, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        f.MenuItem27.PerformClick()
        f.Button3.PerformClick()
        Assert.True(FormDriver.WaitFor(Function() File.Exists("stand-ins.log") AndAlso File.ReadAllLines("stand-ins.log").Length = 3))
        Assert.Equal(New String() {"explorer.exe /e", "taskbartrayicons.exe ", "tskill explorer"}, File.ReadAllLines("stand-ins.log").OrderBy(Function(l) l).ToArray())

        ' This menu switches the explorer tray icon to Turbo Browser, which changes its tooltip.
        f.MenuItem29.PerformClick()
        Assert.Equal("Turbo Browser", f.nfiExplorer.Text)
        ' TurboBrowser starts from the folder beside IconTray and keeps running; its trial stamp
        ' is left as it was found.
        Dim sTrialFile As String = "/501bt.reg"
        Dim trial() As Byte = If(File.Exists(sTrialFile), File.ReadAllBytes(sTrialFile), Nothing)
        [Call](f, "nfiExplorer_MouseDown", f.nfiExplorer, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Dim running As Func(Of Boolean) =
            Function()
                ' pgrep exits with 0 only when a process whose command line matches is found.
                Using p As Process = Process.Start("pgrep", "-f " & Path.Combine(Application.StartupPath, "turbobrowser.exe"))
                    p.WaitForExit()
                    Return p.ExitCode = 0
                End Using
            End Function
        Assert.True(WaitFor(running))
        ' Checking again three seconds later shows the browser kept running instead of starting
        ' and quitting.
        Threading.Thread.Sleep(3000)
        Assert.True(running())
        ' pkill ends the browser so that it does not outlive the test.
        Process.Start("pkill", "-f " & Path.Combine(Application.StartupPath, "turbobrowser.exe")).WaitForExit()
        If trial IsNot Nothing Then File.WriteAllBytes(sTrialFile, trial) Else File.Delete(sTrialFile)
        ' Exiting saves the choice; every later start shows the trial's days left, so that window
        ' is answered OK, and the new Form1 has Turbo Browser still checked.
        f.MenuItem2.PerformClick()
        Answer("OK")
        Assert.True(Start().MenuItem29.Checked)
    End Sub

    <Fact>
    Public Sub HelpMenusRegisterPurchaseContentsAndAbout()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' A wrong registration code is refused with a warning, the second window, which is
        ' answered OK.
        Answer("=12345", "OK")
        f.MenuItem10.PerformClick()
        Assert.Equal("WARNING!|Invalid Registration Code", Seen(1))
        Answer("OK")
        ' Purchase tries to open the product's web page, which fails in the test folder with a
        ' file-not-found message.
        f.MenuItem9.PerformClick()
        Assert.StartsWith("Cannot find the specified file|www.vendor.example/icontray.html", Seen(2))
        Answer("OK")
        f.MenuItem5.PerformClick()
        ' About shows the version, the 30 days left on a first start, and the web address.
        Assert.Equal("ABOUT Icon Tray|Icon Tray 12.0.0" & vbCrLf & "30 days left in the trial" & vbCrLf & "www.vendor.example/icontray.html", Seen(3))
        ' Contents starts a help viewer on a file in the program folder, so the logged command
        ' line begins with that path.
        f.MenuItem8.PerformClick()
        Assert.True(FormDriver.WaitFor(Function() File.Exists("stand-ins.log")))
        Assert.StartsWith("chmsee " & Application.StartupPath, File.ReadAllText("stand-ins.log"))
    End Sub

    <Fact>
    Public Sub DayIconShowsTheCalendar()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        Answer("Close")
        ' A click on the day-of-week icon opens the calendar as a modal window; the "Close" answer
        ' ends it, and its caption comes from a fresh frmCalendar.
        [Call](f, "nfiDayOfWeek_MouseDown", f.nfiDayOfWeek, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.StartsWith(New frmCalendar().Text & "|", Seen.Single())
    End Sub
End Class
