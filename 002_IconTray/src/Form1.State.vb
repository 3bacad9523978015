Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Security.Cryptography
Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Management

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private regVersion As Microsoft.Win32.RegistryKey
    Private sOS As String
    ''' <summary>
    ''' The first line of this file is the encrypted master password; bSetMasterPassword keeps every
    ''' line after it.
    ''' </summary>
    Private sAccountFile As String
    ''' <summary>
    ''' Its ENCRYPT produces the master password line written by bSetMasterPassword.
    ''' </summary>
    Public CDSSLIB As ZALDEMEX_ClassLibrary.ZALDEMEX_Libary

    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem

    ''' <summary>
    ''' 20 is the Win32 SystemParametersInfo action for setting the desktop wallpaper.
    ''' </summary>
    Private Const SPI_SETDESKWALLPAPER As Integer = 20

    ' TRUECLOSED: the next Close really ends the program (otherwise it hides to the tray);
    ' bRestart: start again after closing; bLoading and bIgnored keep the handlers still while Load
    ' sets the controls; bClick: False while the code changes the wallpaper list.
    Friend TRUECLOSED As Boolean = False
    Friend bRestart As Boolean = False
    ''' <summary>
    ''' Checked in Form1_FormClosing: only while it is True are the settings saved on close.
    ''' </summary>
    Private bWriteAcess As Boolean = True
    Private bLoading As Boolean = True
    Private bIgnored As Boolean = True
    Private bClick As Boolean = False
    Private bSlideShow As Boolean = False
    Private sWindDir As String
    Private sSysDir As String
    Private sRegDate As String
    Private nCurMonth As Integer
    Private nCurDayOfWeek As Integer
    Private nCurDate As Integer
    Private nNumDaysLeft As Integer
    Private sSysTimeUp As String
    ''' <summary>
    ''' The four placeholders take days, hours, minutes and seconds in that order.
    ''' </summary>
    Private sTime As String = "{0} days {1} hours {2} minutes {3} seconds"
    Private sWinLastStartTime As String
    Private sFontName As String
    Private fFontSize As Single
    Private bFontBold As Boolean
    Private bFontItalic As Boolean
    Private dtWP As Date = Now
    Private lWCSeconds As Long
    Private lWPInterval As Integer
    Private bm As Bitmap
    Private sBatFile As String
    Private sFileName As String
    Private sLine As String
    ''' <summary>
    ''' Serialized whole by SaveConfig into the categories file.
    ''' </summary>
    Private arlCategoryList As New ArrayList
    ''' <summary>
    ''' Index into lstWallPapers; UpdateImageList keeps it in range, or at -1 when the list is
    ''' empty.
    ''' </summary>
    Private lWallpaperPointer As Integer
    Private b64bit As Boolean = False
    Private dtStartDate As Date = Now
    Private nTicks As Double
    Private nDays As Integer
    Private nHours As Integer
    Private nMin As Integer
    Private nSec As Integer

    Private Function bSetMasterPassword(ByVal sPWD As String) As Boolean
        Dim x As Integer = 0
        Dim strReader As StreamReader
        Dim strWriter As StreamWriter
        Dim sData(1) As String

        ' Every existing line is read into sData, which grows by one slot per line, so x ends as
        ' the line count.
        If File.Exists(sAccountFile) = True Then
            strReader = Nothing
            Try
                strReader = File.OpenText(sAccountFile)
                Do While strReader.Peek <> -1
                    sData(x) = strReader.ReadLine
                    x = x + 1
                    ReDim Preserve sData(x)
                Loop
            Catch ex As System.SystemException
                MessageBox.Show(ex.ToString)
                End
            Finally
                strReader.Close()
            End Try
        End If
        strWriter = File.CreateText(sAccountFile)
        strWriter.WriteLine(CDSSLIB.ENCRYPT(sPWD))
        For iLine As Integer = 1 To x - 1
            strWriter.WriteLine(sData(iLine))
        Next
        strWriter.Flush()
        strWriter.Close()
        strWriter.Dispose()
        strWriter = Nothing
        Return True
    End Function
  
    Private Sub EnterRegistrationID()
        Dim sRegistrationID As String

        sRegistrationID = InputBox("Enter registration code:", "Icon Tray " + sVersion)
        ' A cancelled InputBox returns an empty string, which leaves without any message.
        If sRegistrationID = Nothing Or sRegistrationID = "" Then
            Exit Sub
        End If
        If sRegistrationID = REGCODE Then
            SaveRegFile()
            bRegister = True
            MessageBox.Show("Thank you for purchasing """ + sProgramName + """", "REGISTERED COPY ACTIVATED", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Invalid Registration Code", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
    End Sub

    Private Sub SaveRegFile()
        ' The writable key under HKEY_CURRENT_USER is named from REGCODE plus ".reg"; the
        ' registration time is stored under "DR".
        regVersion = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + REGCODE + ".reg", True)
        regVersion.SetValue("DR", Date.Now.ToString)
        regVersion.Close()
    End Sub

    Private Sub MenuItem27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem27.Click
        Dim objProc As New Process
        objProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' Only this exact OS string selects the batch file beside the program; every other system
        ' runs tskill on explorer, hidden.
        If sOS = "Microsoft Windows NT 6.0.6001 Service Pack 1" Then 'Windows Vista
            objProc.StartInfo.FileName = Application.StartupPath + "\RestartExplorer.bat"
        Else 'Windows XP
            objProc.StartInfo.FileName = "tskill"
            objProc.StartInfo.Arguments = "explorer"
        End If
        objProc.Start()
    End Sub

    Private Sub MenuItem29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem29.Click
        MenuItem29.Checked = Not MenuItem29.Checked
        ' Stored as "True" or "False", the same text form InitializeAllSettings uses.
        hshAppSettings("Settings_UseTurboBrowser") = MenuItem29.Checked.ToString
        nfiExplorer.Text = CStr(IIf(MenuItem29.Checked, "Turbo Browser", "Windows Explorer"))
    End Sub

    Private Sub lblSlideShowInterval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSlideShowInterval.Click

    End Sub

End Class

''' <summary>
''' Pairs a display name with an integer so one object can be a list or combo item that shows text
''' and carries an ID.
''' </summary>
Public Class Mylist
    Private sName As String = ""
    Private iID As Integer = 0

    Sub New()

    End Sub

    Sub New(ByVal Name As String, ByVal ID As Integer)
        sName = Name
        iID = ID
    End Sub

    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the ID given to the constructor, or 0 when the parameterless one was used.
    ''' </summary>
    Public Property ItemData() As Integer
        Get
            Return iID
        End Get
        Set(ByVal Value As Integer)
            iID = Value
        End Set
    End Property

    ''' <summary>
    ''' List and combo boxes call ToString, so the item shows its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return sName
    End Function
End Class
