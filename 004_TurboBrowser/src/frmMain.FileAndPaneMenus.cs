/*
 * Handles the menu, toolbar and status-bar events of the main form, which shows two panes: an
 * upper one built from treeView1, dataGridView1 and toolStripStatusLabel1, and a lower one built
 * from treeView2, dataGridView2 and toolStripStatusLabel2. Most actions come in pairs, one per
 * pane. Each builds a full path from the pane's status label text, and often from the selected
 * row's "File Name" cell. It then renames, creates, links, opens or moves an item and repopulates
 * that pane's grid or tree. Appearance handlers turn stored ARGB and font strings back into
 * values, show a dialog, apply the result to the grid and tree, and write it back into
 * hshCFGItems. Network drive handlers run net.exe hidden and wait for it.
 */
using System;
using System.IO;
using System.Drawing;
using ShellBasics;
using Dolinay;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.ComponentModel;
using System.Management;
using System.Security.Principal;
using IWshRuntimeLibrary;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        private void toolStripMenuItem11_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem12_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem13_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem14_Click(object sender, EventArgs e)
        {
            // Builds the full path of the file selected in the upper grid and passes it to
            // CreateDesktopShortcut. For example, label "C:\Docs" with file "a.txt" gives
            // "C:\Docs\a.txt", while label "C:\" gives "C:\a.txt".
            string sa = null;
            // At least one row must be selected, because SelectedRows[0] throws when the selection
            // is empty.
            string sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

            // A drive root such as "C:\" already ends in a separator, so only other folders get a
            // backslash inserted; this avoids a doubled "\\".
            if (toolStripStatusLabel1.Text.EndsWith(@"\"))
            {
                sa = toolStripStatusLabel1.Text + sFileName;
            }
            else
            {
                sa = toolStripStatusLabel1.Text + @"\" + sFileName;
            }

            // Failures while saving the .lnk are not caught here and pass to the caller.
            CreateDesktopShortcut(sa);
        }

        private void toolStripMenuItem15_Click(object sender, EventArgs e)
        {
            // Mirror of the upper-pane handler, reading dataGridView2 and toolStripStatusLabel2 so
            // the lower pane's selection is linked instead.
            string sa = null;
            string sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();

            if (toolStripStatusLabel2.Text.EndsWith(@"\"))
            {
                sa = toolStripStatusLabel2.Text + sFileName;
            }
            else
            {
                sa = toolStripStatusLabel2.Text + @"\" + sFileName;
            }

            CreateDesktopShortcut(sa);
        }

        /// <summary>
        /// Creates a .lnk on the user's desktop for the full path saFn. The user picks the name,
        /// and the shortcut points at the file with its containing folder as working directory.
        /// saFn must contain a backslash, since both Substring calls depend on LastIndexOf finding
        /// one.
        /// </summary>
        private void CreateDesktopShortcut(string saFn)
        {
            //Initial Shortcut name
            string saFn2 = saFn.Substring(saFn.LastIndexOf(@"\") + 1);
            // Proposed name: for "C:\Docs\a.txt" the name part is "a.txt", so the default is
            // "Shortcut to a.txt".
            string saFn3 = "Shortcut to " + saFn2;
            //Prompt for name
            string sTitle = "Shortcut name?" + '"' + sProgramName + " " + sVersion + '"';
            // The prompt title carries sProgramName and sVersion in double quotes after the
            // question.
            string sSaveFile = InputBox(sTitle, saFn3);
            // A null or empty reply is treated as Cancel, and no shortcut is written.
            if ((sSaveFile != null) && (sSaveFile != ""))
            {
                saFn3 = sSaveFile;
            }
            else
            {
                return;
            }
            //Create work directory
            string saWd = saFn.Substring(0, saFn.LastIndexOf(@"\"));
            //Assign shortcut details
            WshShell = new WshShellClass();
            // The shortcut file is the chosen name plus ".lnk" in the desktop directory, so
            // "Shortcut to a.txt" becomes "<Desktop>\Shortcut to a.txt.lnk". An existing file of
            // that name is overwritten when Save runs.
            IWshRuntimeLibrary.IWshShortcut Shortcut = (IWshRuntimeLibrary.IWshShortcut)WshShell.CreateShortcut(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) + @"\" + saFn3 + ".lnk");
            // Description repeats the shortcut name. The working directory is the target's folder,
            // so "C:\Docs\a.txt" gives "C:\Docs", and a file at a root gives "C:" without a
            // trailing backslash.
            Shortcut.TargetPath = saFn;
            Shortcut.Description = saFn3;
            Shortcut.WorkingDirectory = saWd;
            Shortcut.Save();
        }

        private void toolStripMenuItem16_Click(object sender, EventArgs e)
        {
            // sOldFileName, sFullOldFileName and sFullNewFileName are form fields, so the last
            // rename's paths stay readable elsewhere after this handler returns.
            sOldFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            // When the cell at column index 2 of the grid's first row is null, the name is used
            // alone with no folder prefix. Otherwise the folder from the status label is
            // prepended, as in the shortcut handlers.
            if (dataGridView1[2, 0].Value == null)
            {
                sFullOldFileName = sOldFileName;
            }
            else
            {
                if (toolStripStatusLabel1.Text.EndsWith(@"\"))
                {
                    sFullOldFileName = toolStripStatusLabel1.Text + sOldFileName;
                }
                else
                {
                    sFullOldFileName = toolStripStatusLabel1.Text + @"\" + sOldFileName;
                }
            }
            string sPN = sOldFileName;
            // The current name is offered as the default so the user only edits it. An empty or
            // null reply leaves the file untouched.
            string sNewName = InputBox("New file name?", sPN);
            //Abort if null
            if ((sNewName == null) || (sNewName == ""))
            {
                return;
            }

            // The new path is built under the same test as the old one, so both names are either
            // bare or both carry the pane folder. File.Move therefore only renames within that
            // folder unless the typed name holds its own path.
            if (dataGridView1[2, 0].Value == null)
            {
                sFullNewFileName = sNewName;
            }
            else
            {
                if (toolStripStatusLabel1.Text.EndsWith(@"\"))
                {
                    sFullNewFileName = toolStripStatusLabel1.Text + sNewName;
                }
                else
                {
                    sFullNewFileName = toolStripStatusLabel1.Text + @"\" + sNewName;
                }
            }
            // File.Move throws if the source is gone or the destination already exists. The
            // message box reports either case, and nothing is overwritten.
            try
            {
                //Rename the file
                System.IO.File.Move(sFullOldFileName, sFullNewFileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "Error Renaming File!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // The grid is repopulated whether or not the move succeeded, so it always reflects the
            // disk.
            PopulateGridView1();
        }

        private void toolStripMenuItem17_Click(object sender, EventArgs e)
        {
            // Lower-pane copy of the rename above, using dataGridView2, toolStripStatusLabel2 and
            // PopulateGridView2 but sharing the same old and new name fields.
            sOldFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            if (dataGridView2[2, 0].Value == null)
            {
                sFullOldFileName = sOldFileName;
            }
            else
            {
                if (toolStripStatusLabel2.Text.EndsWith(@"\"))
                {
                    sFullOldFileName = toolStripStatusLabel2.Text + sOldFileName;
                }
                else
                {
                    sFullOldFileName = toolStripStatusLabel2.Text + @"\" + sOldFileName;
                }
            }
            string sPN = sOldFileName;
            string sNewName = InputBox("New file name?", sPN);
            //Abort if null
            if ((sNewName == null) || (sNewName == ""))
            {
                return;
            }

            if (dataGridView2[2, 0].Value == null)
            {
                sFullNewFileName = sNewName;
            }
            else
            {
                if (toolStripStatusLabel2.Text.EndsWith(@"\"))
                {
                    sFullNewFileName = toolStripStatusLabel2.Text + sNewName;
                }
                else
                {
                    sFullNewFileName = toolStripStatusLabel2.Text + @"\" + sNewName;
                }
            }
            try
            {
                //Rename the file
                System.IO.File.Move(sFullOldFileName, sFullNewFileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "Error Renaming File!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            PopulateGridView2();
        }

        private void toolStripMenuItem4_Click(object sender, EventArgs e)
        {
            // Only an explicit Yes runs NamingFilesUsingDTS1. No closes the box without touching
            // any files.
            if (MessageBox.Show("This action is not reversible. Are you sure?", "WARNING!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                NamingFilesUsingDTS1();
            }
        }

        private void toolStripMenuItem6_Click(object sender, EventArgs e)
        {
            // Same confirmation for the lower pane before NamingFilesUsingDTS2 runs.
            if (MessageBox.Show("This action is not reversible. Are you sure?", "WARNING!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                NamingFilesUsingDTS2();
            }
        }

        private void toolStripMenuItem18_Click(object sender, EventArgs e)
        {
            string sIFC = "Folder name:";
            // The prompt starts empty. A null or empty reply cancels before any path is formed.
            string sFolder = InputBox(sIFC, "");

            //Abort if null
            if ((sFolder == null) || (sFolder == ""))
            {
                return;
            }

            // The typed name is always joined with a backslash, so "C:\Docs" plus "New" gives
            // "C:\Docs\New". A name containing backslashes creates nested folders, because
            // CreateDirectory builds every missing level.
            string sNewFolder = toolStripStatusLabel1.Text + @"\" + sFolder;
            //Create directory
            try
            {
                // CreateDirectory does nothing if the folder already exists, so repeating a name
                // is not an error. Restart only runs when creation succeeded.
                System.IO.Directory.CreateDirectory(sNewFolder);
                //Refresh
                Restart();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "ERROR (toolStripMenuItem18_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void toolStripMenuItem19_Click(object sender, EventArgs e)
        {
            string sIFC = "Folder name:";
            string sFolder = InputBox(sIFC, "");

            //Abort if null
            if ((sFolder == null) || (sFolder == ""))
            {
                return;
            }

            // Lower-pane version, rooted at toolStripStatusLabel2's folder.
            string sNewFolder = toolStripStatusLabel2.Text + @"\" + sFolder;
            //Create directory
            try
            {
                System.IO.Directory.CreateDirectory(sNewFolder);
                //Refresh
                Restart();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "ERROR (toolStripMenuItem19_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void toolStripMenuItem27_Click(object sender, EventArgs e)
        {
            string sIFC = "File name:";
            string sFile = InputBox(sIFC, "");
            //Abort if null
            if ((sFile == null) || (sFile == ""))
            {
                return;
            }
            // Path formation matches the folder handler: the pane folder, a backslash, then the
            // typed name.
            string sNewFile = toolStripStatusLabel1.Text + @"\" + sFile;
            // File.Create makes an empty file, but if the name already exists it truncates that
            // file to zero bytes without asking.
            try
            {
                //Create the file
                using (FileStream f = System.IO.File.Create(sNewFile))
                {
                    // The using block disposes the stream at once, releasing the handle so the new
                    // file is not left open while the grid is reloaded.
                    f.Flush();
                }
                // The refresh sits inside the try, so it runs only after the file was created.
                PopulateGridView1();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "ERROR (toolStripMenuItem27_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void toolStripMenuItem28_Click(object sender, EventArgs e)
        {
            string sIFC = "File name:";
            string sFile = InputBox(sIFC, "");
            //Abort if null
            if ((sFile == null) || (sFile == ""))
            {
                return;
            }
            // Lower-pane counterpart, writing into toolStripStatusLabel2's folder and refreshing
            // dataGridView2.
            string sNewFile = toolStripStatusLabel2.Text + @"\" + sFile;
            try
            {
                //Create the file
                using (FileStream f = System.IO.File.Create(sNewFile))
                {
                    f.Flush();
                }
                PopulateGridView2();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "ERROR (toolStripMenuItem28_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void toolStripMenuItem29_Click(object sender, EventArgs e)
        {
            string sa = null;
            // The shared openFileDialog1 is reset on each use: title, an all-files filter and a
            // cleared FileName, so no earlier pick is pre-filled.
            openFileDialog1.Title = "Location of the item?";
            openFileDialog1.Filter = "All files (*.*)|*.*";
            openFileDialog1.FileName = null;
            //Set filter default = All files(*.*)
            openFileDialog1.FilterIndex = 0;
            // RestoreDirectory puts the process's current directory back after the dialog closes,
            // so browsing does not change relative path resolution elsewhere.
            openFileDialog1.RestoreDirectory = true;
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // The code below splits the path at backslashes, as Windows gives it.
                sa = openFileDialog1.FileName.Replace(Path.DirectorySeparatorChar, '\\');
            }
            else
            {
                return;
            }
            // The target's file name, e.g. "a.txt" from "D:\Tools\a.txt", becomes the shortcut's
            // Description, while the editable display name starts as "Shortcut to a.txt".
            string sFileName = sa.Substring(sa.LastIndexOf(@"\") + 1);
            //Initial Shortcut name
            string saFn3 = "Shortcut to " + sa.Substring(sa.LastIndexOf(@"\") + 1);
            //Prompt for name
            string sSaveFile = InputBox("Shortcut name?", saFn3);
            // As on the desktop path, an empty or null reply stops before any .lnk is created.
            if ((sSaveFile != null) && (sSaveFile != ""))
            {
                saFn3 = sSaveFile;
            }
            else
            {
                return;
            }
            //Create work directory
            string saWd = sa.Substring(0, sa.LastIndexOf(@"\"));
            //Assign shortcut details
            WshShell = new WshShellClass();
            IWshRuntimeLibrary.IWshShortcut Shortcut;
            // Unlike CreateDesktopShortcut, this shortcut is saved into the upper pane's current
            // folder, with the same trailing-backslash test used for selected files.
            if (toolStripStatusLabel1.Text.EndsWith(@"\"))
            {
                Shortcut = (IWshRuntimeLibrary.IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel1.Text + saFn3 + ".lnk");
            }
            else
            {
                Shortcut = (IWshRuntimeLibrary.IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel1.Text + @"\" + saFn3 + ".lnk");
            }
            // The target is the file picked in the dialog, and the working directory is that
            // file's folder, not the folder that holds the .lnk.
            Shortcut.TargetPath = sa;
            Shortcut.Description = sFileName;
            Shortcut.WorkingDirectory = saWd;
            Shortcut.Save();
            // The grid is reloaded so the new .lnk appears in the upper pane.
            PopulateGridView1();
        }

        private void toolStripMenuItem30_Click(object sender, EventArgs e)
        {
            string sa = null;
            // Lower-pane copy, saving the .lnk into toolStripStatusLabel2's folder and reloading
            // dataGridView2.
            openFileDialog1.Title = "Location of the item?";
            openFileDialog1.Filter = "All files (*.*)|*.*";
            openFileDialog1.FileName = null;
            //Set filter default = All files(*.*)
            openFileDialog1.FilterIndex = 0;
            openFileDialog1.RestoreDirectory = true;
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // The code below splits the path at backslashes, as Windows gives it.
                sa = openFileDialog1.FileName.Replace(Path.DirectorySeparatorChar, '\\');
            }
            else
            {
                return;
            }
            string sFileName = sa.Substring(sa.LastIndexOf(@"\") + 1);
            //Initial Shortcut name
            string saFn3 = "Shortcut to " + sa.Substring(sa.LastIndexOf(@"\") + 1);
            //Prompt for name
            string sSaveFile = InputBox("Shortcut name?", saFn3);
            if ((sSaveFile != null) && (sSaveFile != ""))
            {
                saFn3 = sSaveFile;
            }
            else
            {
                return;
            }
            //Create work directory
            string saWd = sa.Substring(0, sa.LastIndexOf(@"\"));
            //Assign shortcut details
            WshShell = new WshShellClass();
            IWshRuntimeLibrary.IWshShortcut Shortcut;
            if (toolStripStatusLabel2.Text.EndsWith(@"\"))
            {
                Shortcut = (IWshRuntimeLibrary.IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel2.Text + saFn3 + ".lnk");
            }
            else
            {
                Shortcut = (IWshRuntimeLibrary.IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel2.Text + @"\" + saFn3 + ".lnk");
            }
            Shortcut.TargetPath = sa;
            Shortcut.Description = sFileName;
            Shortcut.WorkingDirectory = saWd;
            Shortcut.Save();
            PopulateGridView2();
        }

        private void toolStripStatusLabel2_Click(object sender, EventArgs e)
        {
            // Clicking a pane's status label copies its folder path to the clipboard as plain
            // text.
            Clipboard.SetText(toolStripStatusLabel2.Text);
        }

        private void toolStripStatusLabel1_Click(object sender, EventArgs e)
        {
            Clipboard.SetText(toolStripStatusLabel1.Text);
        }

        private void toolStripMenuItem31_Click(object sender, EventArgs e)
        {
            // Move to the lower pane is done as copy then delete, in that order, so the source
            // files are removed only after CopyToLowerFolder has run.
            CopyToLowerFolder();
            // The selected upper files are deleted only while bNoDelete is false when the copy
            // returns.
            if (bNoDelete == false)
            {
                DeleteSelecteFiles1();
            }
        }

        private void toolStripMenuItem32_Click(object sender, EventArgs e)
        {
            // Reverse direction: copy lower selection up, then delete it from the lower pane
            // unless bNoDelete is set.
            CopyToUpperFolder();
            if (bNoDelete == false)
            {
                DeleteSelecteFiles2();
            }
        }

        /// <summary>
        /// Rebuilds the upper pane completely. It clears the nodes, has fe fill treeView1 again,
        /// re-expands it with ExpandNode1, resets the status label to sUpperPaneFolder and reloads
        /// the grid.
        /// </summary>
        private void RefreshTreeView1()
        {
            //Refresh UPPER pane
            treeView1.Nodes.Clear();
            // The Clear comes first so the rebuilt tree starts from no nodes.
            fe.CreateTree(treeView1);
            ExpandNode1();
            //Repopulate...
            toolStripStatusLabel1.Text = sUpperPaneFolder;
            // After the label is reset to sUpperPaneFolder, the grid is repopulated last.
            PopulateGridView1();
        }

        private void RefreshTreeView2()
        {
            //Refresh LOWER pane
            treeView2.Nodes.Clear();
            // Lower-pane equivalent, restoring toolStripStatusLabel2 from sLowerPaneFolder.
            fe.CreateTree(treeView2);
            ExpandNode2();
            //Repopulate...
            toolStripStatusLabel2.Text = sLowerPaneFolder;
            PopulateGridView2();
        }


        private void toolStripMenuItem33_Click(object sender, EventArgs e)
        {
            RefreshTreeView1();
        }

        private void toolStripMenuItem34_Click(object sender, EventArgs e)
        {
            RefreshTreeView2();
        }

        private void toolStripMenuItem35_Click(object sender, EventArgs e)
        {
            string sa = null;
            // The full path is built the same way as for shortcuts: pane folder plus "File Name",
            // with a backslash added unless the folder already ends with one.
            string saFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            if (toolStripStatusLabel1.Text.EndsWith(@"\"))
            {
                sa = toolStripStatusLabel1.Text + saFileName;
            }
            else
            {
                sa = toolStripStatusLabel1.Text + @"\" + saFileName;
            }
            //Get program that  launched it
            frmOpenWith frmOPW = new frmOpenWith();
            // frmOpenWith receives the file's full path before it is shown, and is read only after
            // its modal ShowDialog returns.
            frmOPW.sFileName = sa;
            frmOPW.ShowDialog();
            // Nothing is launched when the dialog sets bCancel. Otherwise the program name chosen
            // there is passed to LaunchObject with the file path.
            if (!frmOPW.bCancel)
            {
                LaunchObject(frmOPW.sProgramName, sa, false);
            }
        }

        private void toolStripMenuItem36_Click(object sender, EventArgs e)
        {
            string sa = null;
            string saFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            if (toolStripStatusLabel2.Text.EndsWith(@"\"))
            {
                sa = toolStripStatusLabel2.Text + saFileName;
            }
            else
            {
                sa = toolStripStatusLabel2.Text + @"\" + saFileName;
            }
            //Get program that  launched it
            frmOpenWith frmOPW = new frmOpenWith();
            // Lower-pane counterpart of Open With.
            frmOPW.sFileName = sa;
            frmOPW.ShowDialog();
            if (!frmOPW.bCancel)
            {
                LaunchObject(frmOPW.sProgramName, sa, false);
            }
        }

        private void frmMain_Activated(object sender, EventArgs e)
        {
            // On activation a minimized window is restored to normal size, and TopMost is cleared
            // so the form no longer stays above other windows.
            if (this.WindowState == FormWindowState.Minimized)
            {
                this.WindowState = FormWindowState.Normal;
            }
            this.TopMost = false;
        }

        private void mapNetworkDriveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Drive letter, target path and the persistent flag are read only after the modal
            // dialog returns and only when bCancel is false.
            frmMapNetworkDrive frmMND = new frmMapNetworkDrive();
            frmMND.ShowDialog();
            if (frmMND.bCancel == true)
            {
                return;
            }
            string sMappedDrive = frmMND.sMappedDrive;
            string sMappedPath = frmMND.sMappedPath;
            bool bPersistent = frmMND.bPersistent;
            //Map drive
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            // net.exe is run with a "use" command rather than a mapping API.
            p.StartInfo.FileName = "net.exe";
            // Quotes are removed from the path and trailing backslashes trimmed before it is
            // wrapped in quotes. For example, drive "Z:" and path \\host\data\ give: use Z:
            // "\\host\data". A null path becomes "".
            string sArgs = "use " + sMappedDrive + " \"" + (sMappedPath ?? "").Replace("\"", "").TrimEnd('\\') + "\"";
            if (bPersistent == true)
            {
                sArgs = sArgs + " /PERSISTENT:YES";
            }
            // /PERSISTENT:YES is added only when requested. /Y is always appended so net.exe
            // answers its own prompts instead of waiting for input in a hidden window.
            sArgs = sArgs + " /Y";
            p.StartInfo.Arguments = sArgs;
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            try
            {
                p.Start();
                // WaitForExit blocks the UI thread until net.exe ends, so both trees are rebuilt
                // only after the mapping attempt has finished.
                p.WaitForExit();
                //Refresh TreeViews to show mapped drive...
                RefreshTreeView1();
                // Both panes are refreshed because either tree can list the new drive.
                RefreshTreeView2();
            }
            catch (Exception er)
            {
                MessageBox.Show(er.Message, "NETWORK DRIVE MAPPING ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void disconnectToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The first two characters of the pane's path are taken as the drive, e.g. "Z:\Docs"
            // gives "Z:". A label shorter than two characters makes Substring throw.
            DisconnectMappedDrive(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void disconnectToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            DisconnectMappedDrive(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        private void DisconnectMappedDrive(string sMapDrive)
        {
            //Disconnect drive
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.StartInfo.FileName = "net.exe";
            // Builds "use Z: /DELETE /Y"; /Y confirms the removal even if files are open on that
            // drive.
            string sArgs = "use " + sMapDrive + " /DELETE /Y";
            p.StartInfo.Arguments = sArgs;
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            try
            {
                p.Start();
                // The wait keeps the call synchronous. Start failures are reported, but the trees
                // are not refreshed here.
                p.WaitForExit();
            }
            catch (Exception er)
            {
                MessageBox.Show(er.Message, "PROBLEM DISCONNECTING NETWORK DRIVE!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void upperPaneBackgroundColorToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Colors are stored as the decimal string of Color.ToArgb(); opaque red, for example,
            // is "-65536". Convert.ToInt32 turns it back into an int for FromArgb.
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPBackColor));
            // The dialog's result is not checked. Cancel leaves colorDialog1.Color at the value
            // preset just above, so the pane is reapplied with its current color.
            colorDialog1.ShowDialog();
            //Change upper pane background color
            dataGridView1.DefaultCellStyle.BackColor = colorDialog1.Color;
            treeView1.BackColor = dataGridView1.DefaultCellStyle.BackColor;
            //Save the change
            sUPBackColor = Convert.ToString(dataGridView1.DefaultCellStyle.BackColor.ToArgb());
            // The tree gets the same background as the grid, and the new value is written both to
            // the field and to hshCFGItems under the pane's key.
            hshCFGItems["Upper Pane Background Color"] = sUPBackColor;
        }

        private void toolStripMenuItem37_Click(object sender, EventArgs e)
        {
            // Lower-pane background, stored in sLPBackColor and "Lower Pane Background Color".
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPBackColor));
            colorDialog1.ShowDialog();
            //Change lower pane background color
            dataGridView2.DefaultCellStyle.BackColor = colorDialog1.Color;
            treeView2.BackColor = dataGridView2.DefaultCellStyle.BackColor;
            //Save the change
            sLPBackColor = Convert.ToString(dataGridView2.DefaultCellStyle.BackColor.ToArgb());
            hshCFGItems["Lower Pane Background Color"] = sLPBackColor;
        }

        private void toolStripMenuItem38_Click(object sender, EventArgs e)
        {
            fontDialog1.ShowColor = true;
            //UPFontStyle
            TypeConverter typeConverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            // The saved style text is parsed by the FontStyle type converter, so "Bold, Italic"
            // becomes Bold | Italic. FontStyle.ToString writes the same format back below, keeping
            // the round trip consistent.
            UPFontStyle = (FontStyle)typeConverter.ConvertFromString(sUPFontstyle);
            // The dialog is preset with the current color and font, built in points, so it opens
            // showing what the upper pane uses now.
            fontDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPFontColor));
            fontDialog1.Font = new System.Drawing.Font(sUPFontName, fUPFontSize, UPFontStyle, GraphicsUnit.Point);
            // Unlike the color handlers, changes here apply only when the user presses OK.
            if (fontDialog1.ShowDialog() == DialogResult.OK)
            {
                sUPFontName = fontDialog1.Font.Name;
                fUPFontSize = fontDialog1.Font.Size;
                UPFontStyle = fontDialog1.Font.Style;
                // The chosen color is stored as an ARGB string first, then parsed back for the
                // grid, so the field and the applied color always match.
                sUPFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
                dataGridView1.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPFontColor));
                dataGridView1.Font = new System.Drawing.Font(sUPFontName, fUPFontSize, UPFontStyle, GraphicsUnit.Point);
                // The tree copies the grid's font and text color so both parts of the upper pane
                // look the same.
                treeView1.Font = dataGridView1.Font;
                treeView1.ForeColor = dataGridView1.DefaultCellStyle.ForeColor;
                //Save the changes
                hshCFGItems["Upper Pane Font Name"] = sUPFontName;
                // Size is stored with float.ToString and style with FontStyle.ToString; these are
                // the formats the handler parses back the next time it opens.
                hshCFGItems["Upper Pane Font Size"] = fUPFontSize.ToString();
                hshCFGItems["Upper Pane Font Style"] = UPFontStyle.ToString();
                hshCFGItems["Upper Pane Font Color"] = sUPFontColor;
            }
        }

        private void toolStripMenuItem39_Click(object sender, EventArgs e)
        {
            fontDialog1.ShowColor = true;
            //LPFontStyle
            TypeConverter typeConverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            // Lower-pane font follows the same parse, preset, apply-on-OK and save sequence with
            // the LP fields and keys.
            LPFontStyle = (FontStyle)typeConverter.ConvertFromString(sLPFontstyle);
            fontDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPFontColor));
            fontDialog1.Font = new System.Drawing.Font(sLPFontName, fLPFontSize, LPFontStyle, GraphicsUnit.Point);
            if (fontDialog1.ShowDialog() == DialogResult.OK)
            {
                sLPFontName = fontDialog1.Font.Name;
                fLPFontSize = fontDialog1.Font.Size;
                LPFontStyle = fontDialog1.Font.Style;
                sLPFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
                dataGridView2.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPFontColor));
                dataGridView2.Font = new System.Drawing.Font(sLPFontName, fLPFontSize, LPFontStyle, GraphicsUnit.Point);
                treeView2.Font = dataGridView2.Font;
                treeView2.ForeColor = dataGridView2.DefaultCellStyle.ForeColor;
                //Save the changes
                hshCFGItems["Lower Pane Font Name"] = sLPFontName;
                hshCFGItems["Lower Pane Font Size"] = fLPFontSize.ToString();
                hshCFGItems["Lower Pane Font Style"] = LPFontStyle.ToString();
                hshCFGItems["Lower Pane Font Color"] = sLPFontColor;
            }
        }

        private void toolStripMenuItem40_Click(object sender, EventArgs e)
        {
            // Grid line color uses the same ARGB string round trip. As with the background, a
            // cancelled dialog reapplies the preset color.
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPGridLineColor));
            colorDialog1.ShowDialog();
            //Change upper pane grid line color
            dataGridView1.GridColor = colorDialog1.Color;
            //Save the change
            sUPGridLineColor = Convert.ToString(dataGridView1.GridColor.ToArgb());
            hshCFGItems["Upper Pane Grid Line Color"] = sUPGridLineColor;
        }

        private void toolStripMenuItem41_Click(object sender, EventArgs e)
        {
            // Lower-pane grid lines, kept in sLPGridLineColor.
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPGridLineColor));
            colorDialog1.ShowDialog();
            //Change lower pane grid line color
            dataGridView2.GridColor = colorDialog1.Color;
            //Save the change
            sLPGridLineColor = Convert.ToString(dataGridView2.GridColor.ToArgb());
            hshCFGItems["Lower Pane Grid Line Color"] = sLPGridLineColor;
        }

        private void toolStripMenuItem42_Click(object sender, EventArgs e)
        {
            fontDialog1.ShowColor = true;
            //UPCHFontStyle
            TypeConverter typeConverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            // Column header fonts go through the same process but touch only
            // ColumnHeadersDefaultCellStyle. The tree view is not changed here.
            UPCHFontStyle = (FontStyle)typeConverter.ConvertFromString(sUPCHFontstyle);
            fontDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPCHFontColor));
            fontDialog1.Font = new System.Drawing.Font(sUPCHFontName, fUPCHFontSize, UPCHFontStyle, GraphicsUnit.Point);
            if (fontDialog1.ShowDialog() == DialogResult.OK)
            {
                sUPCHFontName = fontDialog1.Font.Name;
                fUPCHFontSize = fontDialog1.Font.Size;
                UPCHFontStyle = fontDialog1.Font.Style;
                sUPCHFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
                dataGridView1.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPCHFontColor));
                dataGridView1.ColumnHeadersDefaultCellStyle.Font = new System.Drawing.Font(sUPCHFontName, fUPCHFontSize, UPCHFontStyle, GraphicsUnit.Point);
                //Save the changes
                hshCFGItems["Upper Pane Column Headers Font Name"] = sUPCHFontName;
                hshCFGItems["Upper Pane Column Headers Font Size"] = fUPCHFontSize.ToString();
                hshCFGItems["Upper Pane Column Headers Font Style"] = UPCHFontStyle.ToString();
                hshCFGItems["Upper Pane Column Headers Font Color"] = sUPCHFontColor;
            }
        }

        private void toolStripMenuItem43_Click(object sender, EventArgs e)
        {
            fontDialog1.ShowColor = true;
            //LPCHFontStyle

            TypeConverter typeConverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            // Lower-pane header style string, parsed the same way as the upper one.
            LPCHFontStyle = (FontStyle)typeConverter.ConvertFromString(sLPCHFontstyle);

            fontDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPCHFontColor));
            fontDialog1.Font = new System.Drawing.Font(sLPCHFontName, fLPCHFontSize, LPCHFontStyle, GraphicsUnit.Point);
            if (fontDialog1.ShowDialog() == DialogResult.OK)
            {
                sLPCHFontName = fontDialog1.Font.Name;
                fLPCHFontSize = fontDialog1.Font.Size;
                LPCHFontStyle = fontDialog1.Font.Style;
                sLPCHFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
                dataGridView2.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPCHFontColor));
                dataGridView2.ColumnHeadersDefaultCellStyle.Font = new System.Drawing.Font(sLPCHFontName, fLPCHFontSize, LPCHFontStyle, GraphicsUnit.Point);
                //Save the changes
                hshCFGItems["Lower Pane Column Headers Font Name"] = sLPCHFontName;
                hshCFGItems["Lower Pane Column Headers Font Size"] = fLPCHFontSize.ToString();
                hshCFGItems["Lower Pane Column Headers Font Style"] = LPCHFontStyle.ToString();
                hshCFGItems["Lower Pane Column Headers Font Color"] = sLPCHFontColor;
            }
        }

        private void toolStripMenuItem44_Click(object sender, EventArgs e)
        {
            // Header background color uses the same unchecked dialog pattern as the pane
            // background.
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPCHBackColor));
            colorDialog1.ShowDialog();
            //Change upper pane column headers background color
            dataGridView1.ColumnHeadersDefaultCellStyle.BackColor = colorDialog1.Color;
            //Save the change
            sUPCHBackColor = Convert.ToString(dataGridView1.ColumnHeadersDefaultCellStyle.BackColor.ToArgb());
            hshCFGItems["Upper Pane Column Headers Background Color"] = sUPCHBackColor;
        }

        private void toolStripMenuItem45_Click(object sender, EventArgs e)
        {
            // Lower-pane header background, stored under "Lower Pane Column Headers Background
            // Color".
            colorDialog1.Color = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPCHBackColor));
            colorDialog1.ShowDialog();
            //Change lower pane column headers background color
            dataGridView2.ColumnHeadersDefaultCellStyle.BackColor = colorDialog1.Color;
            //Save the change
            sLPCHBackColor = Convert.ToString(dataGridView2.ColumnHeadersDefaultCellStyle.BackColor.ToArgb());
            hshCFGItems["Lower Pane Column Headers Background Color"] = sLPCHBackColor;
        }

        private void frmMain_Paint(object sender, PaintEventArgs e)
        {
            // Runs on every repaint, not just the first, so bLoading reads false once the form has
            // painted at least once, and TopMost is cleared each time.
            bLoading = false;
            this.TopMost = false;
        }

        private void toolStripMenuItem46_Click(object sender, EventArgs e)
        {
            // The pane's whole current path is passed, and the number 1 or 2 tells RenameFolder
            // which pane to rebuild afterwards.
            RenameFolder(toolStripStatusLabel1.Text, 1);
        }

        private void toolStripMenuItem47_Click(object sender, EventArgs e)
        {
            RenameFolder(toolStripStatusLabel2.Text, 2);
        }

        private void RenameFolder(string sFolderName,int nFolderNum)
        {
            // The path is split at its last backslash: "C:\Docs\Old" gives parent "C:\Docs" and
            // name "Old". A path with no backslash gives -1, and Substring(0, -1) throws before
            // the try.
            int lPos = sFolderName.LastIndexOf(@"\");
            string sFolder = sFolderName.Substring(0, lPos);
            string sFolder2 = sFolderName.Substring(lPos + 1);
            string sNewName = InputBox("Rename " + '"' + sFolder2 + '"' + " to?", sFolder2);
            //Abort if null
            if ((sNewName == null) || (sNewName == ""))
            {
                return;
            }
            // A parent such as "C:" gets a backslash back, so renaming "C:\Old" to "New" targets
            // "C:\New".
            if (!sFolder.EndsWith(@"\"))
            {
                sFolder = sFolder + @"\";
            }
            string sNewFolder = sFolder + sNewName;
            try
            {
                //Rename the folder
                System.IO.Directory.Move(sFolderName, sNewFolder);
                // Only the pane whose folder was renamed is rebuilt, which also resets its label
                // from sUpperPaneFolder or sLowerPaneFolder.
                if (nFolderNum == 1)
                {
                    RefreshTreeView1();
                }
                else
                {
                    RefreshTreeView2();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "Error Renaming Folder!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void toolStripMenuItem48_Click(object sender, EventArgs e)
        {
            // Moving the upper folder copies it to the lower pane first, then deletes it from the
            // upper pane only if bNoDelete is still false.
            CopyUpperFolderToLower(true);
            if (!bNoDelete)
            {
                DeleteUpperFolder();
            }
        }

        private void toolStripMenuItem49_Click(object sender, EventArgs e)
        {
            // Reverse folder move: copy the lower folder up, then delete it unless bNoDelete is
            // set.
            CopyLowerFolderToUpper(true);
            if (!bNoDelete)
            {
                DeleteLowerFolder();
            }
        }

        private void toolStripButton3_Click(object sender, EventArgs e)
        {
            // The toolbar button, the Exit menu item and exitToolStripButton all use Close, so
            // they share the form's normal closing path.
            Close();
        }

        private void exitToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void toolStripMenuItem52_Click(object sender, EventArgs e)
        {
            Process p = new System.Diagnostics.Process();
            // The address is used as the process file name. Any failure to start is caught and
            // shown.
            p.StartInfo.FileName = "http://www.vendor.example/turbobrowser.html";
            p.EnableRaisingEvents = true;
            try
            {
                p.Start();
            }
            catch (Exception er)
            {
                MessageBox.Show(er.Message, "ERROR ACCESSING WEB SITE", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            frmAbout frmA = new frmAbout();
            // The About box shows the registration state and the formatted version text before it
            // opens modally.
            if (bRegister)
            {
                frmA.sRegister = "Registered Version";
            }
            else
            {
                // The trial text includes the remaining day count, e.g. 12 gives "Trial Version
                // [12 days left]".
                frmA.sRegister = "Trial Version" + " [" + nNumDaysLeft.ToString() + " days left]";
            }
            frmA.sVersion = "Version " + sVersion;
            frmA.ShowDialog();
        }

        private void toolStripTextBox1_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                // Only a whole number is taken; other text gives way to the threshold in use. The
                // tooltip groups digits, for example 5000 shows as "5,000", while 0 formats as an
                // empty string under "#,###".
                int nThreshold;
                // Text that is not an integer is replaced by the current threshold, and nothing is
                // saved. int.TryParse also accepts surrounding spaces and a leading sign.
                if (!int.TryParse(toolStripTextBox1.Text, out nThreshold))
                {
                    toolStripTextBox1.Text = lNumFilesToShow.ToString();
                    return;
                }
                // The parsed number becomes the threshold. The raw text in the box, not the
                // reformatted number, is what gets saved to hshCFGItems.
                lNumFilesToShow = nThreshold;
                toolStripTextBox1.ToolTipText = string.Format("Turbo mode threshold = {0} files",
                    lNumFilesToShow.ToString("#,###"));
                //Save the change
                hshCFGItems["Turbo Mode Threshold"] = toolStripTextBox1.Text;
            }
        }

        private void toolStripMenuItem51_Click(object sender, EventArgs e)
        {
            Process p = new System.Diagnostics.Process();
            // The help file is opened by starting WinHLP32.exe with the file name as its only
            // argument. A launch failure is reported by name.
            p.StartInfo.FileName = "WinHLP32.exe";
            p.StartInfo.Arguments = "TURBOBROWSER.HLP";
            p.EnableRaisingEvents = true;
            try
            {
                p.Start();
            }
            catch (Exception er)
            {
                MessageBox.Show(er.Message, "ERROR LAUNCHING TURBOBROWSER.HLP", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void exitToolStripButton_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
