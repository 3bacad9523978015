/*
 * Holds form-wide state that the partial class's handlers share. This includes option flags set
 * with their config entries, per-pane counters, folders, sort types and fonts, and helpers for
 * drive detection, icons and the shell.
 */
using System.Collections;
using System.Drawing;

namespace TurboBrowser
{
    public partial class frmMain
    {
        // The registration code is not among the sources: no code is accepted.
        private const string REGCODE = null;

        private bool bCancel, bDisableFolderMonitoring, bEnableFolderDragDrop, bNoDelete, bOnce1, bOnce2, bRecursiveCall, bRegister, bShift, bShowElapsedTime, bShowFileSizeInBytes;
        private int nCurrentRow1, nCurrentRow2, nCurrentColumn1, nCurrentColumn2, nCurrentLevel1, nCurrentLevel2, nNumDaysLeft, nNumFiles, nNumFolders;
        /// <summary>
        /// Fields ending in 1 serve the upper pane and those ending in 2 the lower. nSortType1 and
        /// nSortType2 are saved under the Upper and Lower Folder Sort Method keys.
        /// </summary>
        private int nNumFiles1, nNumFiles2, nNumFolders1, nNumFolders2, nQuadrantNum, nSortType1, nSortType2, NumFiles;
        private long lNumFilesToShow;
        private string sUpperPaneFolder, sLowerPaneFolder, sParentNode1, sParentNode2, sOldFileName, sFullOldFileName, sFullNewFileName, sDragDropString, sFirstRun, sRegDate;
        private string[] fileEntries1, fileEntries2;
        private FontStyle UPFontStyle, LPFontStyle, UPCHFontStyle, LPCHFontStyle;
        private Point _OrigMousePoint;
        private Files FileInEdit;
        private Dolinay.DriveDetector driveDetector;
        private RegisteredFileType fileType;
        private Hashtable icons;
        private IWshRuntimeLibrary.WshShellClass WshShell;
    }
}
