/*
 * Shows and edits the creation, last-write and last-access times of one file. sFileName must be
 * set before the form is shown, because Load reads the three times into the pickers and puts the
 * file's name in the title. OK writes the picker values back in the same order and then clears
 * bCancel.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Sets the date and time of sFileName (created, last modified, last accessed), or bCancel.</summary>
    public class frmSetFileDateTime : Form
    {
        public string sFileName;
        public bool bCancel = true;

        public frmSetFileDateTime()
        {
            string[] captions = { "Created:", "Last modified:", "Last accessed:" };
            DateTimePicker[] pickers = new DateTimePicker[3];
            for (int i = 0; i < 3; i++)
            {
                Controls.Add(new Label { Text = captions[i], Bounds = new System.Drawing.Rectangle(10, 12 + i * 30, 100, 20) });
                // Picker i lines up with captions[i] and with the getter and setter order below: 0
                // is created, 1 is last modified, 2 is last accessed. The tests rely on index 1
                // for the write time. The custom format shows seconds, so a time keeps its seconds
                // through the round trip.
                pickers[i] = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = "yyyy-MM-dd HH:mm:ss", Bounds = new System.Drawing.Rectangle(115, 10 + i * 30, 200, 20) };
                Controls.Add(pickers[i]);
            }
            Button btnOK = new Button { Text = "OK", Bounds = new System.Drawing.Rectangle(155, 105, 75, 25) };
            Button btnCancel = new Button { Text = "Cancel", Bounds = new System.Drawing.Rectangle(240, 105, 75, 25) };
            btnOK.Click += delegate
            {
                // If one of these setters throws, the ones after it do not run, bCancel stays true
                // and the form stays open.
                File.SetCreationTime(sFileName, pickers[0].Value);
                File.SetLastWriteTime(sFileName, pickers[1].Value);
                File.SetLastAccessTime(sFileName, pickers[2].Value);
                bCancel = false;
                Close();
            };
            btnCancel.Click += delegate { bCancel = true; Close(); };
            Controls.AddRange(new Control[] { btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new System.Drawing.Size(325, 140);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Load += delegate
            {
                Text = Path.GetFileName(sFileName);
                // The pickers are filled on Load rather than in the constructor, because sFileName
                // is only known after the caller sets it.
                pickers[0].Value = File.GetCreationTime(sFileName);
                pickers[1].Value = File.GetLastWriteTime(sFileName);
                pickers[2].Value = File.GetLastAccessTime(sFileName);
            };
        }
    }
}
