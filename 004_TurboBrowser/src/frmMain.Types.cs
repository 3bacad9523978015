/*
 * Holds the main form's shared flags and the helper types it uses for sorting, shell interop and
 * list rows. SizeComparer reads the static nSortOrder on every comparison, so that field must be
 * set before a sort starts and left alone until it ends. FileComparer has no state of its own
 * beyond the criterion chosen at construction; it rebuilds a FileInfo from each item's ToString
 * text, so items must render as file paths. Files is a simple holder of display values for one
 * row.
 */
using System;
using System.Diagnostics;  //Process
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;  //For Using LIST
using System.Runtime.InteropServices;
using System.IO; //using Directory, File, Strem*
using IWshRuntimeLibrary;
using System.Management;  //for WMI
using Microsoft.Win32;  //for registry
using Microsoft.VisualBasic.FileIO;    //For use recycle bin

namespace TurboBrowser
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        public static bool bQuit = false;
        public static bool bShowFilesInTreeView = false;
        private static int nNumLevels = 20;
        /// <summary>
        /// Read by SizeComparer; 1 sorts ascending, while any other value, including the default 0
        /// and 2, takes the descending branch.
        /// </summary>
        private static int nSortOrder = 0;  //1=ascending, 2=descending
        public static bool bUseBuiltInImgView = false;  //user selects external program or builtin ImgViewer

        //Compares the length of two files.
        private class SizeComparer : IComparer
        {
            //The comparer function that takes two arguments, in this case only FileInfo objects.
            //Compares the length of two FileInfo object length strings if comparing Files only
            public int Compare(object info1, object info2)
            {
                FileInfo pFileInfo1 = info1 as FileInfo;
                FileInfo pFileInfo2 = info2 as FileInfo;

                // Anything that is not a FileInfo, such as a DirectoryInfo or null, gets length
                // -1, so it sorts ahead of every file (even a zero-length one) when ascending and
                // after all of them when descending.
                long pLength1 = (pFileInfo1 == null) ? -1 : pFileInfo1.Length;
                long pLength2 = (pFileInfo2 == null) ? -1 : pFileInfo2.Length;

                //Check the nSortOrder for ascending
                if (nSortOrder == 1)
                {
                    // With lengths 10 and 20 and nSortOrder 1 this returns -1, so the 10-byte file
                    // comes first; with nSortOrder 0 the else branch returns 1 and the 20-byte
                    // file comes first.
                    if (pLength1 > pLength2)
                        return 1;
                    if (pLength1 < pLength2)
                        return -1;
                }
                else
                {
                    if (pLength1 > pLength2)
                        return -1;
                    if (pLength1 < pLength2)
                        return 1;

                }
                // Equal lengths return 0 in either direction, which leaves the relative order of
                // such items to the sort routine.
                return 0;  //Equal
            }
        }
        /// <summary>
        /// Field order mirrors the Win32 FLASHWINFO structure and must not change; a C# struct's
        /// default sequential layout keeps the fields in this order for marshalling, and cbSize is
        /// expected to hold the struct's size.
        /// </summary>
        public struct FLASHWINFO
        {
            public uint cbSize;
            public IntPtr hwnd;
            public int dwFlags;
            public uint uCount;
            public int dwTimeout;
        }
       
        /// <summary>
        /// Mirrors the Win32 ICONINFO layout; the hotspot fields matter only when fIcon is false,
        /// meaning a cursor.
        /// </summary>
        public struct IconInfo
        {
            public bool fIcon;
            public int xHotspot;
            public int yHotspot;
            public IntPtr hbmMask;
            public IntPtr hbmColor;
        }        
        public struct SHFILEINFO
        {
            public IntPtr hIcon;
            public IntPtr iIcon;
            public uint dwAttributes;
            /// <summary>
            /// The fixed sizes of 260 and 80 characters match the native buffers, so changing
            /// SizeConst would shift the layout the shell call writes into.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        };
        //Recycle bin IO
        private enum RecycleFlags : int
        {
            /// <summary>
            /// These are bit flags and are meant to be combined with OR.
            /// </summary>
            SHERB_NOCONFIRMATION = 0x00000001,
            SHERB_NOPROGRESSUI = 0x00000002,
            SHERB_NOSOUND = 0x00000004
        }
    }
    //Used by ListView to Sort Filenames
    public class FileComparer : IComparer
    {
        /// <summary>
        /// Kept as an int, so the switch below compares it against int casts of the enum.
        /// </summary>
        private int _CompareBy = 0;

        public FileComparer(CompareBy compareBy)
        {
            _CompareBy = (int)compareBy;
        }
        public enum CompareBy
        {
            aName,
            aLastWriteTime,
            aCreationTime,
            aLastAccessTime,
            aType,
            dName,
            dLastWriteTime,
            dCreationTime,
            dLastAccessTime,
            dType
        }
        //IComparer members
        int IComparer.Compare(object x, object y)
        {
            int returnValue = 0;
            // The item's text is used as a path, and a relative one resolves against the current
            // directory.
            FileInfo xInfo = new FileInfo(x.ToString());
            FileInfo yInfo = new FileInfo(y.ToString());
 
            switch (_CompareBy) //test which criteria is being progamatically selected
            {
                case (int)CompareBy.aLastWriteTime:
                    returnValue =
                        DateTime.Compare(xInfo.LastWriteTime, yInfo.LastWriteTime);
                    break;
                case (int)CompareBy.aCreationTime:
                    returnValue =
                        DateTime.Compare(xInfo.CreationTime, yInfo.CreationTime);
                    break;
                case (int)CompareBy.aLastAccessTime:
                    returnValue =
                        DateTime.Compare(xInfo.LastAccessTime, yInfo.LastAccessTime);
                    break;
                // Although it sits mid-switch, default still catches only unlisted values: aName
                // (0) and any out-of-range number fall back to an ascending, case-insensitive name
                // comparison.
                default:
                    returnValue =
                        new CaseInsensitiveComparer().Compare(xInfo.Name, yInfo.Name);
                    break;
                case (int)CompareBy.aType:
                    returnValue =
                        new CaseInsensitiveComparer().Compare(xInfo.Extension, yInfo.Extension);
                    break;
                // Descending cases swap x and y rather than negating the ascending result.
                case (int)CompareBy.dLastWriteTime:
                    returnValue =
                        DateTime.Compare(yInfo.LastWriteTime, xInfo.LastWriteTime);
                    break;
                case (int)CompareBy.dCreationTime:
                    returnValue =
                        DateTime.Compare(yInfo.CreationTime, xInfo.CreationTime);
                    break;
                case (int)CompareBy.dLastAccessTime:
                    returnValue =
                        DateTime.Compare(yInfo.LastAccessTime, xInfo.LastAccessTime);
                    break;
                case (int)CompareBy.dName:
                    returnValue =
                        new CaseInsensitiveComparer().Compare(yInfo.Name, xInfo.Name);
                    break;
                case (int)CompareBy.dType:
                    returnValue =
                        new CaseInsensitiveComparer().Compare(yInfo.Extension, xInfo.Extension);
                    break;
            }
            return returnValue;
        }
    }
    /// <summary>
    /// Size and modification time are kept as preformatted strings, not as numbers or dates.
    /// </summary>
    public class Files
    {
        //The name image provilder
        private System.Drawing.Icon IconValue;
        //The file name
        private string FileNameValue;
        //The file size
        private string FileSizeValue;
        //The File last modified
        private string FileLastModifiedValue;
        //The file type
        private string FileTypeValue;

        /// <summary>
        /// Leaves every field null until the properties are set.
        /// </summary>
        public Files()
        {

        }

        public Files(System.Drawing.Icon MyIcon, string FileName, string FileSize, string FileLastModified, string FileType)
        {
            IconValue = MyIcon;
            FileNameValue = FileName;
            FileSizeValue = FileSize;
            FileLastModifiedValue = FileLastModified;
            FileTypeValue = FileType;
        }
        public System.Drawing.Icon MyIcon
        {
            get { return IconValue; }
            set { IconValue = value; }
        }
        //Gets/Sets the FileName
        public string FileName
        {
            get { return FileNameValue; }
            set { FileNameValue = value; }
        }

        //Gets/Sets the FileSize
        public string FileSize
        {
            get { return FileSizeValue; }
            set { FileSizeValue = value; }
        }

        //Gets/Sets the LastModified
        public string LastModified
        {
            get { return FileLastModifiedValue; }
            set { FileLastModifiedValue = value; }
        }
        //Gets/Sets the FileType
        public string FileType
        {
            get { return FileTypeValue; }
            set { FileTypeValue = value; }
        }
    }
}
