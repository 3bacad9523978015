using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>
    /// Lists the saved bookmarks (Bookmarks\bookmark.txt beside the exe: index|upper folder|lower folder).
    /// A double-click opens one: once the main window has closed and saved its own settings, the
    /// bookmark's settings and tree files (Bookmarks\TurboBrowser.N, Nodes1.N, Nodes2.N) take their
    /// place and the program starts again from them.
    /// </summary>
    public class frmBookmarks : Form
    {
        public frmBookmarks()
        {
            ListBox lstBookmarks = new ListBox { Dock = DockStyle.Fill };
            Controls.Add(lstBookmarks);
            ClientSize = new System.Drawing.Size(500, 300);
            Text = "Bookmarks";
            Load += delegate
            {
                string sFile = Application.StartupPath + "\\Bookmarks\\bookmark.txt";
                if (File.Exists(sFile)) lstBookmarks.Items.AddRange(File.ReadAllLines(sFile));
            };
            lstBookmarks.DoubleClick += delegate
            {
                if (lstBookmarks.SelectedItem == null) return;
                string sIndex = lstBookmarks.SelectedItem.ToString().Split('|')[0];
                Close();
                // The main window is closed once this dialog's own loop is over: on Mono an exit
                // from inside it ends that loop alone.
                Timer timer = new Timer { Interval = 1 };
                timer.Tick += delegate
                {
                    timer.Stop();
                    Application.OpenForms[0].Close();
                    File.Copy("Bookmarks\\TurboBrowser." + sIndex, Application.StartupPath + "\\TurboBrowser.cfg", true);
                    File.Copy("Bookmarks\\Nodes1." + sIndex, Application.StartupPath + "\\Nodes1.txt", true);
                    File.Copy("Bookmarks\\Nodes2." + sIndex, Application.StartupPath + "\\Nodes2.txt", true);
                    Process.Start(Application.ExecutablePath);
                };
                timer.Start();
            };
        }
    }
}
