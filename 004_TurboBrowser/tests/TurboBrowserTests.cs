using System;
using System.Collections;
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
    readonly byte[] trial = File.Exists(TrialFile) ? File.ReadAllBytes(TrialFile) : null;

    public void Dispose()
    {
        if (trial != null) File.WriteAllBytes(TrialFile, trial);
        else File.Delete(TrialFile);
    }

    static bool InProgramFolder([CallerMemberName] string test = null) => ProgramFolder.Run(new[] { "../../../../src/TurboBrowser.cfg" }, test);

    static string Settings => Path.Combine(Application.StartupPath, "TurboBrowser.cfg");

    // A folder in the program folder holding files of the given sizes, named a.txt, b.dat, c.txt, ...
    static string MakeFolder(string name, params int[] sizes)
    {
        string folder = Directory.CreateDirectory(Path.Combine(Application.StartupPath, name)).FullName;
        for (int i = 0; i < sizes.Length; i++)
            File.WriteAllBytes(Path.Combine(folder, (char)('a' + i) + (i % 2 == 0 ? ".txt" : ".dat")), new byte[sizes[i]]);
        return folder;
    }

    static frmMain Start(string upper, string lower, params string[] settings)
    {
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        items["Upper Pane Folder"] = upper;
        items["Lower Pane Folder"] = lower;
        for (int i = 0; i < settings.Length; i += 2) items[settings[i]] = settings[i + 1];
        frmCDLIBMain.CFGFile_IO(Settings, items, "write");
        var form = new frmMain();
        form.Show();
        return form;
    }

    // Expands the upper tree down to the folder and clicks it.
    static TreeNode SelectInUpperTree(frmMain form, string folder)
    {
        TreeView tree = Get<TreeView>(form, "treeView1");
        TreeNode node = tree.Nodes[0];
        foreach (string part in folder.Split('/').Skip(1))
        {
            node.Expand();
            node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == part);
        }
        Call(form, "treeView1_NodeMouseClick", tree, new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0));
        return node;
    }

    // The file names a grid lists, once the loads the program queued (BeginInvoke) have run.
    static string[] Names(DataGridView grid)
    {
        Application.DoEvents();
        return Enumerable.Range(0, grid.RowCount).Select(r => grid["File Name", r].Value.ToString()).ToArray();
    }

    [Fact]
    public void StartStampsTheTrialAndListsTheSavedFoldersInBothPanes()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30), lower = MakeFolder("lower", 5);
        frmMain form = Start(upper, lower);

        Assert.Equal("?", File.ReadAllLines(TrialFile)[1]);
        Assert.Equal(upper, Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        Assert.Equal(new[] { "a.txt", "b.dat", "c.txt" }, Names(Get<DataGridView>(form, "dataGridView1")).OrderBy(n => n));
        Assert.Equal(new[] { "a.txt" }, Names(Get<DataGridView>(form, "dataGridView2")));
        Assert.Equal("/.\\", Get<TreeView>(form, "treeView1").Nodes[0].Text);
    }

    [Fact]
    public void ExpandingAndSelectingAFolderListsItsFiles()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20), lower = MakeFolder("lower", 5);
        frmMain form = Start(lower, lower);
        SelectInUpperTree(form, upper);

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
        spec.Text = "*.txt";
        Call(form, "cboFileSpec1_KeyDown", spec, new KeyEventArgs(Keys.Enter));

        Assert.Equal(new[] { "a.txt", "c.txt" }, Names(Get<DataGridView>(form, "dataGridView1")).OrderBy(n => n));
        Assert.Contains("*.txt", spec.Items.Cast<object>());
    }

    [Fact]
    public void SortingBySizeBothWaysIsKeptAfterExit()
    {
        if (InProgramFolder()) return;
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

        File.WriteAllText(Path.Combine(upper, "new.txt"), "new");
        Assert.True(WaitFor(() => Names(grid).Contains("new.txt")));

        TreeView tree = Get<TreeView>(form, "treeView1");
        tree.Nodes[0].Expand();
        Get<ToolStripMenuItem>(form, "toolStripMenuItem33").PerformClick();
        Assert.Equal("/.\\", tree.Nodes[0].Text);
    }

    [Fact]
    public void OptionsSplitPaneSizesInBytesAndTurboThreshold()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 3000, 20, 30);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        Assert.Equal("2.93 KB", grid["Size", Array.IndexOf(Names(grid), "a.txt")].Value);

        Get<ToolStripMenuItem>(form, "showFileSizeInBytesToolStripMenuItem").PerformClick();
        Assert.Equal("3000", grid["Size", Array.IndexOf(Names(grid), "a.txt")].Value);

        ToolStripTextBox threshold = Get<ToolStripTextBox>(form, "toolStripTextBox1");
        threshold.Text = "2";
        Call(form, "toolStripTextBox1_KeyDown", threshold, new KeyEventArgs(Keys.Enter));
        Get<ToolStripMenuItem>(form, "toolStripMenuItem78").PerformClick();
        Assert.Contains(Path.Combine(upper, "a.txt"), Names(grid));

        Get<ToolStripMenuItem>(form, "offToolStripMenuItem").PerformClick();
        Assert.False(Get<SplitContainer>(form, "splitContainer3").Visible);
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
        var arrived = Get<Dolinay.DriveDetectorEventHandler>(detector, "DeviceArrived");
        arrived(detector, new Dolinay.DriveDetectorEventArgs { Drive = "/media/usb" });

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
        Get<SplitContainer>(form, "splitContainer2").SplitterDistance = 250;
        Get<ToolStripMenuItem>(form, "exitToolStripMenuItemExit").PerformClick();
        Application.DoEvents();

        form = new frmMain();
        form.Show();
        Application.DoEvents();
        Assert.EndsWith(upper.Replace('/', '\\'), Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text);
        Assert.True(Get<TreeView>(form, "treeView1").SelectedNode.Parent.IsExpanded);
        Assert.Equal(250, Get<SplitContainer>(form, "splitContainer2").SplitterDistance);
        Assert.Equal(2, Names(Get<DataGridView>(form, "dataGridView1")).Length);
    }

    [Fact]
    public void FilesShownInTheTreeOpenAndFoldersShowTheirPathAsTooltip()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        string script = Path.Combine(upper, "run.sh");
        File.WriteAllText(script, "#!/bin/sh\necho ran > \"" + upper + "/ran.txt\"\n");
        System.Diagnostics.Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();
        frmMain form = Start(upper, upper, "Show Files In Tree View", "True");
        TreeNode folder = SelectInUpperTree(form, upper);
        TreeView tree = Get<TreeView>(form, "treeView1");

        Call(form, "treeView1_MouseMove", tree, new MouseEventArgs(MouseButtons.None, 0, folder.Bounds.X + 2, folder.Bounds.Y + 2, 0));
        Assert.Equal(folder.Tag.ToString(), Get<ToolTip>(form, "toolTip1").GetToolTip(tree));

        folder.Expand();
        TreeNode file = folder.Nodes.Cast<TreeNode>().Single(n => n.Text == "run.sh");
        Assert.Equal("File", file.Tag);
        Call(form, "treeView1_NodeMouseClick", tree, new TreeNodeMouseClickEventArgs(file, MouseButtons.Left, 1, 0, 0));
        Assert.True(WaitFor(() => File.Exists(Path.Combine(upper, "ran.txt"))));
    }

    [Fact]
    public void PaneColoursComeFromTheSettingsAndAChosenOneIsKept()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        string red = System.Drawing.Color.Red.ToArgb().ToString();
        frmMain form = Start(upper, upper, "Upper Pane Background Color", red);
        Assert.Equal(System.Drawing.Color.Red.ToArgb(), Get<DataGridView>(form, "dataGridView1").DefaultCellStyle.BackColor.ToArgb());
        Assert.Equal(System.Drawing.Color.Red.ToArgb(), Get<TreeView>(form, "treeView1").BackColor.ToArgb());

        Answer("OK");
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
        Names(grid);
        grid.SelectAll();
        Answer("No");
        Get<ToolStripMenuItem>(form, "copyToLowerFolderToolStripMenuItem").PerformClick();
        Assert.StartsWith("Turbo Browser|The lower folder already contains a file named \"a.txt\"", Seen.Single());
        Assert.Equal(5, new FileInfo(Path.Combine(lower, "a.txt")).Length);
        Assert.Equal(20, new FileInfo(Path.Combine(lower, "b.dat")).Length);

        Answer("Yes to All");
        Get<ToolStripMenuItem>(form, "copyToLowerFolderToolStripMenuItem").PerformClick();
        Assert.Equal(10, new FileInfo(Path.Combine(lower, "a.txt")).Length);
    }

    static void SelectOnly(DataGridView grid, params string[] names)
    {
        string[] all = Names(grid);
        grid.ClearSelection();
        foreach (string name in names) grid.Rows[Array.IndexOf(all, name)].Selected = true;
    }

    [Fact]
    public void DeletedFilesGoToTheTrashUnlessReadOnlyAndDeclinedAndEmptyingClearsIt()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20, 30);
        File.SetAttributes(Path.Combine(upper, "b.dat"), FileAttributes.ReadOnly);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");
        SelectOnly(grid, "a.txt", "b.dat");
        Answer("No");
        Get<ToolStripMenuItem>(form, "deleteToolStripMenuItem").PerformClick();

        string trash = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share/Trash/files");
        Assert.Equal(new[] { "a.txt" }, Directory.GetFiles(trash).Select(Path.GetFileName));
        Assert.Equal(new[] { "b.dat", "c.txt" }, Directory.GetFiles(upper).Select(Path.GetFileName).OrderBy(n => n));
        Assert.StartsWith("Turbo Browser|\"b.dat\" is read-only.", Seen.Single());

        Get<ToolStripButton>(form, "toolStripButton1").PerformClick();
        Assert.False(Directory.Exists(trash));
    }

    [Fact]
    public void DuplicateMakesACopyBesideTheFile()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10, 20);
        frmMain form = Start(upper, upper);
        SelectOnly(Get<DataGridView>(form, "dataGridView1"), "b.dat");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem69").PerformClick();
        Assert.Equal(20, new FileInfo(Path.Combine(upper, "Copy of b.dat")).Length);
    }

    [Fact]
    public void NewFileRenameAndAttributesInAPane()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        frmMain form = Start(upper, upper);
        DataGridView grid = Get<DataGridView>(form, "dataGridView1");

        Answer("=notes.txt");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem27").PerformClick();
        Assert.True(File.Exists(Path.Combine(upper, "notes.txt")));

        SelectOnly(grid, "a.txt");
        Answer("=renamed.txt");
        Get<ToolStripMenuItem>(form, "toolStripMenuItem16").PerformClick();
        Assert.Equal(new[] { "notes.txt", "renamed.txt" }, Directory.GetFiles(upper).Select(Path.GetFileName).OrderBy(n => n));

        SelectOnly(grid, "renamed.txt");
        Answer("OK");
        Get<ToolStripMenuItem>(form, "propertiesToolStripMenuItem").PerformClick();
        Assert.StartsWith("renamed.txt|", Seen.Last());
        Assert.Contains("Size: 10 bytes", Seen.Last());
    }

    [Fact]
    public void RemoveFolderDeletesItWithEverythingInIt()
    {
        if (InProgramFolder()) return;
        string upper = MakeFolder("upper", 10);
        string inner = MakeFolder("upper/inner", 20);
        frmMain form = Start(upper, upper);
        SelectInUpperTree(form, inner);
        Get<ToolStripMenuItem>(form, "removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem").PerformClick();
        Assert.False(Directory.Exists(inner));
        Assert.True(File.Exists(Path.Combine(upper, "a.txt")));
    }
}
