/*
 * Loads folder listings into the upper and lower file grids, serves their cells on demand, and
 * saves window, grid and tree settings when the form closes. PopulateGridView1 and
 * PopulateGridView2 queue their work on the UI thread. Each lists files flat or through
 * ProcessDirectory1/2, sorts them with FileComparer, builds Files objects into Files1 or Files2
 * and sets the grid's RowCount; the virtual-mode grids then pull each cell through the
 * CellValueNeeded handlers. Both loads share bRecursiveCall, bCancel, NumFiles, shinfo and one
 * progress bar, and read their settings from hshCFGItems, which SaveSettings writes back. Grid
 * columns are created on a pane's first load, and SaveSettings reads the upper grid's widths only
 * once those columns exist.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.IO.Ports;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Windows.Forms;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Reloads the upper grid from sUpperPaneFolder. The body is queued with BeginInvoke, so it
        /// runs on the UI thread after the current message has been handled. bRecursiveCall is
        /// shared with PopulateGridView2, so a call made while either pane is loading returns at
        /// once.
        /// </summary>
        void PopulateGridView1()
        {
            if (bRecursiveCall) return;

            this.BeginInvoke((Action)(() =>
            {
                #region

                // The sort method is read from the config table on every load. -1 keeps listing
                // order, 0 sorts by name, 1 lists recursively, 2 sorts by last write time and 3 by
                // type.
                nSortType1 = Convert.ToInt32(hshCFGItems["Upper Folder Sort Method"]);
                bRecursiveCall = true;
                // Reset before the recursive listing. The Array.Resize below trims fileEntries1 to
                // whatever count nNumFiles1 holds after ProcessDirectory1 returns.
                nNumFiles1 = 0;
                try
                {
                    if (nSortType1 == 1) // If directory structures, call it recursively and replace fileEntries array
                    {
                        // nSortOrder is shared with the lower pane and set just before
                        // ProcessDirectory1 runs: 1 when ascending is checked, 2 otherwise.
                        nSortOrder = (ascendingToolStripMenuItem1.Checked ? 1 : 2);
                        ProcessDirectory1(new DirectoryInfo(sUpperPaneFolder), hshCFGItems["File Spec 1"].ToString());
                        Array.Resize(ref fileEntries1, nNumFiles1);
                    }
                    else
                        fileEntries1 = Directory.GetFiles(sUpperPaneFolder, hshCFGItems["File Spec 1"].ToString());
                }
                catch (Exception Ex)
                {
                    // Device-not-ready errors, such as from a drive with no media, are ignored,
                    // and the load goes on with whatever fileEntries1 held before. Any other
                    // listing failure is reported and then ends the program.
                    if (!Ex.Message.ToString().ToLower().StartsWith("the device is not ready"))
                    {
                        // A three-character folder is taken as a drive root such as "Z:\"; if its
                        // network name is gone the user is warned and that drive is disconnected.
                        if (sUpperPaneFolder.Length == 3 && Ex.Message.ToString().StartsWith("The network name cannot be found"))
                        {
                            MessageBox.Show(Ex.Message.ToString() + "\r\r" + sUpperPaneFolder + " will be disconnected.", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Question);
                            DisconnectMappedDrive(sUpperPaneFolder);
                        }
                        else
                        {
                            MessageBox.Show(Ex.Message.ToString(), "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }

                        // Apart from the branch above, a missing network path disconnects the
                        // drive named by the first two characters of the status label, e.g. "Z:"
                        // from "Z:\Share\Docs".
                        if (Ex.Message.ToString().StartsWith("The network path was not found."))
                            DisconnectMappedDrive(toolStripStatusLabel1.Text.Substring(0, 2));

                        // bQuit makes CellValueNeeded and SaveSettings exit instead of reading
                        // grids that were never filled. Application.Exit closes the window;
                        // Environment.Exit then ends the process, as Mono's message loop can miss
                        // the quit that Application.Exit posts once the window is gone.
                        bQuit = true;
                        Application.Exit();
                        System.Environment.Exit(0);
                    }
                }
                // Rows are cleared before the cancel check, so a cancelled load leaves the upper
                // grid empty.
                this.Cursor = Cursors.WaitCursor;
                dataGridView1.Rows.Clear();
                if (bCancel) return;
                
                Stopwatch sw = new Stopwatch();
                sw.Reset();
                sw.Start();
                // An empty status label means no folder is selected; the load stops with the
                // cursor and bRecursiveCall restored.
                if (toolStripStatusLabel1.Text == null || toolStripStatusLabel1.Text == "")
                {
                    this.Cursor = Cursors.Default;
                    bRecursiveCall = false;
                    return;
                }
                // sUpperPaneFolder is reloaded from the status label after the listing above has
                // already used it. GetDesktopUpperFolder then expands a "Desktop" prefix and
                // writes the result back to the label.
                sUpperPaneFolder = toolStripStatusLabel1.Text;
                GetDesktopUpperFolder();

                // A folder that no longer exists skips sorting, grid setup and row building, but
                // the count label and the watcher below are still updated.
                if (Directory.Exists(sUpperPaneFolder))
                {
                    toolStripProgressBar2.Visible = true;
                    toolStripStatusLabel.Text = "BUSY: Getting directory info for " + sUpperPaneFolder + "...";
                    Application.DoEvents();

                    //Sort the fileEntries array
                    switch (nSortType1)
                    {
                        // -1, 1 and any unlisted value leave fileEntries1 in listing order, so a
                        // recursive listing keeps the order ProcessDirectory1 produced.
                        case -1: { break; }
                        case 0:  // Name
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                IComparer myFileComparerAscendingName = new FileComparer(FileComparer.CompareBy.aName);
                                Array.Sort(fileEntries1, myFileComparerAscendingName);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingName = new FileComparer(FileComparer.CompareBy.dName);
                                Array.Sort(fileEntries1, myFileComparerDescendingName);
                            }
                            break;
                        case 2:  // Last modification time
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                IComparer myFileComparerAscendingLastWriteTime = new FileComparer(FileComparer.CompareBy.aLastWriteTime);
                                Array.Sort(fileEntries1, myFileComparerAscendingLastWriteTime);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingLastWriteTime = new FileComparer(FileComparer.CompareBy.dLastWriteTime);
                                Array.Sort(fileEntries1, myFileComparerDescendingLastWriteTime);
                            }
                            break;
                        case 3:  // Type
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                IComparer myFileComparerType = new FileComparer(FileComparer.CompareBy.aType);
                                Array.Sort(fileEntries1, myFileComparerType);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingType = new FileComparer(FileComparer.CompareBy.dType);
                                Array.Sort(fileEntries1, myFileComparerDescendingType);
                            }
                            break;
                    }

                    // Runs on the first load only, and bCreateG1COnce is then cleared, so handlers
                    // are attached once and columns are added once. SaveSettings relies on these
                    // five columns existing.
                    if (bCreateG1COnce)
                    {
                        //Configure grid
                        dataGridView1.VirtualMode = true;
                        dataGridView1.AllowUserToAddRows = false;
                        dataGridView1.AllowUserToResizeColumns = true;
                        dataGridView1.RowHeadersVisible = false;

                        // In virtual mode the grid stores no cell values. Every visible cell is
                        // requested through dataGridView1_CellValueNeeded, which reads Files1 by
                        // row index.
                        dataGridView1.CellValueNeeded += new DataGridViewCellValueEventHandler(dataGridView1_CellValueNeeded);
                        dataGridView1.CellClick += new DataGridViewCellEventHandler(dataGridView1_CellClicked);

                        // Create icon column    <-----------------------------5 columns------------------------>
                        DataGridViewImageColumn imgc = new DataGridViewImageColumn();
                        // The image column is given no Name, so its Name is the empty string that
                        // CellValueNeeded matches with case "".
                        dataGridView1.Columns.Add(imgc);

                        // Create new name column.
                        DataGridViewTextBoxColumn ctc1 = new DataGridViewTextBoxColumn();
                        ctc1.HeaderText = "File Name";
                        ctc1.Name = "File Name";
                        // Create new size column.
                        DataGridViewTextBoxColumn ctc2 = new DataGridViewTextBoxColumn();
                        ctc2.HeaderText = "Size";
                        ctc2.Name = "Size";
                        // Create new modification date column.
                        DataGridViewTextBoxColumn ctc3 = new DataGridViewTextBoxColumn();
                        ctc3.HeaderText = "Last Modified";
                        ctc3.Name = "Last Modified";
                        // Create new type column.
                        DataGridViewTextBoxColumn ctc4 = new DataGridViewTextBoxColumn();
                        ctc4.HeaderText = "Type";
                        ctc4.Name = "Type";

                        dataGridView1.Columns.Add(ctc1);
                        dataGridView1.Columns.Add(ctc2);
                        dataGridView1.Columns.Add(ctc3);
                        dataGridView1.Columns.Add(ctc4);
                        // Widths are stored as text and pass through Convert.ToInt16, so a
                        // non-numeric entry or a value above 32767 throws here. Index 0 is the
                        // icon column; 1 to 4 are the text columns in the order they were added.
                        dataGridView1.Columns[0].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 1 width"]);
                        dataGridView1.Columns[1].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 2 width"]);
                        dataGridView1.Columns[2].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 3 width"]);
                        dataGridView1.Columns[3].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 4 width"]);
                        dataGridView1.Columns[4].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 5 width"]);
                        bCreateG1COnce = false;
                    }

                    // nFiles counts the paths found and becomes the grid's RowCount even when some
                    // paths are skipped below. Rows past Files1.Count are left blank by the bounds
                    // check in dataGridView1_CellValueNeeded.
                    int nFiles = fileEntries1.Length;

                    Show();
                    // "#,###" groups thousands, e.g. 12345 gives "12,345"; zero items format as an
                    // empty string.
                    toolStripStatusLabel.Text = "BUSY: Building file list for " + sUpperPaneFolder + " [" + nFiles.ToString("#,###") + " items] (Click progress bar to abort)";
                    Application.DoEvents();

                    toolStripProgressBar2.Visible = true;
                    toolStripProgressBar2.Maximum = fileEntries1.Length;
                    // NumFiles and toolStripProgressBar2 are shared with the lower pane; both are
                    // reset here for this load.
                    NumFiles = 0;
                    Files1.Clear();

                    // Above lNumFilesToShow entries only the full path is stored, with no icon,
                    // size, date or type. The File Name column then shows the path, and the filter
                    // drop-down is not updated. This avoids a FileInfo and a shell call per file.
                    if (fileEntries1.Length > lNumFilesToShow)
                    {
                        foreach (string file in fileEntries1)
                        {
                            Files1.Add(new Files(null, file, null, null, null));
                            toolStripProgressBar2.Value = NumFiles;
                            // DoEvents lets a click on the progress bar run
                            // toolStripProgressBar2_Click, which sets the bCancel flag tested
                            // right after.
                            Application.DoEvents();
                            if (bCancel)
                            {
                                toolStripStatusLabel.Text = "Operation canceled!";
                                toolStripProgressBar2.Visible = false;
                                this.Cursor = Cursors.Default;
                                return;
                            }
                            NumFiles++;
                        }
                    }
                    else
                    {
                        // The detailed path also refills the filter drop-down: "*.*" first, then
                        // one "*.ext" entry per extension seen.
                        if (!cboFileSpec1.Items.Contains("*.*")) cboFileSpec1.Items.Add("*.*");
                        string extType = null;

                        foreach (string file in fileEntries1)
                        {
                            // Paths that vanished after listing are skipped, and so are files
                            // whose shell icon lookup returns no handle; neither advances
                            // NumFiles.
                            if (File.Exists(file))
                            {
                                FileInfo fi = new FileInfo(file);
                                // The type text joins the extension with its hshFileType
                                // description, e.g. ".txt" mapped to "Text Document" gives ".txt
                                // {Text Document}". An unmapped ".exe" gives ".exe {Application}"
                                // and an unmapped ".dat" gives ".dat {File}". The lookup uses the
                                // extension as FileInfo reports it, while the exe test lower-cases
                                // it.
                                extType = hshFileType[fi.Extension] == null ? null : fi.Extension + " {" + hshFileType[fi.Extension] + "}";
                                if (extType == null) extType = fi.Extension.ToLower().EndsWith("exe") ? fi.Extension + " {Application}" : fi.Extension + " {File}";
                                // With SHGFI_ICON | SHGFI_SMALLICON, SHGetFileInfo puts a handle
                                // to the file's small shell icon in the shared shinfo structure.
                                SHGetFileInfo(file, 0, ref shinfo, (uint)Marshal.SizeOf(shinfo),
                                  SHGFI_ICON | 
                                  SHGFI_SMALLICON);

                                if (shinfo.hIcon != IntPtr.Zero)
                                {
                                    // The icon is copied, and the shell's handle destroyed.
                                    Icon icon = (Icon)Icon.FromHandle(shinfo.hIcon).Clone();
                                    DestroyIcon(shinfo.hIcon);
                                    // With bShowFileSizeInBytes the size column holds the raw byte
                                    // count, e.g. "1536"; otherwise sGetFileSize formats it.
                                    // File.Exists is checked again only on that second branch; if
                                    // the file is gone, RefreshBrowser runs and this load ends.
                                    if (bShowFileSizeInBytes)
                                        Files1.Add(new Files(icon, fi.Name, fi.Length.ToString(), sGetLastWriteTime(file), extType));
                                    else if(File.Exists(file))
                                        Files1.Add(new Files(icon, fi.Name, sGetFileSize(fi.Length), sGetLastWriteTime(file), extType));
                                    else
                                    {
                                        // Handles cases where a network folder disapears.
                                        RefreshBrowser();
                                        this.Cursor = Cursors.Default;
                                        bRecursiveCall = false;
                                        return;
                                    }
                                    // Extensions are added lower-cased with a leading "*", e.g.
                                    // ".JPG" adds "*.jpg"; files without an extension add nothing.
                                    if (!cboFileSpec1.Items.Contains("*" + fi.Extension.ToLower()) &&
                                        fi.Extension != "") cboFileSpec1.Items.Add("*" + fi.Extension.ToLower());
                                    
                                    // The guard keeps Value from going above Maximum, which the
                                    // progress bar rejects with an exception.
                                    if (toolStripProgressBar2.Value < toolStripProgressBar2.Maximum) toolStripProgressBar2.Value = NumFiles;
                                    Application.DoEvents(); // do this last to update the progress bar

                                    // A cancel here leaves Files1 partly built and the grid with
                                    // no rows, since RowCount is only set after the loop.
                                    if (bCancel)
                                    {
                                        toolStripProgressBar2.Visible = false;
                                        this.Cursor = Cursors.Default;
                                        return;
                                    }
                                    NumFiles++;
                                }
                            }
                        }
                    }
                    // Enter the main list
                    try
                    {
                        // Setting RowCount makes the grid ask for the visible rows' values through
                        // CellValueNeeded; if it throws, Restart is called.
                        dataGridView1.RowCount = nFiles;
                    }
                    catch (Exception)
                    {
                        Restart();
                    }
                    toolStripProgressBar2.Visible = false;
                    sw.Stop();
                    // Elapsed milliseconds are scaled to seconds, e.g. 1534 ms reads as 1.534.
                    toolStripStatusLabel.Text = nFiles.ToString("#,###") + " file(s) loaded in upper grid in " + (0.001 * sw.ElapsedMilliseconds) + " second(s)";
                }
                // Sorting the filter combo puts the extensions added above in alphabetical order.
                cboFileSpec1.Sorted = true;
                // The format string carries literal text, so 1234 rows with 1534 ms elapsed gives
                // "1,234 files [1.534]". If the folder did not exist, the stopwatch is still
                // running and is read at this point.
                toolStripStatusLabel3.Text = dataGridView1.Rows.Count < 1 ? "no file" : dataGridView1.Rows.Count.ToString("#,### files [") + (0.001 * sw.ElapsedMilliseconds ) + "]";
                this.Cursor = Cursors.Default;
                bRecursiveCall = false;
                // The watcher is enabled after every load that reaches this point; a failure to
                // enable it is swallowed.
                try { fwatcher1.EnableRaisingEvents = true; } catch { bRecursiveCall = false; }
                #endregion
            }));
        }

        /// <summary>
        /// A folder starting with "Desktop" is made absolute under the user profile, e.g.
        /// "Desktop\Work" becomes the profile path plus "\Desktop\Work". The test is
        /// case-sensitive, so "desktop\Work" is left as is. The label is always overwritten, and
        /// later loads read the folder back from it.
        /// </summary>
        private void GetDesktopUpperFolder()
        {
            if (sUpperPaneFolder.StartsWith("Desktop"))
            {
                sUpperPaneFolder = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + @"\" + sUpperPaneFolder;
            }
            toolStripStatusLabel1.Text = sUpperPaneFolder;
        }

        /// <summary>
        /// Same expansion for the lower pane, written to toolStripStatusLabel2.
        /// </summary>
        private void GetDesktopLowerFolder()
        {
            if (sLowerPaneFolder.StartsWith("Desktop"))
            {
                sLowerPaneFolder = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + @"\" + sLowerPaneFolder;
            }
            toolStripStatusLabel2.Text = sLowerPaneFolder;
        }

        /// <summary>
        /// Lower-pane counterpart of PopulateGridView1, working on dataGridView2, Files2,
        /// fileEntries2, cboFileSpec2 and fwatcher2 and reading the "Lower..." and "File Spec 2"
        /// config keys. It shares bRecursiveCall, bCancel, nSortOrder, NumFiles, shinfo and
        /// toolStripProgressBar2 with the upper pane, so only one pane loads at a time.
        /// </summary>
        private void PopulateGridView2()
        {
            if (bRecursiveCall) return;

            this.BeginInvoke((Action)(() =>
            {
                #region

                // Same codes as the upper pane: -1 keeps order, 0 name, 1 recursive listing, 2
                // last write time, 3 type.
                nSortType2 = Convert.ToInt32(hshCFGItems["Lower Folder Sort Method"]);
                bRecursiveCall = true;
                nNumFiles2 = 0;
                try
                {
                    if (nSortType2 == 1) // If directory structures, call it recursively and replace fileEntries array
                    {
                        nSortOrder = (ascendingToolStripMenuItem2.Checked ? 1 : 2);
                        ProcessDirectory2(new DirectoryInfo(sLowerPaneFolder), hshCFGItems["File Spec 2"].ToString());
                        Array.Resize(ref fileEntries2, nNumFiles2);
                    }
                    else
                        fileEntries2 = Directory.GetFiles(sLowerPaneFolder, hshCFGItems["File Spec 2"].ToString());
                }
                catch (Exception Ex)
                {
                    // Device-not-ready errors are ignored here too; any other listing failure is
                    // reported and ends the program.
                    if (!Ex.Message.ToString().ToLower().StartsWith("the device is not ready"))
                    {
                        if (sLowerPaneFolder.Length == 3 && Ex.Message.ToString().StartsWith("The network name cannot be found"))
                        {
                            MessageBox.Show(Ex.Message.ToString() + "\r\r" + sLowerPaneFolder + " will be disconnected.", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Question);
                            DisconnectMappedDrive(sLowerPaneFolder);
                        }
                        else
                        {
                            MessageBox.Show(Ex.Message.ToString(), "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }

                        if (Ex.Message.ToString().StartsWith("The network path was not found."))
                            DisconnectMappedDrive(toolStripStatusLabel2.Text.Substring(0, 2));

                        // bQuit stops CellValueNeeded and SaveSettings from using grids that were
                        // never filled.
                        bQuit = true;
                        Application.Exit();
                        System.Environment.Exit(0);
                    }
                }
                this.Cursor = Cursors.WaitCursor;
                dataGridView2.Rows.Clear();
                if (bCancel) return;

                Stopwatch sw = new Stopwatch();
                sw.Reset();
                sw.Start();
                if (toolStripStatusLabel2.Text == null || toolStripStatusLabel2.Text == "")
                {
                    this.Cursor = Cursors.Default;
                    bRecursiveCall = false;
                    return;
                }
                sLowerPaneFolder = toolStripStatusLabel2.Text;
                GetDesktopLowerFolder();
                // Re-read from the config after the folder is resolved, replacing the value read
                // at the start of the delegate.
                nSortType2 = Convert.ToInt32(hshCFGItems["Lower Folder Sort Method"]);

                if (Directory.Exists(sLowerPaneFolder))
                {
                    toolStripProgressBar2.Visible = true;
                    toolStripStatusLabel.Text = "BUSY: Getting directory info for " + sLowerPaneFolder + "...";
                    Application.DoEvents();

                    //Sort the fileEntries array
                    switch (nSortType2)
                    {
                        case -1: { break; }
                        case 0:  // Name
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileComparerAscendingName = new FileComparer(FileComparer.CompareBy.aName);
                                Array.Sort(fileEntries2, myFileComparerAscendingName);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingName = new FileComparer(FileComparer.CompareBy.dName);
                                Array.Sort(fileEntries2, myFileComparerDescendingName);
                            }
                            break;
                        case 2:  // Last modification time
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileComparerAscendingLastWriteTime = new FileComparer(FileComparer.CompareBy.aLastWriteTime);
                                Array.Sort(fileEntries2, myFileComparerAscendingLastWriteTime);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingLastWriteTime = new FileComparer(FileComparer.CompareBy.dLastWriteTime);
                                Array.Sort(fileEntries2, myFileComparerDescendingLastWriteTime);
                            }
                            break;
                        case 3:  // Type
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileComparerType = new FileComparer(FileComparer.CompareBy.aType);
                                Array.Sort(fileEntries2, myFileComparerType);
                            }
                            else
                            {
                                IComparer myFileComparerDescendingType = new FileComparer(FileComparer.CompareBy.dType);
                                Array.Sort(fileEntries2, myFileComparerDescendingType);
                            }
                            break;
                    }

                    // First-load setup for the lower grid; bCreateG2COnce keeps handlers and
                    // columns from being added twice.
                    if (bCreateG2COnce)
                    {
                        //Configure grid
                        dataGridView2.VirtualMode = true;
                        dataGridView2.AllowUserToAddRows = false;
                        dataGridView2.AllowUserToResizeColumns = true;
                        dataGridView2.RowHeadersVisible = false;

                        dataGridView2.CellValueNeeded += new DataGridViewCellValueEventHandler(dataGridView2_CellValueNeeded);
                        dataGridView2.CellClick += new DataGridViewCellEventHandler(dataGridView2_CellClicked);

                        // Create icon column    <-----------------------------5 columns------------------------>
                        DataGridViewImageColumn imgc = new DataGridViewImageColumn();
                        dataGridView2.Columns.Add(imgc);

                        // Create new name column.
                        DataGridViewTextBoxColumn ctc1 = new DataGridViewTextBoxColumn();
                        ctc1.HeaderText = "File Name";
                        ctc1.Name = "File Name";
                        // Create new size column.
                        DataGridViewTextBoxColumn ctc2 = new DataGridViewTextBoxColumn();
                        ctc2.HeaderText = "Size";
                        ctc2.Name = "Size";
                        // Create new modification date column.
                        DataGridViewTextBoxColumn ctc3 = new DataGridViewTextBoxColumn();
                        ctc3.HeaderText = "Last Modified";
                        ctc3.Name = "Last Modified";
                        // Create new type column.
                        DataGridViewTextBoxColumn ctc4 = new DataGridViewTextBoxColumn();
                        ctc4.HeaderText = "Type";
                        ctc4.Name = "Type";

                        dataGridView2.Columns.Add(ctc1);
                        dataGridView2.Columns.Add(ctc2);
                        dataGridView2.Columns.Add(ctc3);
                        dataGridView2.Columns.Add(ctc4);
                        dataGridView2.Columns[0].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 1 width"]);
                        dataGridView2.Columns[1].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 2 width"]);
                        dataGridView2.Columns[2].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 3 width"]);
                        dataGridView2.Columns[3].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 4 width"]);
                        dataGridView2.Columns[4].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 5 width"]);
                        bCreateG2COnce = false;
                    }

                    // As in the upper pane, rows past Files2.Count stay blank through the bounds
                    // check in dataGridView2_CellValueNeeded.
                    int nFiles = fileEntries2.Length;

                    Show();
                    toolStripStatusLabel.Text = "BUSY: Building file list for " + sLowerPaneFolder + " [" + nFiles.ToString("#,###") + " items] (Click progress bar to abort)";
                    Application.DoEvents();

                    toolStripProgressBar2.Visible = true;
                    toolStripProgressBar2.Maximum = fileEntries2.Length;
                    NumFiles = 0;
                    Files2.Clear();

                    // Same large-folder shortcut as the upper pane: only the full path is stored,
                    // with no icon or details.
                    if (fileEntries2.Length > lNumFilesToShow)
                    {
                        foreach (string file in fileEntries2)
                        {
                            Files2.Add(new Files(null, file, null, null, null));
                            toolStripProgressBar2.Value = NumFiles;
                            Application.DoEvents();
                            if (bCancel)
                            {
                                toolStripStatusLabel.Text = "Operation canceled!";
                                toolStripProgressBar2.Visible = false;
                                this.Cursor = Cursors.Default;
                                return;
                            }
                            NumFiles++;
                        }
                    }
                    else
                    {
                        if (!cboFileSpec2.Items.Contains("*.*")) cboFileSpec2.Items.Add("*.*");
                        string extType = null;

                        foreach (string file in fileEntries2)
                        {
                            if (File.Exists(file))
                            {
                                FileInfo fi = new FileInfo(file);
                                // Same type text as the upper pane, e.g. an unmapped ".dat" gives
                                // ".dat {File}".
                                extType = hshFileType[fi.Extension] == null ? null : fi.Extension + " {" + hshFileType[fi.Extension] + "}";
                                if (extType == null) extType = fi.Extension.ToLower().EndsWith("exe") ? fi.Extension + " {Application}" : fi.Extension + " {File}";
                                SHGetFileInfo(file, 0, ref shinfo, (uint)Marshal.SizeOf(shinfo),
                                  SHGFI_ICON | 
                                  SHGFI_SMALLICON);

                                if (shinfo.hIcon != IntPtr.Zero)
                                {
                                    Icon icon = (Icon)Icon.FromHandle(shinfo.hIcon).Clone();
                                    DestroyIcon(shinfo.hIcon);
                                    if (bShowFileSizeInBytes)
                                        Files2.Add(new Files(icon, fi.Name, fi.Length.ToString(), sGetLastWriteTime(file), extType));
                                    else if(File.Exists(file))
                                        Files2.Add(new Files(icon, fi.Name, sGetFileSize(fi.Length), sGetLastWriteTime(file), extType));
                                    else
                                    {
                                        // Handles cases where a network folder disapears.
                                        RefreshBrowser();
                                        this.Cursor = Cursors.Default;
                                        bRecursiveCall = false;
                                        return;
                                    }
                                    if (!cboFileSpec2.Items.Contains("*" + fi.Extension.ToLower()) &&
                                        fi.Extension != "") cboFileSpec2.Items.Add("*" + fi.Extension.ToLower());
                                    
                                    if (toolStripProgressBar2.Value < toolStripProgressBar2.Maximum) toolStripProgressBar2.Value = NumFiles;
                                    Application.DoEvents(); // do this last to update the progress bar

                                    if (bCancel)
                                    {
                                        toolStripProgressBar2.Visible = false;
                                        this.Cursor = Cursors.Default;
                                        return;
                                    }
                                    NumFiles++;
                                }
                            }
                        }
                    }
                    // Enter the main list
                    try
                    {
                        // If setting RowCount throws, Restart is called.
                        dataGridView2.RowCount = nFiles;
                    }
                    catch (Exception)
                    {
                        Restart();
                    }
                    toolStripProgressBar2.Visible = false;
                    sw.Stop();
                    toolStripStatusLabel.Text = nFiles.ToString("#,###") + " file(s) loaded in lower grid in " + (0.001 * sw.ElapsedMilliseconds) + " second(s)";
                }
                cboFileSpec2.Sorted = true;
                // The lower grid's count and time go to toolStripStatusLabel4, in the same "1,234
                // files [1.534]" form.
                toolStripStatusLabel4.Text = dataGridView2.Rows.Count < 1 ? "no file" : dataGridView2.Rows.Count.ToString("#,### files [") + (0.001 * sw.ElapsedMilliseconds ) + "]";
                this.Cursor = Cursors.Default;
                bRecursiveCall = false;
                // A failure to enable fwatcher2 is swallowed.
                try { fwatcher2.EnableRaisingEvents = true; } catch { }
                #endregion
            }));
        }
        /// <summary>
        /// Supplies each visible upper-grid cell on demand. Row indexes at or past Files1.Count
        /// return with no value, which covers rows counted in RowCount but skipped while building
        /// Files1. The row equal to rowInEdit, a field the lower grid's handler also reads, is
        /// served from FileInEdit instead of Files1.
        /// </summary>
        private void dataGridView1_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            // After a failed load, each cell request asks the application to exit again; the
            // method does not return here.
            if (bQuit) Application.Exit();
            if (e.RowIndex >= Files1.Count) return;
            Files f = null;
            if (e.RowIndex == rowInEdit)
            {
                f = FileInEdit;
            }
            else
                f = (Files)Files1[e.RowIndex];

            // Cells are chosen by column Name, and the unnamed image column matches "". ToBitmap
            // builds a new bitmap on each request. Large-folder rows have no icon, so ?. leaves
            // that cell null.
            switch (dataGridView1.Columns[e.ColumnIndex].Name)
            {
                case "":
                    e.Value = f.MyIcon?.ToBitmap(); break;
                case "File Name":
                    e.Value = f.FileName; break;
                case "Size":
                    e.Value = f.FileSize; break;
                case "Last Modified":
                    e.Value = f.LastModified; break;
                case "Type":
                    e.Value = f.FileType; break;
            }
        }
        /// <summary>
        /// Same on-demand lookup for the lower grid from Files2, sharing rowInEdit and FileInEdit
        /// with the upper grid.
        /// </summary>
        private void dataGridView2_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            if (bQuit) Application.Exit();
            Files f = null;
            if (e.RowIndex >= Files2.Count) return;
            if (e.RowIndex == rowInEdit)
            {
                f = FileInEdit;
            }
            else
                f = (Files)Files2[e.RowIndex];

            switch (dataGridView2.Columns[e.ColumnIndex].Name)
            {
                case "":
                    e.Value = f.MyIcon?.ToBitmap(); break;
                case "File Name":
                    e.Value = f.FileName; break;
                case "Size":
                    e.Value = f.FileSize; break;
                case "Last Modified":
                    e.Value = f.LastModified; break;
                case "Type":
                    e.Value = f.FileType; break;
            }
        }

        /// <summary>
        /// Records the last clicked cell of the upper grid; a click on a column header stores row
        /// index -1.
        /// </summary>
        private void dataGridView1_CellClicked(object sender, DataGridViewCellEventArgs e)
        {
            nCurrentRow1 = e.RowIndex;
            nCurrentColumn1 = e.ColumnIndex;
        }
          
        /// <summary>
        /// Records the last clicked cell of the lower grid, with the same -1 row index for header
        /// clicks.
        /// </summary>
        private void dataGridView2_CellClicked(object sender, DataGridViewCellEventArgs e)
        {
            nCurrentRow2 = e.RowIndex;
            nCurrentColumn2 = e.ColumnIndex;
        }

        /// <summary>
        /// Cancels a load by relaunching the program. bCancel is set first, so a load loop that
        /// dispatched this click through DoEvents returns once the handler finishes. A new process
        /// of the same executable starts with no arguments before Application.Exit closes this one,
        /// which raises FormClosing and so SaveSettings.
        /// </summary>
        private void toolStripProgressBar2_Click(object sender, EventArgs e)
        {
            bCancel = true;

            // Start a second instance to stay up with things.
            ProcessStartInfo sInfo = new ProcessStartInfo();
            Process p = new Process();
            sInfo.FileName = Application.ExecutablePath;
            p.StartInfo = sInfo;
            p.EnableRaisingEvents = true;
            p.Start();
            Application.Exit();
        }

        /// <summary>
        /// Colors are stored as strings holding a signed 32-bit ARGB value, e.g. "-1" gives opaque
        /// white and "-16777216" opaque black; a non-numeric string throws in Convert.ToInt32. Each
        /// tree view takes its grid's background color.
        /// </summary>
        private void SetActivePaneColor()
        {
            treeView1.BackColor = Color.FromArgb(Convert.ToInt32(sUPBackColor));
            dataGridView1.BackgroundColor = Color.FromArgb(Convert.ToInt32(sUPBackColor));
            dataGridView1.GridColor = Color.FromArgb(Convert.ToInt32(sUPGridLineColor));

            treeView2.BackColor = Color.FromArgb(Convert.ToInt32(sLPBackColor));
            dataGridView2.BackgroundColor = Color.FromArgb(Convert.ToInt32(sLPBackColor));
            dataGridView2.GridColor = Color.FromArgb(Convert.ToInt32(sLPGridLineColor));
        }

        /// <summary>
        /// Copies window bounds, menu state, filter text and column widths into hshCFGItems and
        /// writes that table to sCFGFileName. It then writes the two node arrays, one entry per
        /// line.
        /// </summary>
        private void SaveSettings()
        {
            // If loading failed, or the upper grid never got its columns, nothing is written.
            // Reading Columns[0] to Columns[4] requires the columns to exist. The window is closing
            // already: Application.Exit here would raise FormClosing again.
            if (bQuit || dataGridView1.Columns.Count == 0) return;
            // Bounds are stored as decimal text, the same form used for the widths read back with
            // Convert.ToInt16.
            hshCFGItems["Main Left"] = this.Left.ToString();
            hshCFGItems["Main Top"] = this.Top.ToString();
            hshCFGItems["Main Width"] = this.Width.ToString();
            hshCFGItems["Main Height"] = this.Height.ToString();
            hshCFGItems["Show Files In Tree View"] = showFilesInTreeViewToolStripMenuItem.Checked.ToString();

            // The combo's text is saved, so a pattern typed in but not in the list is used as the
            // search pattern on the next load.
            hshCFGItems["File Spec 1"] = cboFileSpec1.Text;
            hshCFGItems["File Spec 2"] = cboFileSpec2.Text;

            hshCFGItems["Upper Pane Column 1 width"] = dataGridView1.Columns[0].Width.ToString();
            hshCFGItems["Upper Pane Column 2 width"] = dataGridView1.Columns[1].Width.ToString();
            hshCFGItems["Upper Pane Column 3 width"] = dataGridView1.Columns[2].Width.ToString();
            hshCFGItems["Upper Pane Column 4 width"] = dataGridView1.Columns[3].Width.ToString();
            hshCFGItems["Upper Pane Column 5 width"] = dataGridView1.Columns[4].Width.ToString();
            // The lower grid's columns exist only after its first load; otherwise its width keys
            // keep whatever hshCFGItems already held.
            if (dataGridView2.Columns.Count > 0)
            {
                hshCFGItems["Lower Pane Column 1 width"] = dataGridView2.Columns[0].Width.ToString();
                hshCFGItems["Lower Pane Column 2 width"] = dataGridView2.Columns[1].Width.ToString();
                hshCFGItems["Lower Pane Column 3 width"] = dataGridView2.Columns[2].Width.ToString();
                hshCFGItems["Lower Pane Column 4 width"] = dataGridView2.Columns[3].Width.ToString();
                hshCFGItems["Lower Pane Column 5 width"] = dataGridView2.Columns[4].Width.ToString();
            }
            // The config file is written before the node files, so a failure saving either tree
            // leaves the settings written.
            CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");

            try
            {
                // FileMode.Create replaces any existing file. Each tree has its own try block, so
                // an error saving one still lets the other be written.
                using (var fs1 = new FileStream(sNodes1FileName, FileMode.Create))
                {
                    var sw1 = new StreamWriter(fs1);
                    // GetLength(0) is the first dimension's length, so the loop writes every index
                    // from 0 to the last, each element through its ToString.
                    for (int i = 0; i <= arNodes1.GetLength(0) - 1; i++) sw1.WriteLine(arNodes1[i].ToString());
                    sw1.Flush();
                    sw1.Close();
                    fs1.Close();
                }
            }
            catch (Exception Ex)
            { MessageBox.Show(Ex.Message.ToString(), "ERROR SAVING TREEVIEW1", MessageBoxButtons.OK, MessageBoxIcon.Error); }
            try
            {
                using (var fs2 = new FileStream(sNodes2FileName, FileMode.Create))
                {
                    var sw2 = new StreamWriter(fs2);
                    for (int i = 0; i <= arNodes2.GetLength(0) - 1; i++) sw2.WriteLine(arNodes2[i].ToString());
                    sw2.Flush();
                    sw2.Close();
                    fs2.Close();
                }
            }
            catch (Exception Ex)
            { MessageBox.Show(Ex.Message.ToString(), "ERROR SAVING TREEVIEW2", MessageBoxButtons.OK, MessageBoxIcon.Error); }
        }

        /// <summary>
        /// Covers every close path that raises FormClosing, including the Exit menu item and
        /// Application.Exit.
        /// </summary>
        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            SaveSettings();
        }

        /// <summary>
        /// Closing the form raises FormClosing, so settings are saved through frmMain_FormClosing.
        /// </summary>
        private void exitToolStripMenuItemExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Nodes[0] is read without a count check, so this relies on an expanding node having at
        /// least one child. Only a node whose first child has empty text is passed to
        /// fe.EnumerateDirectory; other nodes expand with the children they already hold.
        /// </summary>
        private void treeView1_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            if (e.Node.Nodes[0].Text == "")
            {
                TreeNode td = new TreeNode();
                fe.EnumerateDirectory(e.Node);
            }
        }
    }
}
