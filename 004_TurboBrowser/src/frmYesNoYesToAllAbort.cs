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
            lblMessage.SetBounds(10, 10, 410, 60);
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
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Turbo Browser";
        }
    }
}
