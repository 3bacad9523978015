/*
 * A dialog that shows file details and lets four checkboxes set the file's Read-only, Hidden,
 * Archive and System flags. The label and checkboxes are public so they can be filled before the
 * dialog is shown. OK rewrites the flags and closes; Cancel closes with nothing changed.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Shows a file's details and attributes; OK applies the attributes checked.</summary>
    public class frmFileAttributes : Form
    {
        public string sFullFileName;
        public CheckBox chkReadOnly = new CheckBox { Text = "Read-only", Bounds = new System.Drawing.Rectangle(10, 170, 100, 20) };
        public CheckBox chkHidden = new CheckBox { Text = "Hidden", Bounds = new System.Drawing.Rectangle(115, 170, 100, 20) };
        public CheckBox chkArchive = new CheckBox { Text = "Archive", Bounds = new System.Drawing.Rectangle(10, 195, 100, 20) };
        public CheckBox chkSystem = new CheckBox { Text = "System", Bounds = new System.Drawing.Rectangle(115, 195, 100, 20) };
        public Label lblFileInfo = new Label { Bounds = new System.Drawing.Rectangle(10, 10, 360, 150) };

        public frmFileAttributes()
        {
            Button btnOK = new Button { Text = "OK", Bounds = new System.Drawing.Rectangle(210, 225, 75, 25) };
            Button btnCancel = new Button { Text = "Cancel", Bounds = new System.Drawing.Rectangle(295, 225, 75, 25) };
            btnOK.Click += delegate
            {
                // Clears only these four bits and keeps every other attribute, e.g. a Hidden,
                // Compressed file with only Read-only checked becomes Read-only, Compressed.
                FileAttributes attributes = File.GetAttributes(sFullFileName) & ~(FileAttributes.ReadOnly | FileAttributes.Hidden | FileAttributes.Archive | FileAttributes.System);
                if (chkReadOnly.Checked) attributes |= FileAttributes.ReadOnly;
                if (chkHidden.Checked) attributes |= FileAttributes.Hidden;
                if (chkArchive.Checked) attributes |= FileAttributes.Archive;
                if (chkSystem.Checked) attributes |= FileAttributes.System;
                // One call writes the full set, so all four flags change together.
                File.SetAttributes(sFullFileName, attributes);
                Close();
            };
            btnCancel.Click += delegate { Close(); };
            Controls.AddRange(new Control[] { lblFileInfo, chkReadOnly, chkHidden, chkArchive, chkSystem, btnOK, btnCancel });
            // Enter triggers OK and Esc triggers Cancel.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new System.Drawing.Size(380, 260);
            FormBorderStyle = FormBorderStyle.FixedDialog;
        }
    }
}
