using System;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Asks a question about one file of many: sAnswer is "Yes", "YesToAll", "No" or "Abort".</summary>
    public class frmYesNoYesToAllAbort : Form
    {
        public Label lblMessage = new Label();
        public string sAnswer = "Abort";

        public frmYesNoYesToAllAbort()
        {
            // The message grows to its text (the two files' details), and the buttons stay below it.
            lblMessage.Location = new System.Drawing.Point(10, 10);
            lblMessage.AutoSize = true;
            lblMessage.MaximumSize = new System.Drawing.Size(410, 0);
            Controls.Add(lblMessage);
            string[] answers = { "Yes", "YesToAll", "No", "Abort" };
            string[] captions = { "Yes", "Yes to All", "No", "Abort" };
            for (int i = 0; i < answers.Length; i++)
            {
                string sThis = answers[i];
                Button btn = new Button { Text = captions[i], Bounds = new System.Drawing.Rectangle(10 + i * 105, 80, 95, 25) };
                btn.Click += delegate { sAnswer = sThis; Close(); };
                Controls.Add(btn);
            }
            ClientSize = new System.Drawing.Size(430, 115);
            Load += delegate
            {
                foreach (Control c in Controls) if (c is Button) c.Top = Math.Max(80, lblMessage.Bottom + 10);
                ClientSize = new System.Drawing.Size(430, Math.Max(115, lblMessage.Bottom + 45));
            };
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Turbo Browser";
        }
    }
}
