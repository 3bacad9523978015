/*
 * A fixed-size dialog whose label text is built from sVersion and sRegister, which must be set
 * before it is shown.
 */
using System;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Shows the program's name, sVersion and sRegister (registered or days left).</summary>
    public class frmAbout : Form
    {
        public string sRegister;
        public string sVersion;

        public frmAbout()
        {
            Label lblText = new Label { Bounds = new System.Drawing.Rectangle(10, 10, 300, 60) };
            Button btnOK = new Button { Text = "OK", Bounds = new System.Drawing.Rectangle(235, 75, 75, 25), DialogResult = DialogResult.OK };
            Controls.AddRange(new Control[] { lblText, btnOK });
            AcceptButton = btnOK;
            ClientSize = new System.Drawing.Size(320, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Text = "About Turbo Browser";
            // The text is built on Load, after the fields have been set, not in the constructor; a
            // null field just leaves an empty line.
            Load += delegate { lblText.Text = "Turbo Browser\n" + sVersion + "\n" + sRegister; };
        }
    }
}
