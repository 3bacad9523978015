/*
 * Handles the two-pane browser's file and folder commands. The upper pane's path comes from
 * toolStripStatusLabel1 and the lower pane's from toolStripStatusLabel2, and a selected file name
 * comes from the "File Name" cell of the matching grid. These commands set a file's date/time
 * through a dialog, show tree-node tooltips, store rename options in hshCFGItems, report folder
 * and drive sizes, open a command window, remove a pane's folder with cmd RD, and copy one pane's
 * folder into the other. The size scan adds to the shared nNumFiles and nNumFolders counters, so
 * every caller zeroes them before starting it. A copy turns off both watchers, sizes the source,
 * runs CopyDirectory, stores the inverse of its result in bNoDelete, then rebuilds the target
 * pane's tree and grid.
 */
using Microsoft.VisualBasic.FileIO;
using System;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using System.Diagnostics;
using System.Management;
using IWshRuntimeLibrary;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        //------------------------
        // GET REGISTRY INFO
        //------------------------
        private void GetRegInfo()
        {
            // Takes the first line of sRegFile as sFirstRun and the second as sRegDate; a file
            // with fewer lines leaves the missing value null, and a missing file makes the
            // StreamReader constructor throw to the caller, as nothing here catches it.
            using (TextReader tr = new StreamReader(sRegFile))
            {
                sFirstRun = tr.ReadLine();
                sRegDate = tr.ReadLine();
                tr.Close();
                tr.Dispose();
            }
        }

        //------------------------
        // SET FILE DATE/TIME
        //------------------------
        private void SetFileDT()
        {
            // nQuadrantNum 2 selects the upper pane and any other value the lower one; either way
            // a row must be selected in that grid, or SelectedRows[0] throws.
            frmSetFileDateTime frmForm = new frmSetFileDateTime();

            if(nQuadrantNum == 2) // upper pane is parent folder...
            {
                // A root path already ends in a backslash, so only a non-root path gets one added:
                // "C:\" with "a.txt" gives "C:\a.txt", and "C:\Data" gives "C:\Data\a.txt".
                if (toolStripStatusLabel1.Text.EndsWith("\\")) // then it's a root folder
                {
                    frmForm.sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
                } else
                {
                    frmForm.sFileName = toolStripStatusLabel1.Text + "\\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
                }

                // ShowDialog blocks until the dialog closes, and the grid is reloaded only when
                // the dialog reports that it was not cancelled, so a cancel leaves the listing as
                // it was.
                frmForm.ShowDialog();
                if(!frmForm.bCancel) { PopulateGridView1(); }
            } else // we want to set the file date/time of files in lower pane...
            {
                if (toolStripStatusLabel2.Text.EndsWith("\\")) // then it's a root folder
                {
                    frmForm.sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
                } else
                {
                    frmForm.sFileName = toolStripStatusLabel2.Text + "\\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
                }

                frmForm.ShowDialog();
                if (!frmForm.bCancel) { PopulateGridView2(); }
            }
        }

        //----------------------------------------
        // RENAME FILES BASED ON DATE/TIME
        //----------------------------------------
        private void renameFilesBasedOnDateTimeToolStripMenuItem_Click(object sender, EventArgs e)
        {
        }

        //------------------------------------------
        // SET FILE DATE/TIME -- LEFT UPPER PANE
        //------------------------------------------

        private void toolStripMenuItem3_Click(object sender, EventArgs e)
        {
            // Same path building as the upper-pane branch of SetFileDT, but it always uses the
            // upper pane and grid, whatever nQuadrantNum holds.
            frmSetFileDateTime frmForm = new frmSetFileDateTime();

            if (toolStripStatusLabel1.Text.EndsWith("\\")) // then it's a root folder
            {
                frmForm.sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                frmForm.sFileName = toolStripStatusLabel1.Text + "\\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            frmForm.ShowDialog();
            if (!frmForm.bCancel) { PopulateGridView1(); }
        }

        //------------------------------------------
        // SET FILE DATE/TIME -- RIGHT LOWER PANE
        //------------------------------------------
        private void toolStripMenuItem5_Click(object sender, EventArgs e)
        {
            // Lower-pane counterpart of the handler above, using toolStripStatusLabel2 and
            // dataGridView2 and reloading grid 2 on success.
            frmSetFileDateTime frmForm = new frmSetFileDateTime();

            if (toolStripStatusLabel2.Text.EndsWith("\\")) // then it's a root folder
            {
                frmForm.sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                frmForm.sFileName = toolStripStatusLabel2.Text + "\\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            frmForm.ShowDialog();
            if (!frmForm.bCancel) { PopulateGridView2(); }
        }

        /// <summary>
        /// Shows the Tag of the node under the mouse as the tree's tooltip, and calls SetToolTip
        /// only when that text differs from the current tooltip, so moving within one node does not
        /// set it again on every event.
        /// </summary>
        private void treeView1_MouseMove(object sender, MouseEventArgs e)
        {
            TreeNode tn = treeView1.GetNodeAt(e.X, e.Y);

            if (tn != null)
            {
                if (tn.Tag != null)
                {
                    if (tn.Tag.ToString() != toolTip1.GetToolTip(treeView1))
                    {
                        toolTip1.SetToolTip(treeView1, tn.Tag.ToString());
                    }
                }
                else
                {
                    // A node without a Tag, or no node at all under the pointer, clears the
                    // tooltip with an empty string so the previous node's text does not linger.
                    toolTip1.SetToolTip(treeView1, "");
                }
            }
            else
            {
                toolTip1.SetToolTip(treeView1, "");
            }
        }

        /// <summary>
        /// Same tooltip logic as treeView1_MouseMove, applied to treeView2.
        /// </summary>
        private void treeView2_MouseMove(object sender, MouseEventArgs e)
        {
            TreeNode tn = treeView2.GetNodeAt(e.X, e.Y);

            if (tn != null)
            {
                if (tn.Tag != null)
                {
                    if (tn.Tag.ToString() != toolTip1.GetToolTip(treeView2))
                    {
                        toolTip1.SetToolTip(treeView2, tn.Tag.ToString());
                    }
                }
                else
                {
                    toolTip1.SetToolTip(treeView2, "");
                }
            }
            else
            {
                toolTip1.SetToolTip(treeView2, "");
            }
        }

        private void renameFilesUsingDateTimeCreatedToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The rename method is stored as a string code: "0" for created, "1" for last
            // modified, "2" for last accessed.
            hshCFGItems["Rename Method"] = "0";
            // The other two items take the opposite of this item's Checked state, so when this
            // item ends up checked they are both unchecked.
            this.renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked;
            this.renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked;
        }

        private void renameFilesUsingDateTimeLastModifiedToolStripMenuItem_Click(object sender, EventArgs e)
        {
            hshCFGItems["Rename Method"] = "1";
            this.renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked;
            this.renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked;
        }

        private void renameFilesUsingDateTimeLastAccessedToolStripMenuItem_Click(object sender, EventArgs e)
        {
            hshCFGItems["Rename Method"] = "2";
            this.renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked;
            this.renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked = !this.renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked;
        }

        private void noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // bool.ToString stores the setting as "True" or "False".
            hshCFGItems["Rename Files With No Dash Between YYYYMMDDAndHHMMSS"] = noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked.ToString();
        }

        #region CALCULATE FOLDER SIZE
        //------------------------------------------
        // CALCULATE FOLDER SIZE FOR ROOT FOLDERS
        //------------------------------------------
        private long lCalculateDirectorySize(DirectoryInfo directory, bool includeSubdirectories)
        {
            // Sums the byte lengths of this folder's files and, when includeSubdirectories is set,
            // of every subfolder below it, depth first. It never resets nNumFiles or nNumFolders;
            // it only adds to them. A folder with files of 100 and 50 bytes and one subfolder
            // holding a 30-byte file returns 180 and adds 3 to nNumFiles and 1 to nNumFolders.
            long totalSize = 0;

            try
            {
                // GetFiles lists only this folder's own files; deeper files are reached through
                // the recursion below.
                FileInfo[] fileInfos = directory.GetFiles();

                // Calculate Length of all Files in this Directory
                foreach (FileInfo fileInfo in fileInfos)
                {
                    totalSize += fileInfo.Length;

                    nNumFiles++;
                }
                {
                    // Calculate Length of all Files in this Sub Directories
                    if (includeSubdirectories)
                    {
                        DirectoryInfo[] subDirectories = directory.GetDirectories();

                        // The status label names the folder being scanned, and DoEvents lets the
                        // window repaint and handle input during a long scan.
                        toolStripStatusLabel.Text = "BUSY: Calculating directory size for " + directory + "...";
                        Application.DoEvents();

                        foreach (DirectoryInfo subDirectory in subDirectories)
                        {
                            // Each subfolder is counted in nNumFolders only after its whole
                            // subtree has been summed.
                            totalSize += lCalculateDirectorySize(subDirectory, true);
                            nNumFolders++;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // An exception stops the scan at this level but the partial total is still
                // returned. Only messages whose text ends in "is denied." are skipped without a
                // message box.
                if (!ex.Message.ToString().EndsWith("is denied."))
                {
                    MessageBox.Show(ex.Message.ToString(), "ERROR! (lCalculateDirectorySize)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // return
            return totalSize;
        }

        private void GetFolderSize(string sFolder, bool bRecursive)
        {
            // Resets the counters, sizes sFolder (recursive or top level only), and shows size,
            // file count and, for a recursive scan, folder count in a message box whose title
            // names the mode.
            this.Cursor = Cursors.WaitCursor;

            // format time 
            Stopwatch stopWatch = new Stopwatch();
            stopWatch.Reset();
            stopWatch.Start();

            // scan top and sub-folders...
            nNumFiles = 0;
            nNumFolders = 0;

            toolStripProgressBar2.Visible = true;

            toolStripStatusLabel.Text = "BUSY: Calculating directory size for " + sFolder + "...";

            var directoryInfo = new DirectoryInfo(sFolder);
            // The byte total is handed to sGetFileSize, and the returned string is what appears
            // after "Files size = ".
            var DirSize = sGetFileSize(lCalculateDirectorySize(directoryInfo, bRecursive));

            // show results...
            string sData = null;

            stopWatch.Stop();

            sData = "Files size = " + DirSize + "\r";
            // The "#,###" format turns 1234 into "1,234", and turns 0 into an empty string, so an
            // empty folder shows "Number of files = " with no digit.
            sData += "Number of files = " + nNumFiles.ToString("#,###") + "\r";

            // In a non-recursive scan no subfolder is visited, so nNumFolders stays 0 and only the
            // recursive branch can list it; that branch also omits the line when the count is 0.
            if (bRecursive)
            {
                // folders only included if bRecursive is true...
                if (nNumFolders > 0)
                {
                    sData += "Number of folders = " + nNumFolders.ToString("#,###") + "\r";
                }

                MessageBox.Show(
                    sData,
                    "RECURSIVE FOLDER SIZE",
                    MessageBoxButtons.OK, MessageBoxIcon.Information
                );
            }
            else
            {
                MessageBox.Show(
                    sData,
                    "FOLDER SIZE",
                    MessageBoxButtons.OK, MessageBoxIcon.Information
                );
            }

            // DoEvents lets the form repaint after the message box closes, before the progress bar
            // is hidden and the cursor restored.
            Application.DoEvents();

            toolStripProgressBar2.Visible = false;

            this.Cursor = Cursors.Default;
        }
        #endregion CALCULATE FOLDER SIZE

        # region UPPER PANE FOLDER OPERATIONS
        //------------------------
        // OPEN CMD.EXE HERE
        // UPPER PANE ONLY
        //------------------------
        private void openCommandWindowHereToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Opens the command window in the upper pane's current folder; the lower-pane handler
            // below does the same with toolStripStatusLabel2.
            this.ShellToDOS(toolStripStatusLabel1.Text);
        }
        //------------------------
        // OPEN CMD.EXE HERE
        // LOWER PANE ONLY
        //------------------------
        private void openCommandWindowHereToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            this.ShellToDOS(toolStripStatusLabel2.Text);
        }
        //------------------------
        // SHELL TO DOS WINDOW
        //------------------------
        private void ShellToDOS(string sPath)
        {
            // shell to command window...
            Process pProcess = new Process();
            // Starts a visible cmd.exe window whose working folder is set by the cd command in its
            // arguments.
            pProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
            pProcess.EnableRaisingEvents = false;

            // /k keeps the window open after the command, and /d lets cd switch drive as well as
            // folder. The quotes keep a path with spaces as one argument: "C:\My Files" gives /k
            // cd /d "C:\My Files". A trailing backslash is doubled, so it does not escape the
            // closing quote: "C:\" gives /k cd /d "C:\\".
            string sArguments = @"/k cd /d " + '"' + sPath + (sPath.EndsWith(@"\") ? @"\" : "") + '"';

            pProcess.StartInfo.Arguments = sArguments;
            pProcess.StartInfo.FileName = "CMD.exe";

            pProcess.Start();
            // Close releases this Process object's resources without waiting for the command
            // window, which stays open on its own.
            pProcess.Close();
        }



        //------------------------------------------
        // RIGHTMOUSE CLICK: GET FOLDER SIZE
        // UPPER PANE ROOT FOLDER
        //------------------------------------------
        private void getFolderSizeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // find out if we're at root...
            if (toolStripStatusLabel1.Text.Length == 3) // "A:\"
            {
                // A three-character path such as "C:\" is treated as a drive root; Substring(0, 2)
                // gives "C:" for DriveInfo, and any longer path is sized as a folder without
                // subfolders.
                string sDrive = this.toolStripStatusLabel1.Text.Substring(0, 2);
                DriveInfo driveInfo = new DriveInfo(sDrive);

                // Reading TotalSize, TotalFreeSpace or DriveFormat throws for a drive that is not
                // ready, such as an empty optical drive; the catch shows the message with the
                // drive's name in the title.
                try
                {
                    string szData =
                        "Total Size = " + sGetFileSize(driveInfo.TotalSize) + "\r";
                    szData +=
                        "Available = " + sGetFileSize(driveInfo.TotalFreeSpace) + "\r";
                    szData +=
                        "Format = " + driveInfo.DriveFormat + "\r";
                    szData +=
                        "Type = " + driveInfo.DriveType + "\r";

                    MessageBox.Show(
                        szData, "Drive " + sDrive,
                        MessageBoxButtons.OK, MessageBoxIcon.Information
                    );
                }
                catch (Exception ex)
                {
                    MessageBox.Show(
                        ex.Message.ToString(), String.Format("Drive {0} error!", driveInfo),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning
                    );
                }
            }
            else
            {
                GetFolderSize(toolStripStatusLabel1.Text, false);
            }
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: GET FOLDER SIZE
        // LOWER PANE ROOT FOLDER
        //------------------------------------------
        private void getFolderSizeToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // find out if we're at root...
            if (toolStripStatusLabel2.Text.Length == 3) // "A:\"
            {
                // Lower-pane counterpart of the drive-root check above, using
                // toolStripStatusLabel2.
                string sDrive = this.toolStripStatusLabel2.Text.Substring(0, 2);
                DriveInfo driveInfo = new DriveInfo(sDrive);

                try
                {
                    string szData =
                        "Total Size = " + sGetFileSize(driveInfo.TotalSize) + "\r";
                    szData +=
                        "Available = " + sGetFileSize(driveInfo.TotalFreeSpace) + "\r";
                    szData +=
                        "Format = " + driveInfo.DriveFormat + "\r";
                    szData +=
                        "Type = " + driveInfo.DriveType + "\r";

                    MessageBox.Show(
                        szData, "Drive " + sDrive,
                        MessageBoxButtons.OK, MessageBoxIcon.Information
                    );
                }
                catch (Exception ex)
                {
                    MessageBox.Show(
                        ex.Message.ToString(), String.Format("Drive {0} error!", driveInfo),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning
                    );
                }
            }
            else
            {
                GetFolderSize(toolStripStatusLabel2.Text, false);
            }
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: GET FOLDER SIZE RECURSIVE
        // UPPER PANE SUB-FOLDERS
        //------------------------------------------
        private void getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Recursive size of the upper pane's folder, including every subfolder.
            GetFolderSize(toolStripStatusLabel1.Text, true);
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: GET FOLDER SIZE RECURSIVE
        // LOWER PANE SUB-FOLDERS
        //------------------------------------------       
        private void getFolderSizeIncludingAllSubFoldersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Recursive size of the lower pane's folder, including every subfolder.
            GetFolderSize(toolStripStatusLabel2.Text, true);
        }
        #endregion UPPER PANE FOLDER OPERATIONS

        //------------------------------------------
        // RIGHTMOUSE CLICK: REMOVE UPPER FOLDER
        //------------------------------------------
        private void DeleteUpperFolder()
        {
            // Removes the upper pane's folder and its whole subtree with a hidden cmd RD, then
            // moves the pane up one level. It lowers nCurrentLevel1, marks deeper arNodes1 entries
            // -1, sets sUpperPaneFolder to sParentNode1 and stores it in the config, writes
            // arNodes1 to sNodes1FileName, and refreshes both panes.
            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Removing " + toolStripStatusLabel1.Text + "...";
            Application.DoEvents();

            Flash(1);

            Process p = new Process();
            p.EnableRaisingEvents = false;

            // "/c" closes cmd when RD ends, "/s" removes all contents and "/q" suppresses the
            // confirmation prompt; "C:\Data\Old" gives /c RD "C:\Data\Old" /q /s.
            string sArg = @"/c RD " + '"' + this.toolStripStatusLabel1.Text + '"' + " /q /s";

            try
            {
                p.StartInfo.FileName = "CMD.exe";
                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                p.StartInfo.Arguments = sArg;
                p.Start();

                // Waiting for cmd to exit makes the tree and grid refresh below see the folder
                // already gone.
                p.WaitForExit();
                p.Close();

                // With nCurrentLevel1 at 3, it becomes 2 and entries 3 up to nNumLevels - 1 are
                // set to -1.
                nCurrentLevel1--;

                for (int c = nCurrentLevel1 + 1; c < nNumLevels; c++)
                {
                    arNodes1[c] = -1;
                }

                sUpperPaneFolder = sParentNode1;
                GetDesktopUpperFolder();
                hshCFGItems["Upper Pane Folder"] = sUpperPaneFolder;

                // save in txt file...
                try
                {
                    // FileMode.Create replaces any existing file, and each arNodes1 value is
                    // written on its own line, index 0 first; a failure here is reported on its
                    // own and the refresh still runs.
                    using (FileStream fs = new FileStream(sNodes1FileName, FileMode.Create))
                    {
                        StreamWriter sw = new StreamWriter(fs);
                        for (int i = 0; i <= arNodes1.GetLength(0) - 1; i++)
                        {
                            sw.WriteLine(arNodes1[i].ToString());
                        }
                        sw.Flush();
                        sw.Close();
                        fs.Close();
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message.ToString(), "ERROR SAVING TREEVIEW1",
                       MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                // RefreshBrowser reloads both trees and both grids, after which the title, Flash
                // state and cursor are put back.
                RefreshBrowser();

                this.Text = sProgramName;
                Flash(0);
                this.Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
                // Any exception from starting cmd through the refresh lands here and is shown as a
                // removal error.
                MessageBox.Show(ex.Message,
                    "UPPER FOLDER REMOVING ERROR",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: REMOVE UPPER FOLDER
        //------------------------------------------
        private void removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.DeleteUpperFolder();
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: REMOVE LOWER FOLDER
        //------------------------------------------
        private void DeleteLowerFolder()
        {
            // Same removal steps as DeleteUpperFolder, applied to the lower pane's path, arNodes2,
            // sParentNode2 and sNodes2FileName, ending with a call to Restart instead of
            // RefreshBrowser.
            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Removing " + toolStripStatusLabel2.Text + "...";
            Application.DoEvents();

            Flash(1);

            Process p = new Process();
            p.EnableRaisingEvents = false;

            string sArg = @"/c RD " + '"' + this.toolStripStatusLabel2.Text + '"' + " /q /s";

            try
            {
                p.StartInfo.FileName = "CMD.exe";
                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                p.StartInfo.Arguments = sArg;
                p.Start();

                p.WaitForExit();
                p.Close();

                nCurrentLevel2--;

                for (int c = nCurrentLevel2 + 1; c < nNumLevels; c++)
                {
                    arNodes2[c] = -1;
                }

                sLowerPaneFolder = sParentNode2;
                GetDesktopLowerFolder();
                hshCFGItems["Lower Pane Folder"] = sLowerPaneFolder;

                // save in txt file...
                try
                {
                    using (FileStream fs = new FileStream(sNodes2FileName, FileMode.Create))
                    {
                        StreamWriter sw = new StreamWriter(fs);
                        for (int i = 0; i <= arNodes2.GetLength(0) - 1; i++)
                        {
                            sw.WriteLine(arNodes2[i].ToString());
                        }
                        sw.Flush();
                        sw.Close();
                        fs.Close();
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message.ToString(), "ERROR SAVING TREEVIEW2",
                       MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                Restart();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message,
                    "LOWER FOLDER REMOVING ERROR",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        //--------------------
        // REFRESH BROWSER
        //--------------------
        private void RefreshBrowser()
        {
            // Reloads the upper tree and grid first, then the lower tree and grid.
            this.RefreshTreeView1();
            this.PopulateGridView1();
            this.RefreshTreeView2();
            this.PopulateGridView2();
        }

        //------------------------------------------
        // RIGHTMOUSE CLICK: REMOVE LOWER FOLDER
        //------------------------------------------
        private void removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            this.DeleteLowerFolder();
        }

        //--------------------------------------
        // COPY UPPER FOLDER TO LOWER CALLER
        // INCLUDING ALL SUBFOLDERS
        //--------------------------------------
        private void toolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Copies the upper pane's folder, with all its subfolders, into the lower pane's
            // folder.
            this.CopyUpperFolderToLower(true);
        }

        //--------------------------
        // COPY TO LOWER FOLDER
        //--------------------------
        private void CopyUpperFolderToLower(bool bRecursive)
        {
            //--------------------------------
            // DETERMINE UPPER FOLDER SIZE
            //--------------------------------
            fwatcher1.EnableRaisingEvents = false;
            // Both watchers are switched off before files are created, so the copy does not raise
            // their events.
            fwatcher2.EnableRaisingEvents = false;

            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Copying to " + toolStripStatusLabel2.Text + "...";
            Application.DoEvents();

            DirectoryInfo directoryInfo1 = new DirectoryInfo(toolStripStatusLabel1.Text);

            // The counters are zeroed before the size scan, which always includes subfolders
            // whatever bRecursive is, and whose totals fill the status line, e.g. "[12 file(s) in
            // 3 folder(s)]".
            nNumFiles = nNumFolders = 0;
            String directorySize = sGetFileSize(lCalculateDirectorySize(directoryInfo1, true));

            //------------------------------
            // COPY THE FOLDER -- RECURSIVE
            //------------------------------
            toolStripStatusLabel.Text = String.Format("{0} [{1} file(s) in {2} folder(s)]", directorySize, nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
            Application.DoEvents();

            // Takes the last path segment as the new folder's name: "C:\Data\Photos" gives
            // "Photos", while a root like "C:\" gives an empty name, so the copy goes straight
            // into the lower folder.
            string sFolder = toolStripStatusLabel1.Text.Substring(toolStripStatusLabel1.Text.LastIndexOf(@"\") + 1);
            string sTargetFolder = null;

            // Lower folder "D:\" gives "D:\Photos", and "D:\Backup" gives "D:\Backup\Photos".
            if (toolStripStatusLabel2.Text.EndsWith("\\"))
            {
                sTargetFolder = toolStripStatusLabel2.Text + sFolder;
            }
            else
            {
                sTargetFolder = toolStripStatusLabel2.Text + "\\" + sFolder;
            }

            Stopwatch stopWatch = new Stopwatch();

            // The stopwatch runs only when elapsed time is to be shown, and it is started before
            // the question below, so the time spent answering it is included.
            if (bShowElapsedTime)
            {
                stopWatch.Reset();
                stopWatch.Start();
            }

            // Yes copies with overwrite on, No with overwrite off, and Cancel skips the copy and
            // the refresh.
            DialogResult dlgRes = MessageBox.Show("Overwrite read-only files?", "WARNING!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            // A cancelled or failed copy sets bNoDelete, so a folder move keeps its source.
            bNoDelete = true;
            if (dlgRes != DialogResult.Cancel)
            {
                try
                {
                    // since MS.VB.DIRECTORY.COPYDIRECTORY copies all subfolders as well,
                    // there's no way for us to force "OVERWRITE: NO" 
                    // on read-only files... we therefore must use the std System.IO libraries

                    if (dlgRes == DialogResult.Yes)
                    {
                        // bNoDelete becomes the inverse of CopyDirectory's result, so true means
                        // the copy did not finish.
                        bNoDelete = !this.CopyDirectory(toolStripStatusLabel1.Text, sTargetFolder, true, bRecursive);
                    }

                    if (dlgRes == DialogResult.No)
                    {
                        bNoDelete = !this.CopyDirectory(toolStripStatusLabel1.Text, sTargetFolder, false, bRecursive);
                    }

                    // After a Yes or No answer the lower tree is rebuilt with fe.CreateTree and
                    // the grid is reloaded, even when the copy failed part way.
                    Flash(1);
                    this.treeView2.Nodes.Clear();
                    fe.CreateTree(this.treeView2);
                    ExpandNode2();
                    PopulateGridView2();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "COPY TO LOWER FOLDER ERROR",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            this.Text = sProgramName;
            Flash(0);
            this.Cursor = Cursors.Default;

            // Milliseconds are scaled by 0.001, so 2500 ms is reported as 2.5 second(s).
            if (bShowElapsedTime)
            {
                // show elapsed time
                string sMsg = "Copy operation took " + 0.001 * stopWatch.ElapsedMilliseconds + " second(s)";

                MessageBox.Show(sMsg, "FOLDER COPY", MessageBoxButtons.OK,
                        MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Copies the files of SourcePath into DestinationPath, creating it if needed, and with
        /// bRecursive repeats this for every subfolder. With overwriteexisting false,
        /// FileInfo.CopyTo throws when a target file exists. Returns true when this level and its
        /// subfolders finish without an exception, including when SourcePath does not exist.
        /// </summary>
        private bool CopyDirectory(String SourcePath, String DestinationPath, bool overwriteexisting, bool bRecursive)
        {
            // iNumFiles counts only the files copied at this level; it feeds the status text and
            // starts again at 0 in each recursive call.
            int iNumFiles = 0;
            bool returnvalue = false;

            try
            {
                // add "\\" as needed...
                SourcePath = SourcePath.EndsWith(@"\") ? SourcePath : SourcePath + @"\";
                // Both paths end in a backslash, so the target file path is built by plain
                // concatenation: "D:\Backup" becomes "D:\Backup\", and a file a.txt goes to
                // "D:\Backup\a.txt".
                DestinationPath = DestinationPath.EndsWith(@"\") ? DestinationPath : DestinationPath + @"\";


                if (Directory.Exists(SourcePath))
                {
                    if (Directory.Exists(DestinationPath) == false)
                        Directory.CreateDirectory(DestinationPath);

                    foreach (string sfileName in Directory.GetFiles(SourcePath))
                    {
                        FileInfo fileInfo = new FileInfo(sfileName);

                        fileInfo.CopyTo(DestinationPath + fileInfo.Name, overwriteexisting);
                        iNumFiles++;

                        // The status shows the running count, the target folder and the file's
                        // size, e.g. "Copying file 3 [D:\Backup\ (1,024 bytes)...]".
                        this.toolStripStatusLabel.Text = String.Format("Copying file {0} [{1} ({2} bytes)...]", iNumFiles, DestinationPath, fileInfo.Length.ToString("#,###"));
                        Application.DoEvents();
                    }

                    if (bRecursive)
                    {
                        // Each subfolder is copied to a folder of the same name under
                        // DestinationPath. A false from any of them returns false at once, leaving
                        // later subfolders uncopied; the failing call has already shown its own
                        // message.
                        foreach (string subfolder in Directory.GetDirectories(SourcePath))
                        {
                            DirectoryInfo subFolderInfo = new DirectoryInfo(subfolder);
                            //copy all the sub folder and its contents, they are wholly placed as is including all files in all subfolder

                            if (CopyDirectory(subfolder, DestinationPath + subFolderInfo.Name, overwriteexisting, true) == false)
                                return false;
                        }
                    }

                }
                returnvalue = true;
            }
            catch (Exception ex)
            {
                // Any failure stops copying at this level and is shown; files already copied stay
                // in place.
                returnvalue = false;
                MessageBox.Show(ex.Message, "ERROR (CopyDirectory)", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

            return returnvalue;
        }

        //--------------------------------------
        // COPY LOWER FOLDER TO UPPER CALLER
        // INCLUDING ALL SUBFOLDERS
        //--------------------------------------
        private void toolStripMenuItem7_Click(object sender, EventArgs e)
        {
            // Copies the lower pane's folder, with all its subfolders, into the upper pane's
            // folder.
            this.CopyLowerFolderToUpper(true);
        }

        //--------------------------
        // COPY TO UPPER FOLDER
        //--------------------------
        private void CopyLowerFolderToUpper(bool bRecursive)
        {
            //--------------------------------
            // DETERMINE LOWER FOLDER SIZE
            //--------------------------------
            fwatcher1.EnableRaisingEvents = false;
            // Mirror of CopyUpperFolderToLower with the panes swapped: it sizes the lower folder,
            // copies it under the upper one, and rebuilds treeView1 and grid 1. Here the
            // CopyDirectory calls sit outside the try block, and CopyDirectory catches and shows
            // its own exceptions.
            fwatcher2.EnableRaisingEvents = false;

            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Copying to " + toolStripStatusLabel1.Text + "...";
            Application.DoEvents();

            DirectoryInfo directoryInfo1 = new DirectoryInfo(toolStripStatusLabel2.Text);

            nNumFiles = nNumFolders = 0;
            String directorySize = sGetFileSize(lCalculateDirectorySize(directoryInfo1, true));

            //------------------------------
            // COPY THE FOLDER -- RECURSIVE
            //------------------------------
            toolStripStatusLabel.Text = String.Format("{0} [{1} file(s) in {2} folder(s)]", directorySize, nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
            Application.DoEvents();

            // Lower folder "D:\Backup\Photos" gives "Photos", so with an upper folder of "C:\Data"
            // the target is "C:\Data\Photos".
            string sFolder = toolStripStatusLabel2.Text.Substring(toolStripStatusLabel2.Text.LastIndexOf(@"\") + 1);
            string sTargetFolder = null;

            if (toolStripStatusLabel1.Text.EndsWith("\\"))
            {
                sTargetFolder = toolStripStatusLabel1.Text + sFolder;
            }
            else
            {
                sTargetFolder = toolStripStatusLabel1.Text + "\\" + sFolder;
            }

            Stopwatch stopWatch = new Stopwatch();

            if (bShowElapsedTime)
            {
                stopWatch.Reset();
                stopWatch.Start();
            }

            DialogResult dlgRes = MessageBox.Show("Overwrite read-only files?", "WARNING!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            // A cancelled or failed copy sets bNoDelete, so a folder move keeps its source.
            bNoDelete = true;
            if (dlgRes != DialogResult.Cancel)
            {
                // since MS.VB.DIRECTORY.COPYDIRECTORY copies all subfolders as well,
                // there's no way for us to force "OVERWRITE: NO" 
                // on read-only files... we therefore must use the std System.IO libraries

                if (dlgRes == DialogResult.Yes)
                {
                    bNoDelete = !this.CopyDirectory(toolStripStatusLabel2.Text, sTargetFolder, true, bRecursive);
                }

                if (dlgRes == DialogResult.No)
                {
                    bNoDelete = !this.CopyDirectory(toolStripStatusLabel2.Text, sTargetFolder, false, bRecursive);
                }

                try
                {
                    Flash(1);
                    this.treeView1.Nodes.Clear();
                    fe.CreateTree(this.treeView1);
                    ExpandNode1();
                    PopulateGridView1();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "COPY TO LOWER FOLDER ERROR",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            this.Text = sProgramName;
            Flash(0);
            this.Cursor = Cursors.Default;

            if (bShowElapsedTime)
            {
                // show elapsed time
                string sMsg = "Copy operation took " + 0.001 * stopWatch.ElapsedMilliseconds + " second(s)";

                MessageBox.Show(sMsg, "FOLDER COPY", MessageBoxButtons.OK,
                        MessageBoxIcon.Information);
            }
        }
    }
}
