/*
 * Shows the icon associated with a file in a small fixed dialog and can write it out as an .ico
 * file named after that file. The file is taken from sDLLEXEName or picked when the form first
 * appears. The Shown handler loads the icon into a local that the Save handler later writes.
 * bCancel stays true unless a save finishes.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace IconExtractorApp
{
    /// <summary>
    /// Extracts the icon of sDLLEXEName: shows it and saves it as an .ico file beside the file
    /// (bCancel false once saved).
    /// </summary>
    public class Form1 : Form
    {
        public bool bRegister;
        public string sDLLEXEName;
        public bool bCancel = true;

        public Form1()
        {
            PictureBox pctIcon = new PictureBox { Bounds = new Rectangle(10, 10, 48, 48), SizeMode = PictureBoxSizeMode.CenterImage };
            Button btnSave = new Button { Text = "Save Icon", Bounds = new Rectangle(70, 20, 90, 25) };
            Button btnClose = new Button { Text = "Close", Bounds = new Rectangle(170, 20, 75, 25) };
            Icon icon = null;
            btnSave.Click += delegate
            {
                // Path.ChangeExtension with null drops the extension, so C:\App\tool.exe gives
                // C:\App\tool.ico; File.Create replaces any existing file of that name.
                using (FileStream stream = File.Create(Path.ChangeExtension(sDLLEXEName, null) + ".ico"))
                {
                    icon.Save(stream);
                }
                // This runs only after the stream is written and disposed, so a save that throws
                // leaves bCancel true.
                bCancel = false;
                Close();
            };
            btnClose.Click += delegate { Close(); };
            Controls.AddRange(new Control[] { pctIcon, btnSave, btnClose });
            ClientSize = new Size(255, 70);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Text = "Icon Extractor";
            Shown += delegate
            {
                // Opened from the tool bar, no file is given: it is chosen here.
                if (sDLLEXEName == null)
                {
                    OpenFileDialog dlg = new OpenFileDialog { Title = "Extract icons from?" };
                    if (dlg.ShowDialog() != DialogResult.OK)
                    {
                        Close();
                        return;
                    }
                    sDLLEXEName = dlg.FileName;
                }
                Text = "Icon Extractor - " + Path.GetFileName(sDLLEXEName);
                // The icon goes into the local shared with the Save handler, which writes this
                // same object.
                icon = Icon.ExtractAssociatedIcon(sDLLEXEName);
                pctIcon.Image = icon.ToBitmap();
            };
        }
    }
}
