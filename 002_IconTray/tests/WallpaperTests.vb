Imports IconTray

Public Class WallpaperTests
    Private Shared Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' A small image of the given width, in the program folder.
    Private Shared Function MakeImage(ByVal sName As String, ByVal nWidth As Integer) As String
        ' The image is nWidth × 10 pixels, so its properties read "[nWidth x 10]".
        Dim sFile As String = Path.Combine(Application.StartupPath, sName)
        Using bmp As New Bitmap(nWidth, 10)
            bmp.Save(sFile, Imaging.ImageFormat.Bmp)
        End Using
        Return sFile
    End Function

    ' Started with the category Cars selected, holding the given images.
    Private Shared Function StartWithCars(ByVal ParamArray sImages() As String) As Form1
        ' Button1 asks for a category name; with one category, index 0 selects Cars, and each
        ' image is added by answering the file dialog with its path.
        Dim f As Form1 = Start()
        Answer("=Cars")
        f.Button1.PerformClick()
        f.lstCategories.SelectedIndex = 0
        For Each sImage As String In sImages
            Answer("=" & sImage)
            f.btnSelectImages.PerformClick()
        Next
        Return f
    End Function

    ' modGeneral's slide-show windows and settings, reached only in the test's own process: the
    ' test runner itself has no use for the module, which makes a window when it starts.
    Private Shared Function Slide() As frmDisplayImage
        Return DisplayImage
    End Function

    Private Shared Function Blank() As frmBlankScreen
        Return BlankScreen
    End Function

    ''' <summary>
    ''' Changes the settings in modGeneral's shared table, which the program reads during its next
    ''' action.
    ''' </summary>
    Private Shared Sub SetSetting(ByVal sKey As String, ByVal value As Object)
        hshAppSettings(sKey) = value
    End Sub

    ''' <summary>
    ''' Each category keeps its wallpaper list in a file named after it with ".dat", one image path
    ''' per line.
    ''' </summary>
    Private Shared Function CategoryList(ByVal sCategory As String) As String
        Return Path.Combine(Application.StartupPath, sCategory & ".dat")
    End Function

    <Fact>
    Public Sub CategoriesKeepTheirOwnListsAcrossARestart()
        If RunInProgramFolder() Then Return
        Dim sImage As String = MakeImage("car.bmp", 20)
        Dim f As Form1 = Start()
        Answer("=Cars")
        f.Button1.PerformClick()
        ' A second "Cars" brings up a DUPLICATE ENTRY warning after the prompt; it is Seen(2)
        ' because the two name prompts come first.
        Answer("=Cars", "OK")
        f.Button1.PerformClick()
        Assert.Equal("DUPLICATE ENTRY|""Cars"" already exists!", Seen(2))
        Answer("=Birds")
        f.Button1.PerformClick()
        f.lstCategories.SelectedItem = "Cars"
        Answer("=" & sImage)
        f.btnSelectImages.PerformClick()
        Assert.Equal({sImage}, File.ReadAllLines(CategoryList("Cars")))
        f.MenuItem2.PerformClick()

        Answer("OK")
        f = Start()
        ' After the restart Birds is listed before Cars, which is not the order they were added.
        Assert.Equal(New Object() {"Birds", "Cars"}, f.lstCategories.Items.Cast(Of Object)().ToArray())
        f.lstCategories.SelectedItem = "Birds"
        Assert.Empty(f.lstWallPapers.Items)
        f.lstCategories.SelectedItem = "Cars"
        Assert.Equal(sImage, f.lstWallPapers.Items(0))

        ' Button2, after Yes, removes the selected category together with its list file.
        Answer("Yes")
        f.Button2.PerformClick()
        Assert.False(File.Exists(CategoryList("Cars")))
        Assert.Equal(New Object() {"Birds"}, f.lstCategories.Items.Cast(Of Object)().ToArray())
        f.lstCategories.SelectedItem = "Birds"
        Answer("=" & sImage)
        f.btnSelectImages.PerformClick()
        ' Clear Categories, after Yes, empties the category list and deletes every list file.
        Answer("Yes")
        f.btnClearCategories.PerformClick()
        Assert.Empty(f.lstCategories.Items)
        Assert.False(File.Exists(CategoryList("Birds")))
    End Sub

    <Fact>
    Public Sub WallpapersAreAddedPreviewedRemovedClearedAndDeleted()
        If RunInProgramFolder() Then Return
        Dim sSmall As String = MakeImage("a.bmp", 20), sWide As String = MakeImage("b.bmp", 40)
        ' sWide is added twice but listed once, so the list holds two entries.
        Dim f As Form1 = StartWithCars(sSmall, sWide, sWide)
        Assert.Equal(2, f.lstWallPapers.Items.Count)

        Answer("Close")
        ' Selecting an entry previews it in a window with an empty caption, closed by the answer,
        ' and shows its size and its place in the list.
        f.lstWallPapers.SelectedIndex = 1
        Assert.StartsWith("|", Seen.Last())
        Assert.StartsWith("[40 x 10]", f.lblImageProperties.Text)
        Assert.Equal("Desktop Wallpapers (2 of 2)", f.lblDesktopWallPapers.Text)

        ' Remove takes the entry off the list file but leaves the image on disk.
        f.btnRemoveImages.PerformClick()
        Assert.Equal({sSmall}, File.ReadAllLines(CategoryList("Cars")))
        Assert.True(File.Exists(sWide))

        Answer("Yes")
        ' Delete File, after Yes, deletes the selected image from disk and from the list.
        f.btnDeleteFile.PerformClick()
        Assert.False(File.Exists(sSmall))
        Assert.Empty(f.lstWallPapers.Items)
        ' With no wallpaper selected, Delete File does nothing.
        f.btnDeleteFile.PerformClick()

        Answer("=" & sWide)
        f.btnSelectImages.PerformClick()
        Answer("Yes")
        ' Clear, after Yes, leaves the list file empty but still present.
        f.btnClearWallpapersList.PerformClick()
        Assert.Empty(File.ReadAllLines(CategoryList("Cars")))
    End Sub

    <Fact>
    Public Sub SetWallpaperAndTheTimerRunTheHelperWithTheImage()
        If RunInProgramFolder() Then Return
        Dim sFirst As String = MakeImage("a.bmp", 20), sSecond As String = MakeImage("b.bmp", 20)
        Dim f As Form1 = StartWithCars(sFirst, sSecond)
        ' Resize mode index 1 becomes the last argument of the SetWallPaper.exe command line.
        f.cboResizeMode.SelectedIndex = 1
        f.btnSetWallPaper.PerformClick()

        ' Interval index 2 sets the timer to 5000 ms; moving dtWP 10 s back makes the next tick
        ' due, and it sets the second image.
        f.cboWallpaperInterval.SelectedIndex = 2
        Assert.Equal(5000, f.aTimerDateTime.Interval)
        [Set](f, "dtWP", Now.AddSeconds(-10))
        [Call](f, "aTimerDateTime_Tick", f.aTimerDateTime, EventArgs.Empty)
        Assert.Equal({"SetWallPaper.exe " & sFirst & " 1", "SetWallPaper.exe " & sSecond & " 1"}, File.ReadAllLines("stand-ins.log"))

        ' Index 0 turns the automatic wallpaper off and puts the timer back to 60000 ms.
        f.cboWallpaperInterval.SelectedIndex = 0
        Assert.Equal(60000, f.aTimerDateTime.Interval)
        ' "Disable Auto Wallpaper" is kept across a restart.
        f.MenuItem2.PerformClick()
        Answer("OK")
        Assert.Equal(0, Start().cboWallpaperInterval.SelectedIndex)
    End Sub

    <Fact>
    Public Sub SlideShowRunsOverTheListUntilAClick()
        If RunInProgramFolder() Then Return
        Dim sFirst As String = MakeImage("a.bmp", 20), sSecond As String = MakeImage("b.bmp", 20)
        Dim f As Form1 = StartWithCars(sFirst, sSecond)
        ' Slide-show index 1 gives a 5000 ms timer; the show opens on the first of two images,
        ' with the blank screen shown behind it.
        f.cboSlideShowInterval.SelectedIndex = 1
        f.btnSlideShow.PerformClick()
        Assert.Equal(5000, f.TimerSlideShow.Interval)
        Assert.EndsWith("[1 of 2]", Slide().lblFileName.Text)
        Assert.True(Blank().Visible)

        [Call](f, "TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.EndsWith("[2 of 2]", Slide().lblFileName.Text)
        ' The click sets bSSCancel and closes the image; the next tick sees the flag, stops the
        ' timer, hides the blank screen and leaves the list on the last image shown (index 1).
        [Call](Slide(), "frmDisplayImage_Click", Slide().pctImage, EventArgs.Empty)
        [Call](f, "TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)
        Assert.False(f.TimerSlideShow.Enabled)
        Assert.False(Blank().Visible)
        Assert.Equal(1, f.lstWallPapers.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ListFontAndColoursAreChosenAppliedAndKept()
        If RunInProgramFolder() Then Return
        Dim f As Form1 = Start()
        ' The font set before the dialog is the one accepted; lblColor_Click opens the colour
        ' dialog for lblBackColor, and both choices are restored after the restart.
        f.FontDialog1.Font = New Font(FontFamily.GenericSansSerif, 12)
        Answer("OK")
        f.btnFonts.PerformClick()
        Answer("OK")
        [Call](f, "lblColor_Click", f.lblBackColor, EventArgs.Empty)
        f.MenuItem2.PerformClick()

        Answer("OK")
        f = Start()
        Assert.Equal(f.lblBackColor.BackColor, f.lstWallPapers.BackColor)
        Assert.Equal(f.FontDialog1.Font.Size, f.lstWallPapers.Font.Size)
    End Sub
    <Fact>
    Public Sub AddFolderImportsItsImagesWithoutDuplicatesForPreviewSlideShowAndWallpaper()
        If RunInProgramFolder() Then Return
        ' The folder holds two images and one text file; Settings_SelectedPath opens the folder
        ' dialog there, and the two OKs answer that dialog and the count message, which is Seen(2)
        ' after the category prompt.
        Dim sFolder As String = Directory.CreateDirectory(Path.Combine(Application.StartupPath, "pictures")).FullName
        MakeImage("pictures/a.bmp", 20)
        Dim sSecond As String = MakeImage("pictures/b.bmp", 30)
        File.WriteAllText(Path.Combine(sFolder, "notes.txt"), "not an image")
        Dim f As Form1 = StartWithCars()
        SetSetting("Settings_SelectedPath", sFolder)
        Answer("OK", "OK")
        f.btnSelectFolder.PerformClick()
        Assert.Equal("ADD ALL IMAGES FROM FOLDER|2 files imported to wallapers list.", Seen(2))

        ' An imported image previews, becomes the wallpaper and shows in the slide show.
        Answer("Close")
        f.lstWallPapers.SelectedIndex = 1
        Assert.StartsWith("[30 x 10]", f.lblImageProperties.Text)
        f.btnSetWallPaper.PerformClick()
        ' The default resize mode gives 0 as the last argument.
        Assert.Equal("SetWallPaper.exe " & sSecond & " 0", File.ReadAllText("stand-ins.log").Trim())
        f.btnSlideShow.PerformClick()
        Assert.Contains("[30 x 10]", Slide().lblFileName.Text)
        ' With the second entry selected, the show opens on it.
        Assert.EndsWith("[2 of 2]", Slide().lblFileName.Text)
        [Call](Slide(), "frmDisplayImage_Click", Slide().pctImage, EventArgs.Empty)
        [Call](f, "TimerSlideShow_Tick", f.TimerSlideShow, EventArgs.Empty)

        ' Imported again, with an entry selected, the folder adds nothing.
        Answer("OK", "OK")
        f.btnSelectFolder.PerformClick()
        ' The list file still holds exactly the two images imported the first time.
        Assert.Equal(2, File.ReadAllLines(CategoryList("Cars")).Length)
    End Sub
End Class
