/*
 * Runs the main window's toolbar and menu commands for its two folder panes: registration, the
 * thumbnail viewer, folder monitoring, zipping, icon extraction, recycle bin, formatting, tray
 * eject and close, control panel shortcuts, restarting, per-pane sorting, key handling and
 * bookmarks. Handlers find the pane's folder in toolStripStatusLabel1 (upper) or
 * toolStripStatusLabel2 (lower) and its rows in dataGridView1 or dataGridView2, choosing by
 * nActivePane when no pane is fixed. Option changes are written as strings into the shared
 * hshCFGItems table and copied into bool or int fields that the rest of the form reads. Commands
 * that change what is on disk end by reloading a grid through RefreshBrowser or
 * PopulateGridView1/2.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Media;
using System.Text.RegularExpressions;
using System.Management;

using ShellLib;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        private void toolStripMenuItem53_Click(object sender, EventArgs e)
        {
            string sRegCode = InputBox("Enter registration code for " + "\u0022" + sProgramName + " " + sVersion + "\u0022", "");

            // A cancelled or empty prompt leaves bRegister exactly as it was.
            if (sRegCode == null || sRegCode == "")
            {
                return;
            }

            // Only an exact, case-sensitive match with REGCODE counts; surrounding spaces make the
            // code fail.
            if (sRegCode == REGCODE)
            {
                // The registration file is saved before the flag is set, so the flag only turns
                // true after the save call has returned.
                SaveRegFile();
                bRegister = true;
                MessageBox.Show("Thank you for purchasing " + "\u0022" + sProgramName + "\u0022", "REGISTERED COPY ACTIVATED", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                MessageBox.Show("Invalid registration code!", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // A wrong code clears bRegister even when the copy was already registered in this
                // session.
                bRegister = false;
            }
        }

        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {

        }

        private void toolStripButton4_Click(object sender, EventArgs e)
        {
            // Reloads the pane grids so they show the current disk contents.
            RefreshBrowser();
        }

        private void toolStripButton5_Click(object sender, EventArgs e)
        {
            // The viewer is refused only when the copy is unregistered and nNumDaysLeft has gone
            // negative; unregistered copies with zero or more days left still open it.
            if (!bRegister && nNumDaysLeft < 0)
            {
                MessageBox.Show("Sorry! Image browser is only available in the registered version of Turbo Browser.", "Turbo Browser", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Both pane watchers stay off while the modal viewer is open, so their change events
            // are not handled during that time.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            frmDisplayThumbnails f = new frmDisplayThumbnails();

            // The viewer gets the active pane's folder and that pane's own file spec, so a filter
            // set for one pane never applies to the other.
            if (nActivePane == 1)
            {
                f.sImageFolder = toolStripStatusLabel1.Text;
                f.sFileSpec = hshCFGItems["File Spec 1"].ToString();
            }
            else
            {
                f.sImageFolder = toolStripStatusLabel2.Text;
                f.sFileSpec = hshCFGItems["File Spec 2"].ToString();
            }

            // Saved geometry and size index are stored as strings and converted here; a missing or
            // non-numeric entry makes Convert.ToInt32 return 0 or throw.
            f.nTbnImgSizeIdx = Convert.ToInt32(hshCFGItems["Thumbnail Image Size Index"]);
            f.nLeft = Convert.ToInt32(hshCFGItems["Thumbnail Window Left"]);
            f.nTop = Convert.ToInt32(hshCFGItems["Thumbnail Window Top"]);
            f.nWidth = Convert.ToInt32(hshCFGItems["Thumbnail Window Width"]);
            f.nHeight = Convert.ToInt32(hshCFGItems["Thumbnail Window Height"]);

            // ShowDialog blocks until the viewer closes, so the read-back below sees the final
            // window position and size.
            f.ShowDialog();

            // Copying the viewer's values back into hshCFGItems keeps its position, size and
            // thumbnail size for the next time it opens.
            hshCFGItems["Thumbnail Window Left"] = f.nLeft.ToString();
            hshCFGItems["Thumbnail Window Top"] = f.nTop.ToString();
            hshCFGItems["Thumbnail Window Width"] = f.nWidth.ToString();
            hshCFGItems["Thumbnail Window Height"] = f.nHeight.ToString();
            hshCFGItems["Thumbnail Image Size Index"] = f.nTbnImgSizeIdx.ToString();
            
            // Both watchers are turned back on even if they were off before the viewer opened.
            fwatcher1.EnableRaisingEvents = true;
            fwatcher2.EnableRaisingEvents = true;
        }

        private void disableFolderMonitoringToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The menu item's checked state is stored as "True" or "False" and mirrored into
            // bDisableFolderMonitoring before FolderMonitoring reads it.
            hshCFGItems["Disable Folder Monitoring"] = disableFolderMonitoringToolStripMenuItem.Checked.ToString();
            bDisableFolderMonitoring = disableFolderMonitoringToolStripMenuItem.Checked;
            FolderMonitoring();
        }

        /// <summary>
        /// Points fwatcher at the configured "Monitored Folder" and turns it on or off from
        /// bDisableFolderMonitoring, then wires its four event handlers; it can be called many
        /// times.
        /// </summary>
        private void FolderMonitoring()
        {
            if (bDisableFolderMonitoring)
            {
                // Disabled, the watcher raises no more alerts until monitoring is enabled again.
                toolStripLabel2.Text = null;
                fwatcher.EnableRaisingEvents = false;
                return;
            }

            // Example: with "Monitored Folder" set to D:\Incoming and that folder present, the
            // label reads "Folder to monitor: D:\Incoming" and the watcher starts there.
            if (Directory.Exists(hshCFGItems["Monitored Folder"].ToString()))
            {
                toolStripLabel2.Text = "Folder to monitor: " + hshCFGItems["Monitored Folder"].ToString();
                fwatcher.Path = hshCFGItems["Monitored Folder"].ToString();
                fwatcher.EnableRaisingEvents = true;
            }
            else
            {
                toolStripLabel2.Text = null;
                fwatcher.EnableRaisingEvents = false;
                // When the folder is gone the watcher stays off, the user is warned and the entry
                // falls back to c:\, which takes effect only on the next call.
                MessageBox.Show("\u0022" + hshCFGItems["Monitored Folder"].ToString() + "\u0022" + " not exists!", "MONITORED FOLDER ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                hshCFGItems["Monitored Folder"] = "c:\\";
            }

            // Reports file and folder name changes, writes and creation-time changes; other
            // attribute changes raise no event.
            fwatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName |
                                    NotifyFilters.LastWrite | NotifyFilters.CreationTime;
            // Each handler is removed before it is added again so repeated calls leave one
            // subscription per event; removing a handler that is not attached does nothing.
            fwatcher.Changed -= new FileSystemEventHandler(OnChanged);
            fwatcher.Created -= new FileSystemEventHandler(OnCreated);
            fwatcher.Deleted -= new FileSystemEventHandler(OnDeleted);
            fwatcher.Renamed -= new RenamedEventHandler(OnRenamed);
            fwatcher.Changed += new FileSystemEventHandler(OnChanged);
            fwatcher.Created += new FileSystemEventHandler(OnCreated);
            fwatcher.Deleted += new FileSystemEventHandler(OnDeleted);
            fwatcher.Renamed += new RenamedEventHandler(OnRenamed);
        }

        private void toolStripMenuItem60_Click(object sender, EventArgs e)
        {
            // Stores whether creation alerts are wanted; the checked state is read here after the
            // click has toggled it.
            hshCFGItems["Folder Monitoring File Create Alert"] = toolStripMenuItem60.Checked.ToString();
        }

        private void toolStripMenuItem61_Click(object sender, EventArgs e)
        {
            // Stores whether deletion alerts are wanted, in the same True/False form as the other
            // alert options.
            hshCFGItems["Folder Monitoring File Delete Alert"] = toolStripMenuItem61.Checked.ToString();
        }

        private void toolStripMenuItem62_Click(object sender, EventArgs e)
        {
            // Stores whether rename alerts are wanted, in the same True/False form as the other
            // alert options.
            hshCFGItems["Folder Monitoring File Rename Alert"] = toolStripMenuItem62.Checked.ToString();
        }

        /// <summary>
        /// Writes the full paths of the grid's selected rows to a list file, asks for an archive
        /// name and hands that name to zip.bat; bNewFile true deletes an existing archive of that
        /// name first.
        /// </summary>
        private void ZipFiles(string sFolder, DataGridView dgv, bool bNewFile)
        {
            // The command-line zip tool is expected at this fixed path; without it bCancel is set
            // so the caller skips its refresh.
            if (!File.Exists("C:\\Program Files\\WinZip\\WZZIP.EXE"))
            {
                MessageBox.Show("Missing C:\\Program Files\\WinZip\\WZZIP.EXE!", "WinZip Command Line Support Add-On Required", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                bCancel = true;
                return;
            }

            // The list file is a relative name, so it is created in the process's current
            // directory and overwritten on each call.
            string sWorkingFile = "zipfiles.lst";
            string sInputFileName = null;
            string sZipFileName = null;
            string sFileName = null;


            using (FileStream fs = new FileStream(sWorkingFile, FileMode.Create))
            {
                StreamWriter sw = new StreamWriter(fs);

                for (int ii = 0; ii < dgv.SelectedRows.Count; ii++)
                {
                    // Each selected row must have a non-null "File Name" cell, or ToString throws.
                    sFileName = dgv.SelectedRows[ii].Cells["File Name"].Value.ToString();
                    
                    // The proposed archive name comes from the last selected file that has a dot,
                    // taken up to its last dot: "report.final.txt" gives "report.final"; if no
                    // name has a dot it stays null.
                    if (sFileName.IndexOf(".") > -1)
                    {
                        sZipFileName = sFileName.Substring(0, sFileName.LastIndexOf("."));
                    }

                    // Adds a backslash only when needed: C:\Data with report.txt gives
                    // C:\Data\report.txt, and C:\ with report.txt gives C:\report.txt.
                    if (sFolder.EndsWith("\\"))
                    {
                        sInputFileName = sFolder + sFileName;
                    }
                    else
                    {
                        sInputFileName = sFolder + "\\" + sFileName;
                    }

                    // One full path per line.
                    sw.WriteLine(sInputFileName);
                }

                // The list is flushed and closed before zip.bat can run, so it is complete on disk
                // when read.
                sw.Flush();
                sw.Close();
                fs.Close();
            }
           
            saveFileDialog1.Title = "Zip file name?";
            saveFileDialog1.Filter = "Zip (*.zip)|*.zip";
            // Offers the derived base name; the *.zip filter supplies the extension.
            saveFileDialog1.FileName = sZipFileName;
            saveFileDialog1.InitialDirectory = sFolder;
            saveFileDialog1.RestoreDirectory = true;

            // Cancelling the dialog returns without setting bCancel, so the callers still refresh.
            if (saveFileDialog1.ShowDialog() != DialogResult.OK)
            {
                return;
            }

            // For a new archive, a file already at the chosen path is removed first so the result
            // holds only the listed files.
            if (bNewFile && File.Exists(saveFileDialog1.FileName))
            {
                File.Delete(saveFileDialog1.FileName);
            }

            LaunchObject("zip.bat", saveFileDialog1.FileName, true);
        }

        private void toolStripMenuItem63_Click(object sender, EventArgs e)
        {
            // New archive from the upper pane; bCancel is reset and no refresh follows.
            ZipFiles(toolStripStatusLabel1.Text, dataGridView1, true);
            bCancel = false;
        }

        private void toolStripMenuItem64_Click(object sender, EventArgs e)
        {
            // Writes to an existing or new archive from the upper pane, then reloads the grids
            // unless the zip tool was missing.
            ZipFiles(toolStripStatusLabel1.Text, dataGridView1, false);

            if (bCancel)
            {
                // bCancel is cleared so a later command does not see a stale cancel.
                bCancel = false;
                return;
            }

            RefreshBrowser();
        }

        private void toolStripMenuItem65_Click(object sender, EventArgs e)
        {
            // New archive from the lower pane; bCancel is reset and no refresh follows.
            ZipFiles(toolStripStatusLabel2.Text, dataGridView2, true);
            bCancel = false;
        }

        private void toolStripMenuItem66_Click(object sender, EventArgs e)
        {
            // Same as the upper-pane variant but for the lower grid and folder.
            ZipFiles(toolStripStatusLabel2.Text, dataGridView2, false);
            if (bCancel)
            {
                bCancel = false;
                return;
            }
            RefreshBrowser();
        }

        private void toolStripMenuItem67_Click(object sender, EventArgs e)
        {
            string sFileName = null;

            // When the third cell of the grid's first row is empty, the selected row's file name
            // is used on its own; otherwise it is joined to the upper pane's folder.
            if (dataGridView1[2, 0].Value == null)
            {
                sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else if (toolStripStatusLabel1.Text.EndsWith("\\"))
            {
                // Example: folder C:\Windows\ and file shell32.dll give C:\Windows\shell32.dll;
                // without the trailing backslash one is inserted.
                sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                sFileName = toolStripStatusLabel1.Text + "\\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            IconExtractorApp.Form1 f = new IconExtractorApp.Form1();
            f.bRegister = bRegister;
            f.sDLLEXEName = sFileName;
            // bCancel starts true so closing the extractor without finishing leaves it true and
            // skips the reload.
            f.bCancel = true;
            f.ShowDialog();

            if (!f.bCancel)
            {
                // The upper grid is reloaded only when the extractor clears bCancel.
                PopulateGridView1();
            }
        }

        private void toolStripMenuItem68_Click(object sender, EventArgs e)
        {
            string sFileName = null;

            // Lower-pane copy of the same path building, using dataGridView2 and
            // toolStripStatusLabel2.
            if (dataGridView2[2, 0].Value == null)
            {
                sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else if (toolStripStatusLabel2.Text.EndsWith("\\"))
            {
                sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                sFileName = toolStripStatusLabel2.Text + "\\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            IconExtractorApp.Form1 f = new IconExtractorApp.Form1();
            f.bRegister = bRegister;
            f.sDLLEXEName = sFileName;
            f.bCancel = true;
            f.ShowDialog();

            // The lower grid is reloaded only when the extractor clears bCancel.
            if (!f.bCancel)
            {
                PopulateGridView2();
            }
        }

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // With confirmation on, the shell's confirmation dialog stays and only the sound is
            // suppressed; with it off, the bin is emptied without asking.
            if (bRecycleBinDelConfirm)
            {
                // A null root path empties the recycle bins of all drives.
                SHEmptyRecycleBin(IntPtr.Zero, null, RecycleFlags.SHERB_NOSOUND);
            }
            else
            {
                SHEmptyRecycleBin(IntPtr.Zero, null, RecycleFlags.SHERB_NOCONFIRMATION);
            }
        }

        private void moveDeletedFilesToTheRecycleBinToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stored as True/False and copied into bUserRecycleBin for the delete code to read.
            hshCFGItems["Move Deleted Files To Recycle Bin"] = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked.ToString();
            bUserRecycleBin = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked;
        }

        private void toolStripButton2_Click(object sender, EventArgs e)
        {
            // Runs Recyclebin.bat with no argument through LaunchObject.
            LaunchObject("Recyclebin.bat", null, true);
        }

        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            // Counts running processes named TurboBrowser, this instance included, and shows the
            // number.
            Process[] p = Process.GetProcessesByName("TurboBrowser");
            MessageBox.Show(p.Length.ToString());
        }

        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            ShellExecute se = new ShellExecute();

            se.Verb = "find";
            // The active pane's folder gets a trailing backslash added unconditionally, so a root
            // such as C:\ becomes C:\\.
            string sFolder = nActivePane == 1 ? toolStripStatusLabel1.Text + "\\" : toolStripStatusLabel2.Text + "\\";
            se.Path = sFolder;
            se.OwnerHandle = Handle;
            // Asks the shell to run the "find" verb on the folder, with this window as owner.
            se.Execute();
        }

        private void displayDeleteConfirmationDialogToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stored as True/False and mirrored into bRecycleBinDelConfirm, which picks the flag
            // used when emptying the bin.
            hshCFGItems["Recycle Bin Delete Confirmation"] = displayDeleteConfirmationDialogToolStripMenuItem.Checked.ToString();
            bRecycleBinDelConfirm = displayDeleteConfirmationDialogToolStripMenuItem.Checked;
        }

        private void toolStripButton8_Click(object sender, EventArgs e)
        {
            string sRunProgram = InputBox("Program to run? [Program Argument]", null);
            // A cancelled or empty prompt does nothing.
            if (sRunProgram == null || sRunProgram == "")
            {
                return;
            }

            // The text is split at every space: "notepad C:\a.txt" gives program notepad and
            // argument C:\a.txt, and tokens after the second are not passed.
            string[] sPathArgs = sRunProgram.Split(' ');

            // The program starts with the Windows folder as its working directory, read from the
            // windir variable.
            Process P = new Process
            {
                StartInfo =
                {
                    FileName = sPathArgs[0],
                    WorkingDirectory = Environment.GetEnvironmentVariable("windir"),
                    Arguments = sPathArgs.Length > 1 ? sPathArgs[1] : ""
                }
            };

            // Start is not awaited and the Process object is not kept.
            P.Start();
        }

        private void toolStripMenuItem69_Click(object sender, EventArgs e)
        {
            // Copies the upper grid's selection.
            CopySelectedFiles1();
        }

        private void toolStripMenuItem70_Click(object sender, EventArgs e)
        {
            // Copies the lower grid's selection.
            CopySelectedFiles2();
        }

        private void formatDriveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The first two characters of the pane's folder give the drive: D:\Photos becomes D:.
            FormatDrive(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void formatDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Same for the lower pane's folder.
            FormatDrive(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        /// <summary>
        /// Quick-formats sDrive with a label typed by the user, blocking the window until format
        /// exits, then reloads and reports the time taken.
        /// </summary>
        private void FormatDrive(string sDrive)
        {
            string sLabel = InputBox("Volume label for drive " + sDrive + "?", "");

            if (sLabel == null || sLabel == "")
            {
                return;
            }

            // Only letters, digits, underscore and hyphen survive: "My Disk!" becomes "MyDisk", so
            // the label cannot add further switches to the command.
            sLabel = Regex.Replace(sLabel, "[^A-Za-z0-9_-]", "");

            // A label made only of removed characters cancels the format.
            if (sLabel == "")
            {
                return;
            }

            Cursor = Cursors.WaitCursor;
            Stopwatch sw = new Stopwatch();
            sw.Reset();
            sw.Start();
            toolStripStatusLabel.Text = "BUSY: Formatting drive " + sDrive + "...";

            Process Ipc = new Process();
            Ipc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            Ipc.EnableRaisingEvents = false;
            // /q quick format, /x dismount first, /y no prompt, /v sets the label; for D: and
            // MyDisk the line is "/c format D: /q /x /y /v:MyDisk".
            string sArg = "/c format " + sDrive + " /q /x /y /v:" + sLabel;
            Ipc.StartInfo.Arguments = sArg;
            Ipc.StartInfo.FileName = "CMD.exe";
            Ipc.Start();
            // WaitForExit runs on the UI thread, so the window stops responding until format ends.
            Ipc.WaitForExit();
            Ipc.Close();

            RefreshBrowser();
            Cursor = Cursors.Default;
            sw.Stop();
            // Milliseconds are scaled to seconds: 4250 ms shows as 4.25 second(s).
            toolStripStatusLabel.Text = "Format operation took " + (0.001 * sw.ElapsedMilliseconds) + " second(s)";
        }

        private void desktopIconsSettingToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Process Ipc = new Process();
            Ipc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            // Opens the display settings applet through a hidden command prompt without waiting
            // for it.
            string sArg = "/c Control desk.cpl,,@Web";
            Ipc.StartInfo.Arguments = sArg;
            Ipc.StartInfo.FileName = "CMD.exe";
            Ipc.Start();
            Ipc.Close();
        }

        private void toolStripButton9_Click(object sender, EventArgs e)
        {
            // Opens a command shell in the active pane's folder.
            if (nActivePane == 1)
            {
                ShellToDOS(toolStripStatusLabel1.Text);
            }
            else
            {
                ShellToDOS(toolStripStatusLabel2.Text);
            }
        }

        /// <summary>
        /// Runs sCommand as the argument string of a hidden CMD.exe; the caller must include /c so
        /// the shell exits after the command.
        /// </summary>
        private void ExecuteDOSCommand(string sCommand)
        {
            Process Ipc = new Process();
            Ipc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            Ipc.StartInfo.Arguments = sCommand;
            Ipc.StartInfo.FileName = "CMD.exe";
            Ipc.Start();
            // Close frees this object's handle without waiting for or stopping the started
            // process.
            Ipc.Close();
        }

        private void toolStripMenuItem71_Click(object sender, EventArgs e)
        {
            // Opens the printers folder.
            ExecuteDOSCommand ("/c Control printers");
        }

        private void toolStripMenuItem72_Click(object sender, EventArgs e)
        {
            // Opens System Properties.
            ExecuteDOSCommand("/c control sysdm.cpl");
        }

        private void toolStripMenuItem73_Click(object sender, EventArgs e)
        {
            // Opens display settings.
            ExecuteDOSCommand("/c control desk.cpl");
        }

        private void toolStripMenuItem74_Click(object sender, EventArgs e)
        {
            // Opens Internet Options.
            ExecuteDOSCommand("/c control inetcpl.cpl");
        }

        private void toolStripMenuItem75_Click(object sender, EventArgs e)
        {
            // Opens mouse settings.
            ExecuteDOSCommand("/c control main.cpl");
        }

        private void toolStripMenuItem76_Click(object sender, EventArgs e)
        {
            // Opens sound settings.
            ExecuteDOSCommand("/c control mmsys.cpl");
        }

        private void toolStripMenuItem77_Click(object sender, EventArgs e)
        {
            // Opens power options.
            ExecuteDOSCommand("/c control powercfg.cpl");
        }

        private void toolStripButton10_Click(object sender, EventArgs e)
        {
            Restart();
        }

        /// <summary>
        /// Starts a new copy of this executable and then exits the current one, so settings read at
        /// startup are read again.
        /// </summary>
        private void Restart()
        {
            Process P = new Process
            {
                StartInfo =
                {
                    FileName = Application.ExecutablePath
                },
                EnableRaisingEvents = true
            };

            // The new process is started before Exit so a failed start throws before this instance
            // closes.
            P.Start();
            Application.Exit();
        }

        private void toolStripMenuItem78_Click(object sender, EventArgs e)
        {
            // Reloads the upper grid from its folder.
            PopulateGridView1();
        }

        private void toolStripMenuItem79_Click(object sender, EventArgs e)
        {
            // Reloads the lower grid from its folder.
            PopulateGridView2();
        }

        private void toolStripMenuItem80_Click(object sender, EventArgs e)
        {
            // Copies the upper folder into the lower one, passing false for the option
            // CopyUpperFolderToLower takes.
            CopyUpperFolderToLower(false);
        }

        private void toolStripMenuItem81_Click(object sender, EventArgs e)
        {
            // Copies the lower folder into the upper one, passing false likewise.
            CopyLowerFolderToUpper(false);
        }

        private void ejectDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Opens the tray of the upper pane's drive, named by the first two characters of its
            // folder.
            Eject(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void closeDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // This Close is the static drive-tray method below, chosen over Form.Close by its
            // string argument.
            Close(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void ejectDriveToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            Eject(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        private void closeDriveToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            Close(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        /// <summary>
        /// Sends an MCI command such as "set cdaudio!E: door open"; the empty buffer and zero
        /// length ask for no reply text.
        /// </summary>
        public static void Eject(string driveLetter)
        {
            string returnString = "";
            mciSendStringA("set cdaudio!" + driveLetter + " door open", returnString, 0, 0);
        }

        /// <summary>
        /// Same as Eject with "door closed" to pull the tray in.
        /// </summary>
        public static void Close(string driveLetter)
        {
            string returnString = "";
            mciSendStringA("set cdaudio!" + driveLetter + " door closed", returnString, 0, 0);
        }

        private void noSortingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Sort codes are -1 none, 0 name, 1 size, 2 date and 3 type; the other four items are
            // unchecked by hand so only one shows as chosen.
            if (noSortingToolStripMenuItem1.Checked)
            {
                nSortType1 = -1;
                nameToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false;
                typeToolStripMenuItem1.Checked = false;
            }

            // If the click left the item unchecked, nSortType1 keeps its old value and that value
            // is saved again before the grid reloads.
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void nameToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Name sort for the upper pane, code 0; the other items are cleared as in the no-sort
            // handler.
            if (nameToolStripMenuItem1.Checked)
            {
                nSortType1 = 0;
                noSortingToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false;
                typeToolStripMenuItem1.Checked = false;
            }

            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void sizeToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Size sort for the upper pane, code 1.
            if (sizeToolStripMenuItem1.Checked)
            {
                nSortType1 = 1;
                noSortingToolStripMenuItem1.Checked = false;
                nameToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false;
                typeToolStripMenuItem1.Checked = false;
            }

            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void dateToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Date sort for the upper pane, code 2.
            if (dateToolStripMenuItem1.Checked)
            {
                nSortType1 = 2;
                noSortingToolStripMenuItem1.Checked = false;
                nameToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false;
                typeToolStripMenuItem1.Checked = false;
            }

            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void typeToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Type sort for the upper pane, code 3.
            if (typeToolStripMenuItem1.Checked)
            {
                nSortType1 = 3;
                noSortingToolStripMenuItem1.Checked = false;
                nameToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false;
            }

            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        /// <summary>
        /// nSortOrder is a single field shared by both panes; each pane's load sets it again from
        /// its own order item before it sorts.
        /// </summary>
        private void ascendingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Each order item is kept as the opposite of the other; order code 1 is ascending.
            descendingToolStripMenuItem1.Checked = !ascendingToolStripMenuItem1.Checked;
            hshCFGItems["Upper Folder Sort Order"] = "1";
            nSortOrder = 1;
            PopulateGridView1();
        }

        private void descendingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Order code 2 is descending; the ascending item is set to the opposite state.
            ascendingToolStripMenuItem1.Checked = !descendingToolStripMenuItem1.Checked;
            hshCFGItems["Upper Folder Sort Order"] = "2";
            nSortOrder = 2;
            PopulateGridView1();
        }

        private void noSortingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Lower-pane copy of the sort handlers, writing nSortType2 and the "Lower Folder Sort
            // Method" entry.
            if (noSortingToolStripMenuItem2.Checked)
            {
                nSortType2 = -1;
                nameToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false;
                typeToolStripMenuItem2.Checked = false;
            }

            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void nameToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Name sort for the lower pane, code 0.
            if (nameToolStripMenuItem2.Checked)
            {
                nSortType2 = 0;
                noSortingToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false;
                typeToolStripMenuItem2.Checked = false;
            }

            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();            
        }

        private void sizeToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Size sort for the lower pane, code 1.
            if (sizeToolStripMenuItem2.Checked)
            {
                nSortType2 = 1;
                noSortingToolStripMenuItem2.Checked = false;
                nameToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false;
                typeToolStripMenuItem2.Checked = false;
            }

            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();            
        }

        private void dateToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Date sort for the lower pane, code 2.
            if (dateToolStripMenuItem2.Checked)
            {
                nSortType2 = 2;
                noSortingToolStripMenuItem2.Checked = false;
                nameToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false;
                typeToolStripMenuItem2.Checked = false;
            }

            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void typeToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Type sort for the lower pane, code 3.
            if (typeToolStripMenuItem2.Checked)
            {
                nSortType2 = 3;
                noSortingToolStripMenuItem2.Checked = false;
                nameToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false;
            }

            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        /// <summary>
        /// nSortOrder is a single field shared by both panes; each pane's load sets it again from
        /// its own order item before it sorts.
        /// </summary>
        private void ascendingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Lower-pane ascending, order code 1, reloading only the lower grid.
            descendingToolStripMenuItem2.Checked = !ascendingToolStripMenuItem2.Checked;
            hshCFGItems["Lower Folder Sort Order"] = "1";
            nSortOrder = 1;
            PopulateGridView2();
        }

        private void descendingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Lower-pane descending, order code 2.
            ascendingToolStripMenuItem2.Checked = !descendingToolStripMenuItem2.Checked;
            hshCFGItems["Lower Folder Sort Order"] = "2";
            nSortOrder = 2;
            PopulateGridView2();
        }

        private void EjectDrive_Click(object sender, EventArgs e)
        {
            // The eject drive is only set by the Options menu entry, so until then this key is
            // missing from the table and the user is told how to set it.
            if (hshCFGItems["Optical Drive To Eject"] == null)
            {
                MessageBox.Show("Please first select the default optical drive to eject then click the Set Default Optical Drive To Eject & Close under the Options menu.", "Set Default Optical Drive To Eject", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            // The stored value is a two-character drive such as E:.
            Eject(hshCFGItems["Optical Drive To Eject"].ToString());
        }

        private void CloseDrive_Click(object sender, EventArgs e)
        {
            // Same check as for eject, since both buttons use the one stored drive.
            if (hshCFGItems["Optical Drive To Eject"] == null)
            {
                MessageBox.Show("Please first select the default optical drive to close then click the Set Default Optical Drive To Eject & Close under the Options menu.", "Set Default Optical Drive To Eject", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            Close(hshCFGItems["Optical Drive To Eject"].ToString());
        }

        /// <summary>
        /// Any grid data error ends the application. bQuit is set before Exit so it is already true
        /// while the form closes; Environment.Exit then ends the process, as in PopulateGridView1.
        /// </summary>
        private void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Stops the grid from raising the error itself before the application shuts down.
            e.ThrowException = false;
            bQuit = true;
            Application.Exit();
            System.Environment.Exit(0);
        }

        private void dataGridView2_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // The lower grid's errors end the application in the same way as the upper grid's.
            e.ThrowException = false;
            bQuit = true;
            Application.Exit();
            System.Environment.Exit(0);
        }

        private void dataGridView1_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete removes the upper grid's selected files.
            if (e.KeyCode == Keys.Delete)
            {
                DeleteSelecteFiles1();
            }

            // bShift records that Shift is held so other handlers can read it.
            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void dataGridView1_KeyUp(object sender, KeyEventArgs e)
        {
            // Any key release clears bShift, so releasing another key while Shift is still down
            // clears it too.
            bShift = false;
        }

        private void dataGridView2_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete removes the lower grid's selected files.
            if (e.KeyCode == Keys.Delete)
            {
                DeleteSelecteFiles2();
            }

            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void dataGridView2_KeyUp(object sender, KeyEventArgs e)
        {
            // Any key release clears bShift.
            bShift = false;
        }

        private void treeView1_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete in the upper tree removes the upper folder.
            if (e.KeyCode == Keys.Delete)
            {
                DeleteUpperFolder();
            }

            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void treeView1_KeyUp(object sender, KeyEventArgs e)
        {
            bShift = false;
        }

        private void treeView2_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                // Delete in the lower tree removes the lower folder.
                DeleteLowerFolder();
            }

            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void treeView2_KeyUp(object sender, KeyEventArgs e)
        {
            bShift = false;
        }

        private void allowFolderDragDropToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stored as True/False before Restart so the new instance is started with the changed
            // value in place.
            hshCFGItems["Enable Folder Drag Drop"] = allowFolderDragDropToolStripMenuItem.Checked.ToString();
            bEnableFolderDragDrop = allowFolderDragDropToolStripMenuItem.Checked;
            Restart();
        }

        private void toolStripButton11_Click(object sender, EventArgs e)
        {
            IconExtractorApp.Form1 f = new IconExtractorApp.Form1();
            f.bRegister = bRegister;
            // Opened without a file name; bCancel starts true and no grid is reloaded afterwards.
            f.bCancel = true;
            f.ShowDialog();
        }

        private void driveToEjectToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (nActivePane == 1)
            {
                // Stores the active pane's drive, such as E: from E:\Music, as the drive the eject
                // and close buttons use.
                hshCFGItems["Optical Drive To Eject"] = toolStripStatusLabel1.Text.Substring(0, 2);
            }
            else
            {
                hshCFGItems["Optical Drive To Eject"] = toolStripStatusLabel2.Text.Substring(0, 2);
            }

            // The tooltips show the chosen drive at once.
            EjectDrive.ToolTipText = "Eject drive " + hshCFGItems["Optical Drive To Eject"].ToString();
            CloseDrive.ToolTipText = "Close drive " + hshCFGItems["Optical Drive To Eject"].ToString();
        }

        private void toolStripButton12_Click(object sender, EventArgs e)
        {
            // Bookmarks are lines of the form index|upper folder|lower folder in
            // Bookmarks\bookmark.txt under the program folder.
            string bookmarkFile = Application.StartupPath + "\\Bookmarks\\bookmark.txt";
            string sBookmark = null;
            int nBookmarkIndex = 0;
            // The list is rebuilt from the file each time, holding upper|lower pairs without their
            // index.
            arlBokmarks.Clear();

            // Load bookmark entries
            if (File.Exists(bookmarkFile))
            {
                using (TextReader cfgfs = new StreamReader(bookmarkFile))
                {
                    string sLineItem = null;
                    string[] line = null;

                    while ((sLineItem = cfgfs.ReadLine()) != null)
                    {
                        // Fields 1 and 2 are the two folders; field 0, the saved index, is dropped
                        // and rewritten on save.
                        line = sLineItem.Split('|');
                        arlBokmarks.Add(line[1] + "|" + line[2]);
                        // Counts the lines read, so with three saved bookmarks the new one gets
                        // index 3.
                        ++nBookmarkIndex;
                    }

                    cfgfs.Close();
                }
            }

            // Save new bookmark
            sBookmark = string.Format("{0}|{1}", toolStripStatusLabel1.Text, toolStripStatusLabel2.Text);

            // A pair already in the list is not written again, and no settings files are saved.
            if (!arlBokmarks.Contains(sBookmark))
            {
                arlBokmarks.Add(sBookmark);
                // Creates the Bookmarks folder if it does not yet exist.
                Directory.CreateDirectory(Application.StartupPath + "\\Bookmarks");

                // The whole list is rewritten, replacing the old file.
                using (FileStream newCfgfs = new FileStream(bookmarkFile, FileMode.Create))
                {
                    StreamWriter sw = new StreamWriter(newCfgfs);

                    foreach (string item in arlBokmarks)
                    {
                        // Each line's index is the item's position in the list, so lines are
                        // numbered 0, 1, 2 in order.
                        sw.WriteLine(arlBokmarks.IndexOf(item).ToString() + "|" + item);
                    }

                    sw.Flush();
                    sw.Close();
                    newCfgfs.Close();
                }

                // The current settings file names are kept so they can be put back after the
                // bookmark copy is saved.
                string sCFGFileNameSave = sCFGFileName;
                string sNodes1FileNameSave = sNodes1FileName;
                string sNodes2FileNameSave = sNodes2FileName;

                // For index 3, SaveSettings writes Bookmarks\TurboBrowser.3, Bookmarks\Nodes1.3
                // and Bookmarks\Nodes2.3.
                sCFGFileName = "Bookmarks\\TurboBrowser." + nBookmarkIndex.ToString();
                sNodes1FileName = "Bookmarks\\Nodes1." + nBookmarkIndex.ToString();
                sNodes2FileName = "Bookmarks\\Nodes2." + nBookmarkIndex.ToString();

                SaveSettings();

                // The names are restored so later saves go to the normal files again.
                sCFGFileName = sCFGFileNameSave;
                sNodes1FileName = sNodes1FileNameSave;
                sNodes2FileName = sNodes2FileNameSave;

                toolStripStatusLabel.Text = "These folders have been bookmarked.";
                return;
            }

            toolStripStatusLabel.Text = "These folders have already been bookmarked!";
        }

        private void toolStripButton13_Click(object sender, EventArgs e)
        {
            frmBookmarks f = new frmBookmarks();
            // Opens the bookmark list as a modal dialog.
            f.ShowDialog();
        }
    }
}
