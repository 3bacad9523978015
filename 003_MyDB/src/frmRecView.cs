using System;
using System.Drawing;
using System.Windows.Forms;

namespace MyDB
{
    /// <summary>
    /// The record view: frmMain adds a label and an editor per field from y = 75 down and shows it.
    /// Above them are OK and Cancel (bOK) and the six layout values (field height, field-name
    /// width, field-name X, Y step, memo width, memo lines), read back after either button. The
    /// window's size comes in and goes back out through sWidth and sHeight.
    /// </summary>
    public class frmRecView : Form
    {
        public string sWidth, sHeight, sFieldHeight, sFieldnameWidth, sFieldNameX, sFieldYD, sMemoWidth, sMemoNumLines;
        public bool bOK;

        private readonly NumericUpDown[] nudLayout = new NumericUpDown[6];

        public frmRecView()
        {
            string[] captions = { "Height", "Name width", "Name X", "Y step", "Memo width", "Memo lines" };
            for (int i = 0; i < 6; i++)
            {
                Controls.Add(new Label { Text = captions[i], Bounds = new Rectangle(10 + i * 68, 5, 66, 15) });
                nudLayout[i] = new NumericUpDown { Maximum = 2000, Bounds = new Rectangle(10 + i * 68, 22, 60, 20) };
                Controls.Add(nudLayout[i]);
            }
            Button btnOK = new Button { Text = "OK", Bounds = new Rectangle(10, 46, 75, 25) };
            Button btnCancel = new Button { Text = "Cancel", Bounds = new Rectangle(90, 46, 75, 25) };
            btnOK.Click += delegate { bOK = true; Close(); };
            btnCancel.Click += delegate { Close(); };
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            AutoScroll = true;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Record";
            // The form is shown again for each record, so this runs at every showing.
            VisibleChanged += delegate
            {
                if (!Visible) return;
                bOK = false;
                Size = new Size(Convert.ToInt32(sWidth), Convert.ToInt32(sHeight));
                string[] values = { sFieldHeight, sFieldnameWidth, sFieldNameX, sFieldYD, sMemoWidth, sMemoNumLines };
                for (int i = 0; i < 6; i++) nudLayout[i].Value = Convert.ToInt32(values[i]);
            };
            FormClosing += delegate
            {
                sWidth = Width.ToString();
                sHeight = Height.ToString();
                sFieldHeight = nudLayout[0].Value.ToString();
                sFieldnameWidth = nudLayout[1].Value.ToString();
                sFieldNameX = nudLayout[2].Value.ToString();
                sFieldYD = nudLayout[3].Value.ToString();
                sMemoWidth = nudLayout[4].Value.ToString();
                sMemoNumLines = nudLayout[5].Value.ToString();
            };
        }
    }
}
