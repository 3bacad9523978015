/*
 * Handles the file system watcher events and the monitoring menu. OnCreated, OnDeleted and
 * OnRenamed each write the event into toolStripLabel2 when their menu item is checked. They move
 * the update onto the form's thread with BeginInvoke when the call arrives from another thread.
 * The label's Tag keeps the quoted full path, which the label's right-click handler strips to show
 * file details. The numbered handlers reload grid 1 or grid 2 unless bOnce1 or bOnce2 is set.
 * Choosing a monitored folder saves it in hshCFGItems and points fwatcher at it.
 */
using Microsoft.VisualBasic.FileIO;
using System;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Management;
using IWshRuntimeLibrary;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        #region FILE SYSTEM WATCHER
        //------------------------
        // FILE CREATED
        //------------------------
        private void OnCreated(object source, FileSystemEventArgs e)
        {
            // Reported only while toolStripMenuItem60 is checked. splitContainer1 lives on the
            // form's thread, so InvokeRequired tells whether this call came from another thread.
            if (this.toolStripMenuItem60.Checked)
            {
                if (this.splitContainer1.InvokeRequired)
                {
                    // BeginInvoke queues the update on the form's thread and returns without
                    // waiting. The queued delegate reads e later, so it uses this event's own
                    // arguments.
                    this.BeginInvoke((MethodInvoker)delegate ()
                    {
                        // The Tag keeps the full path wrapped in double quotes for the right-click
                        // handler. The text adds the change type and the time in the "h:mm:ss tt
                        // on MM/dd/yyyy" format, e.g. "C:\a.txt" [Created] at 3:05:09 PM on ...
                        toolStripLabel2.Tag = '"' + e.FullPath + '"';
                        toolStripLabel2.Text = '"' + e.FullPath + '"' + " [" + e.ChangeType + "] " +
                            "at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                    });

                    return;
                }
                else
                {
                    toolStripLabel2.Tag = '"' + e.FullPath + '"';
                    toolStripLabel2.Text = '"' + e.FullPath + '"' + " [" + e.ChangeType + "] " +
                        "at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                }
            }
        }
        private void OnCreated1(object source, FileSystemEventArgs e)
        {
            // While bOnce1 is true the created file does not cause grid 1 to be reloaded.
            if (!bOnce1)
            {
                this.PopulateGridView1();
            }
        }
        private void OnCreated2(object source, FileSystemEventArgs e)
        {
            if (!bOnce2)
            {
                this.PopulateGridView2();
            }
        }

        //------------------------
        // FILE DELETED
        //------------------------
        private void OnDeleted(object source, FileSystemEventArgs e)
        {
            // Same reporting as OnCreated, shown only while toolStripMenuItem61 is checked; the
            // change type in the text is Deleted.
            if (this.toolStripMenuItem61.Checked)
            {
                if (this.splitContainer1.InvokeRequired)
                {
                    this.BeginInvoke((MethodInvoker)delegate ()
                    {
                        toolStripLabel2.Tag = '"' + e.FullPath + '"';
                        toolStripLabel2.Text = '"' + e.FullPath + '"' + " [" + e.ChangeType + "] " +
                            "at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                    });

                    return;
                }
                else
                {
                    toolStripLabel2.Tag = '"' + e.FullPath + '"';
                    toolStripLabel2.Text = '"' + e.FullPath + '"' + " [" + e.ChangeType + "] " +
                        "at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                }
            }
        }
        private void OnDeleted1(object source, FileSystemEventArgs e)
        {
            if (!bOnce1)
            {
                this.PopulateGridView1();
            }
        }
        private void OnDeleted2(object source, FileSystemEventArgs e)
        {
            if (!bOnce2)
            {
                this.PopulateGridView2();
            }
        }

        //------------------------
        // FILE CHANGED
        //------------------------
        private void OnChanged(object source, FileSystemEventArgs e)
        {
        }

        //------------------------
        // FILE RENAMED
        //------------------------
        private void OnRenamed(object source, RenamedEventArgs e)
        {
            // Shown only while toolStripMenuItem62 is checked. The text uses OldName and Name,
            // which are relative to the watched folder, while the Tag keeps the new full path.
            if (this.toolStripMenuItem62.Checked)
            {
                if (this.splitContainer1.InvokeRequired)
                {
                    this.BeginInvoke((MethodInvoker)delegate ()
                    {
                        toolStripLabel2.Tag = '"' + e.FullPath + '"';
                        toolStripLabel2.Text = '"' + e.OldName + '"' + " renamed to " + '"' + e.Name + '"' +
                            " at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                    });

                    return;
                }
                else
                {
                    toolStripLabel2.Tag = '"' + e.FullPath + '"';
                    toolStripLabel2.Text = '"' + e.OldName + '"' + " renamed to " + '"' + e.Name + '"' +
                        " at " + DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
                }
            }
        }
        private void OnRenamed1(object source, RenamedEventArgs e)
        {
            if (!bOnce1)
            {
                this.PopulateGridView1();
            }
        }
        private void OnRenamed2(object source, RenamedEventArgs e)
        {
            if (!bOnce2)
            {
                this.PopulateGridView2();
            }
        }

        //------------------------
        // FILE CHANGED
        //------------------------
        private void OnChanged1(object source, FileSystemEventArgs e)
        {
            if (!bOnce1)
            {
                this.PopulateGridView1();
            }
        }
        private void OnChanged2(object source, FileSystemEventArgs e)
        {
            if (!bOnce2)
            {
                this.PopulateGridView2();
            }
        }
        #endregion FILE SYSTEM WATCHER

        #region TOOL STRIP MENU ITEMS
        //------------------------
        // TOOLSTRIP MENU ITEMS
        //------------------------
        private void toolStripLabel2_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// A right-click on the label shows details of the last reported file, but only when a Tag
        /// has been set and the text does not contain "[Deleted]", since a deleted file has nothing
        /// left to read.
        /// </summary>
        private void toolStripLabel2_MouseDown(object sender, MouseEventArgs e)
        {
            if (toolStripLabel2.Tag != null)
            {
                if (e.Button == MouseButtons.Right)
                {
                    if (toolStripLabel2.Text.IndexOf("[Deleted]") == -1)
                    {
                        // chop double quotes for PROPERTIES dialog display...
                        string sFile = toolStripLabel2.Tag.ToString();
                        // The first Substring drops the closing quote and the second drops the
                        // opening one, so a Tag of "C:\a.txt" (quotes included) becomes C:\a.txt.
                        sFile = sFile.Substring(0, sFile.Length - 1);
                        sFile = sFile.Substring(1, sFile.Length - 1);

                        MessageBox.Show(
                            sGetFileInfo(sFile),
                            sFile,
                            MessageBoxButtons.OK, MessageBoxIcon.Information
                        );
                    }
                }
            }
        }

        private void toolStripMenuItem20_Click(object sender, EventArgs e)
        {
            // Opens the folder dialog on the folder saved in hshCFGItems, if one is saved.
            if (hshCFGItems["Monitored Folder"] != null)
            {
                folderBrowserDialog1.SelectedPath = hshCFGItems["Monitored Folder"].ToString();
            }

            folderBrowserDialog1.Description = "Select folder to monitor...";

            DialogResult dlgResult = folderBrowserDialog1.ShowDialog();

            if (dlgResult == DialogResult.OK)
            {
                // save in toolstrip & cgf file...
                toolStripLabel2.Text = folderBrowserDialog1.SelectedPath;
                // On OK the label text, its tooltip, the config entry and fwatcher.Path all take
                // the chosen folder; Cancel changes none of them.
                toolStripLabel2.ToolTipText = "Folder to monitor: " + folderBrowserDialog1.SelectedPath;
                hshCFGItems["Monitored Folder"] = folderBrowserDialog1.SelectedPath;

                // change target folder for FileSystemWatcher...
                fwatcher.Path = hshCFGItems["Monitored Folder"].ToString();
            }
        }

        private void toolStripMenuItem22_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem21_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem24_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem25_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem26_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem23_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem8_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem9_Click(object sender, EventArgs e)
        {

        }

        private void toolStripMenuItem10_Click(object sender, EventArgs e)
        {

        }
        #endregion TOOL STRIP MENU ITEMS
    }
}
