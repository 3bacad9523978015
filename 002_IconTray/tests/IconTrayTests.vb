Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.Win32
Imports IconTray

Public Class IconTrayTests
    Private Const TrialKey As String = "SOFTWARE\\REGISTRATION_CODE_PLACEHOLDER.reg"

    Private Shared Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    Private Shared Function Settings() As Hashtable
        Using reader As New FileStream(Path.Combine(Application.StartupPath, "IconTray.cfg"), FileMode.Open)
            Return CType(New BinaryFormatter().Deserialize(reader), Hashtable)
        End Using
    End Function

    ' A program that started once, on the given day.
    Private Shared Sub FirstRunOn(ByVal dtFirstRun As Date)
        Start().MenuItem2.PerformClick()
        Registry.CurrentUser.OpenSubKey(TrialKey, True).SetValue("FR", dtFirstRun.ToString)
    End Sub

    <Fact>
    Public Sub FirstStartStampsTheTrialWritesTheSettingsAndShowsTodaysIcons()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()

        Assert.Empty(Seen)
        Assert.True(f.Visible)
        Assert.Equal("?", Registry.CurrentUser.OpenSubKey(TrialKey).GetValue("DR"))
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
        FirstRunOn(Now.AddDays(-10))
        Answer("OK")
        Dim f As Form1 = Start()

        Assert.Equal("Icon Tray 12.0.0|20 days remained.", Seen(0))
        Assert.True(f.Visible)
    End Sub

    <Fact>
    Public Sub AnExpiredTrialEndsOnAWrongCode()
        If RunInProgramFolder() Then Return
        FirstRunOn(Now.AddDays(-31))
        Answer("=wrong code")
        Program.Main()
        Assert.Equal("Icon Tray 12.0.0|Trial period has expired. Enter registration code:", Seen(0))
        Assert.Empty(Application.OpenForms)
        Assert.Equal("?", Registry.CurrentUser.OpenSubKey(TrialKey).GetValue("DR"))
    End Sub
End Class
