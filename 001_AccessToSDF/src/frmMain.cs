/*
 * Lets the user pick an Access database and an SDF file, then starts an external converter from
 * the program's own folder through cmd, passing both paths. Paths, window position, first-run date
 * and registration date share one hashtable, hshCFGItems, which is read from a config file on Load
 * and written back on first run, on closing and after registration. Load must set sPath and fill
 * the table before anything else, because Export, the dialogs and the evaluation check all read
 * from them. Running with the argument "1" exports and exits without user input.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;

namespace AccessToSDF
{
	public partial class frmMain : System.Windows.Forms.Form
	{
        /// <summary>
        /// Folder of the running executable, set in Load; the converter path is built from it.
        /// </summary>
        private string sPath;
        /// <summary>
        /// Holds the config keys "Access File", "SDF File", "Access2007", "RegDate", "FirstRun",
        /// "Left" and "Top", all stored as strings.
        /// </summary>
        private Hashtable hshCFGItems = new Hashtable();

		/// <summary>
		/// Registration succeeds only when the typed code equals this string exactly
		/// (case-sensitive).
		/// </summary>
		private string sREGCODE = "REGISTRATION_CODE_PLACEHOLDER";
        string sCFGFileName = "c:\\windows\\AccessToSDF.cfg";

		string sProgramName = "Access To SDF";
		string sVersion = "1.1";

		public frmMain()
		{
			InitializeComponent();
		}

		private void btnExport_Click(object sender, System.EventArgs e)
		{
			// With /k the console stays open after the converter ends, so its output can be read.
			// Quotes typed in the boxes are stripped and each path is re-quoted so spaces survive.
			// The whole command gets an extra outer pair of quotes because cmd removes the first
			// and last quote of a quoted command, e.g. /k ""C:\App\DataPortCmd.exe" ... /ld="D:\a
			// b.accdb" ... /ae ".
			Process newProcess = new Process();
			newProcess.EnableRaisingEvents=false;
			newProcess.StartInfo.FileName = "cmd";
			string sArgs = "/k \"\"" + sPath + "\\DataPortCmd.exe\" /v /le=a2007 /ld=" + '"' + txtAccessFile.Text.Replace("\"", "") + '"' + " /sF=" + '"' + txtSDFFile.Text.Replace("\"", "") + '"' + " /ae \"";
            newProcess.StartInfo.Arguments = sArgs;
			
			newProcess.Start();

		}

		private void btnSelectAccessFile_Click(object sender, System.EventArgs e)
        {
            // The starting folder comes from the saved config value, not from the text box, so an
            // unsaved edit does not move the dialog.
            string sCurDir = Path.GetDirectoryName(hshCFGItems["Access File"].ToString());
            OpenFileDialog dlgOpen = new OpenFileDialog();

			dlgOpen.Filter = "Access files (*.mdb)|*.mdb|Access 2007 files (*.accdb)|*.accdb|All files (*.*)|*.*" ;
            dlgOpen.InitialDirectory = sCurDir;
			// FilterIndex is 1-based; 2 preselects the .accdb filter.
			dlgOpen.FilterIndex = 2 ;
			dlgOpen.Title = "Select Access File";

			if(dlgOpen.ShowDialog() == DialogResult.OK)
			{
				txtAccessFile.Text = dlgOpen.FileName;
				// The command shown names the chosen file, as the check box's handler builds it.
				chkAccess2007_CheckedChanged(sender, e);
			}

		}

		private void chkAccess2007_CheckedChanged(object sender, System.EventArgs e)
		{
            // Builds only the preview text; Export assembles its own arguments, so a change to the
            // command must be made in both places.
            txtCommandLine.Text = sPath + "\\DataPortCmd.exe /v /le=a2007 /ld=" + '"' + txtAccessFile.Text + '"' + " /sF=" + txtSDFFile.Text + " /ae";		}

		private void btnSelectSDFFile_Click(object sender, System.EventArgs e)
		{
            string sCurDir = Path.GetDirectoryName(hshCFGItems["SDF File"].ToString());
            SaveFileDialog dlgSave = new SaveFileDialog();

			dlgSave.Filter = "SDF files (*.sdf)|*.sdf" ;
            dlgSave.InitialDirectory = sCurDir;
			dlgSave.FilterIndex = 2 ;
			dlgSave.Title = "Select SDF File";

			if(dlgSave.ShowDialog() == DialogResult.OK)
			{
				txtSDFFile.Text = dlgSave.FileName;
			}
		
		}

		private void frmMain_Load(object sender, System.EventArgs e)
		{
            string sFullPath = Application.ExecutablePath;
            sPath = Path.GetDirectoryName(sFullPath);

            if (File.Exists(sCFGFileName))
            {
                // Without a "FirstRun" entry in the file, the branch below treats this as a first
                // run.
                CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "read");
            }
            else
            {
                // Defaults for a missing config; they contain no "FirstRun", so SaveConfig runs
                // below and creates the file.
                hshCFGItems["Access File"] = "C:\\AccessToSDF\\PDB_DB.accdb";
                hshCFGItems["SDF File"] = "c:\\PDB_DB.sdf";
                hshCFGItems["Access2007"] = "true";
                hshCFGItems["RegDate"] = "";
            }

            txtAccessFile.Text = hshCFGItems["Access File"].ToString();
            txtSDFFile.Text = hshCFGItems["SDF File"].ToString();

            txtCommandLine.Text = txtSDFFile.Text + "/le=a2007 /ae";

            // SaveConfig stamps "FirstRun" with the current time and writes it, starting the
            // 30-day evaluation.
            if (hshCFGItems["FirstRun"] == null)
            {
                SaveConfig();
            }
            else
            {
                GetRegInfo(); //check for progaram registration and expiration
            }

            string[] args = Environment.GetCommandLineArgs();

            if (args.Length > 1)
            {
                // args[0] is the executable path, so args[1] is the first real argument.
                switch (args[1])
                {
                    case "1":
                        btnExport.PerformClick();
                        Application.Exit();
                        break;
                }
            }
            else
            {
                // Convert.ToInt32(null) returns 0, so a missing position places the form at the
                // top-left corner.
                this.Left = Convert.ToInt32(hshCFGItems["Left"]);
                this.Top = Convert.ToInt32(hshCFGItems["Top"]);
            }
        }

        private void GetRegInfo()
        {
            string sRegDate = hshCFGItems["RegDate"].ToString();
            
            if (sRegDate == "")
            {
                // TimeSpan.Days counts whole days only: 30 days 23 hours still gives 30 and
                // passes; at 31 the evaluation ends. After 12 days the message reads "18 days
                // remained."
                DateTime dt1 = Convert.ToDateTime(hshCFGItems["FirstRun"]);
                DateTime dt2 = System.DateTime.Now;
                TimeSpan ts = dt2 - dt1;

                if (ts.Days > 30)
                {
                    MessageBox.Show("Evaluation period has expired.  Please register " + '"' + sProgramName + " " + sVersion + '"' + "!", "EXPIRED EVALUATION VERSION!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    // Offers the registration prompt before exiting; a correct code restarts the
                    // program.
                    registerToolStripMenuItem.PerformClick();
                    Application.Exit();
                    return;
                }
                MessageBox.Show((30 - ts.Days).ToString() + " days remained.", sProgramName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                this.Text = sProgramName + " " + sVersion + " [TRIAL VERSION]";
            }
            else
            {
                this.Text = sProgramName + " " + sVersion + " [REGISTERED]";
            }
        }


		private void exitToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			Application.Exit();
		}

		private void frmMain_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			SaveConfig();

		}

		private void SaveConfig()
		{
            // Position and paths are saved on every call, but "FirstRun" is set only once, so the
            // evaluation start date never moves.
            hshCFGItems["Left"] = Convert.ToString(this.Left);
            hshCFGItems["Top"] = Convert.ToString(this.Top);

            hshCFGItems["Access File"] = txtAccessFile.Text;
            hshCFGItems["SDF File"] = txtSDFFile.Text;

            if (hshCFGItems["FirstRun"] == null)
            {
                hshCFGItems["FirstRun"] = System.DateTime.Now.ToString();
            }

            CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
        }

		private void registerToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			string sRegCode = InputBox("Please enter registration code?","");
			if (sRegCode == null || sRegCode == "")
			{
				return;
			}

			if (sRegCode == sREGCODE)
			{

                MessageBox.Show("Thank you for registering.", "REGISTRATION SUCCESFUL", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                hshCFGItems["RegDate"] = System.DateTime.Now.ToString();

                // The new instance then reruns Load, which finds "RegDate" and shows the
                // registered title.
                SaveConfig();

                Process newProcess = new Process();
				newProcess.EnableRaisingEvents=false;
				newProcess.StartInfo.FileName = Application.ExecutablePath;
				newProcess.Start();
				
				Application.Exit();
			}
			else
			{
                MessageBox.Show("Wrong Registration Code!", "SORRY!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		/// <summary>
		/// Returns "" when the input form sets its static bCancel flag; otherwise it returns
		/// InputBx's result, read after the dialog closes.
		/// </summary>
		private static string InputBox(string sTitle, string sInput)
		{
			CD_Library.frmInputBox frmInput = new CD_Library.frmInputBox();
			string sReturn = CD_Library.frmInputBox.InputBx(sTitle, sInput);
			frmInput.ShowDialog();
			if (CD_Library.frmInputBox.bCancel == true)
			{
				sReturn = "";
			}
			else
			{
				sReturn = CD_Library.frmInputBox.InputBx(sTitle, sInput);
			}
			return sReturn;
		}

		private void frmMain_Activated(object sender, System.EventArgs e)
		{
			// A focused button responds to Enter, so pressing Enter runs the export.
			btnExport.Focus();
		}

		private void purchaseToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			Process newProcess = new Process();
			newProcess.EnableRaisingEvents=false;
			// A web address is not an executable; Process.Start opens it through the shell's
			// associated handler.
			newProcess.StartInfo.FileName = "www.vendor.example/pocketdb.html";
			newProcess.Start();
		}



    }
}
