/*
 * Drives the AccessToSDF form both inside the test process and as a separate program, checking the
 * settings file, the trial messages, the path choosers and the export. Each test runs inside a
 * Folder scope. Settings are written and read through the same CFGFile_IO call the form uses,
 * under the file name the form itself holds. Dialog replies are given with Answer before the
 * action that shows the dialog, and shown messages are read back from Seen as "caption|text"
 * strings. The export tests need the built programs in ProgramFolder and the sqlite3 tool on the
 * path.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using AccessToSDF;
using CD_Library;
using Xunit;
using static FormDriver;

public class AccessToSDFTests
{
    // The output folder that the programs are built into and started from.
    static readonly string ProgramFolder = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(new Uri(typeof(frmMain).Assembly.CodeBase).LocalPath), "../../../../../bin"));

    /// <summary>
    /// Show runs the form's Load handler, so the form reads whatever settings the test has written
    /// before this call.
    /// </summary>
    static frmMain Start()
    {
        var form = new frmMain();
        form.Show();
        return form;
    }

    /// <summary>
    /// The name comes from the private sCFGFileName field of a fresh form that is never shown, so
    /// no Load handler runs and tests and form share one file.
    /// </summary>
    static string SettingsFile => Get<string>(new frmMain(), "sCFGFileName");

    static Hashtable Settings()
    {
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(SettingsFile, items, "read");
        return items;
    }

    /// <summary>
    /// Writes every setting the form reads; a null firstRun leaves the FirstRun key out, and
    /// RegDate is written empty.
    /// </summary>
    static void WriteSettings(string firstRun, string accessFile = "/data/movies.accdb", string sdfFile = "/data/movies.sdf")
    {
        var items = new Hashtable { ["Access File"] = accessFile, ["SDF File"] = sdfFile, ["Access2007"] = "true", ["RegDate"] = "" };
        if (firstRun != null) items["FirstRun"] = firstRun;
        frmCDLIBMain.CFGFile_IO(SettingsFile, items, "write");
    }

    /// <summary>
    /// Runs sqlite3 to create the file with a Movies table holding one row, waiting for it to exit
    /// before the path is used.
    /// </summary>
    static string MakeAccessFile(string folder)
    {
        string file = Path.Combine(folder, "movies db.accdb");
        // The path is quoted because the file name contains a space.
        Process.Start(new ProcessStartInfo("sqlite3", "\"" + file + "\" \"create table Movies(Title text); insert into Movies values('Alien');\"") { UseShellExecute = false }).WaitForExit();
        return file;
    }

    [Fact]
    public void FirstStartShowsTheDefaultsAndExitSavesPathsAndPosition()
    {
        using (new Folder())
        {
            frmMain form = Start();
            // With no settings file the boxes hold the form's built-in default paths.
            Assert.Equal(@"C:\AccessToSDF\PDB_DB.accdb", Get<TextBox>(form, "txtAccessFile").Text);
            Assert.Equal(@"c:\PDB_DB.sdf", Get<TextBox>(form, "txtSDFFile").Text);
            Assert.NotNull(Settings()["FirstRun"]);
            // No message box is expected on a first start.
            Assert.Empty(Seen);

            Get<TextBox>(form, "txtAccessFile").Text = "/data/a.accdb";
            Get<TextBox>(form, "txtSDFFile").Text = "/data/a.sdf";
            // The position is set here so the exit can be checked to write Left and Top as the
            // strings "120" and "80".
            form.Left = 120;
            form.Top = 80;
            Get<ToolStripMenuItem>(form, "exitToolStripMenuItem").PerformClick();

            Assert.False(form.Visible);
            Hashtable saved = Settings();
            Assert.Equal("/data/a.accdb", saved["Access File"]);
            Assert.Equal("/data/a.sdf", saved["SDF File"]);
            Assert.Equal("120", saved["Left"]);
            Assert.Equal("80", saved["Top"]);
        }
    }

    [Fact]
    public void LaterStartReadsTheSettingsAndShowsTheDaysLeft()
    {
        using (new Folder())
        {
            // FirstRun ten days back: the expected message gives 30 - 10 = 20 days left.
            WriteSettings(DateTime.Now.AddDays(-10).ToString());
            Answer("OK");
            frmMain form = Start();

            Assert.Equal("Access To SDF|20 days remained.", Seen[0]);
            Assert.Equal("Access To SDF 1.1 [TRIAL VERSION]", form.Text);
            Assert.Equal("/data/movies.accdb", Get<TextBox>(form, "txtAccessFile").Text);
            Assert.Equal("/data/movies.sdf", Get<TextBox>(form, "txtSDFFile").Text);
        }
    }

    [Fact]
    public void AnExpiredTrialAsksForTheCodeAndEnds()
    {
        using (new Folder())
        {
            // Thirty-one days back puts the start past the trial period checked in the next test's
            // messages.
            WriteSettings(DateTime.Now.AddDays(-31).ToString());
            // Three replies in order: OK for the expiry message, a wrong code for the input box,
            // OK for the refusal.
            Answer("OK", "=wrong code", "OK");
            frmMain form = Start();

            Assert.StartsWith("EXPIRED EVALUATION VERSION!|Evaluation period has expired.", Seen[0]);
            Assert.Equal("Please enter registration code?|Please enter registration code?", Seen[1]);
            Assert.Equal("SORRY!|Wrong Registration Code!", Seen[2]);
            // The form closes itself after the wrong code and leaves RegDate as written.
            Assert.False(form.Visible);
            Assert.Equal("", Settings()["RegDate"]);
        }
    }

    [Fact]
    public void RegisterRefusesAWrongCodeAndIgnoresAnEmptyOneOrCancel()
    {
        using (new Folder())
        {
            frmMain form = Start();
            ToolStripMenuItem register = Get<ToolStripMenuItem>(form, "registerToolStripMenuItem");

            // Worked count: the wrong code shows the input box and the refusal (2), the empty code
            // only the input box (3), Cancel only the input box (4).
            Answer("=12345", "OK");
            register.PerformClick();
            Answer("=");
            register.PerformClick();
            Answer("Cancel");
            register.PerformClick();

            Assert.Equal(4, Seen.Count);
            Assert.Equal("SORRY!|Wrong Registration Code!", Seen[1]);
            Assert.True(form.Visible);
        }
    }

    [Fact]
    public void SelectButtonsPutTheChosenPathsInTheBoxes()
    {
        using (var folder = new Folder())
        {
            // The Access file is made first so both saved paths point into the test folder.
            string access = MakeAccessFile(folder.Path);
            string sdf = Path.Combine(folder.Path, "new.sdf");
            // The dialogs open in the folders of the saved paths.
            WriteSettings(null, access, sdf);
            frmMain form = Start();

            // The "=" reply carries the path the file dialog returns.
            Answer("=" + access);
            Get<Button>(form, "btnSelectAccessFile").PerformClick();
            Answer("=" + sdf);
            Get<Button>(form, "btnSelectSDFFile").PerformClick();

            Assert.Equal(access, Get<TextBox>(form, "txtAccessFile").Text);
            Assert.Equal(sdf, Get<TextBox>(form, "txtSDFFile").Text);
        }
    }

    [Fact]
    public void ExportWritesTheSdfFileThroughCmdAndTheConverter()
    {
        using (var folder = new Folder())
        {
            string sdf = Path.Combine(folder.Path, "out put.sdf");
            frmMain form = Start();
            Get<TextBox>(form, "txtAccessFile").Text = MakeAccessFile(folder.Path);
            Get<TextBox>(form, "txtSDFFile").Text = sdf;
            // Under the test runner the program's folder is that of the runner: point it at the output folder.
            Set(form, "sPath", ProgramFolder);

            Get<Button>(form, "btnExport").PerformClick();

            // The export runs outside the form, so the test waits until the file exists and is not
            // empty.
            Assert.True(WaitFor(() => File.Exists(sdf) && new FileInfo(sdf).Length > 0));
        }
    }

    [Fact]
    public void ArgumentOneExportsAndExits()
    {
        using (var folder = new Folder())
        {
            string sdf = Path.Combine(folder.Path, "arg.sdf");
            WriteSettings(null, MakeAccessFile(folder.Path), sdf);
            // Runs the built exe under mono with the argument 1 and the test folder as working
            // directory.
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(ProgramFolder, "AccessToSDF.exe") + "\" 1") { UseShellExecute = false, WorkingDirectory = folder.Path };
            // MONO_IOMAP is taken out of the child's environment.
            start.EnvironmentVariables.Remove("MONO_IOMAP");
            Process program = Process.Start(start);

            // The program must end on its own within 30 seconds.
            Assert.True(program.WaitForExit(30000));
            Assert.True(WaitFor(() => File.Exists(sdf) && new FileInfo(sdf).Length > 0));
        }
    }

    [Fact]
    public void PurchaseReachesProcessStartWithTheVendorPage()
    {
        using (new Folder())
        {
            frmMain form = Start();
            // Record.Exception catches what the click throws, so its type and stack trace can be
            // checked.
            Exception e = Record.Exception(() => Get<ToolStripMenuItem>(form, "purchaseToolStripMenuItem").PerformClick());
            // Mono cannot shell-execute a web page: the start of the page itself fails.
            Assert.IsType<System.ComponentModel.Win32Exception>(e);
            Assert.Contains("purchaseToolStripMenuItem_Click", e.StackTrace);
        }
    }
}
