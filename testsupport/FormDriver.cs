using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

// Drives the programs' forms from the tests: reads their controls, answers the modal windows they
// open, and gives each test a folder of its own as the working directory.
static class FormDriver
{
    public static T Get<T>(object owner, string name)
    {
        Type type = owner as Type ?? owner.GetType();
        for (; type != null; type = type.BaseType)
        {
            FieldInfo field = type.GetField(name, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
            if (field != null)
                return (T)field.GetValue(owner is Type ? null : owner);
        }
        throw new MissingFieldException(owner.ToString(), name);
    }

    public static void Set(object owner, string name, object value)
    {
        owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(owner, value);
    }

    public static object Call(object owner, string name, params object[] args)
    {
        MethodInfo method = owner.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
        try { return method.Invoke(owner, args); }
        catch (TargetInvocationException e) { throw e.InnerException; }
    }

    // Texts of every modal window answered so far: the caption, then the message or the prompt.
    public static readonly List<string> Seen = new List<string>();

    // Answers the modal windows that open next, one answer each in turn: an answer names the
    // button to press ("OK", "Cancel", "Yes", ...), "Close" closes the window, and "=text" types
    // text into the window's box (a file dialog's file name) and presses its accept button.
    public static void Answer(params string[] answers)
    {
        int next = 0;
        Form seenLast = null;
        // Windows open now are not ours to answer; a hidden one (a dialog shown again) is.
        HashSet<Form> known = new HashSet<Form>(Application.OpenForms.Cast<Form>().Where(f => f.Visible));
        Timer timer = new Timer { Interval = 100 };
        timer.Tick += delegate
        {
            // Only the window on top is answered, and only by an answer that fits it (a box to
            // type in, a button of that name): until then it waits, as a window it opens may be
            // the one meant.
            Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            // A window under a modal one of its own is disabled until that one has closed; and one
            // is answered at the second tick that finds it, when it is done showing.
            if (dialog == null || known.Contains(dialog) || !dialog.Enabled || dialog != seenLast)
            {
                seenLast = dialog;
                return;
            }
            string answer = answers[next];
            Control target = answer.StartsWith("=")
                ? (Control)All<TextBox>(dialog).FirstOrDefault() ?? All<ComboBox>(dialog).FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown)
                : All<Button>(dialog).FirstOrDefault(b => b.Text.Replace("&", "") == answer);
            if (target == null && answer != "Close") return;
            known.Add(dialog);
            // Once closed it may be shown again (a common dialog is one form), to be answered anew.
            dialog.VisibleChanged += delegate { if (!dialog.Visible) known.Remove(dialog); };
            Seen.Add(dialog.Text + "|" + MessageOf(dialog));
            if (++next == answers.Length) timer.Stop();
            // The answer runs after this tick, so a window that it opens is answered in turn.
            if (answer == "Close")
                dialog.BeginInvoke(new MethodInvoker(dialog.Close));
            else if (answer.StartsWith("="))
            {
                target.Text = answer.Substring(1);
                dialog.BeginInvoke(new MethodInvoker(dialog.AcceptButton.PerformClick));
            }
            else
                dialog.BeginInvoke(new MethodInvoker(((Button)target).PerformClick));
        };
        timer.Start();
    }

    // Acts on the next dialog of type T that is shown (the action closes it).
    public static void WhenShown<T>(Action<T> act) where T : Form
    {
        Timer timer = new Timer { Interval = 100 };
        timer.Tick += delegate
        {
            T dialog = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
            if (dialog == null) return;
            timer.Stop();
            dialog.BeginInvoke(new MethodInvoker(() => act(dialog)));
        };
        timer.Start();
    }

    static string MessageOf(Form dialog)
    {
        FieldInfo text = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
        return text != null ? (string)text.GetValue(dialog) : string.Join("|", All<Label>(dialog).Select(l => l.Text));
    }

    public static IEnumerable<T> All<T>(Control parent) where T : Control
    {
        foreach (Control c in parent.Controls)
        {
            if (c is T t) yield return t;
            foreach (T inner in All<T>(c)) yield return inner;
        }
    }

    // A new empty folder made the working directory; Dispose goes back and deletes it.
    public sealed class Folder : IDisposable
    {
        readonly string previous = Environment.CurrentDirectory;
        public readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "test-" + Guid.NewGuid().ToString("N"));

        public Folder()
        {
            Directory.CreateDirectory(Path);
            Environment.CurrentDirectory = Path;
            Seen.Clear();
        }

        public void Dispose()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
            Application.DoEvents();
            Environment.CurrentDirectory = previous;
            Directory.Delete(Path, true);
        }
    }

    // Waits up to ten seconds for a condition that another process brings about.
    public static bool WaitFor(Func<bool> condition)
    {
        Stopwatch watch = Stopwatch.StartNew();
        while (!condition() && watch.ElapsedMilliseconds < 10000)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(100);
        }
        return condition();
    }
}
