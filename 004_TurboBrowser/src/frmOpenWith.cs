/*
 * Lets the user type a program, or browse to one, to open sFileName with, and leaves the choice in
 * sProgramName and the outcome in bCancel. The caller sets sFileName before showing the form,
 * because the Load handler builds the title from it.
 */
using System;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Asks which program opens sFileName: sProgramName, or bCancel.</summary>
    public class frmOpenWith : Form
    {
        public string sFileName;
        public string sProgramName;
        public bool bCancel = true;

        private TextBox txtProgram = new TextBox();

        public frmOpenWith()
        {
            Label lbl = new Label { Text = "Open with program:", Bounds = new System.Drawing.Rectangle(10, 10, 300, 20) };
            txtProgram.SetBounds(10, 35, 300, 20);
            Button btnBrowse = new Button { Text = "...", Bounds = new System.Drawing.Rectangle(315, 33, 30, 24) };
            Button btnOK = new Button { Text = "OK", Bounds = new System.Drawing.Rectangle(185, 70, 75, 25) };
            Button btnCancel = new Button { Text = "Cancel", Bounds = new System.Drawing.Rectangle(270, 70, 75, 25) };
            btnBrowse.Click += delegate
            {
                OpenFileDialog dlg = new OpenFileDialog { Title = "Open With" };
                // The box changes only when the file dialog returns OK; cancelling the browse
                // keeps whatever was typed.
                if (dlg.ShowDialog() == DialogResult.OK) txtProgram.Text = dlg.FileName;
            };
            // OK with an empty box counts as a cancel, so bCancel is false only when some program
            // text was entered.
            btnOK.Click += delegate { sProgramName = txtProgram.Text; bCancel = sProgramName == ""; Close(); };
            btnCancel.Click += delegate { bCancel = true; Close(); };
            Controls.AddRange(new Control[] { lbl, txtProgram, btnBrowse, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new System.Drawing.Size(355, 105);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Load += delegate { Text = "Open With - " + sFileName; };
        }
    }
}
