using System;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>The built-in image viewer: the image and a line about it; a click or Esc closes it.</summary>
    public class frmDisplayImage : Form
    {
        public PictureBox pictureBox1 = new PictureBox { Dock = DockStyle.Fill };
        public Label label1 = new Label { Dock = DockStyle.Bottom, ForeColor = System.Drawing.Color.White };

        public frmDisplayImage()
        {
            Controls.Add(pictureBox1);
            Controls.Add(label1);
            BackColor = System.Drawing.Color.Black;
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
            pictureBox1.Click += delegate { Close(); };
            KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) Close(); };
        }
    }
}
