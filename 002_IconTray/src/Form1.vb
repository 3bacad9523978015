Imports Microsoft.Win32
Imports ZALDEMEX_ClassLibrary

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets methods bind to these fields through Handles clauses. Assigning a new
    ''' control to one of these fields moves those handlers to the new control, and setting it to
    ''' Nothing detaches them. Renaming a field breaks every Handles clause that names it.
    ''' </summary>
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A NotifyIcon stays in the tray until its Visible is set False or it is disposed. So each of
    ''' the five NotifyIcon fields needs disposing at exit, or a stale icon lingers until the mouse
    ''' passes over it.
    ''' </summary>
    Friend WithEvents nfiDateOfMonth As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' ctmPopUp is a classic ContextMenu, so the items it holds are the MenuItem fields of this
    ''' class rather than ToolStripMenuItem objects. The same MenuItem type also fills MainMenu1.
    ''' </summary>
    Friend WithEvents ctmPopUp As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Every NotifyIcon field, including this one, is listed in the array in Dispose. A NotifyIcon
    ''' field added later must be added to that array as well, or its icon is not taken out of the
    ''' tray at exit.
    ''' </summary>
    Friend WithEvents nfiDayOfWeek As System.Windows.Forms.NotifyIcon
    Friend WithEvents nfiMonth As System.Windows.Forms.NotifyIcon
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnRemoveImages As System.Windows.Forms.Button
    Friend WithEvents btnClearWallpapersList As System.Windows.Forms.Button
    Friend WithEvents nfiExplorer As System.Windows.Forms.NotifyIcon
    Friend WithEvents nfiDOS As System.Windows.Forms.NotifyIcon
    Friend WithEvents btnSelectImages As System.Windows.Forms.Button
    Friend WithEvents lblDesktopWallPapers As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnFonts As System.Windows.Forms.Button
    Friend WithEvents lblForeColor As System.Windows.Forms.Label
    Friend WithEvents lblBackColor As System.Windows.Forms.Label
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnSetWallPaper As System.Windows.Forms.Button
    Friend WithEvents cboWallpaperInterval As System.Windows.Forms.ComboBox
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' lstWallPapers and lstCategories are ListBox controls. They hold their entries in their Items
    ''' collections, which keep the order in which entries were added unless Sorted is set.
    ''' </summary>
    Friend WithEvents lstWallPapers As System.Windows.Forms.ListBox
    Friend WithEvents btnSelectFolder As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents chkAllowMultiplePreviewImages As System.Windows.Forms.CheckBox
    Friend WithEvents lstCategories As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblWallpaperCategories As System.Windows.Forms.Label
    Friend WithEvents btnClearCategories As System.Windows.Forms.Button
    Friend WithEvents chkAllowDuplicateWallpapers As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblDayOfWeek As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblTrayICOColors As System.Windows.Forms.Label
    Friend WithEvents lblSlideShowInterval As System.Windows.Forms.Label
    Friend WithEvents lblImageProperties As System.Windows.Forms.Label
    Friend WithEvents cboDay As System.Windows.Forms.ComboBox
    Friend WithEvents cboDate As System.Windows.Forms.ComboBox
    Friend WithEvents cboMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cboSlideShowInterval As System.Windows.Forms.ComboBox
    Friend WithEvents cboTrayIconColors As System.Windows.Forms.ComboBox
    Friend WithEvents cboPCType As System.Windows.Forms.ComboBox
    Friend WithEvents cboResizeMode As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSecurity As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSetPassword As System.Windows.Forms.MenuItem
    Friend WithEvents btnSlideShow As System.Windows.Forms.Button
    Friend WithEvents btnDeleteFile As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents chkPasswordRequired As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' TimerSlideShow and aTimerDateTime are Windows Forms timers. Their Tick events run on the UI
    ''' thread through the message loop, so Tick handlers can update controls and tray icons without
    ''' Invoke. A blocked UI thread delays their ticks.
    ''' </summary>
    Friend WithEvents TimerSlideShow As System.Windows.Forms.Timer
    Friend WithEvents aTimerDateTime As System.Windows.Forms.Timer
    ''' <summary>
    ''' The StatusStrip shows text through the ToolStripStatusLabel item it holds, not through a
    ''' Text property of its own.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents nfiAccounts As System.Windows.Forms.NotifyIcon

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The order here matters. InitializeComponent creates every control and component first, so
    ''' any code added after it can use the fields above without meeting Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' OSVersion.ToString joins the platform name and the version number into one string. The
        ' string is stored once at construction and is not read again on each use.
        sOS = Environment.OSVersion.ToString
        ' StartupPath is the folder of the executable without a trailing separator, which is why a
        ' backslash is added. For example, a StartupPath of C:\Tools gives C:\Tools\Accounts.dat,
        ' so the file always sits beside the program.
        sAccountFile = Application.StartupPath & "\Accounts.dat"
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called from code, not from the finalizer. Managed
        ' objects are released only on that path. components is Nothing when the designer put no
        ' component into the container.
        If disposing AndAlso components IsNot Nothing Then
            ' This releases every component that was registered with the container when it was
            ' created.
            components.Dispose()
            ' Mono's NotifyIcon(IContainer) does not add the icon to the container, so the tray icons
            ' are disposed here; else the finalizer thread takes each out of the tray and hangs there.
            For Each nfi As NotifyIcon In {nfiMonth, nfiDateOfMonth, nfiDayOfWeek, nfiExplorer, nfiDOS, nfiAccounts}
                ' NotifyIcon.Dispose removes the icon from the tray. This runs only inside the If,
                ' so the icons are released only when disposing is True and components is not
                ' Nothing.
                nfi.Dispose()
            Next
        End If
        ' The base Form is disposed last, after the icons and components are released, so that it
        ' frees its window handle and child controls once nothing here still depends on them.
        MyBase.Dispose(disposing)
    End Sub


#End Region

End Class
