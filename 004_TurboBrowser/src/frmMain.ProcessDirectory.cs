/*
 * Builds two separate lists of full file paths from a directory, ordered by sizeComparer, and also
 * handles a menu toggle and form disposal. Each ProcessDirectory method sizes its array, sorts the
 * matched entries and passes every file to its ProcessFile method, which writes at the current
 * count and then advances it.
 */
using System;
using System.IO;
using System.Security.Permissions;
using System.Diagnostics;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using ShellBasics.Win7_Style_Nav_Arrows;
using ShellBasics;
using Microsoft.VisualBasic.Devices;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        // Process all files in the directory passed in, sorted by size;
        // subdirectories are skipped.
        private void ProcessDirectory1(DirectoryInfo dir, String sFileSpec)
        {
           FileSystemInfo[] fileSystemEntries = dir.GetFileSystemInfos(sFileSpec);

           // The array is sized from all matched entries, directories included: with 3 files, 2
           // subdirectories and the counter at 0, slots 0 to 2 get paths and slots 3 and 4 stay
           // null.
           fileEntries1 = new String[fileSystemEntries.Length];

           Array.Sort(fileSystemEntries, sizeComparer);

           foreach (FileSystemInfo fsi in fileSystemEntries)
           {
                // Only FileInfo entries are recorded, so the order of the paths follows the sort
                // done above.
                if (fsi is DirectoryInfo == false)
                {
                    if (fsi is FileInfo)
                    {
                        ProcessFile1((FileInfo)fsi);
                    }
                }
            }
        }

        private void ProcessDirectory2(DirectoryInfo dir, String sFileSpec)
        {
            FileSystemInfo[] fileSystemEntries = dir.GetFileSystemInfos(sFileSpec);

            fileEntries2 = new String[fileSystemEntries.Length];

            Array.Sort(fileSystemEntries, sizeComparer);

            foreach (FileSystemInfo fsi in fileSystemEntries)
           {
                if (fsi is DirectoryInfo == false)
                {
                    if (fsi is FileInfo)
                    {
                        ProcessFile2((FileInfo)fsi);
                    }
                }
            }
        }

        private void ProcessFile1(FileInfo f)
        {
            // The write index is nNumFiles1 as it stands, not a fresh zero, so it must stay below
            // the array length.
            fileEntries1[nNumFiles1] = f.FullName;
            nNumFiles1++;
        }

        private void ProcessFile2(FileInfo f)
        {
            fileEntries2[nNumFiles2] = f.FullName;
            nNumFiles2++;
        }


        private void showElapsedTimeAfterCopyingFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The checked state is stored in the config table as the text "True" or "False", and
            // the flag below keeps the same value for use at run time.
            hshCFGItems["Show Elapsed Time Afer Copying"] = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked.ToString();

            bShowElapsedTime = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked;
        }

        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on explicit disposal, not when called from a
            // finalizer.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
