/*
 * Handles the two-pane browser's folder trees and file actions. A click on a tree node either
 * opens a file node or makes that folder the pane's current folder, refills its grid and sets its
 * watcher's Path, while expand, collapse and click events record, per depth, the index of the node
 * last touched. Each action comes in an upper (1) and a lower (2) form that reads the selected
 * rows of dataGridView1 or dataGridView2 and builds paths from the folder text in
 * toolStripStatusLabel1 or toolStripStatusLabel2, so that label must hold the pane's folder before
 * a delete, rename or copy runs. Deletes, renames and copies first turn off raising events on both
 * watchers, then work row by row with per-file error messages, and refill the affected grid unless
 * stopped early. Read-only files and existing targets are put to the user through
 * frmYesNoYesToAllAbort, whose Yes to all answer holds for the rest of that loop.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Drawing;

using System.Management; // added ref to System.Management

using System.Windows.Forms;

using CD_Library;
using ShellBasics;
using System.Runtime.InteropServices;

namespace TurboBrowser
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        const int FO_DELETE = 3;        // Delete Operation
        const int FOF_ALLOWUNDO = 0x40; // Send to Recycle Bin
        const int FOF_NOCONFIRMATION = 0x10;
        /// <summary>
        /// Combined flags, 0x40 | 0x10 = 0x50: the shell may put the deleted item in the Recycle
        /// Bin instead of erasing it, and shows no confirmation prompt of its own.
        /// </summary>
        const int FOF_FLAGS = FOF_ALLOWUNDO | FOF_NOCONFIRMATION;

        /// <summary>
        /// Mirrors the shell's SHFILEOPSTRUCT for marshaling, so the fields must keep this order;
        /// CharSet.Auto marshals the strings in the platform's native character set.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct SHFILEOPSTRUCT
        {
            public int hwnd;    // handle to the parent window
            public int wFunc;   // function to perform on the files
            /// <summary>
            /// The shell reads pFrom as a list of paths, each ending in a null character, with one
            /// more null closing the list; SendToRecyclebin supplies this by appending '\0'.
            /// </summary>
            public string pFrom;
            public string pTo;
            public int fFlags;      // flags that control the file operation
            public bool fAnyOperationsAborted;
            public int hNameMappings;
            public string lpszProgressTitle; // only used if FOF_SIMPLEPROGRESS
        }

        //-------------------------------------------------

        #region TREE VIEW BEFORE OR AFTER EXPAND OR COLLAPSE EVENT SECTION

        //+++++++++++++++++++++++++++++++ TREE VIEW EVENT HANDLERS ++++++++++++++++++++++++++++++++++++++++
        private void treeView2_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            // The node is passed to fe.EnumerateDirectory only when its first child has empty
            // text; a node whose first child already has a name is left as it is.
            if (e.Node.Nodes[0].Text == "")
            {
                fe.EnumerateDirectory(e.Node);
            }
        }

        /// <summary>
        /// Handles a click on the upper tree: a node tagged "File" is opened and nothing else
        /// changes, while a folder node becomes the upper pane's folder, its grid is refilled and
        /// fwatcher1 is pointed at it. nActivePane is set first, so it changes even when a file
        /// node is clicked.
        /// </summary>
        private void treeView1_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            nActivePane = 1;

            // Every node needs a Tag, since ToString is called on it; folder nodes carry any value
            // other than "File".
            if (e.Node.Tag.ToString() == "File")
            {
                LaunchObject(e.Node.FullPath, null, false);
                return;
            }

            bOnce1 = true;
            // The folder this click shows is a drive root such as "C:\" when its node is a root of
            // three characters.
            if (e.Node.Parent == null && e.Node.Text.Length == 3) getFolderSizeToolStripMenuItem.Text = "Get Drive Info";
            else getFolderSizeToolStripMenuItem.Text = "Get Folder Size";

            // Joining the parent's full path, a backslash and the node text doubles the separator
            // under a drive root: parent "C:\" and node "Windows" give "C:\\Windows".
            if (e.Node.Parent != null) toolStripStatusLabel1.Text = e.Node.Parent.FullPath + "\\" + e.Node.Text;
            else toolStripStatusLabel1.Text = e.Node.Text;

            // Only the ":\\" sequence right after a drive letter is collapsed, so "C:\\Windows"
            // becomes "C:\Windows"; separators elsewhere stay as built.
            toolStripStatusLabel1.Text = toolStripStatusLabel1.Text.Replace(":\\\\", @":\");

            // sUpperPaneFolder takes the cleaned label text, so the label and the field hold the
            // same path.
            sUpperPaneFolder = toolStripStatusLabel1.Text;
            GetDesktopUpperFolder();

            if (e.Node.Parent != null) sParentNode1 = e.Node.Parent.FullPath;

            // Recording on a plain click keeps the per-depth index table current even when the
            // node was neither expanded nor collapsed.
            RecordNodes1(e.Node.FullPath, e.Node.Index);

            GetDesktopUpperFolder();
            // The wait cursor and BUSY title are set before DoEvents so they are painted before
            // PopulateGridView1 runs.
            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Accessing " + sUpperPaneFolder + "...";

            Application.DoEvents();

            Flash(1);

            PopulateGridView1();

            // The stored value is the tree's FullPath, which under a drive root keeps the doubled
            // separator such as "C:\\Windows", not the cleaned label text.
            hshCFGItems["Upper Pane Folder"] = e.Node.FullPath;
            sParseFolders1(e.Node.FullPath);


            // Setup file watch 
            try
            {
                // If setting the path throws, the message is shown; with bQuit set the program
                // exits and returns, skipping the restore steps below, otherwise the upper tree is
                // refreshed and the handler goes on to reset the title and cursor.
                fwatcher1.Path = e.Node.FullPath;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);

                if (bQuit)
                {
                    Application.Exit();
                    return;
                }
                RefreshTreeView1();
            }
            //-----------------------------

            bOnce1 = false;
            this.Text = sProgramName;

            Flash(0);
            this.Cursor = Cursors.Default;
        } // private void treeView1_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)

        private void treeView1_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
        {
        }

        private void treeView2_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
        {
        }

        /// <summary>
        /// Lower-pane form of treeView1_NodeMouseClick, with the same steps on treeView2,
        /// toolStripStatusLabel2, sLowerPaneFolder, dataGridView2 and fwatcher2.
        /// </summary>
        private void treeView2_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            nActivePane = 2;
            
            if (e.Node.Tag.ToString() == "File")
            {
                LaunchObject(e.Node.FullPath, null, false);
                return;
            }

            bOnce2 = true;

            if (e.Node.Parent == null && e.Node.Text.Length == 3) getFolderSizeToolStripMenuItem1.Text = "Get Drive Info";
            else getFolderSizeToolStripMenuItem1.Text = "Get Folder Size";

            if (e.Node.Parent != null) toolStripStatusLabel2.Text = e.Node.Parent.FullPath + "\\" + e.Node.Text;
            else toolStripStatusLabel2.Text = e.Node.Text;

            toolStripStatusLabel2.Text = toolStripStatusLabel2.Text.Replace(":\\\\", @":\");

            sLowerPaneFolder = toolStripStatusLabel2.Text;
            GetDesktopLowerFolder();

            // Unlike the upper pane, which keeps the parent's full path in sParentNode1, only the
            // parent's own node text is kept here.
            if (e.Node.Parent != null) sParentNode2 = e.Node.Parent.Text;

            RecordNodes2(e.Node.FullPath, e.Node.Index);

            GetDesktopLowerFolder();
            this.Cursor = Cursors.WaitCursor;

            this.Text = "BUSY: Accessing " + sLowerPaneFolder + "...";

            Application.DoEvents();

            Flash(1);

            PopulateGridView2();

            // In this pane the config entry, the folder parse and the watcher path are guarded by
            // a null check on FullPath.
            if (e.Node.FullPath != null)
            {
                hshCFGItems["Lower Pane Folder"] = e.Node.FullPath;
                sParseFolders2(e.Node.FullPath);
                try
                {
                    fwatcher2.Path = e.Node.FullPath;
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    if (bQuit)
                    {
                        Application.Exit();
                        return;
                    }
                    RefreshTreeView2();
                }
            }
            
            bOnce2 = false;

            this.Text = sProgramName;
            Flash(0);
            
            this.Cursor = Cursors.Default;
        } // treeView2_NodeMouseClick
        //-------------------------------------------
        private void treeView1_AfterExpand(object sender, TreeViewEventArgs e)
        {
            // Expanding records the node's index at its depth and resets every deeper level, the
            // same bookkeeping a click does.
            RecordNodes1(e.Node.FullPath, e.Node.Index);
        }
        //-------------------------------------------
        private void treeView2_AfterExpand(object sender, TreeViewEventArgs e)
        {
            RecordNodes2(e.Node.FullPath, e.Node.Index);
        }
        //-------------------------------------------
        private void treeView1_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            // Collapsing records the node in the same way, so a collapse also clears what deeper
            // levels held.
            RecordNodes1(e.Node.FullPath, e.Node.Index);
        }
        //-------------------------------------------
        private void treeView2_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            RecordNodes2(e.Node.FullPath, e.Node.Index);
        }
        //-------------------------------------------

        private void RecordNodes1(string sFPath, int nIdx)
        {
            // Keeps one node index per tree depth. arlFolders1 is cleared first because
            // sParseFolders1 only appends. The depth is the number of path parts minus one:
            // "C:\\Windows\System32" parses to three parts, so depth 2; arNodes1[2] gets nIdx and
            // arNodes1[3] up to arNodes1[nNumLevels - 1] become -1.
            arlFolders1.Clear();
            sParseFolders1(sFPath);

            // An empty path or a depth at or past nNumLevels returns without change, so every
            // index written stays within 0 to nNumLevels - 1.
            if (arlFolders1.Count == 0 || arlFolders1.Count -1 >= nNumLevels )
                return;

            arNodes1[arlFolders1.Count -1] = nIdx;

            // nCurrentLevel1 is only updated when the depth was accepted by the check above.
            nCurrentLevel1 = arlFolders1.Count -1;
            for (int i = nCurrentLevel1 + 1; i < nNumLevels; i++)
                arNodes1[i] = -1;
        } // private void RecordNodes1(string sFPath, int nIdx)
        //-------------------------------------------

        private void RecordNodes2(string sFPath, int nIdx)
        {
            // Same bookkeeping as RecordNodes1 for the lower tree, in arlFolders2, arNodes2 and
            // nCurrentLevel2.
            arlFolders2.Clear();
            sParseFolders2(sFPath);

            if (arlFolders2.Count == 0 || arlFolders2.Count -1 >= nNumLevels)
                return;

            arNodes2[arlFolders2.Count -1] = nIdx;

            nCurrentLevel2 = arlFolders2.Count -1;
            for (int i = nCurrentLevel2 + 1; i < nNumLevels; i++)
                arNodes2[i] = -1;
        } // private void RecordNodes2(string sFPath, int nIdx)
        //-------------------------------------------

        void sParseFolders1(string sFolder)
        {
            // Splits a path on backslashes and appends each part to arlFolders1, adding one to
            // nNumFolders1 per part; neither the list nor the counter is reset here, so callers
            // clear the list first.
            string sF = null;

            for (int i = 0; i < sFolder.Length; i++)
            {
                sF += sFolder.Substring(i, 1);

                if (sFolder.Substring(i, 1) == @"\")
                {
                    // While nNumFolders1 is zero the part keeps its backslash and the next
                    // character is skipped: with the tree's "C:\\Windows" this keeps "C:\" and
                    // jumps over the second backslash. Once nNumFolders1 is above zero the
                    // backslash is trimmed instead, so the same path yields "C:", then an empty
                    // part from the second backslash, which the check below drops; either way
                    // "C:\\Windows" gives two parts.
                    if (nNumFolders1 > 0)
                        sF = sF.Substring(0, sF.Length - 1);
                    else
                        i++;

                    if (sF != "")
                    {
                        arlFolders1.Add(sF);
                        nNumFolders1 += 1;
                    }
                    
                    sF = null;
                }
            }

            // Text after the last backslash is the final part; a path ending in a backslash leaves
            // sF null and adds nothing more.
            if (sF != null)
            {
                arlFolders1.Add(sF);
                nNumFolders1 += 1;
            }
        } // void sParseFolders1(string sFolder)
        //-------------------------------------------
        void sParseFolders2(string sFolder)
        {
            // Same split as sParseFolders1, appending to arlFolders2 and counting in nNumFolders2.
            string sF = null;

            for (int i = 0; i < sFolder.Length; i++)
            {
                sF += sFolder.Substring(i, 1);

                if (sFolder.Substring(i, 1) == @"\")
                {
                    if (nNumFolders2 > 0)
                        sF = sF.Substring(0, sF.Length - 1);
                    else
                        i++;

                    if (sF != "")
                    {
                        arlFolders2.Add(sF);
                        nNumFolders2 += 1;
                    }

                    sF = null;
                }
            }

            if (sF != null)
            {
                arlFolders2.Add(sF);
                nNumFolders2 += 1;
            }
        } // void sParseFolders2(string sFolder)
        //-------------------------------------------

        #endregion

        #region SHOW FILES IN TREEVIEW CHECKBOX SECTION

        private void showFilesInTreeViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Saved as a bool, whereas the file-size toggle below stores its value as text.
            hshCFGItems["Show Files In Tree View"] = showFilesInTreeViewToolStripMenuItem.Checked;
            bShowFilesInTreeView = showFilesInTreeViewToolStripMenuItem.Checked;

            // Rather than rebuilding the trees in place, a new instance of the same executable is
            // started and this one exits.
            var proc = new Process
            {
                StartInfo = { FileName = Application.ExecutablePath },
                EnableRaisingEvents = true
            };
            proc.Start();
            Application.Exit();
        }

        #endregion

        #region SHOW FILE SIZE IN BYTE CHECKBOX SECTION

        /// <summary>
        /// Scales a byte count to the largest of GB, MB or KB it reaches, with 1024 as the base,
        /// and formats with up to two decimals; the ## pattern drops trailing zeros, so 1,536 gives
        /// "1.5 KB", 2,048 gives "2 KB" and 5,368,709,120 gives "5 GB". Counts from 1 to 1023 print
        /// as they are, such as "500 bytes", and zero or negative counts return "0 byte".
        /// </summary>
        public static string sGetFileSize(long Bytes)
        {
            if (Bytes >= 1073741824) //== 1GB = 1,073,741,824 bytes
            {
                // Decimal.Divide keeps the quotient exact before rounding to two places in the
                // format.
                Decimal size = Decimal.Divide(Bytes, 1073741824);
                return String.Format("{0:##.##} GB", size);
            }
            else if (Bytes >= 1048576) //== 1MB = 1,048,576 bytes
            {
                Decimal size = Decimal.Divide(Bytes, 1048576);
                return String.Format("{0:##.##} MB", size);
            }
            else if (Bytes >= 1024) // == 1 KB = 1,024 bytes
            {
                Decimal size = Decimal.Divide(Bytes, 1024);
                return String.Format("{0:##.##} KB", size);
            }
            else if (Bytes > 0 && Bytes < 1024)
            {
                Decimal size = Bytes;
                return String.Format("{0:##.##} bytes", size);
            }
            else
            {
                return "0 byte";
            }
        }

        private void showFileSizeInBytesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stored as the text "True" or "False" from Checked.ToString().
            hshCFGItems["Show File Size In Bytes"] = showFileSizeInBytesToolStripMenuItem.Checked.ToString();
            bShowFileSizeInBytes = showFileSizeInBytesToolStripMenuItem.Checked;
            RefreshBrowser();
        }

        #endregion

        #region DELETE SELECTED FILES SECTION

        //--------------------------------

        void DeleteSelecteFiles1()
        {
            // Raising events is turned off on both watchers before any deletion and is not turned
            // back on in this method.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            
            bool bYesToAll = false;
            bool bAbort = false;
            
            string sSource = null;
            string sF = null;

            for (int i = 0; i < dataGridView1.SelectedRows.Count; ++i)
            {
                sF = dataGridView1.SelectedRows[i].Cells["File Name"].Value.ToString();

                // Column 2 of the first row decides the mode for every selected row: when that
                // cell is empty, each File Name cell is used as the full path; otherwise the name
                // is joined to the upper pane's folder in toolStripStatusLabel1.
                if (dataGridView1[2,0].Value == null)
                {
                    sSource = sF;
                }
                else
                {
                    sSource = toolStripStatusLabel1.Text + @"\" + sF;
                }
                try
                {
                    // Only read-only files are asked about; once Yes to all has been chosen, later
                    // read-only files are cleared without a prompt.
                    if ((File.GetAttributes(sSource) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    {
                        if (bYesToAll)
                        {
                            // Setting Normal replaces every attribute of the file, not only
                            // read-only, before it is removed.
                            File.SetAttributes(sSource, FileAttributes.Normal);
                        }
                        else
                        {
                            frmYesNoYesToAllAbort frmYesNoYesToAllAbort = new frmYesNoYesToAllAbort();
                            frmYesNoYesToAllAbort.lblMessage.Text = "\"" + sF + "\"" + " is read-only.\r" + "\rDelete it anyway?";
                            frmYesNoYesToAllAbort.ShowDialog();

                            // Yes clears the attribute for this file, YesToAll does so and skips
                            // later prompts, No skips this file, and Abort ends the loop.
                            if (frmYesNoYesToAllAbort.sAnswer == "Yes")
                            {
                                File.SetAttributes(sSource, FileAttributes.Normal);
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "YesToAll")
                            {
                                File.SetAttributes(sSource, FileAttributes.Normal);
                                bYesToAll = true;
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "No")
                            {
                                // continue skips this file only and leaves bYesToAll as it was.
                                continue;
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "Abort")
                            {
                                bAbort = true;
                                // Abort also skips the grid refresh after the loop.
                                break;
                            }
                        }
                    }
                    // An answer other than No or Abort reaches this step too; bUserRecycleBin
                    // chooses between the shell delete with undo allowed and a permanent
                    // File.Delete.
                    if (bUserRecycleBin)
                        SendToRecyclebin(sSource);
                    else
                        File.Delete(sSource);
                }
                catch (Exception e)
                {
                    // An error on one file, including a failed attribute read, is shown and the
                    // loop goes on with the next row.
                    MessageBox.Show(e.Message.ToString(), "ERROR (DeleteSelecteFiles1)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            if (!bAbort)
                PopulateGridView1();
        }
        //-------------------------------------------
        void SendToRecyclebin(string sFileToDelte)
        {
            // Only wFunc, fFlags and pFrom are set; hwnd stays 0, so the operation has no parent
            // window. The appended '\0' plus the null added when the string is marshaled give
            // pFrom its double null ending. The result of SHFileOperation and
            // fAnyOperationsAborted are not read.
            SHFILEOPSTRUCT shf = new SHFILEOPSTRUCT();
            shf.wFunc = FO_DELETE;
            shf.fFlags = FOF_FLAGS;
            shf.pFrom = sFileToDelte + '\0';
            SHFileOperation(ref shf); //Send to recyclebin            
        }
        //-------------------------------------------
        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DeleteSelecteFiles1();
        }
        //-------------------------------------------

        void DeleteSelecteFiles2()
        {
            // Lower-pane form of DeleteSelecteFiles1, reading dataGridView2 and joining names to
            // toolStripStatusLabel2; its read-only prompt has one line break before the question
            // instead of two.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            
            bool bYesToAll = false;
            bool bAbort = false;

            string sSource = null;
            string sF = null;

            for (int i = 0; i < dataGridView2.SelectedRows.Count; ++i)
            {
                sF = dataGridView2.SelectedRows[i].Cells["File Name"].Value.ToString();
                if (dataGridView2[2, 0].Value == null)
                {
                    sSource = sF;
                }
                else
                {
                    sSource = toolStripStatusLabel2.Text + @"\" + sF;
                }
                try
                {

                    if ((File.GetAttributes(sSource) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    {
                        if (bYesToAll)
                        {
                            File.SetAttributes(sSource, FileAttributes.Normal);
                        }
                        else
                        {
                            frmYesNoYesToAllAbort frmYesNoYesToAllAbort = new frmYesNoYesToAllAbort();
                            frmYesNoYesToAllAbort.lblMessage.Text = "\"" + sF + "\"" + " is read-only.\r" + "Delete it anyway?";
                            frmYesNoYesToAllAbort.ShowDialog();
                            
                            if (frmYesNoYesToAllAbort.sAnswer == "Yes")
                            {
                                File.SetAttributes(sSource, FileAttributes.Normal);
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "YesToAll")
                            {
                                File.SetAttributes(sSource, FileAttributes.Normal);
                                bYesToAll = true;
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "No")
                            {
                                continue;
                            }
                            else if (frmYesNoYesToAllAbort.sAnswer == "Abort")
                            {
                                bAbort = true;
                                break;
                            }
                        }
                    }
                    if (bUserRecycleBin)
                        SendToRecyclebin(sSource);
                    else
                        File.Delete(sSource);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message.ToString(), "ERROR (DeleteSelecteFiles2)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            if (!bAbort)
                PopulateGridView2();
        }
        //-------------------------------------------
        private void deleteToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            DeleteSelecteFiles2();
        }

        #endregion

        #region RENAME FILES USINF DATETIME FORMAT SECTION

        //NamingFilesUsingDTS1
        //-------------------------------------------

        private void NamingFilesUsingDTS1() 
        {
            // Stops before any work when bRegister is false and nNumDaysLeft is negative; with
            // nNumDaysLeft at zero or above the rename still runs.
            if (!bRegister && nNumDaysLeft < 0)
            {
                MessageBox.Show("Sorry! Renaming file based on date/time stamp is only available in the registered version of Turbo Browser."
                                , "Turbo Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            string sFileNameNoExt = null;
            string sF = null;
            string sSource = null;
            string sDest = null;
            
            // Both watchers stay off after the renames; this method does not re-enable them.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;

            try
            {
                for (int i = 0; i < dataGridView1.SelectedRows.Count; ++i)
                {
                    // The counter starts at 0, so with three selected rows the label reads 0, 1
                    // and 2 of 3.
                    toolStripStatusLabel.Text = "BUSY: Renaming file " + i + " of " + dataGridView1.SelectedRows.Count + "...";
                    Application.DoEvents();
                    sF = dataGridView1.SelectedRows[i].Cells["File Name"].Value.ToString();

                    // A folder text that already ends in a backslash, such as a drive root "D:\",
                    // gets no second separator.
                    if (toolStripStatusLabel1.Text.EndsWith(@"\"))
                    {
                        sSource = toolStripStatusLabel1.Text + sF;
                    }
                    else
                    {
                        sSource = toolStripStatusLabel1.Text + @"\" + sF;
                    }

                    FileInfo fi = new FileInfo(sSource);

                    // Unless "No Dash" is checked, the new name gets a dash between date and time
                    // (yyyyMMdd-HHmmss); otherwise the 14 digits run together. HH is the 24-hour
                    // clock, so 9:05:07 PM gives 210507.
                    if (!noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked)
                    {
                        // Last Accessed wins when checked, then Last Modified, which here goes
                        // through dtGetLastWriteTime; with neither checked the creation time is
                        // used.
                        if (renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastAccessTime.ToString("yyyyMMdd-HHmmss"); // add dash
                        else if (renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked)
                            sFileNameNoExt = dtGetLastWriteTime(sSource).ToString("yyyyMMdd-HHmmss"); // add dash
                        else
                            sFileNameNoExt = fi.CreationTime.ToString("yyyyMMdd-HHmmss"); // add dash
                    }
                    else
                    {
                        if (renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastAccessTime.ToString("yyyyMMddHHmmss");
                        else if (renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked)
                            sFileNameNoExt = dtGetLastWriteTime(sSource).ToString("yyyyMMddHHmmss");
                        else
                            sFileNameNoExt = fi.CreationTime.ToString("yyyyMMddHHmmss");
                    }

                    if (toolStripStatusLabel1.Text.EndsWith(@"\"))
                    {
                        // Only the extension of the old name survives: "photo.jpg" becomes the
                        // stamp plus ".jpg", so two files with the same stamp map to the same
                        // target.
                        sDest = toolStripStatusLabel1.Text + sFileNameNoExt + fi.Extension;
                    }
                    else
                    {
                        sDest = toolStripStatusLabel1.Text + @"\" + sFileNameNoExt + fi.Extension;
                    }

                    try
                    {
                        // File.Move throws when the target already exists or the source is gone;
                        // the message names the new stamp and the loop carries on with the next
                        // row.
                        System.IO.File.Move(sSource, sDest);
                    }
                    catch (Exception e)
                    {
                        string sHeader = "ERROR RENAMING " + "\"" + sFileNameNoExt + "\"";

                        MessageBox.Show(e.Message, sHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                // PopulateGridView1 runs once, after all rows; the outer catch skips it when
                // something outside the Move fails, such as a null File Name cell.
                PopulateGridView1();
            }
            catch (Exception e)
            {
                // sFileNameNoExt here holds the last stamp computed before the failure, or null if
                // none was.
                string sHeader = "ERROR RENAMING " + "\"" + sFileNameNoExt + "\"";
                MessageBox.Show(e.Message, sHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        //-------------------------------------------

        private void NamingFilesUsingDTS2()
        {
            // Lower-pane form of NamingFilesUsingDTS1 over dataGridView2 and
            // toolStripStatusLabel2; here Last Modified reads fi.LastWriteTime directly rather
            // than through dtGetLastWriteTime.
            if (!bRegister && nNumDaysLeft < 0)
            {
                MessageBox.Show("Sorry! Renaming file based on date/time stamp is only available in the registered version of Turbo Browser."
                                , "Turbo Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            
            string sFileNameNoExt = null;
            string sF = null;
            string sSource = null;
            string sDest = null;
            
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;

            try
            {
                for (int i = 0; i < dataGridView2.SelectedRows.Count; ++i)
                {
                    toolStripStatusLabel.Text = "BUSY: Renaming file " + i + " of " + dataGridView2.SelectedRows.Count + "...";
                    Application.DoEvents();
                    sF = dataGridView2.SelectedRows[i].Cells["File Name"].Value.ToString();

                    if (toolStripStatusLabel2.Text.EndsWith(@"\"))
                    {
                        sSource = toolStripStatusLabel2.Text + sF;
                    }
                    else
                    {
                        sSource = toolStripStatusLabel2.Text + @"\" + sF;
                    }

                    FileInfo fi = new FileInfo(sSource);

                    if (!noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked)
                    {
                        if (renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastAccessTime.ToString("yyyyMMdd-HHmmss");
                        else if (renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastWriteTime.ToString("yyyyMMdd-HHmmss");
                        else
                            sFileNameNoExt = fi.CreationTime.ToString("yyyyMMdd-HHmmss");
                    }
                    else
                    {
                        if (renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastAccessTime.ToString("yyyyMMddHHmmss");
                        else if (renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked)
                            sFileNameNoExt = fi.LastWriteTime.ToString("yyyyMMddHHmmss");
                        else
                            sFileNameNoExt = fi.CreationTime.ToString("yyyyMMddHHmmss");
                    }

                    if (toolStripStatusLabel2.Text.EndsWith(@"\"))
                    {
                        sDest = toolStripStatusLabel2.Text + sFileNameNoExt + fi.Extension;
                    }
                    else
                    {
                        sDest = toolStripStatusLabel2.Text + @"\" + sFileNameNoExt + fi.Extension;
                    }
                   
                    try
                    {
                        System.IO.File.Move(sSource, sDest);
                    }
                    catch (Exception e)
                    {
                        string sHeader = "ERROR RENAMING " + "\"" + sFileNameNoExt + "\"";

                        MessageBox.Show(e.Message, sHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                PopulateGridView2();
            }
            catch (Exception e)
            {
                string sHeader = "ERROR RENAMING " + "\"" + sFileNameNoExt + "\"";
                MessageBox.Show(e.Message, sHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion

        #region COPY SELECTED FILES SECTION

        //-------------------------------------------

        void CopyFile(string sSource, string sDestination, bool bOverWrite)
        {
            // Copies one file, replacing an existing target only when bOverWrite is true. A
            // failure is reported here and not rethrown, so callers go on with their next file;
            // bNoDelete is set on failure and never cleared in this method.
            try
            {
                System.IO.File.Copy(sSource, sDestination, bOverWrite);
            }
            catch (Exception e)
            {
                // A file not copied keeps its source when the copy is part of a move.
                bNoDelete = true;
                MessageBox.Show(e.Message,
                                    "COPY ERROR",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
            }
        }
        //-------------------------------------------

        void DeleteFileUsingDOS(string sFilename)
        {
            // Runs DEL in a visible command window; /k keeps that window open after DEL finishes,
            // and the quotes let the path hold spaces. Close only frees this Process object: it
            // neither waits for DEL nor ends the window, so the file may still exist when the
            // method returns.
            Process proc = new Process();

            proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
            proc.EnableRaisingEvents = false;

            string sArgs = "/k DEL " + "\"" + sFilename + "\"";
            proc.StartInfo.FileName = "CMD.exe";
            proc.StartInfo.Arguments = sArgs;
            proc.Start();

            proc.Close();
        }
        //----------------------------
        void CopySelectedFiles1()
        {
            // Duplicates each selected upper-grid file in the upper folder under the name "Copy of
            // " plus the file name; an existing "Copy of" file is overwritten because CopyFile is
            // called with true.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            
            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Copying selected files...";
            Application.DoEvents();

            Flash(1);

            string sFileName = null;
            string sSource = null;
            string sDest = null;
            string sNameNEXT = null;

            Stopwatch stopWatch = new Stopwatch();
            stopWatch.Reset();
            stopWatch.Start();

            for (int i = 0; i < dataGridView1.SelectedRows.Count; ++i)
            {
                // As in the rename loop, the counter is zero-based, so the last of five files
                // shows as 4 of 5.
                toolStripStatusLabel.Text = "BUSY: Copying file " + i + " of " + dataGridView1.SelectedRows.Count + "...";
                Application.DoEvents();

                sFileName = dataGridView1.SelectedRows[i].Cells["File Name"].Value.ToString();

                if (dataGridView1[2, 0].Value == null)
                {
                    sSource = sFileName;
                    // In full-path mode only the text after the last backslash is kept:
                    // "D:\data\a.txt" gives "a.txt", so the copy lands as "Copy of a.txt" in the
                    // upper folder, not beside its source.
                    sNameNEXT = sFileName.Substring(sFileName.LastIndexOf(@"\") + 1);
                    sDest = toolStripStatusLabel1.Text + @"\" + "Copy of " + sNameNEXT;
                }
                else
                {
                    sSource = toolStripStatusLabel1.Text + @"\" + sFileName;
                    sDest = toolStripStatusLabel1.Text + @"\" + "Copy of " + sFileName;
                }
                try
                {
                    CopyFile(sSource, sDest, true);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message.ToString(), "ERROR (CopySelectedFiles1)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
                }
            }
            stopWatch.Stop();

            //-----------------
            PopulateGridView1();
            this.Text = sProgramName;

            Flash(0);
            this.Cursor = Cursors.Default;

            // 0.001 * ElapsedMilliseconds turns 2,500 ms into "2.5 second(s)".
            toolStripStatusLabel.Text = "Copy operation took " + 0.001 * stopWatch.ElapsedMilliseconds + " second(s)";
            // Only fwatcher2 is switched back on; fwatcher1 stays off after this copy.
            fwatcher2.EnableRaisingEvents = true;
        } // void CopySelectedFiles1()
        //-------------------------------------------

        void CopySelectedFiles2()
        {
            // Lower-pane form of CopySelectedFiles1, duplicating dataGridView2's selected files
            // into the folder in toolStripStatusLabel2 and, like it, re-enabling only fwatcher2 at
            // the end.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            
            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Copying selected files...";
            Application.DoEvents();

            Flash(1);

            string sFileName = null;
            string sSource = null;
            string sDest = null;
            string sNameNEXT = null;

            Stopwatch stopWatch = new Stopwatch();
            stopWatch.Reset();
            stopWatch.Start();

            for (int i = 0; i < dataGridView2.SelectedRows.Count; ++i)
            {
                toolStripStatusLabel.Text = "BUSY: Copying file " + i + " of " + dataGridView2.SelectedRows.Count + "...";
                Application.DoEvents();
 
                sFileName = dataGridView2.SelectedRows[i].Cells["File Name"].Value.ToString();

                if (dataGridView2[2, 0].Value == null)
                {
                    sSource = sFileName;
                    sNameNEXT = sFileName.Substring(sFileName.LastIndexOf(@"\") + 1);
                    sDest = toolStripStatusLabel2.Text + @"\" + "Copy of " + sNameNEXT;
                }
                else
                {
                    sSource = toolStripStatusLabel2.Text + @"\" + sFileName;
                    sDest = toolStripStatusLabel2.Text + @"\" + "Copy of " + sFileName;
                }

                try
                {
                    CopyFile(sSource, sDest, true);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message.ToString(), "ERROR (CopySelectedFiles2)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
                }
            }

            stopWatch.Stop();

            PopulateGridView2();
            this.Text = sProgramName;

            Flash(0);
            this.Cursor = Cursors.Default;

            toolStripStatusLabel.Text = "Copy operation took " + 0.001 * stopWatch.ElapsedMilliseconds + " second(s)";
            fwatcher2.EnableRaisingEvents = true;
        } // void CopySelectedFiles2()
        //-------------------------------------------

        void CopyToLowerFolder()
        {
            // Copies the upper grid's selected files into the lower pane's folder. bNoDelete is
            // reset here and set again whenever a file is refused, aborted or fails, including
            // inside CopyFile, so after a full run it is true if any selected file was not copied.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;

            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Copying files to lower folder...";
            Application.DoEvents();

            Flash(1);

            string sFileName = null;
            string sSource = null;
            string sDestination = null;
            string sNameNEXT = null;
            bool bYesToAll = false;
            bNoDelete = false;

            Stopwatch stopWatch = new Stopwatch();
            stopWatch.Reset();
            stopWatch.Start();
            //----------
            // Progress Bar
            toolStripProgressBar2.Value = 0;
            toolStripProgressBar2.Visible = true;
            toolStripProgressBar2.Maximum = dataGridView1.SelectedRows.Count;
            // PB
            for (int i = 0; i < dataGridView1.SelectedRows.Count; ++i)
            {
                sFileName = dataGridView1.SelectedRows[i].Cells["File Name"].Value.ToString();

                // bCancel is checked once per row; when set, the method returns at once, before
                // the lower grid is refilled and before the progress bar, title and cursor are
                // restored.
                if (bCancel)
                    return;

                // In full-path mode the target is the lower folder plus the text after the
                // source's last backslash; otherwise the same name is moved from the upper
                // folder's path to the lower one.
                if (dataGridView1[2, 0].Value == null)
                {
                    sSource = sFileName;
                    sNameNEXT = sFileName.Substring(sFileName.LastIndexOf(@"\") + 1);
                    sDestination = toolStripStatusLabel2.Text + @"\" + sNameNEXT;
                }
                else
                {
                    sSource = toolStripStatusLabel1.Text + @"\" + sFileName;
                    sDestination = toolStripStatusLabel2.Text + @"\" + sFileName;
                }

                FileInfo fi = new FileInfo(sSource);
                this.Cursor = Cursors.WaitCursor;
                
                // fi.Exists guards the size: for a missing source 0 is used instead of reading
                // Length, which would throw; 1234567 bytes shows as "1,234,567".
                toolStripStatusLabel.Text = string.Format("BUSY: Copying {0} ({1} bytes)...", sFileName, (fi.Exists ? fi.Length : 0).ToString("#,###"));
                Application.DoEvents();

                try
                {
                    // Only an existing target leads to a prompt, which shows the text sGetFileInfo
                    // returns for the target and for the source; new targets are copied without
                    // asking.
                    if (System.IO.File.Exists(sDestination))
                    {
                        string sSourceInfo = sGetFileInfo(sSource);
                        string sDestinationInfo = sGetFileInfo(sDestination);

                        if (bYesToAll)
                        {
                            CopyFile(sSource, sDestination, true);
                        }
                        else
                        {
                            frmYesNoYesToAllAbort frmYesNoYesToAll = new frmYesNoYesToAllAbort();

                            frmYesNoYesToAll.lblMessage.Text  =   "The lower folder already contains a file named "
                                + "\"" + sFileName + "\"" + "."
                                + "\r" + "\rReplace the existing file"
                                + "\r" + "\r" + sDestinationInfo
                                + "\rwith this one?"
                                + "\r" + "\r" + sSourceInfo;

                            frmYesNoYesToAll.ShowDialog();

                            if (frmYesNoYesToAll.sAnswer == "Yes")
                            {
                                CopyFile(sSource, sDestination, true);
                            }
                            else if (frmYesNoYesToAll.sAnswer == "YesToAll")
                            {
                                CopyFile(sSource, sDestination, true);
                                bYesToAll = true;
                                // continue after YesToAll also skips the progress update for this
                                // row.
                                continue;
                            }
                            else if (frmYesNoYesToAll.sAnswer == "No")
                            {
                                // No leaves both files as they are, marks bNoDelete and moves to
                                // the next row.
                                bNoDelete = true;
                                continue;
                            }
                            else if (frmYesNoYesToAll.sAnswer == "Abort")
                            {
                                // Abort marks bNoDelete and leaves the loop, but the lower grid is
                                // still refilled below.
                                bNoDelete = true;
                                break;
                            }
                        }
                    }
                    else
                    {
                        CopyFile(sSource, sDestination, true);
                    }
                }
                catch (Exception e)
                {
                    // An exception from the existence check, the info lookup or the prompt stops
                    // the loop and marks bNoDelete; failures inside CopyFile are handled there and
                    // do not reach this catch.
                    MessageBox.Show(e.Message.ToString(), "ERROR (CopyToLowerFolder)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    bNoDelete = true;
                    break;
                }
                toolStripProgressBar2.Value = i;
            }

            // Only the lower grid is refilled; the upper grid's contents are not touched by a
            // copy.
            PopulateGridView2();

            toolStripProgressBar2.Visible = false;
            stopWatch.Stop();

            this.Text = sProgramName;
            Flash(0);
            this.Cursor = Cursors.Default;

            // The elapsed time is shown in a message box only when bShowElapsedTime is set;
            // otherwise it is measured and dropped.
            if (bShowElapsedTime)
            {
                string sHdr = "Copy operation took " + 0.001 * stopWatch.ElapsedMilliseconds + " second(s)";
                MessageBox.Show(sHdr, "FILE COPY", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        } // CopyToLowerFolder()

        #endregion
    }
}
