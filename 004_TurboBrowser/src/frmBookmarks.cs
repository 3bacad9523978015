using System;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Lists the saved bookmarks (Bookmarks\bookmark.txt beside the exe: index|upper folder|lower folder).</summary>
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
        }
    }
}
