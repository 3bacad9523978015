/*
 * Keeps the prompt's title, default text and last answer in static fields, so one InputBx call
 * before the dialog opens sets the prompt and a second call after it closes collects the result.
 * Load copies the stored title and text into the form and presets bCancel to true, so only the OK
 * button clears it and any other way of closing counts as a cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CD_Library
{
    // The input box. The caller calls InputBx(title, input) to set up the prompt and the default
    // text, shows the dialog, then reads bCancel and, after OK, calls InputBx again for the answer.
    public class frmInputBox : Form
    {
        public static bool bCancel;
        private static string sTitle = "";
        private static string sText = "";
        /// <summary>
        /// Only OK sets this, and the next InputBx call clears it. It makes that call return the
        /// typed text instead of storing its own arguments.
        /// </summary>
        private static bool bAnswered;

        private Label lblPrompt = new Label();
        private TextBox txtInput = new TextBox();
        private Button btnOK = new Button();
        private Button btnCancel = new Button();

        public frmInputBox()
        {
            lblPrompt.SetBounds(10, 10, 370, 20);
            txtInput.SetBounds(10, 35, 370, 20);
            btnOK.SetBounds(220, 65, 75, 25);
            btnOK.Text = "OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.SetBounds(305, 65, 75, 25);
            btnCancel.Text = "Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            Controls.AddRange(new Control[] { lblPrompt, txtInput, btnOK, btnCancel });
            ClientSize = new Size(390, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Load += new EventHandler(frmInputBox_Load);
        }

        public static string InputBx(string sNewTitle, string sInput)
        {
            // Example: after OK with "typed", InputBx("Prompt?", "default") skips this block and
            // returns "typed". After Cancel the flag is still false, so the new title and default
            // replace the old ones.
            if (!bAnswered)
            {
                sTitle = sNewTitle;
                sText = sInput;
            }
            bAnswered = false;
            return sText;
        }

        private void frmInputBox_Load(object sender, EventArgs e)
        {
            bCancel = true;
            Text = sTitle;
            lblPrompt.Text = sTitle;
            txtInput.Text = sText;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            sText = txtInput.Text;
            bCancel = false;
            bAnswered = true;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            bCancel = true;
            Close();
        }
    }
}
