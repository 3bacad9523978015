using System.Diagnostics;

namespace TurboBrowser
{
    /// <summary>
    /// A file's document properties. Windows keeps author, comment, subject, title and category
    /// in the file system; this machine has none, so they are empty. FileVersion is the major
    /// version a program file carries, 0 for other files.
    /// </summary>
    public class CFileInfo
    {
        public string FileAuthor = "", FileComment = "", FileSubject = "", FileTitle = "", FileType = "", FileCategory = "";
        public int FileVersion;

        public CFileInfo(string sFileName)
        {
            FileVersion = FileVersionInfo.GetVersionInfo(sFileName).FileMajorPart;
        }
    }
}
