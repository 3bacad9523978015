using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Xunit;

// Runs a test in its own process, in a new copy of the output folder bin/, where the program finds
// its files beside itself (Application.StartupPath; under the test runner that is the runner's
// folder), with a home folder of its own.
static class ProgramFolder
{
    const string Variable = "PROGRAM_TEST_FOLDER";
    public const string PassedLine = "[test passed]";

    // In the test runner: runs the calling test again in its own process, fails with its output
    // when it fails (it is run up to four times more first, after a failure or 30 s: Mono's GDI+
    // and X fail now and then on a busy machine), and returns true. In the copy: false. Data files
    // named are copied in too.
    // MONO_IOMAP is set as start.sh sets it for the program ("all", or "" for none).
    public static bool Run(string[] dataFiles, [CallerMemberName] string test = null, string iomap = "all")
    {
        if (Environment.GetEnvironmentVariable(Variable) != null) return false;
        string failure = RunOnce(test, dataFiles, iomap);
        for (int attempt = 2; attempt <= 5 && failure != null; attempt++) failure = RunOnce(test, dataFiles, iomap);
        Assert.True(failure == null, failure);
        return true;
    }

    static string RunOnce(string test, string[] dataFiles, string iomap)
    {
        string tests = Path.GetDirectoryName(new Uri(typeof(ProgramFolder).Assembly.CodeBase).LocalPath);
        string program = Path.GetFullPath(Path.Combine(tests, "../../../../../bin"));
        string folder = Path.Combine(Path.GetTempPath(), "program-" + Guid.NewGuid().ToString("N"));
        string[] kinds = { ".exe", ".dll", ".config", ".bat", ".ICO", ".EXE" };
        // Every folder first, the empty ones included (TurboBrowser's drive C: stand-in), then the files.
        Directory.CreateDirectory(folder);
        foreach (string inner in Directory.GetDirectories(program, "*", SearchOption.AllDirectories))
            Directory.CreateDirectory(Path.Combine(folder, inner.Substring(program.Length + 1)));
        foreach (string file in Directory.GetFiles(program, "*", SearchOption.AllDirectories).Where(f => kinds.Contains(Path.GetExtension(f))))
            File.Copy(file, Path.Combine(folder, file.Substring(program.Length + 1)));
        foreach (string file in Directory.GetFiles(tests).Concat(dataFiles.Select(f => Path.GetFullPath(Path.Combine(tests, f)))))
        {
            if (!File.Exists(Path.Combine(folder, Path.GetFileName(file)))) File.Copy(file, Path.Combine(folder, Path.GetFileName(file)));
        }
        var start = new ProcessStartInfo("mono", "\"" + Path.Combine(folder, Path.GetFileName(typeof(ProgramFolder).Assembly.Location)) + "\" " + test)
        {
            UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = folder
        };
        // The home folder is made first, so the folders Mono makes in it shift no folder the test makes.
        start.EnvironmentVariables["HOME"] = Directory.CreateDirectory(Path.Combine(folder, "home")).FullName;
        // Mono's file dialogs open in the Desktop folder and refuse to work without one.
        Directory.CreateDirectory(Path.Combine(folder, "home", "Desktop"));
        if (iomap == "") start.EnvironmentVariables.Remove("MONO_IOMAP");
        else start.EnvironmentVariables["MONO_IOMAP"] = iomap;
        start.EnvironmentVariables[Variable] = folder;
        using (Process p = Process.Start(start))
        {
            var errors = p.StandardError.ReadToEndAsync();
            var output = p.StandardOutput.ReadToEndAsync();
            bool ended = p.WaitForExit(30000);
            if (!ended) p.Kill();
            p.WaitForExit();
            Directory.Delete(folder, true);
            // Only a test that ran to its end has passed: the program may end the process early.
            if (ended && output.Result.TrimEnd().EndsWith(PassedLine)) return null;
            return test + (ended ? " failed:\n" : " timed out:\n") + output.Result + errors.Result;
        }
    }
}

// The entry of a test's own process: runs the test named on the command line.
static class ScenarioHost
{
    [STAThread]
    static int Main(string[] args)
    {
        try
        {
            Type test = typeof(ScenarioHost).Assembly.GetTypes().First(t => t.GetMethod(args[0]) != null);
            test.GetMethod(args[0]).Invoke(Activator.CreateInstance(test), null);
            // Said before the exit, where Mono may still fail finalizing a form the test left.
            Console.WriteLine(ProgramFolder.PassedLine);
            // Forms left open are disposed here: Mono fails when it finalizes them at exit.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList()) form.Dispose();
            return 0;
        }
        catch (Exception e)
        {
            Console.Error.WriteLine((e.InnerException ?? e).ToString());
            return 1;
        }
    }
}
