// Stand-ins for the Windows DLL functions TurboBrowser calls: shell32's SHGetFileInfo (a file's
// icon, a handle that user32's DestroyIcon releases), SHFileOperation (delete to the recycle bin:
// the freedesktop trash folder ~/.local/share/Trash/files) and SHEmptyRecycleBin (empties it),
// user32's FlashWindowEx (the task bar is the host's: nothing to flash) and a cursor made from a
// bitmap, and winmm's mciSendStringA (the optical drive is a device: the command is recorded in
// stand-ins.log).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    public partial class frmMain
    {
        const uint SHGFI_ICON = 0x100;
        const uint SHGFI_SMALLICON = 0x1;

        static readonly string sTrashFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "..", ".local", "share", "Trash", "files");

        // The icons handed out by handle, until DestroyIcon releases them.
        static readonly Dictionary<IntPtr, Icon> hshIcons = new Dictionary<IntPtr, Icon>();

        static IntPtr SHGetFileInfo(string pszPath, uint attr, ref SHFILEINFO psfi, uint cb, uint flags)
        {
            Icon icon = Icon.ExtractAssociatedIcon(pszPath);
            psfi.hIcon = icon.Handle;
            hshIcons[icon.Handle] = icon;
            return (IntPtr)1;
        }

        static bool DestroyIcon(IntPtr hIcon)
        {
            if (!hshIcons.TryGetValue(hIcon, out Icon icon))
                return false;
            hshIcons.Remove(hIcon);
            icon.Dispose();
            return true;
        }

        static int SHFileOperation(ref SHFILEOPSTRUCT op)
        {
            string sFile = op.pFrom.TrimEnd('\0');
            Directory.CreateDirectory(sTrashFolder);
            string sTarget = Path.Combine(sTrashFolder, Path.GetFileName(sFile));
            for (int i = 2; File.Exists(sTarget); i++)
                sTarget = Path.Combine(sTrashFolder, Path.GetFileNameWithoutExtension(sFile) + "." + i + Path.GetExtension(sFile));
            File.Move(sFile, sTarget);
            return 0;
        }

        static uint SHEmptyRecycleBin(IntPtr hwnd, string root, RecycleFlags flags)
        {
            bool bConfirmed = (flags & RecycleFlags.SHERB_NOCONFIRMATION) != 0
                || MessageBox.Show("Delete every item in the Recycle Bin for good?", "Empty Recycle Bin", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes;
            if (bConfirmed && Directory.Exists(sTrashFolder))
            {
                Directory.Delete(sTrashFolder, true);
            }
            return 0;
        }

        static bool FlashWindowEx(ref FLASHWINFO f)
        {
            return true;
        }

        static Cursor CreateCursor(Bitmap bmp, int xHotSpot, int yHotSpot)
        {
            return new Cursor(bmp.GetHicon());
        }

        static int mciSendStringA(string sCommand, string sReturn, int nReturnLength, int hwndCallback)
        {
            File.AppendAllText("stand-ins.log", "mciSendString " + sCommand + Environment.NewLine);
            return 0;
        }
    }
}
