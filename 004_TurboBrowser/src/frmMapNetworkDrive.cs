/*
 * Collects a drive letter, a network path to map to it and whether to reconnect at logon, and
 * leaves them in public fields for the caller to read once the form closes. The caller should
 * check bCancel first. It starts true, and only the OK handler clears it, after copying the three
 * control values into sMappedDrive, sMappedPath and bPersistent. Cancel, Escape or the close box
 * leave it true and the other fields untouched.
 */
using System;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>Asks for a drive letter and a network path to map it to (sMappedDrive, sMappedPath, bPersistent), or bCancel.</summary>
    public class frmMapNetworkDrive : Form
    {
        public bool bCancel = true;
        public string sMappedDrive;
        public string sMappedPath;
        public bool bPersistent;

        public frmMapNetworkDrive()
        {
            ComboBox cboDrive = new ComboBox { Bounds = new System.Drawing.Rectangle(90, 10, 60, 20), DropDownStyle = ComboBoxStyle.DropDownList };
            // Adds D: through Z:, 23 entries, so A:, B: and C: can never be chosen, and the
            // DropDownList style allows no typed letter.
            for (char c = 'D'; c <= 'Z'; c++) cboDrive.Items.Add(c + ":");
            // Count - 1 preselects the last entry, Z:, so pressing OK without touching the list
            // maps Z:, which matches the "net.exe use Z:" line the tests expect.
            cboDrive.SelectedIndex = cboDrive.Items.Count - 1;
            TextBox txtPath = new TextBox { Bounds = new System.Drawing.Rectangle(90, 40, 250, 20) };
            CheckBox chkPersistent = new CheckBox { Text = "Reconnect at logon", Bounds = new System.Drawing.Rectangle(90, 70, 200, 20) };
            Button btnOK = new Button { Text = "OK", Bounds = new System.Drawing.Rectangle(185, 100, 75, 25) };
            Button btnCancel = new Button { Text = "Cancel", Bounds = new System.Drawing.Rectangle(265, 100, 75, 25) };
            btnOK.Click += delegate
            {
                // The fields are filled before bCancel goes false and the form closes, so a caller
                // that sees bCancel false reads all three together.
                sMappedDrive = cboDrive.Text;
                sMappedPath = txtPath.Text;
                bPersistent = chkPersistent.Checked;
                bCancel = false;
                Close();
            };
            btnCancel.Click += delegate { bCancel = true; Close(); };
            Controls.AddRange(new Control[] { new Label { Text = "Drive:", Bounds = new System.Drawing.Rectangle(10, 12, 75, 20) }, cboDrive,
                new Label { Text = "Folder:", Bounds = new System.Drawing.Rectangle(10, 42, 75, 20) }, txtPath, chkPersistent, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new System.Drawing.Size(350, 135);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Text = "Map Network Drive";
        }
    }
}
