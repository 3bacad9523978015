using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>
    /// Builds a folder tree anew: one root node a drive, child folders read when a node is first
    /// expanded. A node that may have children gets a placeholder child with empty text. A folder
    /// node's Tag is its full path (the tree's tooltip); a file node's Tag is "File".
    /// </summary>
    public class FileExplorer
    {
        public void CreateTree(TreeView treeView)
        {
            treeView.Nodes.Clear();
            foreach (DriveInfo drive in DriveInfo.GetDrives().Where(d => d.IsReady && (d.DriveType == DriveType.Fixed || d.DriveType == DriveType.Removable || d.DriveType == DriveType.CDRom || d.DriveType == DriveType.Network)))
            {
                // The root folder is named "/.\", shaped like "C:\", so that the
                // "<parent>\<child>" paths built from the tree stay folders here: "/\home"
                // would read as a network path.
                treeView.Nodes.Add(NewNode(drive.Name == "/" ? "/.\\" : drive.Name, drive.RootDirectory.FullName));
            }
        }

        public void EnumerateDirectory(TreeNode parentNode)
        {
            string sFolder = parentNode.Tag.ToString();
            parentNode.Nodes.Clear();
            try
            {
                foreach (string sSubFolder in Directory.GetDirectories(sFolder).OrderBy(s => s))
                {
                    parentNode.Nodes.Add(NewNode(Path.GetFileName(sSubFolder), sSubFolder));
                }
                if (frmMain.bShowFilesInTreeView)
                {
                    foreach (string sFile in Directory.GetFiles(sFolder).OrderBy(s => s))
                    {
                        parentNode.Nodes.Add(new TreeNode(Path.GetFileName(sFile)) { Tag = "File" });
                    }
                }
            }
            catch (UnauthorizedAccessException)
            {
                // A folder that cannot be read shows no children.
            }
        }

        private static TreeNode NewNode(string sText, string sFolder)
        {
            TreeNode node = new TreeNode(sText) { Tag = sFolder };
            node.Nodes.Add("");
            return node;
        }
    }
}
