// Stand-in for the Windows Script Host object library (COM IWshRuntimeLibrary): the shortcut
// members TurboBrowser calls. Save writes the shortcut file where it was asked for, as text lines
// (TargetPath=, WorkingDirectory=, Description=), since a Windows .lnk file has no use here.
using System.IO;

namespace IWshRuntimeLibrary
{
    public interface WshShell { }

    public interface IWshShortcut
    {
        string TargetPath { get; set; }
        string Description { get; set; }
        string WorkingDirectory { get; set; }
        void Save();
    }

    public class WshShellClass : WshShell
    {
        public object CreateShortcut(string sPathLink)
        {
            return new Shortcut(sPathLink);
        }

        class Shortcut : IWshShortcut
        {
            readonly string sPathLink;
            public string TargetPath { get; set; }
            public string Description { get; set; }
            public string WorkingDirectory { get; set; }

            public Shortcut(string sPathLink)
            {
                this.sPathLink = sPathLink;
            }

            public void Save()
            {
                // The folder asked for (a Windows user's Desktop) is made when missing.
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(sPathLink)));
                File.WriteAllLines(sPathLink, new[] { "TargetPath=" + TargetPath, "WorkingDirectory=" + WorkingDirectory, "Description=" + Description });
            }
        }
    }
}
