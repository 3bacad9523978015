/*
 * Brings up the main window. It reads or creates the trial record and the configuration table,
 * then pushes the saved settings into menu check marks, flag fields, grid and tree styles and
 * window geometry, and finally fills and watches both panes. On a first launch it writes a
 * registration file holding the current time and a "?" marker, and the configuration table gets
 * in-memory defaults instead of being read from disk. SetUpTree builds the upper tree and grid,
 * and the lower ones only when the split-pane option is checked; it writes each pane's folder into
 * a status label, which frmMain_Load then hands to that pane's file watcher. A pane folder that no
 * longer exists is reset to c:\ and saved. A watcher that fails with an "Error reading" message
 * also resets its folder and saves the table, then ends the process.
 */
using System;
using System.IO;
using System.Drawing;
using System.Threading;
using System.ComponentModel;
using System.Windows.Forms;

namespace TurboBrowser {
    public partial class frmMain : Form {

        /// <summary>
        /// 1) Sets up regfile is nonexistent.
        /// 2) Reads cfg file or if one does not exist, creates one and informs user of remaining days to register.
        /// 3) Reads cfg file into hashtable
        /// - Sets and disables options invalidated after time trial is up.
        /// - Sets up GridView objects
        /// - Event handlers DragEnter and DragDrop are assigned if drag-n-drop option is turned on.
        /// - sets corresponding menu items checked states
        /// 4) Call SetUpTree() if bQuit == false;
        /// 5) Calls custom-written Restart() if error occurs to attempt to restart.
        /// 6) Error alerts user if an error occurs. bQuit to exit if bQuit = true;
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void frmMain_Load(object sender, EventArgs e) {
            // The timer is built and wired first but stays disabled until the very end of loading.
            // The 1 ms interval then lets it tick as soon as the message loop runs.
            timerBringToFront = new System.Windows.Forms.Timer();
            timerBringToFront.Interval = 1;
            timerBringToFront.Tick += new System.EventHandler(timerBringToFront_Tick);
            timerBringToFront.Enabled = false;
            // A missing registration file is treated as a first launch. In that case GetRegInfo is
            // not called, so nothing is read back from disk on that run.
            if (System.IO.File.Exists(sRegFile) == false) {     // if turbo browser is run the first time
                // FileMode.Create creates the file, or truncates it if it exists. The first line
                // records the launch time and the second holds the "?" marker that the
                // unregistered branch below compares sRegDate against.
                using (System.IO.FileStream FS = new System.IO.FileStream(sRegFile, System.IO.FileMode.Create))
                using (StreamWriter tWriter = new System.IO.StreamWriter(FS)) {
                    // DateTime.Now.ToString() writes in the current culture's format, and
                    // Convert.ToDateTime parses it back with that same culture.
                    tWriter.WriteLine(DateTime.Now.ToString());
                    tWriter.WriteLine("?");
                    tWriter.Flush();
                    tWriter.Close();
                    tWriter.Dispose();
                    FS.Close();
                    FS.Dispose();
                }
            } else {
                GetRegInfo();
            }
            // When no first-run date is known, the full 30 trial days are assumed.
            if (sFirstRun == null) {
                nNumDaysLeft = 30;
            } else {
                // The "?" marker means not registered. Days left are 30 minus the whole days since
                // the first run. Example: a first run 10 days and 5 hours ago gives
                // tsElapsedTime.Days = 10, so 20 days are left. A first run 31 days ago gives -1.
                if (sRegDate == "?") {
                    DateTime dtCompDate = Convert.ToDateTime(sFirstRun);
                    DateTime dtSystemDate = DateTime.Now;
                    TimeSpan tsElapsedTime = dtSystemDate - dtCompDate;
                    nNumDaysLeft = 30 - tsElapsedTime.Days;
                    // bRegister is set false only while 30 or fewer whole days have passed. Past
                    // that point this method does not assign it, so it keeps its earlier value.
                    if (tsElapsedTime.Days <= 30) {
                        bRegister = false;
                    }
                } else {
                    // Any stored value other than "?" counts as registered, and nNumDaysLeft is
                    // then not computed here.
                    bRegister = true;
                }
            }
            // With no configuration file, every default below is put into the in-memory table
            // only. Nothing is written to disk at this point. Colors are stored as signed ARGB
            // integers in string form, which Color.FromArgb later turns back into colors.
            if (System.IO.File.Exists(sCFGFileName) == false) {
                hshCFGItems["Main Left"] = "50";
                hshCFGItems["Main Top"] = "50";
                hshCFGItems["Main Width"] = "800";
                hshCFGItems["Main Height"] = "600";
                hshCFGItems["Upper Pane Folder"] = @"c:\";
                hshCFGItems["Lower Pane Folder"] = @"c:\";
                hshCFGItems["File Spec 1"] = "*.*";
                hshCFGItems["File Spec 2"] = "*.*";
                hshCFGItems["Upper Folder Sort Order"] = "1";
                hshCFGItems["Lower Folder Sort Order"] = "1";
                hshCFGItems["Upper Folder Sort Method"] = "-1";
                hshCFGItems["Lower Folder Sort Method"] = "-1";
                hshCFGItems["Split Pane"] = "true";
                hshCFGItems["Rename Method"] = "0";
                hshCFGItems["Upper Pane Left Pane Width"] = "300";
                hshCFGItems["Lower Pane Left Pane Width"] = "300";
                hshCFGItems["Turbo Mode Threshold"] = "1000";
                hshCFGItems["Monitored Folder"] = Application.StartupPath.ToString();
                hshCFGItems["Disable Folder Monitoring"] = "true";
                hshCFGItems["Move Deleted Files To Recycle Bin"] = "true";
                hshCFGItems["Recycle Bin Delete Confirmation"] = "true";
                // "Rename Method" was already set a few lines above. This later assignment is the
                // value that stays in the table.
                hshCFGItems["Rename Method"] = "1";
                hshCFGItems["Upper Pane Height"] = "236";
                hshCFGItems["Upper Pane Foreground Color"] = "-16777216";
                hshCFGItems["Upper Pane Background Color"] = "-70146";
                hshCFGItems["Upper Pane Font Name"] = "Arial";
                hshCFGItems["Upper Pane Font Size"] = "9";
                hshCFGItems["Upper Pane Font Style"] = "Regular";
                hshCFGItems["Upper Pane Font Color"] = "-16777216";
                hshCFGItems["Upper Pane Grid Line Color"] = "-4144960";
                hshCFGItems["Lower Pane Foreground Color"] = "-16777216";
                hshCFGItems["Lower Pane Background Color"] = "-917768";
                hshCFGItems["Lower Pane Font Name"] = "Arial";
                hshCFGItems["Lower Pane Font Size"] = "9";
                hshCFGItems["Lower Pane Font Style"] = "Regular";
                hshCFGItems["Lower Pane Font Color"] = "-16777216";
                hshCFGItems["Lower Pane Grid Line Color"] = "-4144960";
                hshCFGItems["Upper Pane Column Headers Font Name"] = "Arial";
                hshCFGItems["Upper Pane Column Headers Font Size"] = "8";
                hshCFGItems["Upper Pane Column Headers Font Style"] = "Regular";
                hshCFGItems["Upper Pane Column Headers Font Color"] = "-16777088";
                hshCFGItems["Upper Pane Column Headers Background Color"] = "-2171430";
                hshCFGItems["Lower Pane Column Headers Font Name"] = "Arial";
                hshCFGItems["Lower Pane Column Headers Font Size"] = "8";
                hshCFGItems["Lower Pane Column Headers Font Style"] = "Regular";
                hshCFGItems["Lower Pane Column Headers Font Color"] = "-16777088";
                hshCFGItems["Lower Pane Column Headers Background Color"] = "-2171430";
                hshCFGItems["Thumbnail Window Left"] = "50";
                hshCFGItems["Thumbnail Window Top"] = "50";
                hshCFGItems["Thumbnail Window Width"] = "800";
                hshCFGItems["Thumbnail Window Height"] = "600";
                hshCFGItems["Thumbnail Image Size Index"] = "5";
                hshCFGItems["Upper Pane Column 1 width"] = "20";
                hshCFGItems["Upper Pane Column 2 width"] = "230";
                hshCFGItems["Upper Pane Column 3 width"] = "70";
                hshCFGItems["Upper Pane Column 4 width"] = "145";
                hshCFGItems["Upper Pane Column 5 width"] = "150";
                hshCFGItems["Lower Pane Column 1 width"] = "20";
                hshCFGItems["Lower Pane Column 2 width"] = "230";
                hshCFGItems["Lower Pane Column 3 width"] = "70";
                hshCFGItems["Lower Pane Column 4 width"] = "145";
                hshCFGItems["Lower Pane Column 5 width"] = "150";
                hshCFGItems["Optical Drive To Eject"] = "D:";
                // The days-remaining notice appears only on a launch that had no configuration
                // file.
                MessageBox.Show(nNumDaysLeft.ToString() + " days remained.", sProgramName + " " + sVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            } else {
                // An existing file is loaded into hshCFGItems through CFGFile_IO in "read" mode.
                // Keys that file lacks simply stay unset.
                CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "read");
            }
            // The ToString calls here and below expect the key to be present. A lookup that
            // returns null would throw a NullReferenceException at this point.
            EjectDrive.ToolTipText = "Eject drive " + hshCFGItems["Optical Drive To Eject"].ToString();
            CloseDrive.ToolTipText = "Close drive " + hshCFGItems["Optical Drive To Eject"].ToString();
            // Each option is copied in two steps. The menu item is checked from the table, and the
            // bool field is then read from the menu item, so field and check mark agree. If a
            // lookup yields null, Convert.ToBoolean gives false, and the item keeps its designer
            // state. Several keys used below, such as "Enable Folder Drag Drop", have no default
            // above.
            if (Convert.ToBoolean(hshCFGItems["Move Deleted Files To Recycle Bin"]) == true) {
                moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked = true;
            }
            bUserRecycleBin = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked;
            if (Convert.ToBoolean(hshCFGItems["Recycle Bin Delete Confirmation"]) == true) {
                displayDeleteConfirmationDialogToolStripMenuItem.Checked = true;
            }
            bRecycleBinDelConfirm = displayDeleteConfirmationDialogToolStripMenuItem.Checked;
            if (Convert.ToBoolean(hshCFGItems["Enable Folder Drag Drop"]) == true) {
                allowFolderDragDropToolStripMenuItem.Checked = true;
            }
            bEnableFolderDragDrop = allowFolderDragDropToolStripMenuItem.Checked;
            if (Convert.ToBoolean(hshCFGItems["Show Elapsed Time Afer Copying"]) == true) {
                showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked = true;
            }
            bShowElapsedTime = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked;
            // Turning off header visual styles is what lets the custom column-header back and fore
            // colors set below take effect.
            dataGridView1.EnableHeadersVisualStyles = false;
            dataGridView2.EnableHeadersVisualStyles = false;
            sUPFontColor = hshCFGItems["Upper Pane Font Color"].ToString();
            sUPFontName = hshCFGItems["Upper Pane Font Name"].ToString();
            // Font sizes are parsed as float points. A non-numeric value in the file throws a
            // FormatException here.
            fUPFontSize = Convert.ToSingle(hshCFGItems["Upper Pane Font Size"]);
            sUPFontstyle = hshCFGItems["Upper Pane Font Style"].ToString();
            sUPBackColor = hshCFGItems["Upper Pane Background Color"].ToString();
            sUPGridLineColor = hshCFGItems["Upper Pane Grid Line Color"].ToString();
            sUPCHFontColor = hshCFGItems["Upper Pane Column Headers Font Color"].ToString();
            sUPCHFontName = hshCFGItems["Upper Pane Column Headers Font Name"].ToString();
            fUPCHFontSize = Convert.ToSingle(hshCFGItems["Upper Pane Column Headers Font Size"]);
            sUPCHFontstyle = hshCFGItems["Upper Pane Column Headers Font Style"].ToString();
            sUPCHBackColor = hshCFGItems["Upper Pane Column Headers Background Color"].ToString();
            bShowFileSizeInBytes = Convert.ToBoolean(hshCFGItems["Show File Size In Bytes"]);
            bDisableFolderMonitoring = Convert.ToBoolean(hshCFGItems["Disable Folder Monitoring"]);
            // An unregistered copy whose trial has run out, for example 31 days elapsed giving -1,
            // has folder monitoring forced off. The menu item is also disabled, so the user cannot
            // re-enable it.
            if ((bRegister == false) && (nNumDaysLeft < 0)) {
                disableFolderMonitoringToolStripMenuItem.Checked = true;
                disableFolderMonitoringToolStripMenuItem.Enabled = false;
                bDisableFolderMonitoring = true;
            } else {
                disableFolderMonitoringToolStripMenuItem.Checked = bDisableFolderMonitoring;
            }
            noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Rename Files With No Dash Between YYYYMMDDAndHHMMSS"]);
            showFileSizeInBytesToolStripMenuItem.Checked = bShowFileSizeInBytes;
            // Each stored color string is parsed to Int32 and passed to Color.FromArgb. A value
            // outside Int32 range throws an OverflowException.
            dataGridView1.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(System.Convert.ToInt32(sUPCHBackColor));
            dataGridView1.GridColor = System.Drawing.Color.FromArgb(System.Convert.ToInt32(sUPGridLineColor));
            dataGridView1.DefaultCellStyle.ForeColor = Color.FromArgb(System.Convert.ToInt32(sUPFontColor));
            dataGridView1.DefaultCellStyle.BackColor = Color.FromArgb(System.Convert.ToInt32(sUPBackColor));
            // The enum converter turns names like "Regular", or comma-joined flags such as "Bold,
            // Italic", into a FontStyle value. A name it does not know throws.
            TypeConverter tconverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            UPFontStyle = (System.Drawing.FontStyle)tconverter.ConvertFromString(sUPFontstyle);
            dataGridView1.Font = new System.Drawing.Font(sUPFontName, fUPFontSize, UPFontStyle, GraphicsUnit.Point);
            dataGridView1.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(System.Convert.ToInt32(sUPCHFontColor));
            UPCHFontStyle = (System.Drawing.FontStyle)tconverter.ConvertFromString(sUPCHFontstyle);
            dataGridView1.ColumnHeadersDefaultCellStyle.Font = new System.Drawing.Font(sUPCHFontName, fUPCHFontSize, UPCHFontStyle, GraphicsUnit.Point);
            // The upper tree copies the upper grid's font and cell colors, so both halves of the
            // pane look alike.
            treeView1.Font = dataGridView1.Font;
            treeView1.ForeColor = dataGridView1.DefaultCellStyle.ForeColor;
            treeView1.BackColor = dataGridView1.DefaultCellStyle.BackColor;
            // The drag-and-drop handlers are attached only when the option is on at load time.
            // Each tree gets its own GiveFeedback, DragEnter, MouseDown and DragDrop handler.
            if (bEnableFolderDragDrop == true) {
                treeView1.AllowDrop = true;
                treeView2.AllowDrop = true;
                treeView1.GiveFeedback += new GiveFeedbackEventHandler(treeView1_GiveFeedback);
                treeView2.GiveFeedback += new GiveFeedbackEventHandler(treeView2_GiveFeedback);
                treeView1.DragEnter += new DragEventHandler(treeView1_DragEnter);
                treeView2.DragEnter += new DragEventHandler(treeView2_DragEnter);
                treeView1.MouseDown += new MouseEventHandler(treeView1_MouseDown);
                treeView2.MouseDown += new MouseEventHandler(treeView2_MouseDown);
                treeView1.DragDrop += new DragEventHandler(treeView1_DragDrop);
                treeView2.DragDrop += new DragEventHandler(treeView2_DragDrop);
            }
            // The lower pane's style is read and applied in the same order as the upper pane's.
            sLPFontColor = hshCFGItems["Lower Pane Font Color"].ToString();
            sLPFontName = hshCFGItems["Lower Pane Font Name"].ToString();
            fLPFontSize = Convert.ToSingle(hshCFGItems["Lower Pane Font Size"]);
            sLPFontstyle = hshCFGItems["Lower Pane Font Style"].ToString();
            sLPBackColor = hshCFGItems["Lower Pane Background Color"].ToString();
            sLPGridLineColor = hshCFGItems["Lower Pane Grid Line Color"].ToString();
            sLPCHFontColor = hshCFGItems["Lower Pane Column Headers Font Color"].ToString();
            sLPCHFontName = hshCFGItems["Lower Pane Column Headers Font Name"].ToString();
            fLPCHFontSize = Convert.ToSingle(hshCFGItems["Lower Pane Column Headers Font Size"]);
            sLPCHFontstyle = hshCFGItems["Lower Pane Column Headers Font Style"].ToString();
            sLPCHBackColor = hshCFGItems["Lower Pane Column Headers Background Color"].ToString();
            hshCFGItems["Lower Pane Column Headers Background Color"] = sLPCHBackColor; // put color in cfg file
            dataGridView2.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(System.Convert.ToInt32(sLPCHBackColor));
            dataGridView2.GridColor = System.Drawing.Color.FromArgb(System.Convert.ToInt32(sLPGridLineColor));
            dataGridView2.DefaultCellStyle.ForeColor = Color.FromArgb(System.Convert.ToInt32(sLPFontColor));
            dataGridView2.DefaultCellStyle.BackColor = Color.FromArgb(System.Convert.ToInt32(sLPBackColor));
            tconverter = TypeDescriptor.GetConverter(typeof(System.Drawing.FontStyle));
            LPFontStyle = (System.Drawing.FontStyle)tconverter.ConvertFromString(sLPFontstyle);
            dataGridView2.Font = new System.Drawing.Font(sLPFontName, fLPFontSize, LPFontStyle, GraphicsUnit.Point);
            dataGridView2.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(System.Convert.ToInt32(sLPCHFontColor));
            LPCHFontStyle = (System.Drawing.FontStyle)tconverter.ConvertFromString(sLPCHFontstyle);
            dataGridView2.ColumnHeadersDefaultCellStyle.Font = new System.Drawing.Font(sLPCHFontName, fLPCHFontSize, LPCHFontStyle, GraphicsUnit.Point);
            treeView2.Font = dataGridView2.Font;
            treeView2.ForeColor = dataGridView2.DefaultCellStyle.ForeColor;
            treeView2.BackColor = dataGridView2.DefaultCellStyle.BackColor;
            // The Turbo Mode Threshold becomes lNumFilesToShow and is shown in the toolbar box.
            lNumFilesToShow = Convert.ToInt32(hshCFGItems["Turbo Mode Threshold"]);
            useBuiltInImageViewerToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Use Built-In Image Viewer"]);
            bUseBuiltInImgView = useBuiltInImageViewerToolStripMenuItem.Checked;
            toolStripTextBox1.Text = lNumFilesToShow.ToString();
            // The "#,###" format groups digits, so 1000 shows as "1,000" in a culture that uses a
            // comma separator. A value of 0 formats as an empty string.
            toolStripTextBox1.ToolTipText = String.Format("Turbo mode threshold = {0} files", lNumFilesToShow.ToString("#,###"));
            // hshFType is read only after GetFileTypeAndIcon has run.
            icons = fileType.GetFileTypeAndIcon();
            hshFileType = fileType.hshFType;
            // Window geometry is parsed with Convert.ToInt16. Values beyond -32768..32767 throw an
            // OverflowException, and the result is widened to int.
            this.Left = (int)Convert.ToInt16(hshCFGItems["Main Left"]);
            this.Top = (int)Convert.ToInt16(hshCFGItems["Main Top"]);
            this.Width = (int)Convert.ToInt16(hshCFGItems["Main Width"]);
            this.Height = (int)Convert.ToInt16(hshCFGItems["Main Height"]);
            // Each pane folder is taken from the table, and then its GetDesktop...Folder method
            // runs. SetUpTree calls these methods again before it uses the folders.
            sUpperPaneFolder = hshCFGItems["Upper Pane Folder"].ToString();
            GetDesktopUpperFolder();
            sLowerPaneFolder = hshCFGItems["Lower Pane Folder"].ToString();
            GetDesktopLowerFolder();
            showFilesInTreeViewToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Show Files In Tree View"]);
            bShowFilesInTreeView = showFilesInTreeViewToolStripMenuItem.Checked;
            cboFileSpec1.Text = hshCFGItems["File Spec 1"].ToString();
            cboFileSpec2.Text = hshCFGItems["File Spec 2"].ToString();
            onToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Split Pane"]);
            // The On and Off items are set as complements, so exactly one of them ends up checked.
            offToolStripMenuItem.Checked = !Convert.ToBoolean(hshCFGItems["Split Pane"]);
            // A sort order of "1" means ascending. Any other value, including a missing or
            // mistyped one, checks descending.
            ascendingToolStripMenuItem1.Checked = ((hshCFGItems["Upper Folder Sort Order"].ToString() == "1") ? true : false);
            descendingToolStripMenuItem1.Checked = ((hshCFGItems["Upper Folder Sort Order"].ToString() == "1") ? false : true);
            ascendingToolStripMenuItem2.Checked = ((hshCFGItems["Lower Folder Sort Order"].ToString() == "1") ? true : false);
            descendingToolStripMenuItem2.Checked = ((hshCFGItems["Lower Folder Sort Order"].ToString() == "1") ? false : true);
            // Stored sort methods run -1 to 3, for none, name, size, date and type. Anything else
            // falls back to no sorting.
            switch (hshCFGItems["Upper Folder Sort Method"].ToString()) {
                case "-1":
                    noSortingToolStripMenuItem1.Checked = true;
                    break;
                case "0":
                    nameToolStripMenuItem1.Checked = true;
                    break;
                case "1":
                    sizeToolStripMenuItem1.Checked = true;
                    break;
                case "2":
                    dateToolStripMenuItem1.Checked = true;
                    break;
                case "3":
                    typeToolStripMenuItem1.Checked = true;
                    break;
                default:
                    noSortingToolStripMenuItem1.Checked = true;
                    break;
            }
            switch (hshCFGItems["Lower Folder Sort Method"].ToString()) {
                case "-1":
                    noSortingToolStripMenuItem2.Checked = true;
                    break;
                case "0":
                    nameToolStripMenuItem2.Checked = true;
                    break;
                case "1":
                    sizeToolStripMenuItem2.Checked = true;
                    break;
                case "2":
                    dateToolStripMenuItem2.Checked = true;
                    break;
                case "3":
                    typeToolStripMenuItem2.Checked = true;
                    break;
                default:
                    noSortingToolStripMenuItem2.Checked = true;
                    break;
            }
            // SetUpTree returns early when bQuit is set. The application then exits before any
            // watcher is started. Application.Exit closes the window but does not stop the rest of
            // this method, and Mono's message loop misses its quit during the load, so
            // Environment.Exit ends the process.
            SetUpTree();
            if (bQuit == true) {
                Application.Exit();
                System.Environment.Exit(0);
            }
            // This switch has no default case. A value other than "0", "1" or "2" leaves all three
            // rename items unchecked.
            switch (hshCFGItems["Rename Method"].ToString()) {
                case "0":
                    renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked = true;
                    break;
                case "1":
                    renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked = true;
                    break;
                case "2":
                    renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked = true;
                    break;
            }
            // The grids always accept drops, whatever the folder drag-drop option says.
            dataGridView1.AllowDrop = true;
            dataGridView2.AllowDrop = true;
            if (Convert.ToBoolean(hshCFGItems["Folder Monitoring File Create Alert"]) == true) {
                toolStripMenuItem60.Checked = true;
            }
            if (Convert.ToBoolean(hshCFGItems["Folder Monitoring File Delete Alert"]) == true) {
                toolStripMenuItem61.Checked = true;
            }
            if (Convert.ToBoolean(hshCFGItems["Folder Monitoring File Rename Alert"]) == true) {
                toolStripMenuItem62.Checked = true;
            }
            // The tooltip is set only if a monitored folder is stored.
            if (hshCFGItems["Monitored Folder"] != null) {
                toolStripLabel2.ToolTipText = "Folder to monitor: " + hshCFGItems["Monitored Folder"].ToString();
            }
            FolderMonitoring();
            try {
                // The watcher path comes from the status label that SetUpTree filled, so it
                // follows any fallback to c:\. Setting Path to a folder that cannot be used
                // throws, and in that case this watcher does not start raising events.
                fwatcher1.Path = toolStripStatusLabel1.Text; // upper pane folder
                fwatcher1.EnableRaisingEvents = true;
            } catch (Exception ex) {
                // Only errors whose message starts with "Error reading" take the reset route. The
                // folder is set back to c:\ and saved with CFGFile_IO in "write" mode, and the
                // pane's nodes file is deleted before the process exits. The next launch therefore
                // opens the pane at c:\. Any other error is only reported, and loading continues.
                if (ex.Message.ToString().StartsWith("Error reading") == true) {
                    Restart();
                    hshCFGItems["Upper Pane Folder"] = @"c:\";
                    CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                    System.IO.File.Delete(sNodes1FileName);
                    System.Environment.Exit(0);
                }
                MessageBox.Show(ex.Message.ToString(), "UPPER PANE FOLDER ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            try {
                // When the split pane is off, SetUpTree does not set this label. The lower watcher
                // then gets whatever text the label already holds.
                fwatcher2.Path = toolStripStatusLabel2.Text; // lower pane folder
                fwatcher2.EnableRaisingEvents = true;
            } catch (Exception ex) {
                if (ex.Message.ToString().StartsWith("Error reading") == true) {
                    Restart();
                    hshCFGItems["Lower Pane Folder"] = @"c:\";
                    CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                    System.IO.File.Delete(sNodes2FileName);
                    System.Environment.Exit(0);
                }
                MessageBox.Show(ex.Message.ToString(), "LOWER PANE FOLDER ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            try {
                // These stored distances override the half-height split that SetUpTree just set.
                // If any conversion or assignment throws, the ones after it are skipped and the
                // window is resized to 1024x768 instead.
                splitContainer1.SplitterDistance = Convert.ToInt16(hshCFGItems["Upper Pane Height"]);
                splitContainer2.SplitterDistance = Convert.ToInt16(hshCFGItems["Upper Pane Left Pane Width"]);
                splitContainer3.SplitterDistance = Convert.ToInt16(hshCFGItems["Lower Pane Left Pane Width"]);
            } catch {
                this.Size = new System.Drawing.Size(1024, 768);
            }
            // The timer is enabled as the last step of loading, after the panes and watchers are
            // ready.
            timerBringToFront.Enabled = true;
        }
        /// <summary>
        /// sets up treeview and grid upper pane first and sets up treeview and grid lower pane, if splitfile is true
        /// </summary>
        private void SetUpTree() {
            // The upper tree is created and expanded before the folder is checked. ExpandNode1 can
            // set bQuit, which stops setup before any grid is filled.
            SetActivePaneColor();
            fe.CreateTree(treeView1);
            ExpandNode1();
            if (bQuit == true) {
                return;
            }
            GetDesktopUpperFolder();
            // If the stored folder has disappeared, the pane falls back to c:\. The table is saved
            // at once with the new folder, and the pane's nodes file is deleted.
            if (Directory.Exists(sUpperPaneFolder) == false) {
                sUpperPaneFolder = @"c:\";
                hshCFGItems["Upper Pane Folder"] = sUpperPaneFolder;
                CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                File.Delete(sNodes1FileName);
            }
            // This label text is the path frmMain_Load later gives to fwatcher1.
            toolStripStatusLabel1.Text = sUpperPaneFolder;
            // The parent, as a click in the tree sets it, is where removing the folder moves the pane.
            sParentNode1 = Path.GetDirectoryName(sUpperPaneFolder);
            PopulateGridView1();
            // The lower pane is built only while the split-pane On item is checked. It follows the
            // same steps as the upper pane, with its own bQuit check.
            if (onToolStripMenuItem.Checked == true) {
                fe.CreateTree(treeView2);
                ExpandNode2();
                if (bQuit == true) {
                    return;
                }
                GetDesktopLowerFolder();
                if (Directory.Exists(sLowerPaneFolder) == false) {
                    sLowerPaneFolder = @"c:\";
                    hshCFGItems["Lower Pane Folder"] = sLowerPaneFolder;
                    CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                    File.Delete(sNodes2FileName);
                }
                toolStripStatusLabel2.Text = sLowerPaneFolder;
                sParentNode2 = Path.GetDirectoryName(sLowerPaneFolder);
                PopulateGridView2();
                try {
                    // The splitter starts at half the container height, for example 300 for a
                    // 600-pixel container. If the assignment throws, the error is ignored.
                    splitContainer1.SplitterDistance = (int)(splitContainer1.Height / 2);
                } catch {
                }
            } else {
                // With no split, the splitter is pushed to the full container height.
                splitContainer1.SplitterDistance = splitContainer1.Height;
            }
            // The lower pane, its status strip and its file-spec box are shown or hidden together,
            // following the split setting.
            splitContainer3.Visible = onToolStripMenuItem.Checked;
            statusStrip2.Visible = splitContainer3.Visible;
            cboFileSpec2.Visible = splitContainer3.Visible;
        }

    }
}
