/*
 * These xUnit tests drive the main browser window under Mono through its menus, buttons and event
 * handlers. They check files on disk, grid rows, status labels, saved settings and the messages
 * shown. Each test first calls InProgramFolder and returns at once when it yields true. Otherwise
 * it builds folders under the program's startup path with MakeFolder, writes pane folders and
 * extra settings into TurboBrowser.cfg through Start, and shows a new frmMain. Replies to dialogs
 * are queued with Answer, and shown messages are read back from Seen as "caption|text". Dispose
 * puts the trial stamp back after every test.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using CD_Library;
using TurboBrowser;
using Xunit;
using static FormDriver;

public class TurboBrowserTests : IDisposable
{
    // The trial stamp: Mono gives the Windows system folder as an empty path, so it is /501bt.reg.
    // Each test leaves it as it found it.
    const string TrialFile = "/501bt.reg";
    /// <summary>
    /// This is read when each test's instance is built, since xUnit makes one instance per test.
    /// Dispose can then write back these exact bytes, or delete the file when there was none
    /// before.
    /// </summary>
    readonly byte[] trial = File.Exists(TrialFile) ? File.ReadAllBytes(TrialFile) : null;

    public void Dispose()
    {
        // Restoring matters because showing frmMain writes the stamp and the monitoring test
        // backdates it. A leftover stamp would change the trial state that later tests start in.
        if (trial != null) File.WriteAllBytes(TrialFile, trial);
        else File.Delete(TrialFile);
    }

    /// <summary>
    /// CallerMemberName supplies the calling test's name, so each test passes its own name to
    /// ProgramFolder.Run together with the settings file path relative to the test output. When Run
    /// returns true, the test body ends there.
    /// </summary>
    static bool InProgramFolder([CallerMemberName] string test = null) => ProgramFolder.Run(new[] { "../../../../src/TurboBrowser.cfg" }, test);

    /// <summary>
    /// Every test uses this one path: Start, the exit checks and the restart tests all read and
    /// write the settings file beside the running program.
    /// </summary>
    static string Settings => Path.Combine(Application.StartupPath, "TurboBrowser.cfg");

    // A folder in the program folder holding files of the given sizes, named a.txt, b.dat, c.txt, ...
    static string MakeFolder(string name, params int[] sizes)
    {
        // CreateDirectory also returns a folder that already exists, so calling it again with the
        // same name only adds or overwrites files. FullName gives the absolute path that the
        // status-label assertions compare against.
        string folder = Directory.CreateDirectory(Path.Combine(Application.StartupPath, name)).FullName;
        // Names come from the index: 0 is a.txt, 1 is b.dat, 2 is c.txt, 3 is d.dat. Each file
        // holds sizes[i] zero bytes, so its length is the only thing the tests compare.
        for (int i = 0; i < sizes.Length; i++)
            File.WriteAllBytes(Path.Combine(folder, (char)('a' + i) + (i % 2 == 0 ? ".txt" : ".dat")), new byte[sizes[i]]);
        return folder;
    }

    static frmMain Start(string upper, string lower, params string[] settings)
    {
        var items = new Hashtable();
        // Starting from the saved settings keeps every key the test does not name. Only the pane
        // folders and the given pairs change before the table is written back.
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        items["Upper Pane Folder"] = upper;
        items["Lower Pane Folder"] = lower;
        // settings is read as key, value pairs; an odd count throws at settings[i + 1]. For
        // example, "Show Files In Tree View", "True" sets one key.
        for (int i = 0; i < settings.Length; i += 2) items[settings[i]] = settings[i + 1];
        frmCDLIBMain.CFGFile_IO(Settings, items, "write");
        // The form is created only after the file is written, so its startup reads these folders
        // and options.
        var form = new frmMain();
        form.Show();
        return form;
    }

    // Expands the upper tree down to the folder and clicks it.
    static TreeNode SelectInUpperTree(frmMain form, string folder)
    {
        TreeView tree = Get<TreeView>(form, "treeView1");
        TreeNode node = tree.Nodes[0];
        // An absolute path split on '/' starts with an empty part, which Skip(1) drops. Each
        // remaining part is matched among the children of the node reached so far, starting at the
        // root. For example, /x/upper expands the root, picks x, expands it and picks upper.
        foreach (string part in folder.Split('/').Skip(1))
        {
            // Expanding first lets the tree add the children that the next Single searches. Single
            // throws if the name is missing or appears twice.
            node.Expand();
            node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == part);
        }
        // The form's own click handler is called directly, so the node needs no on-screen
        // position.
        Call(form, "treeView1_NodeMouseClick", tree, new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0));
        return node;
    }

    // The file names a grid lists, once the loads the program queued (BeginInvoke) have run.
    static string[] Names(DataGridView grid)
    {
        // DoEvents runs the loads the form queued, so the rows exist before the File Name column
        // is read in display order.
        Application.DoEvents();
        return Enumerable.Range(0, grid.RowCount).Select(r => grid["File Name", r].Value.ToString()).ToArray();
    }

    [Fact]
    public void StartStampsTheTrialAndListsTheSavedFoldersInBothPanes()
    {
        if (InProgramFolder()) return;
        // upper holds a.txt, b.dat and c.txt (10, 20 and 30 bytes); lower holds only a.txt (5
        // bytes).
        string upper = MakeFolder("upper", 10, 20, 30), lower = MakeFolder("lower", 5);
        frmMain form = Start(upper, lower);

        // After startup, the stamp file's second line must read "?".
        Assert.Equal("?", File.ReadAllLines(TrialFile)[1]);
        Assert.Equal(upper, Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        // The order of loading is not part of the check, so the names are sorted before comparing.
        Assert.Equal(new[] { "a.txt", "b.dat", "c.txt" }, Names(Get<DataGridView>(form, "dataGridView1")).OrderBy(n => n));
        Assert.Equal(new[] { "a.txt" }, Names(Get<DataGridView>(form, "dataGridView2")));
        Assert.Equal("/.\\", Get<TreeView>(form, "treeView1").Nodes[0].Text);

        // The menus show the captions of their jobs, none made of code names or numbers.
        string[] captions = new[] { "menuStrip1", "contextMenuStripGrid1", "contextMenuStripGrid2", "contextMenuStripTree1", "contextMenuStripTree2" }
            .SelectMany(menu => Captions(Get<ToolStrip>(form, menu).Items)).ToArray();
        // Captions walks every submenu, so a caption starting with "Item " or containing "Strip"
        // at any depth fails the test.
        Assert.DoesNotContain(captions, c => c.StartsWith("Item ") || c.Contains("Strip"));
    }

    /// <summary>
    /// Yields each item's text before the texts of its submenu; separators and other items that are
    /// not menu items are skipped by OfType.
    /// </summary>
    static IEnumerable<string> Captions(ToolStripItemCollection items) =>
        items.OfType<ToolStripMenuItem>().SelectMany(item => new[] { item.Text }.Concat(Captions(item.DropDownItems)));

    [Fact]
    public void ExpandingAndSelectingAFolderListsItsFiles()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20), lower = MakeFolder("lower", 5);
        // Both panes start on lower, so upper's two files can reach the upper grid only through
        // the tree click.
        frmMain form = Start(lower, lower);
        SelectInUpperTree(form, upper);

        // The label shows the tree's form of the path: the root node's text followed by the
        // folder, with each '/' turned into a backslash.
        Assert.Equal("/.\\" + upper.Replace('/', '\\'), Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        Assert.Equal(2, Get<DataGridView>(form, "dataGridView1").RowCount);
    }

    [Fact]
    public void AFileSpecFiltersTheListAndJoinsTheSeenSpecs()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30);
        frmMain form = Start(upper, upper);
        ToolStripComboBox spec = Get<ToolStripComboBox>(form, "cboFileSpec1");
        // Both spec boxes must sit on the visible tool strip, not in the overflow menu.
        Assert.False(spec.IsOnOverflow || Get<ToolStripComboBox>(form, "cboFileSpec2").IsOnOverflow);
        spec.Text = "*.txt";
        // Enter goes through the combo box's own OnKeyDown, the route a real key press takes to
        // apply the typed spec.
        Call(spec.ComboBox, "OnKeyDown", new KeyEventArgs(Keys.Enter));

        // *.txt keeps a.txt and c.txt and drops b.dat, and the applied spec is added to the list
        // of earlier specs.
        Assert.Equal(new[] { "a.txt", "c.txt" }, Names(Get<DataGridView>(form, "dataGridView1")).OrderBy(n => n));
        Assert.Contains("*.txt", spec.Items.Cast<object>());
    }

    [Fact]
    public void SortingBySizeBothWaysIsKeptAfterExit()
    {
        if (InProgramFolder()) return;
        // The sizes are 30, 10 and 20 for a, b and c. Sorting by size ascending gives b (10), c
        // (20), a (30); descending reverses that.
        string upper = MakeFolder("upper", 30, 10, 20);
        frmMain form = Start(upper, upper);
        Get<ToolStripMenuItem>(form, "sizeToolStripMenuItem1").PerformClick();
        Assert.Equal(new[] { "b.dat", "c.txt", "a.txt" }, Names(Get<DataGridView>(form, "dataGridView1")));
        Get<ToolStripMenuItem>(form, "descendingToolStripMenuItem1").PerformClick();
        Assert.Equal(new[] { "a.txt", "c.txt", "b.dat" }, Names(Get<DataGridView>(form, "dataGridView1")));

        Get<ToolStripMenuItem>(form, "exitToolStripMenuItemExit").PerformClick();
        Application.DoEvents();
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        // After exit, the settings file must hold "1" for the upper sort method.
        Assert.Equal("1", items["Upper Folder Sort Method"]);
    }

    [Fact]
    public void APaneFollowsFilesMadeInItsFolderAndRefreshRebuildsTheTree()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        Assert.Equal(2, Names(grid).Length);

        // new.txt is created after the form is shown, so only the pane following its folder can
        // list it. WaitFor polls, and each poll pumps events through Names.
        File.WriteAllText(Path.Combine(upper, "new.txt"), "new");
        Assert.True(WaitFor(() => Names(grid).Contains("new.txt")));

        TreeView tree = Get<TreeView>(form, "treeView1");
        tree.Nodes[0].Expand();
        // toolStripMenuItem33 rebuilds the tree; the new root must carry the same text.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem33").PerformClick();
        Assert.Equal("/.\\", tree.Nodes[0].Text);
    }

    [Fact]
    public void OptionsSplitPaneSizesInBytesAndTurboThreshold()
    {
        if (InProgramFolder()) return;
        // a.txt has 3000 bytes: 3000 / 1024 = 2.9297, shown to two places as 2.93 KB.
        string upper = MakeFolder("upper", 3000, 20, 30);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        Assert.Equal("2.93 KB", grid["Size", Array.IndexOf(Names(grid), "a.txt")].Value);

        Get<ToolStripMenuItem>(form, "showFileSizeInBytesToolStripMenuItem").PerformClick();
        // The row index is looked up again because the grid is refilled after the option changes.
        Assert.Equal("3000", grid["Size", Array.IndexOf(Names(grid), "a.txt")].Value);

        ToolStripTextBox threshold = Get<ToolStripTextBox>(form, "toolStripTextBox1");
        threshold.Text = "2";
        // A threshold of 2 is below the folder's three files. After the refresh through
        // toolStripMenuItem78, the grid lists a.txt by its full path.
        Call(form, "toolStripTextBox1_KeyDown", threshold, new KeyEventArgs(Keys.Enter));
        Get<ToolStripMenuItem>(form, "toolStripMenuItem78").PerformClick();
        Assert.Contains(Path.Combine(upper, "a.txt"), Names(grid));
        // Text that is no number leaves the threshold as it was.
        threshold.Text = "many";
        Call(form, "toolStripTextBox1_KeyDown", threshold, new KeyEventArgs(Keys.Enter));
        Assert.Equal("2", threshold.Text);
        // Properties show the selected row's file.
        SelectOnly(grid, Path.Combine(upper, "b.dat"));
        string shown = null;
        WhenShown<frmFileAttributes>(dialog =>
        {
            shown = dialog.lblFileInfo.Text;
            dialog.CancelButton.PerformClick();
        });
        Get<ToolStripMenuItem>(form, "propertiesToolStripMenuItem").PerformClick();
        Assert.Contains("Size: 20 bytes", shown);

        // Split pane off and on again: each tree holds each root once.
        int roots = Get<TreeView>(form, "treeView1").Nodes.Count;
        Get<ToolStripMenuItem>(form, "offToolStripMenuItem").PerformClick();
        Assert.False(Get<SplitContainer>(form, "splitContainer3").Visible);
        Get<ToolStripMenuItem>(form, "onToolStripMenuItem").PerformClick();
        Assert.Equal(new[] { roots, roots }, new[] { Get<TreeView>(form, "treeView1").Nodes.Count, Get<TreeView>(form, "treeView2").Nodes.Count });
    }

    [Fact]
    public void ADriveMountedOrRemovedRebuildsBothTrees()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        TreeView tree = Get<TreeView>(form, "treeView1");
        TreeNode before = tree.Nodes[0];

        var detector = Get<Dolinay.DriveDetector>(form, "driveDetector");
        // The handler is read from the detector's DeviceArrived field and invoked directly with a
        // mount point path.
        var arrived = Get<Dolinay.DriveDetectorEventHandler>(detector, "DeviceArrived");
        arrived(detector, new Dolinay.DriveDetectorEventArgs { Drive = "/media/usb" });

        // A rebuilt tree has a new root node object, so NotSame shows that the tree was rebuilt.
        Assert.NotSame(before, tree.Nodes[0]);
        Assert.Equal("/.\\", Get<TreeView>(form, "treeView2").Nodes[0].Text);
    }

    [Fact]
    public void ExitSavesTheFolderAndLayoutAndTheNextStartReopensThem()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20), lower = MakeFolder("lower", 5);
        frmMain form = Start(lower, lower);
        SelectInUpperTree(form, upper);
        Application.DoEvents();
        // The new splitter distance, the clicked folder and the expanded path are all saved by the
        // exit that follows.
        Get<SplitContainer>(form, "splitContainer2").SplitterDistance = 250;
        Get<ToolStripMenuItem>(form, "exitToolStripMenuItemExit").PerformClick();
        Application.DoEvents();

        // The second form is shown without Start, so it reads exactly what the exit wrote.
        form = new frmMain();
        form.Show();
        Application.DoEvents();
        // EndsWith is used because the label carries the tree's root prefix and backslashes.
        Assert.EndsWith(upper.Replace('/', '\\'), Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        // The saved folder's node is selected and its parent is expanded, so the tree was opened
        // back down to it.
        Assert.True(Get<TreeView>(form, "treeView1").SelectedNode.Parent.IsExpanded);
        Assert.Equal(250, Get<SplitContainer>(form, "splitContainer2").SplitterDistance);
        Assert.Equal(2, Names(Get<DataGridView>(form, "dataGridView1")).Length);
    }

    [Fact]
    public void APaneWhoseSavedFolderIsGoneOpensOnDriveCAndExitKeepsIt()
    {
        if (InProgramFolder()) return;
        // gone is never created, so both panes find their saved folder missing.
        string gone = Path.Combine(Application.StartupPath, "gone");
        Answer("OK");
        frmMain form = Start(gone, gone);
        Application.DoEvents();

        // Seen stays empty: the fallback to c:\ shows no message, even though an OK reply is
        // queued.
        Assert.Empty(Seen);
        Assert.Equal(@"c:\", Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        Assert.Equal(@"c:\", Get<ToolStripStatusLabel>(form, "toolStripStatusLabel2").Text);
        Assert.Equal("Turbo Browser", form.Text);
        Get<ToolStripMenuItem>(form, "exitToolStripMenuItemExit").PerformClick();
        Application.DoEvents();
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        // Exit writes the fallback folder, not the missing one.
        Assert.Equal(@"c:\", items["Upper Pane Folder"]);
        Assert.Equal(@"c:\", items["Lower Pane Folder"]);
    }

    [Fact]
    public void FilesShownInTheTreeOpenOnceAndFoldersInBothTreesShowTheirPathAsTooltip()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        string ran = Path.Combine(upper, "ran.txt");
        // run.sh appends one line to ran.txt each time it runs, so the line count equals the
        // number of launches.
        Executable(upper, "run.sh", "echo ran >> \"" + ran + "\"");
        frmMain form = Start(upper, upper, "Show Files In Tree View", "True");
        TreeNode folder = SelectInUpperTree(form, upper);
        TreeView tree = Get<TreeView>(form, "treeView1"), tree2 = Get<TreeView>(form, "treeView2");

        // A mouse move two pixels inside a node's bounds raises the tooltip; the expected text is
        // the node's Tag, its path.
        Call(tree, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, folder.Bounds.X + 2, folder.Bounds.Y + 2, 0));
        Assert.Equal(folder.Tag.ToString(), Get<ToolTip>(form, "toolTip1").GetToolTip(tree));
        TreeNode root2 = tree2.Nodes[0];
        Call(tree2, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, root2.Bounds.X + 2, root2.Bounds.Y + 2, 0));
        Assert.Equal(root2.Tag.ToString(), Get<ToolTip>(form, "toolTip1").GetToolTip(tree2));

        folder.Expand();
        TreeNode file = folder.Nodes.Cast<TreeNode>().Single(n => n.Text == "run.sh");
        // File nodes carry the Tag "File", which marks them apart from folder nodes, whose Tag
        // holds a path.
        Assert.Equal("File", file.Tag);
        Call(tree, "OnNodeMouseClick", new TreeNodeMouseClickEventArgs(file, MouseButtons.Left, 1, 0, 0));
        Assert.True(WaitFor(() => File.Exists(ran)));
        // The one-second wait gives any second launch time to append its line before the count is
        // checked.
        System.Threading.Thread.Sleep(1000);
        Assert.Single(File.ReadAllLines(ran));
    }

    [Fact]
    public void PaneColoursComeFromTheSettingsAndAChosenOneIsKept()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        // Colours are stored as decimal ARGB integers, and the same text is expected back after
        // exit.
        string red = System.Drawing.Color.Red.ToArgb().ToString();
        frmMain form = Start(upper, upper, "Upper Pane Background Color", red);
        Assert.Equal(System.Drawing.Color.Red.ToArgb(), Get<DataGridView>(form, "dataGridView1").DefaultCellStyle.BackColor.ToArgb());
        Assert.Equal(System.Drawing.Color.Red.ToArgb(), Get<TreeView>(form, "treeView1").BackColor.ToArgb());

        Answer("OK");
        // With OK accepted and red still saved, the colour dialog must start from the pane's
        // current colour.
        Get<ToolStripMenuItem>(form, "upperPaneBackgroundColorToolStripMenuItem").PerformClick();
        Get<ToolStripMenuItem>(form, "exitToolStripMenuItemExit").PerformClick();
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        Assert.Equal(red, items["Upper Pane Background Color"]);
    }

    [Fact]
    public void CopyToTheLowerPaneAsksBeforeReplacingAFile()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20), lower = MakeFolder("lower", 5);
        frmMain form = Start(upper, lower);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        // Names pumps the pending load, so SelectAll selects real rows.
        Names(grid);
        grid.SelectAll();
        string message = null;
        bool fits = false;
        WhenShown<frmYesNoYesToAllAbort>(dialog =>
        {
            message = dialog.lblMessage.Text;
            Button no = All<Button>(dialog).Single(b => b.Text == "No");
            // The whole message, with both files' details, shows above the buttons.
            fits = dialog.lblMessage.GetPreferredSize(new System.Drawing.Size(dialog.lblMessage.Width, 0)).Height <= dialog.lblMessage.Height
                && dialog.lblMessage.Bottom <= no.Top && no.Bottom <= dialog.ClientSize.Height;
            no.PerformClick();
        });
        Get<ToolStripMenuItem>(form, "copyToLowerFolderToolStripMenuItem").PerformClick();
        Assert.StartsWith("The lower folder already contains a file named \"a.txt\"", message);
        Assert.True(fits);
        // No keeps lower's a.txt at 5 bytes, while b.dat, which had no clash, arrives with its 20
        // bytes.
        Assert.Equal(5, new FileInfo(Path.Combine(lower, "a.txt")).Length);
        Assert.Equal(20, new FileInfo(Path.Combine(lower, "b.dat")).Length);

        Answer("Yes to All");
        Get<ToolStripMenuItem>(form, "copyToLowerFolderToolStripMenuItem").PerformClick();
        // Yes to All overwrites without asking, so a.txt now has upper's 10 bytes.
        Assert.Equal(10, new FileInfo(Path.Combine(lower, "a.txt")).Length);
    }

    static void SelectOnly(DataGridView grid, params string[] names)
    {
        // Row indices come from Names, which also pumps loads. A name that is not listed gives
        // IndexOf -1, and Rows[-1] throws.
        string[] all = Names(grid);
        grid.ClearSelection();
        foreach (string name in names) grid.Rows[Array.IndexOf(all, name)].Selected = true;
    }

    [Fact]
    public void DeletedFilesGoToTheTrashUnlessReadOnlyAndDeclinedAndEmptyingClearsIt()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30);
        // The read-only b.dat triggers the extra question that the queued "No" declines.
        File.SetAttributes(Path.Combine(upper, "b.dat"), FileAttributes.ReadOnly);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        SelectOnly(grid, "a.txt", "b.dat");
        Answer("No");
        Get<ToolStripMenuItem>(form, "deleteToolStripMenuItem").PerformClick();

        // The trash is the desktop trash folder under HOME, where the program sends deleted files.
        string trash = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share/Trash/files");
        // Only a.txt reaches the trash; the declined b.dat and the unselected c.txt stay in upper.
        Assert.Equal(new[] { "a.txt" }, Directory.GetFiles(trash).Select(Path.GetFileName));
        Assert.Equal(new[] { "b.dat", "c.txt" }, Directory.GetFiles(upper).Select(Path.GetFileName).OrderBy(n => n));
        Assert.StartsWith("Turbo Browser|\"b.dat\" is read-only.", Seen.Single());
        // Yes to all sends a read-only file to the trash too.
        SelectOnly(grid, "b.dat");
        Answer("Yes to All");
        Get<ToolStripMenuItem>(form, "deleteToolStripMenuItem").PerformClick();
        Assert.Equal(new[] { "a.txt", "b.dat" }, Directory.GetFiles(trash).Select(Path.GetFileName).OrderBy(n => n));

        // Emptying asks first, as the delete confirmation option is on.
        Answer("No");
        // toolStripButton1 empties the trash after the confirmation: "No" keeps the folder and
        // "Yes" removes it.
        Get<ToolStripButton>(form, "toolStripButton1").PerformClick();
        Assert.True(Directory.Exists(trash));
        Answer("Yes");
        Get<ToolStripButton>(form, "toolStripButton1").PerformClick();
        Assert.False(Directory.Exists(trash));
        Get<ToolStripButton>(form, "toolStripButton2").PerformClick();
        Assert.True(WaitFor(() => File.Exists("stand-ins.log")));
        // toolStripButton2 runs a command that the program records in the log beside the tests,
        // naming the trash folder.
        Assert.Equal("Recyclebin.bat " + trash, File.ReadAllText("stand-ins.log").Trim());
    }

    [Fact]
    public void DuplicateMakesACopyBesideTheFile()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20);
        frmMain form = Start(upper, upper);
        SelectOnly(Get<DataGridView>(form, "dataGridView1"), "b.dat");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem69").PerformClick();
        // The copy is named "Copy of " plus the original name and keeps its 20 bytes.
        Assert.Equal(20, new FileInfo(Path.Combine(upper, "Copy of b.dat")).Length);
    }

    [Fact]
    public void NewFileRenameAndAttributesInAPane()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");

        // An answer starting with '=' supplies the text typed into the prompt, here the new file's
        // name.
        Answer("=notes.txt");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem27").PerformClick();
        Assert.True(File.Exists(Path.Combine(upper, "notes.txt")));

        SelectOnly(grid, "a.txt");
        Answer("=renamed.txt");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem16").PerformClick();
        // The folder then holds the new notes.txt and the renamed file, and nothing named a.txt.
        Assert.Equal(new[] { "notes.txt", "renamed.txt" }, Directory.GetFiles(upper).Select(Path.GetFileName).OrderBy(n => n));

        SelectOnly(grid, "renamed.txt");
        string shown = null;
        WhenShown<frmFileAttributes>(dialog =>
        {
            // The title and the info text are joined with '|' so that one string checks both.
            shown = dialog.Text + "|" + dialog.lblFileInfo.Text;
            dialog.chkReadOnly.Checked = true;
            dialog.AcceptButton.PerformClick();
        });
        Get<ToolStripMenuItem>(form, "propertiesToolStripMenuItem").PerformClick();
        Assert.StartsWith("renamed.txt|", shown);
        Assert.Contains("Size: 10 bytes", shown);
        Assert.True(new FileInfo(Path.Combine(upper, "renamed.txt")).IsReadOnly);
    }

    [Fact]
    public void RemoveFolderDeletesItWithEverythingInIt()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        // "upper/inner" nests inner inside upper, holding one 20-byte a.txt.
        string inner = MakeFolder("upper/inner", 20);
        // The pane opened on the folder from the settings, nothing clicked in its tree, goes up to
        // the parent.
        frmMain form = Start(inner, upper);
        // The upper pane opens on inner, so removing it must leave the pane on upper and its
        // single a.txt.
        Answer("OK");
        Get<ToolStripMenuItem>(form, "removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem").PerformClick();
        Assert.Empty(Seen);
        Assert.Equal(upper, Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        Assert.Equal(new[] { "a.txt" }, Names(Get<DataGridView>(form, "dataGridView1")));
        Assert.Equal("Turbo Browser", form.Text);
        // The form's in-memory settings table must also hold the parent folder.
        Assert.Equal(upper, Get<Hashtable>(form, "hshCFGItems")["Upper Pane Folder"]);

        // inner is made again and this time selected through the tree before removing it.
        MakeFolder("upper/inner", 20);
        SelectInUpperTree(form, inner);
        Get<ToolStripMenuItem>(form, "removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem").PerformClick();
        Assert.False(Directory.Exists(inner));
        // Removing inner must leave its parent's own file in place.
        Assert.True(File.Exists(Path.Combine(upper, "a.txt")));
    }

    static string Executable(string folder, string name, string body)
    {
        string script = Path.Combine(folder, name);
        File.WriteAllText(script, "#!/bin/sh\n" + body + "\n");
        // WaitForExit makes the script executable before the test goes on to start it.
        System.Diagnostics.Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();
        return script;
    }

    [Fact]
    public void ADoubleClickedImageOpensInTheViewerAndOpenWithStartsTheChosenProgram()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        // A 20 x 10 bitmap lets the viewer's message be checked for the image size.
        using (var image = new System.Drawing.Bitmap(20, 10)) image.Save(Path.Combine(upper, "pic.png"));
        string program = Executable(upper, "show.sh", "printf %s \"$1\" > \"" + upper + "/shown.txt\"");
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        Get<ToolStripMenuItem>(form, "useBuiltInImageViewerToolStripMenuItem").PerformClick();
        SelectOnly(grid, "pic.png");
        Answer("Close");
        // Column 1 of the selected row is passed, as if that cell had been double-clicked.
        Call(form, "dataGridView1_CellDoubleClick", grid, new DataGridViewCellEventArgs(1, grid.SelectedRows[0].Index));
        Assert.StartsWith("|" + upper + "\\pic.png [20 x 10]", Seen.Single());

        SelectOnly(grid, "a.txt");
        Answer("=" + program);
        Get<ToolStripMenuItem>(form, "toolStripMenuItem35").PerformClick();
        // The shell's redirect creates shown.txt before printf writes to it, so the wait also
        // requires non-empty text.
        Assert.True(WaitFor(() => File.Exists(Path.Combine(upper, "shown.txt")) && File.ReadAllText(Path.Combine(upper, "shown.txt")) != ""));
        Assert.Equal(upper + "\\a.txt", File.ReadAllText(Path.Combine(upper, "shown.txt")).Trim());
    }

    [Fact]
    public void FilesDraggedOrMovedBetweenPanesAndADeclinedOverwriteKeepsOnlyThatMovesSources()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30, 40), lower = MakeFolder("lower", 5);
        // lower gets a folder named d.dat, holding another d.dat folder, so copying the file d.dat
        // there fails.
        Directory.CreateDirectory(Path.Combine(lower, "d.dat/d.dat"));
        frmMain form = Start(upper, lower);
        DataGridView grid1 = Get<DataGridView>(form, "dataGridView1"), grid2 = Get<DataGridView>(form, "dataGridView2");

        SelectOnly(grid1, "a.txt", "b.dat");
        Answer("No");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem31").PerformClick();
        // After the declined overwrite, both a.txt and b.dat are still in upper, and lower's b.dat
        // holds the 20 bytes copied.
        Assert.True(File.Exists(Path.Combine(upper, "a.txt")) && File.Exists(Path.Combine(upper, "b.dat")));
        Assert.Equal(20, new FileInfo(Path.Combine(lower, "b.dat")).Length);

        // A drag with Shift held from the upper grid to the lower one moves.
        SelectOnly(grid1, "c.txt");
        // The handlers run in a real drag's order: press in the source grid, then the Shift key,
        // then the drop on the other grid.
        Call(form, "dataGridView1_MouseDown", grid1, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
        Call(form, "dataGridView1_KeyDown", grid1, new KeyEventArgs(Keys.ShiftKey));
        Call(form, "dataGridView2_DragDrop", grid2, new DragEventArgs(new DataObject("c.txt"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy));
        Assert.False(File.Exists(Path.Combine(upper, "c.txt")));
        Assert.Equal(30, new FileInfo(Path.Combine(lower, "c.txt")).Length);

        // Without Shift, a drag from the lower grid to the upper one copies.
        Call(form, "dataGridView1_KeyUp", grid1, new KeyEventArgs(Keys.ShiftKey));
        SelectOnly(grid2, "c.txt");
        Call(form, "dataGridView2_MouseDown", grid2, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
        Call(form, "dataGridView1_DragDrop", grid1, new DragEventArgs(new DataObject("c.txt"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy));
        Assert.True(File.Exists(Path.Combine(upper, "c.txt")) && File.Exists(Path.Combine(lower, "c.txt")));

        // A move whose copy fails (folders of that name in the way) keeps the file.
        SelectOnly(grid1, "d.dat");
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem31").PerformClick();
        // The copy error is the last message, and d.dat stays in upper.
        Assert.StartsWith("COPY ERROR|", Seen.Last());
        Assert.True(File.Exists(Path.Combine(upper, "d.dat")));
    }

    [Fact]
    public void FilesRenamedFromTheirStampWithOrWithoutTheDashAndADateSet()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20);
        // a.txt's last write is set to 2020-01-02 03:04:05, which renames to 20200102-030405.txt
        // with the dash.
        File.SetLastWriteTime(Path.Combine(upper, "a.txt"), new DateTime(2020, 1, 2, 3, 4, 5));
        // b.dat's last access is set to 2021-06-07 08:09:10, which renames to 20210607080910.dat
        // once the dash is turned off.
        File.SetLastAccessTime(Path.Combine(upper, "b.dat"), new DateTime(2021, 6, 7, 8, 9, 10));
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");

        // The first settings rename by the last-modified stamp.
        SelectOnly(grid, "a.txt");
        Answer("Yes");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem4").PerformClick();
        Get<ToolStripMenuItem>(form, "renameFilesUsingDateTimeLastAccessedToolStripMenuItem").PerformClick();
        Get<ToolStripMenuItem>(form, "noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem").PerformClick();
        // Both panes show upper, so the lower pane's rename runs in the same folder with the
        // changed options.
        SelectOnly(Get<DataGridView>(form, "dataGridView2"), "b.dat");
        Answer("Yes");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem6").PerformClick();
        Assert.Equal(new[] { "20200102-030405.txt", "20210607080910.dat" }, Directory.GetFiles(upper).Select(Path.GetFileName).OrderBy(n => n));

        SelectOnly(grid, "20200102-030405.txt");
        WhenShown<frmSetFileDateTime>(dialog =>
        {
            // Picker 1 is the last-modified time, so only the file's write time is checked
            // afterwards.
            All<DateTimePicker>(dialog).ElementAt(1).Value = new DateTime(2019, 12, 31, 23, 0, 0);
            dialog.AcceptButton.PerformClick();
        });
        Get<ToolStripMenuItem>(form, "toolStripMenuItem3").PerformClick();
        Assert.Equal(new DateTime(2019, 12, 31, 23, 0, 0), File.GetLastWriteTime(Path.Combine(upper, "20200102-030405.txt")));
    }

    [Fact]
    public void FoldersMadeRenamedCopiedMovedAndMeasured()
    {
        if (InProgramFolder()) return;
        // lower starts empty, and upper gains an inner folder holding a 30-byte a.txt.
        string upper = MakeFolder("upper", 10, 20), lower = MakeFolder("lower");
        MakeFolder("upper/inner", 30);
        // Folder drag and drop is enabled, which the later drop onto the lower tree relies on.
        frmMain form = Start(upper, lower, "Enable Folder Drag Drop", "True");
        TreeView tree1 = Get<TreeView>(form, "treeView1"), tree2 = Get<TreeView>(form, "treeView2");

        // Clicking the status label puts the pane's folder on the clipboard.
        Call(form, "toolStripStatusLabel1_Click", null, EventArgs.Empty);
        Assert.Equal(upper, Clipboard.GetText());

        Answer("OK", "OK");
        Get<ToolStripMenuItem>(form, "getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem").PerformClick();
        Call(form, "treeView1_NodeMouseClick", tree1, new TreeNodeMouseClickEventArgs(tree1.Nodes[0], MouseButtons.Left, 1, 0, 0));
        Get<ToolStripMenuItem>(form, "getFolderSizeToolStripMenuItem").PerformClick();
        // upper's size is 10 + 20 + 30 from inner/a.txt = 60 bytes in 3 files and 1 folder. The
        // message lines are separated by \r.
        Assert.Equal("RECURSIVE FOLDER SIZE|Files size = 60 bytes\rNumber of files = 3\rNumber of folders = 1\r", Seen[0]);
        // The second message comes from getFolderSizeToolStripMenuItem after the root node is
        // clicked, and starts with the root's drive.
        Assert.StartsWith("Drive /.|Total Size = ", Seen[1]);

        SelectInUpperTree(form, upper);
        Answer("=renamed");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem46").PerformClick();
        // After the rename, the old path no longer exists, so upper is recomputed as the sibling
        // folder named renamed.
        upper = Path.Combine(Path.GetDirectoryName(upper), "renamed");
        Assert.True(File.Exists(Path.Combine(upper, "inner/a.txt")));

        // Files only, then with the sub-folders by dragging the upper folder onto the lower tree.
        SelectInUpperTree(form, upper);
        Answer("Yes");
        // toolStripMenuItem80 copies only the folder's own files, so inner is not created in
        // lower/renamed.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem80").PerformClick();
        Assert.True(File.Exists(Path.Combine(lower, "renamed/a.txt")));
        Assert.False(Directory.Exists(Path.Combine(lower, "renamed/inner")));
        Answer("Yes");
        Call(form, "treeView1_MouseDown", tree1, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
        // Dropping the upper folder onto the lower tree copies it together with its sub-folders.
        Call(form, "treeView2_DragDrop", tree2, new DragEventArgs(new DataObject(upper), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy));
        Assert.True(File.Exists(Path.Combine(lower, "renamed/inner/a.txt")));

        // A move whose sub-folder fails to copy (a file kept from overwriting) shows it and keeps the folder.
        MakeFolder("renamed/outer/inner", 30);
        MakeFolder("lower/outer/inner", 5);
        // The tree is rebuilt so that the new outer folder has a node to select.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem33").PerformClick();
        SelectInUpperTree(form, Path.Combine(upper, "outer"));
        // "No" declines overwriting the 5-byte file in lower, and "OK" closes the copy error that
        // follows.
        Answer("No", "OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem48").PerformClick();
        Assert.StartsWith("ERROR (CopyDirectory)|", Seen.Last());
        Assert.True(File.Exists(Path.Combine(upper, "outer/inner/a.txt")));

        // A cancelled move keeps the folder; a finished one removes it.
        SelectInUpperTree(form, Path.Combine(upper, "inner"));
        Answer("Cancel");
        // toolStripMenuItem48 moves the folder to lower; "Cancel" leaves it in place, and the next
        // "Yes" completes the move.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem48").PerformClick();
        Assert.True(Directory.Exists(Path.Combine(upper, "inner")));
        Answer("Yes");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem48").PerformClick();
        Assert.False(Directory.Exists(Path.Combine(upper, "inner")));
        Assert.True(File.Exists(Path.Combine(lower, "inner/a.txt")));

        Answer("=made");
        // toolStripMenuItem19 makes the new folder in the lower pane's folder.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem19").PerformClick();
        Assert.True(Directory.Exists(Path.Combine(lower, "made")));

    }

    // Lets two seconds of events (a folder watcher's, a timer's) reach the form.
    static void Pump()
    {
        // 20 rounds of 100 ms give about two seconds for watcher and timer events.
        for (int i = 0; i < 20; i++)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(100);
        }
    }

    /// <summary>
    /// Reads the command log in the current folder, or returns empty text when it does not exist
    /// yet, so WaitFor can poll before the first command is recorded.
    /// </summary>
    static string StandIns => File.Exists("stand-ins.log") ? File.ReadAllText("stand-ins.log") : "";

    [Fact]
    public void MonitoringAlertsInTheToolBarUntilDisabledAndIsForcedOffAfterTheTrial()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10), watched = MakeFolder("watched");
        // Monitoring is switched on for watched, with creation alerts enabled.
        frmMain form = Start(upper, upper, "Disable Folder Monitoring", "False", "Monitored Folder", watched, "Folder Monitoring File Create Alert", "True");
        ToolStripLabel alert = Get<ToolStripLabel>(form, "toolStripLabel2");
        File.WriteAllText(Path.Combine(watched, "new.txt"), "12345");
        // The alert text starts with the quoted new file's path and "[Created]".
        Assert.True(WaitFor(() => alert.Text.StartsWith("\"" + watched + "/new.txt\" [Created]")));
        Assert.False(alert.IsOnOverflow);
        Answer("OK");
        Call(form, "toolStripLabel2_MouseDown", alert, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
        Assert.StartsWith(watched + "/new.txt|", Seen.Single());
        // "12345" is 5 characters, so the file info shows 5 bytes.
        Assert.Contains("Size: 5 bytes", Seen.Single());

        // Disabled, and forced off after the trial, no file made is alerted.
        Get<ToolStripMenuItem>(form, "disableFolderMonitoringToolStripMenuItem").PerformClick();
        File.WriteAllText(Path.Combine(watched, "unseen.txt"), "1");
        Pump();
        // The label's text was never set on this new form, so Null shows that no alert was raised.
        Assert.Null(alert.Text);
        form.Close();

        // The stamp is dated 40 days ago, beyond the 30-day trial the About text reports, so the
        // next start is past the trial.
        File.WriteAllLines(TrialFile, new[] { DateTime.Now.AddDays(-40).ToString(), "?" });
        form = Start(upper, upper, "Disable Folder Monitoring", "False");
        ToolStripMenuItem disable = Get<ToolStripMenuItem>(form, "disableFolderMonitoringToolStripMenuItem");
        // Past the trial, monitoring is forced off: the option is checked and cannot be changed.
        Assert.True(disable.Checked && !disable.Enabled);
        alert = Get<ToolStripLabel>(form, "toolStripLabel2");
        File.WriteAllText(Path.Combine(watched, "after-trial.txt"), "1");
        Pump();
        Assert.Null(alert.Text);
    }

    [Fact]
    public void ShortcutsOnTheDesktopAndInAPane()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        SelectOnly(Get<DataGridView>(form, "dataGridView1"), "a.txt");
        Answer("=Notes");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem14").PerformClick();
        string desktop = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "Notes.lnk");
        // The shortcut's first line holds its target, built from upper and a backslash before the
        // file name.
        Assert.Equal("TargetPath=" + upper + "\\a.txt", File.ReadAllLines(desktop)[0]);

        Answer("=" + Path.Combine(upper, "a.txt"), "=Link");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem29").PerformClick();
        // Here the target typed into the prompt is stored with every '/' turned into a backslash.
        Assert.Equal("TargetPath=" + upper.Replace('/', '\\') + "\\a.txt", File.ReadAllLines(Path.Combine(upper, "Link.lnk"))[0]);
    }

    [Fact]
    public void ZippingMakesAnArchiveOrAddsToOneAndNeedsWinZipWithoutStoppingLaterListingsAndCopies()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30), lower = MakeFolder("lower", 5, 6), archive = Path.Combine(Application.StartupPath, "files.zip");
        frmMain form = Start(upper, lower);
        DataGridView grid1 = Get<DataGridView>(form, "dataGridView1"), grid2 = Get<DataGridView>(form, "dataGridView2");
        SelectOnly(grid1, "c.txt");
        Answer("=" + archive);
        Get<ToolStripMenuItem>(form, "toolStripMenuItem63").PerformClick();
        // The archive is checked by searching its bytes for the stored file name.
        Assert.True(WaitFor(() => File.Exists(archive) && File.ReadAllText(archive).Contains("c.txt")));

        // A new archive from the lower pane replaces the one there; adding keeps what it holds.
        SelectOnly(grid2, "b.dat");
        Answer("=" + archive, "OK");
        // toolStripMenuItem65 makes a new archive, replacing the one at that path, so c.txt must
        // be gone while b.dat is in it.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem65").PerformClick();
        Assert.True(WaitFor(() => File.Exists(archive) && File.ReadAllText(archive).Contains("b.dat")));
        Assert.DoesNotContain("c.txt", File.ReadAllText(archive));
        SelectOnly(grid2, "a.txt");
        Answer("=" + archive, "OK");
        // toolStripMenuItem66 adds to the archive, so b.dat stays and a.txt joins it.
        Get<ToolStripMenuItem>(form, "toolStripMenuItem66").PerformClick();
        Assert.True(WaitFor(() => File.ReadAllText(archive).Contains("a.txt")));
        Assert.Contains("b.dat", File.ReadAllText(archive));

        const string winZip = "C:\\Program Files\\WinZip\\WZZIP.EXE";
        // Deleting the archiver at its fixed path makes the next zip stop with the "Missing"
        // message.
        File.Delete(winZip);
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem65").PerformClick();
        Assert.Equal("WinZip Command Line Support Add-On Required|Missing " + winZip + "!", Seen.Last());
        File.WriteAllText(Path.Combine(upper, "later.txt"), "1");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem78").PerformClick();
        // After the failed zip, a refresh and a copy must still work.
        Assert.Contains("later.txt", Names(grid1));
        SelectOnly(grid1, "c.txt");
        Get<ToolStripMenuItem>(form, "copyToLowerFolderToolStripMenuItem").PerformClick();
        Assert.True(File.Exists(Path.Combine(lower, "c.txt")));
    }

    [Fact]
    public void IconsExtractedFromTheSelectedFileOrAChosenOne()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20);
        frmMain form = Start(upper, upper);
        SelectOnly(Get<DataGridView>(form, "dataGridView1"), "a.txt");
        Answer("Save Icon");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem67").PerformClick();
        // The icon is saved beside the file, with the same name and the .ico extension.
        Assert.True(File.Exists(Path.Combine(upper, "a.ico")));

        Answer("=" + Path.Combine(upper, "b.dat"), "Save Icon");
        // toolStripButton11 first asks for the file to take the icon from, then saves b.ico.
        Get<ToolStripButton>(form, "toolStripButton11").PerformClick();
        Assert.True(File.Exists(Path.Combine(upper, "b.ico")));
    }

    [Fact]
    public void TheImageBrowserShowsThePanesImagesAndKeepsItsSizeAndWindow()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        using (var image = new System.Drawing.Bitmap(20, 10)) image.Save(Path.Combine(upper, "pic.png"));
        // Size index 1 and a 10, 20, 400 x 300 window are saved before the form starts.
        frmMain form = Start(upper, upper, "Thumbnail Image Size Index", "1", "Thumbnail Window Left", "10", "Thumbnail Window Top", "20", "Thumbnail Window Width", "400", "Thumbnail Window Height", "300");
        int shown = -1;
        WhenShown<frmDisplayThumbnails>(dialog =>
        {
            // Only pic.png is an image among the two files, so one item is expected.
            shown = All<ListView>(dialog).Single().Items.Count;
            All<ComboBox>(dialog).Single().SelectedIndex = 3;
            dialog.Width = 500;
            dialog.Close();
        });
        Get<ToolStripButton>(form, "toolStripButton5").PerformClick();
        Assert.Equal(1, shown);
        Hashtable settings = Get<Hashtable>(form, "hshCFGItems");
        // Index 3 and width 500 come from the dialog, and height 300 stays as saved.
        Assert.Equal(new object[] { "3", "500", "300" }, new[] { settings["Thumbnail Image Size Index"], settings["Thumbnail Window Width"], settings["Thumbnail Window Height"] });
    }

    [Fact]
    public void ToolsSearchRunCommandWindowControlPanelFormatNetworkDrivesAndEject()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        string program = Executable(upper, "run.sh", "printf %s \"$1\" > \"" + upper + "/ran.txt\"");
        frmMain form = Start(upper, upper);

        // Each button and menu item starts a command, which the program records as one log line.
        Get<ToolStripButton>(form, "toolStripButton7").PerformClick();
        Answer("=" + program + " hello");
        Get<ToolStripButton>(form, "toolStripButton8").PerformClick();
        Assert.True(WaitFor(() => File.Exists(Path.Combine(upper, "ran.txt")) && File.ReadAllText(Path.Combine(upper, "ran.txt")) == "hello"));
        Get<ToolStripButton>(form, "toolStripButton9").PerformClick();
        Get<ToolStripMenuItem>(form, "toolStripMenuItem71").PerformClick();
        Get<ToolStripMenuItem>(form, "desktopIconsSettingToolStripMenuItem").PerformClick();
        Answer("Cancel", "=Backup");
        // The first format is cancelled, and the second is given the volume label Backup.
        Get<ToolStripMenuItem>(form, "formatDriveToolStripMenuItem").PerformClick();
        Get<ToolStripMenuItem>(form, "formatDriveToolStripMenuItem").PerformClick();
        Answer("=\\\\server\\share");
        Get<ToolStripMenuItem>(form, "mapNetworkDriveToolStripMenuItem").PerformClick();
        Get<ToolStripMenuItem>(form, "disconnectToolStripMenuItem").PerformClick();
        Get<ToolStripButton>(form, "EjectDrive").PerformClick();
        Get<ToolStripMenuItem>(form, "driveToEjectToolStripMenuItem").PerformClick();
        Get<ToolStripButton>(form, "EjectDrive").PerformClick();
        Get<ToolStripButton>(form, "CloseDrive").PerformClick();
        Get<ToolStripMenuItem>(form, "ejectDriveToolStripMenuItem2").PerformClick();

        // drive is the first two characters of upper, the drive the program takes from the pane
        // folder.
        string drive = upper.Substring(0, 2);
        // With a newline after each of the eleven lines, Split yields more than eleven parts only
        // once all of them have arrived.
        Assert.True(WaitFor(() => StandIns.Split('\n').Length > 11), StandIns);
        // The commands started without waiting may record in any order.
        Assert.Equal(new[]
        {
            "ShellExecute find " + upper + "\\",
            "CMD.exe /k cd /d " + upper,
            "CMD.exe /c Control printers",
            "CMD.exe /c Control desk.cpl,,@Web",
            "CMD.exe /c format " + drive + " /q /x /y /v:Backup",
            // Mono's start of a program reads "\\" before a letter as one backslash.
            "net.exe use Z: \\server\\share /Y",
            "net.exe use " + drive + " /DELETE /Y",
            "mciSendString set cdaudio!D: door open",
            "mciSendString set cdaudio!" + drive + " door open",
            "mciSendString set cdaudio!" + drive + " door closed",
            "mciSendString set cdaudio!" + drive + " door open",
        }.OrderBy(l => l), StandIns.Trim().Split('\n').OrderBy(l => l));
    }

    [Fact]
    public void CommandWindowOpensOnThePanesRootFolder()
    {
        if (InProgramFolder()) return;
        // Both panes start on the tree's root text, so the command window is opened on that
        // folder.
        frmMain form = Start("/.\\", "/.\\");
        Get<ToolStripButton>(form, "toolStripButton9").PerformClick();
        Assert.True(WaitFor(() => StandIns != ""));
        Assert.Equal("CMD.exe /k cd /d /.\\", StandIns.Trim());
    }

    [Fact]
    public void PreferencesApplyAtOnceAndAtTheNextStartFromTheirOwnSettings()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        // The header font, the header font size 14, the grid line colour and the pane font size 16
        // are set before the start.
        frmMain form = Start(upper, upper, "Upper Pane Column Headers Font Name", "DejaVu Serif", "Upper Pane Column Headers Font Size", "14", "Upper Pane Grid Line Color", "-65536", "Upper Pane Font Size", "16");
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        Assert.Equal("DejaVu Serif", grid.ColumnHeadersDefaultCellStyle.Font.Name);
        Assert.Equal(14, grid.ColumnHeadersDefaultCellStyle.Font.Size);
        // The pane font reaches the grid's rows, which are as high as it needs.
        Names(grid);
        Assert.Equal(16, grid.Rows[0].Cells[0].InheritedStyle.Font.Size);
        // The row height must exceed the grid's own font height, so the rows grow to fit the
        // 16-point font.
        Assert.True(grid.Rows[0].Height > grid.Font.Height);
        // The header font dialog starts from the header font: OK keeps it.
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem42").PerformClick();
        // Accepting the header font dialog keeps size 14, so the dialog must open with the current
        // header font.
        Assert.Equal(14, grid.ColumnHeadersDefaultCellStyle.Font.Size);

        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem40").PerformClick();
        Assert.Equal(-65536, grid.GridColor.ToArgb());
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem38").PerformClick();
        Hashtable settings = Get<Hashtable>(form, "hshCFGItems");
        // OK on the pane font dialog stores the grid's font name under its own settings key.
        Assert.Equal(grid.Font.Name, settings["Upper Pane Font Name"]);
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem45").PerformClick();
        // The lower header colour is saved as its ARGB integer text.
        Assert.Equal(Get<DataGridView>(form, "dataGridView2").ColumnHeadersDefaultCellStyle.BackColor.ToArgb().ToString(), settings["Lower Pane Column Headers Background Color"]);
    }

    [Fact]
    public void OptionsAreKeptAcrossARestart()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        Names(Get<DataGridView>(form, "dataGridView1"));
        string[] options = { "showElapsedTimeAfterCopyingFilesToolStripMenuItem", "moveDeletedFilesToTheRecycleBinToolStripMenuItem", "displayDeleteConfirmationDialogToolStripMenuItem", "useBuiltInImageViewerToolStripMenuItem" };
        bool[] before = options.Select(o => Get<ToolStripMenuItem>(form, o).Checked).ToArray();
        foreach (string option in options) Get<ToolStripMenuItem>(form, option).PerformClick();
        // exitToolStripMenuItem1 must save the four toggled options just as the other exits do.
        Get<ToolStripMenuItem>(form, "exitToolStripMenuItem1").PerformClick();

        form = new frmMain();
        form.Show();
        // Each option must come back inverted after the restart.
        Assert.Equal(before.Select(b => !b), options.Select(o => Get<ToolStripMenuItem>(form, o).Checked));
    }

    [Fact]
    public void BookmarksSaveTheFoldersEachWithItsOwnIndexAreListedAndEachOpensItsOwn()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10), lower = MakeFolder("lower", 10);
        frmMain form = Start(upper, lower);
        Names(Get<DataGridView>(form, "dataGridView1"));
        Get<ToolStripButton>(form, "toolStripButton12").PerformClick();
        // Bookmarking the same two folders again is refused with a status message.
        Get<ToolStripButton>(form, "toolStripButton12").PerformClick();
        Assert.Equal("These folders have already been bookmarked!", Get<ToolStripStatusLabel>(form, "toolStripStatusLabel").Text);
        // Selecting lower in the upper tree changes the upper folder, so the third click saves a
        // new bookmark.
        SelectInUpperTree(form, lower);
        Get<ToolStripButton>(form, "toolStripButton12").PerformClick();

        string label = Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text;
        // The second bookmark stores the upper label in its tree-path form, next to the index 1.
        string[] expected = { "0|" + upper + "|" + lower, "1|" + label + "|" + lower };
        Assert.Equal(expected, File.ReadAllLines("Bookmarks/bookmark.txt"));
        Assert.True(File.Exists("Bookmarks/TurboBrowser.1"));

        // A double-click on a bookmark ends the program, which then starts again on its folders.
        foreach (int index in new[] { 0, 1 })
        {
            string[] listed = null;
            WhenShown<frmBookmarks>(dialog =>
            {
                ListBox list = All<ListBox>(dialog).Single();
                listed = list.Items.Cast<string>().ToArray();
                list.SelectedIndex = index;
                // A double-click on the listed bookmark ends the program. The loop waits for the
                // form to be disposed and then starts a new one.
                Call(list, "OnDoubleClick", EventArgs.Empty);
            });
            Get<ToolStripButton>(form, "toolStripButton13").PerformClick();
            Assert.Equal(expected, listed);
            Assert.True(WaitFor(() => form.IsDisposed));
            form = new frmMain();
            form.Show();
            Assert.EndsWith(index == 0 ? "upper" : "lower", Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        }
    }

    [Fact]
    public void RegistrationAboutHelpWebSiteInstancesAndExit()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        // The wrong code is followed by an OK that closes the warning, which is checked as
        // Seen[1].
        Answer("=WRONG-CODE", "OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem53").PerformClick();
        Answer("OK");
        Get<ToolStripMenuItem>(form, "aboutToolStripMenuItem").PerformClick();
        Answer("OK");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem52").PerformClick();
        Answer("OK");
        Get<ToolStripButton>(form, "toolStripButton6").PerformClick();
        Assert.Equal("WARNING|Invalid registration code!", Seen[1]);
        // The About text must report a trial with 30 days left.
        Assert.EndsWith("|Turbo Browser\nVersion " + Get<string>(form, "sVersion") + "\nTrial Version [30 days left]", Seen[2]);
        Assert.StartsWith("ERROR ACCESSING WEB SITE|", Seen[3]);
        // The message reports how many TurboBrowser processes are running.
        Assert.Equal("|" + System.Diagnostics.Process.GetProcessesByName("TurboBrowser").Length, Seen[4]);

        Get<ToolStripMenuItem>(form, "contentsToolStripMenuItem").PerformClick();
        Get<ToolStripMenuItem>(form, "toolStripMenuItem51").PerformClick();
        Assert.True(WaitFor(() => StandIns.Split('\n').Length > 2));
        // An ordinal sort puts the upper-case TURBOBROWSER.HLP line first, because 'U' sorts
        // before 'u'.
        Assert.Equal(new[] { "WinHLP32.exe TURBOBROWSER.HLP", "WinHLP32.exe TurboBrowser.HLP" }, StandIns.Trim().Split('\n').OrderBy(l => l, StringComparer.Ordinal));

        foreach (string exit in new[] { "exitToolStripMenuItemExit", "exitToolStripButton", "toolStripButton3" })
        {
            form = new frmMain();
            form.Show();
            Names(Get<DataGridView>(form, "dataGridView1"));
            // The three exit names have lengths 25, 19 and 16. Finding the matching number in the
            // saved file shows that this particular exit wrote the settings.
            Get<Hashtable>(form, "hshCFGItems")["Turbo Mode Threshold"] = exit.Length.ToString();
            Get<ToolStripItem>(form, exit).PerformClick();
            var saved = new Hashtable();
            frmCDLIBMain.CFGFile_IO(Settings, saved, "read");
            Assert.True(form.IsDisposed && (string)saved["Turbo Mode Threshold"] == exit.Length.ToString(), exit);
        }
    }
}
